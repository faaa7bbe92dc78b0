namespace ttActivator.Contracts
{
	public interface IValidationKey
	{
		/// <summary>
		/// Benutzungsgruppe (as ProductBuilder.Contracts.IValidationKey.KeyType)
		/// </summary>
		public enum EKeyType
		{
			Machine,
			Address,
			Application,
			Message,
			User
		}

		bool ForHash { get; }

		int KeySource { get; }

		IValidationKey.EKeyType KeyType { get; }

		string Name { get; }

		int Source { get; }

		object Value { get; set; }
	}
}
