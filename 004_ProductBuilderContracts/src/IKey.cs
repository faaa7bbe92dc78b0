namespace ProductBuilder.Contracts
{
	/// <summary>
	/// Schlüsselwerte für die Aktivierung
	/// </summary>
	public interface IKey
	{
		/// <summary>
		/// Gruppen in welchen sich die Schlüssel befinden
		/// </summary>
		public enum KeyGroup
        {
            /// <summary>
            /// Numbering starts at 1, so default(KeyGroup) is 0 and matches no member. Values
            /// differ from IValidationKey.KeyGroup: here Win32_VideoController is 8, there 6, so
            /// never cast between the two.
            /// </summary>
            Win32_Bios = 1,
            Win32_BaseBoard,
            Win32_ComputerSystem,
            Win32_DiskDrive,
            Win32_NetworkAdapter,
            Win32_OperatingSystem,
            Win32_Processor,
            Win32_VideoController,
            Address,
            Application,
            UserKeys
        }

        /// <summary>
        /// Ursprung des Schlüssels
        /// </summary>
        public enum KeySource
        {
            /// <summary>
            /// Starts at 1 like the other IKey enums; 0 means unset. IValidationKey.KeySource
            /// starts at 0, so the same name has a different number there.
            /// </summary>
            WMI = 1,
            Application,
            Environment,
            User
        }

        /// <summary>
        /// Benutzungsgruppe
        /// </summary>
        public enum KeyType
        {
            /// <summary>
            /// Machine is 1 here but 0 in IValidationKey.KeyType; convert by name, not by number.
            /// </summary>
            Machine = 1,
            Address,
            Application,
            Message,
            User
        }

		/// <summary>
		/// Gruppenzugehörigkeit des Schlüssel
		/// </summary>
		IKey.KeyGroup Group
        {
            get;
        }

        /// <summary>
        /// Gibt den Typ/Besonderheit des Schlüssels an
        /// </summary>
        IKey.KeyType Type { get; }

        /// <summary>
        /// Ursprungsgruppe des Schlüssels
        /// </summary>
        IKey.KeySource Source { get; }

        /// <summary>
        /// Eigenschaft ob Wert des Schlüssel angezeigt werden soll
        /// </summary>
        bool Hidden { get; }

        /// <summary>
        /// Name des Schlüssels
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Wert des Schlüssel
        /// </summary>
        string Value { get; }

	}
}
