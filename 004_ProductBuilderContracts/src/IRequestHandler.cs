/*
 * SendRequest returns a Guid for the request, and GetResponse takes that Guid back to fetch the
 * reply as a string.
 */
using System;

namespace ProductBuilder.Contracts
{
	public interface IRequestHandler
	{
		[Flags]
		public enum RequestType
		{
			ProgramStart = 1,
			ProgramEnd = 2,
			GetRegistration = 4,
			GetLicense = 8,
			GetActivation = 16
		}

		Guid SendRequest(IRequestHandler.RequestType requestType, params object[] @params);

		string GetResponse(Guid requestID, params object[] @params);
	}
}
