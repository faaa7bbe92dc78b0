/*
 * An update is an identifier with a price and a discount, both doubles.
 */
namespace ProductBuilder.Contracts
{
    public interface IUpdate
    {
        string UpdateIdent { get; }

        double Price { get; }

        double Discount { get; }
    }
}
