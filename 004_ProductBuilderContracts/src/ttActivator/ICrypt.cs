namespace ttActivator.Contracts
{
	/// <summary>
	/// Key, hash and number helpers of the activator
	/// </summary>
	public interface ICrypt
	{
		string GetHash(string textToHash);

		string Hex2String(string srcHexStr);

		string String2Hex(string srcString);

		string ActivationKey(string keyValue);

		string NewGuid();

		long AlphaToNum(string alphaStr, int @base);

		string NumToAlpha(long zahl, int @base);

		int GetIntHash(string source);

		string EncryptString(string klardaten);

		string DecryptString(string codedaten);
	}
}
