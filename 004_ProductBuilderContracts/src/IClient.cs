using System.IO;

namespace ProductBuilder.Contracts
{
	/// <summary>
	/// Interface für Kundenschnittstelle
	/// </summary>
	public interface IClient
	{

		/// <summary>
		/// Settable key string; Register receives its keys as a separate argument.
		/// </summary>
		string Keys { get; set; }

		string UserKeys { get; set; }
		
		IProduct Product { get; }

		/// <summary>
		/// Registrierung des Produktes in System
		/// </summary>
		/// <param name="Keys">Hardwaredaten im Chiffretext</param>
		bool Register(string Keys);

        /// <summary>
        /// Speichert Client-Datei
        /// </summary>
        /// <param name="ClientFile">Dateiname und Speicherort</param>
        string GetClientFile(FileInfo ClientFile = null);

		/// <summary>
		/// Takes ciphertext and returns a string.
		/// </summary>
		string GetBindings(string Ciphertext);

        /// <summary>
        /// Also works from ciphertext and returns a string rather than a bool.
        /// </summary>
        string AllowedTOAnswer(string Ciphertext);
		
        /// <summary>
        /// Reports the activation state as a plain bool.
        /// </summary>
        bool CheckActivation();
	}
}
