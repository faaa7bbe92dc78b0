using System;

namespace ProductBuilder.Contracts
{
	/// <summary>
	/// Initialization of product use 
	/// </summary>
	public interface IActivator : IDisposable
	{
		/// <summary>
		/// Load product serialized from buffer
		/// </summary>
		IProduct LoadProduct(string buffer);

		/// <summary>
		/// Load installation serialized from buffer
		/// </summary>
		IInstallation LoadInstallation(string buffer);

        /// <summary>
        /// Returns the activation object
        /// </summary>
		IActivation GetActivation(
            IActivation.EActivationType activationType, 
            IActivation.EInfoType infoType, 
            bool isTrial, 
            bool activated, 
            IModules modules);
	}
}
