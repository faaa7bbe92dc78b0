/*
 * Describes one product activation: how it was activated, which kind of restriction info it
 * carries, demo and deactivated state, the codes and licence number, and its modules.
 */
using System;

namespace ProductBuilder.Contracts
{
	public interface IActivation
	{
		/// <summary>
		/// How the product is activated
		/// </summary>
		[Flags]
		public enum EActivationType
		{
			/// <summary>
			/// These are powers of two so types can be combined, for example Hardware | Online
			/// gives 5.
			/// </summary>
			Hardware = 1,
			Dongle = 2,
			Online = 4,
			HashValue = 8
		}

		/// <summary>
		/// Is the activation time restricted
		/// </summary>
		public enum EInfoType
		{
			Date = 1,
			Time,
			Count
		}

		// Properties
		IActivation.EActivationType ActivationType
		{
			get;
			set;
		}

		IActivation.EInfoType InfoType
		{
			get;
			set;
		}

		object Info
		{
			get;
			set;
		}

		bool IsDemo
		{
			get;
			set;
		}

		bool Deactivated
		{
			get;
			set;
		}

		string ProductCode
		{
			get;
			set;
		}

		string ActivationCode
		{
			get;
			set;
		}

		string LicenceNumber
		{
			get;
			set;
		}

		IModules Modules
		{
			get;
		}
	}
}
