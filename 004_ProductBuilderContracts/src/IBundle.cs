/*
 * A read-only bundle with name, unit, a price that may be null, an integer value, a description
 * and a list of add-ons.
 */
using System.Collections.Generic;

namespace ProductBuilder.Contracts
{
    public interface IBundle
    {
        string Name { get; }

        string Unit { get; }

        double? Price { get; }

        int Value { get; }

        string Description { get; }

        IList<IAddOn> AddOns { get; }
    }
}
