using System;
using System.Collections;
using System.IO;
using System.Runtime.CompilerServices;

namespace ProductBuilder.Contracts
{

	public interface IProduct
	{
        /// <summary>
        /// Describes the machine software configuration
        /// </summary>
        [Flags]
        public enum OperatingSystems
        {
            /// <summary>
            /// server takes the implicit value 2, so all three are distinct bits and can be
            /// combined.
            /// </summary>
            single = 1,
            server,
            terminalserver = 4
        }

        /// <summary>
        /// Describes how to install an installation of a product
        /// </summary>
        [Flags]
        public enum InstallTypes
        {
            /// <summary>
            /// multiuser takes the implicit value 2, so it does not overlap singleuser.
            /// </summary>
            singleuser = 1,
            multiuser
        }

        /// <summary>
        /// Gibt die Typ der Lizenzierung des Produktes an
        /// </summary>
        [Flags]
        public enum MachineTypes
        {
            /// <summary>
            /// virtual takes the implicit value 2; the @ is needed because virtual is a keyword.
            /// </summary>
            physical = 1,
            @virtual
        }

        /// <summary>
        /// Describes the mode how to activate a product
        /// </summary>
        [Flags]
        public enum ActivationTypes
        {
            /// <summary>
            /// Powers of two so methods combine. The first four match IActivation.EActivationType
            /// by value; handy and usb have no counterpart there.
            /// </summary>
            hardware	= 1,
            dongle		= 2,
            online		= 4,
            hash		= 8,
            handy       = 16,
            usb         = 32
		}

		System.Guid Guid { get; }

		string Name { get; }

		System.Version Version { get; }

		Uri ProducerUri { get; }

        /// <summary>
        /// Non-generic list, so items must be cast when read.
        /// </summary>
        System.Collections.IList ValidationKeys { get; }


        void Load(System.IO.FileInfo ProductFile);


        IClient Client { get; }

        /// <summary>
        /// Two overloads: one takes a FileInfo, the other a string.
        /// </summary>
        bool CreateClientObject(FileInfo ClientFile);

        bool CreateClientObject(string ClientFile);

        /// <summary>
        /// Checks a token together with an answer and returns a bool.
        /// </summary>
        bool IsAuth(string Token, string Answer);
    }
}
