using System.Runtime.CompilerServices;
using System.Xml;

namespace ttActivator.Contracts
{
	/// <summary>
	/// Activator of the legacy licence files (product and installation), implemented by
	/// GO.Activator and resolved under the factory key "ttActivator.Activator".
	/// </summary>
	public interface IActivator
	{
		/// <summary>
		/// Kind of object carried in an encoded buffer
		/// </summary>
		public enum EObjectType
		{
			INSTALLATION,
			PRODUCT,
			Session,
			Action,
			Function,
			Process,
			Request,
			Response,
			Menu,
			Message,
			Reply,
			Context,
			Unknown
		}

		/// <summary>
		/// Form of an encoded buffer
		/// </summary>
		public enum ETransferFormat
		{
			BINARY,
			HexLines,
			B64,
			Text
		}

		/// <summary>
		/// File format version of an installation
		/// </summary>
		public enum EVersion
		{
			CURRENT,
			Activator90
		}

		/// <summary>
		/// Key of the codec; must be set before any load or serialization
		/// </summary>
		string CryptKey { set; }

		ICrypt Crypt { get; }

		IProduct LoadProduct(XmlElement xmlBuffer);

		IProduct LoadProduct(string hexBuffer);

		IInstallation LoadInstallation(string hexBuffer);

		string SerializeInstallation(IInstallation installation, IActivator.EVersion version);

		string SerializeInstallation(string xmlBuffer, IActivator.EVersion version);

		/// <summary>
		/// Encoded buffer of a product, as LoadProduct reads it
		/// </summary>
		[IndexerName("ProductHexBuffer")]
		string this[IProduct product] { get; }

		string String2Hex(string value);
	}
}
