namespace ProductBuilder.Contracts
{
	/// <summary>
	/// Interface für LW-Activator
	/// </summary>
	public interface ILicenseWorker
	{
		/// <summary>
		/// Takes a data string and returns a string.
		/// </summary>
		string FillKeys(string Data);
	}
}
