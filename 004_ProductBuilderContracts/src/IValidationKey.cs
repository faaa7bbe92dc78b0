namespace ProductBuilder.Contracts
{
    /// <summary>
    /// Schlüsselwerte für die Aktivierung
    /// </summary>
    public interface IValidationKey
    {
        /// <summary>
        /// Gruppen in welchen sich die Schlüssel befinden
        /// </summary>
        public enum KeyGroup
        {
            /// <summary>
            /// Numbering starts at 0 and has no Win32_Processor or UserKeys, so from
            /// Win32_OperatingSystem on the values are not those of IKey.KeyGroup.
            /// </summary>
            Win32_Bios,
            Win32_BaseBoard,
            Win32_ComputerSystem,
            Win32_DiskDrive,
            Win32_NetworkAdapter,
            Win32_OperatingSystem,
            Win32_VideoController,
            Address,
            Application,
        }

        /// <summary>
        /// Ursprung des Schlüssels
        /// </summary>
        public enum KeySource
        {
            /// <summary>
            /// Starts at 0, so default(KeySource) is WMI, not an unset value.
            /// </summary>
            WMI,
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
            /// Starts at 0, so an unset field reads as Machine.
            /// </summary>
            Machine,
            Address,
            Application,
            Message,
            User
        }

        /// <summary>
        /// Gruppenzugehörigkeit des Schlüssel
        /// </summary>
        IValidationKey.KeyGroup Group { get; }

        /// <summary>
        /// Gibt den Typ/Besonderheit des Schlüssels an
        /// </summary>
        IValidationKey.KeyType Type { get; }

        /// <summary>
        /// Ursprungsgruppe des Schlüssels
        /// </summary>
        IValidationKey.KeySource Source { get; }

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
        string Value { get; set; }
    }
}
