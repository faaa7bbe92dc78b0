using System.Collections.Generic;

namespace ttActivator.Contracts
{
	public interface IInstallation
	{
		string Data { get; }

		IActivator.EVersion Version { get; set; }

		IList<IValidationKey> ValidationKeys { get; }
	}
}
