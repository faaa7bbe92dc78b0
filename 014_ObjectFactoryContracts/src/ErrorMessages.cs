using System;
using Microsoft.VisualBasic.CompilerServices;
namespace ObjectFactory.Contracts
{

    /// <summary>
    /// Log texts about plug-in mappings. Marked as a standard module, so Visual Basic callers reach
    /// the members as ObjectFactory.Contracts.ErrorMessage_...(...).
    /// </summary>
    [StandardModule]
    public static class ErrorMessages
    {
        public static String ErrorMessage_LoadPluginFailed(String name, String message)
        {
            return "Loading the plugin '" + name + "' failed: " + message;
        }

        public static String ErrorMessage_DllForTypeWasNotFoundAtLocation(String location)
        {
            return "The DLL for the type was not found at location '" + location + "'.";
        }

        public static String ErrorMessage_TheGivenTypeIsAlreadyRegisteredInTheObjectFactory(String name)
        {
            return "The given type '" + name + "' is already registered in the object factory.";
        }
    }
}
