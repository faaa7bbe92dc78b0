/*
 * Describes an add-on by a single read-only product identifier string.
 */
namespace ProductBuilder.Contracts
{
    public interface IAddOn
    {
        string ProductIdent { get; }
    }
}
