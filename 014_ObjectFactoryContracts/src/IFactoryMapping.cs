using System;
using System.Reflection;
namespace ObjectFactory.Contracts
{

    /// <summary>
    /// Describes one link from an interface or abstract type to its implementation. Location,
    /// ObjectType and MapTo identify what to build, Key selects it, and Instance holds the shared
    /// object only when Singleton is true; Tag is free for caller use.
    /// </summary>
    public interface IFactoryMapping
    {

        /// <summary>
        /// The file location of the assembly
        /// </summary>
        String Location { get; set; }

        /// <summary>
        /// The name of the interface, or abstract class
        /// </summary>
        String ObjectType { get; set; }

        /// <summary>
        /// The name of the implementor of IMapping
        /// </summary>
        String MapTo { get; set; }

        /// <summary>
        /// The key that will be used to create an object
        /// </summary>
        String Key { get; set; }

        /// <summary>
        /// True if this will, or will not return a single object
        /// </summary>
        Boolean Singleton { get; set; }

        /// <summary>
        /// The Assembly that the implementor of IMapping is defined in
        /// </summary>
        Assembly Assembly { get; set; }

        /// <summary>
        /// The object instance if this is a singleton object.
        /// </summary>
        object Instance { get; set; }

        /// <summary>
        /// The Build version number of the assembly
        /// </summary>
        Version Version { get; set; }

        /// <summary>
        /// The public key security token of the assembly as a string
        /// </summary>
        String PublicKeyToken { get; set; }

        /// <summary>
        /// A temporary property that may be used to store any information you may need in passing around a map.
        /// </summary>
        object Tag { get; set; }
    }
}
