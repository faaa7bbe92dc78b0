using System;

namespace ProductBuilder.Contracts
{
	/// <summary>
	/// Interface for ProductBuilder Modules
	/// </summary>
	public interface IModule
	{
		/// <summary>
		/// Activation of module
		/// </summary>
		/// <remarks>
		/// Machine   : is active in this machine in that it was activated for use
		/// Dongle    : the module is freely portable, but required attached dongle
		/// </remarks>
		[Flags]
		public enum ModuleType
		{
			/// <summary>
			/// Flags, so a module may be both Machine and Dongle (value 3).
			/// </summary>
			Machine = 1,
			Dongle = 2
		}

		/// <summary>
		/// Name of module
		/// </summary>
		string Name { get; }

        /// <summary>
        /// Index and Order are separate numbers; neither is said to follow from the other.
        /// </summary>
        int Index { get; }

		/// <summary>
		/// describes the mode of module
		/// </summary>
		IModule.ModuleType Types { get; }

        int Order { get; }

		/// <summary>
		/// Integer value per module; IModules.Value is an integer for the whole list.
		/// </summary>
		int Value { get; }

		/// <summary>
		/// Not nullable, unlike IBundle.Price.
		/// </summary>
		double Price { get; }

		string Unit { get; }

		string Description { get; }
	}
}
