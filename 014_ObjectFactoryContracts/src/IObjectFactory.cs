using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
namespace ObjectFactory.Contracts
{

    /// <summary>
    /// Creates objects from mappings held by key. Singleton mappings keep one shared Instance until
    /// Release or Remove is called, so callers must not dispose a resolved singleton themselves.
    /// </summary>
    public interface IObjectFactory
    {

        /// <summary>
        /// Returns a new IMapping implementor
        /// </summary>
        IFactoryMapping NewMapping();

        /// <summary>
        /// Adds an IMapping to the Mappings dictiontary
        /// </summary>
        /// <typeparam name="T">A System.Type reference</typeparam>
        /// <param name="location">File location of the assembly</param>
        /// <param name="mapTo">The name of the Type's implementation</param>
        /// <param name="key">A unique key used to identify the interface or abstact class</param>
        /// <param name="singleton">true if the object only has one live instance</param>
        /// <returns>provide chaining</returns>
        IFactoryMapping AddMapping<T>(String location, String mapTo, String key = "", Boolean singleton = false);

        /// <summary>
        /// Registers an already built object as the shared instance for T, so no assembly location
        /// or implementation name is needed. The key defaults to empty, so adding a second object
        /// without a key can clash with the first.
        /// </summary>
        IFactoryMapping AddSingletonObject<T>(object obj, String key = "");

        /// <summary>
        /// Load IMappings into memory from file.
        /// </summary>
        void LoadMappings(FileInfo mapFile);

        /// <summary>
        /// Gets an object (or objects) by passing the mapping Key to the ObjectFactory instance <typeparamref name="T"/>
        /// is generic type parameter and used to determine ServiceCode based on key field in Mapping file 
        /// <paramref name="key"/> represents either ServiceCode  defined in Mapping file or ToAssembly  name
        /// <paramref name="params"/> represents param array passed to function and this will distinguish between construcotrs
        /// </summary>
        /// <typeparam name="T">Service interface type</typeparam>
        /// <param name="key">Defined in the Mapping file</param>
        /// <param name="params">The param array passed to the constructor</param>
        T Resolve<T>(string key, params object[] @params);

        /// <summary>
        /// Gets an object (or objects) by passing by passing the mapping Key to the ObjectFactory instance <typeparamref name="T"/>
        /// is generic type parameter and used to determine ServiceCode based on key field in Mapping file 
        /// <paramref name="key"/> represents either ServiceCode  defined in Mapping file or ToAssembly  name
        /// <paramref name="params"/> represents param array passed to function and this will distinguish between construcotrs
        /// Passing an exception by reference returns the exception raised rather than raising it on the call stack
        /// and passes back NULL for the value of the object as calls fails
        /// Passing "Nothing" for the Exception results with the same behavior as though there was no exception perameter
        /// Calls that are successful return the proper object and the exception reference will remain unchanged.
        /// </summary>
        /// <typeparam name="T">Service interface type</typeparam>
        /// <param name="exception">Refercence to the an exception object</param>
        /// <param name="key">Defined in the Mapping file</param>
        /// <param name="params">The param array passed to the constructor</param>
        T Resolve<T>(ref Exception exception, String key, params object[] @params);

        /// <summary>
        /// Call dispose on the requested object contained inside as Singleton and remove its mapping
        /// </summary>
        void Release(String key);

        /// <summary>
        /// Returns the mapping keys
        /// is equal to servicecode will be added to the Keys collection
        /// </summary>
        IEnumerable<String> Keys { get; }

        /// <summary>
        /// returns true if the passed string marches a keyname in the Keys collection
        /// </summary>
        bool ContainsKey(String Key);

        /// <summary>
        /// the count of mapping keys
        /// </summary>
        Int32 Count { get; }

        /// <summary>
        /// The dictionary of mappings
        /// </summary>
        Dictionary<String, IFactoryMapping> Mappings { get; }

        /// <summary>
        /// A delegate used to handle the runtime location of the assemblies. Useful in a ASP.NET application
        /// </summary>
        public delegate Assembly AssemblyLoader(String location);

        /// <summary>
        /// Remove a mapping from the factory
        /// </summary>
        void Remove(String key);

        /// <summary>
        /// Clears every mapping at once. Any singleton instance held in a mapping is no longer
        /// reachable from the factory afterwards, so release singletons first when they need
        /// disposing.
        /// </summary>
        void RemoveAll();

        /// <summary>
        /// Ends the factory's use. Objects resolved earlier and held by callers outside the factory
        /// are not reachable from this member, so callers remain responsible for those.
        /// </summary>
        void Dispose();

    }


}
