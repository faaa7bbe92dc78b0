/*
 * A read-only view of an installation with its identifiers, product code, validation keys,
 * activation records and a data string; IActivator.LoadInstallation returns one from a serialized
 * buffer.
 */
using System.Collections.Generic;

namespace ProductBuilder.Contracts
{

    /// <summary>
    /// Initialization of product use
    /// </summary>
    public interface IInstallation
    {
        string Ident { get; }

        string ProductIdent { get; }

        string ProductCode { get; }

        IList<IKey> ValidationKeys { get; }

        IList<IActivation> Activations { get; }

        string Data { get; }
    }

}
