/*
 * Lists three edit kinds, numbered DELETE 0, INSERT 1, EQUAL 2.
 */
namespace DiffMethods
{
    public enum Operation : int
    {
        DELETE,
        INSERT,
        EQUAL
    }
}
