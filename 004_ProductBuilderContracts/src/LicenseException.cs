/*
 * An exception that carries an integer Target and an optional Uri besides its message.
 */
using System;
using System.Runtime.CompilerServices;

namespace ProductBuilder.Contracts
{
	public class LicenseException : Exception
	{
		public Uri URI;

		public int Target;

		/// <summary>
		/// Leaves Target at 0 and URI null.
		/// </summary>
		public LicenseException()
		{
		}

		public LicenseException(string message, int target, Uri uri = null)
			: base(message)
		{
            this.Target = target;
            this.URI = uri;
		}
	}
}
