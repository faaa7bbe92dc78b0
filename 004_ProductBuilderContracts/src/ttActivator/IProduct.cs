using System.Collections.Generic;

namespace ttActivator.Contracts
{
	public interface IProduct
	{
		string data { get; }

		string Ident { get; }

		string Name { get; }

		string Version { get; }

		int MainVersion();

		IList<IValidationKey> ValidationKeys { get; }
	}
}
