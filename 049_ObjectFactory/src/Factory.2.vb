Imports System.IO
Imports System.Reflection
Imports ObjectFactory.Contracts
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>
''' Represents the basic class for interacting with the ObjectFactory framework.
''' </summary>
Public Class Factory
	Implements IDisposable, IObjectFactory
#Region " Fields "
	''' <summary>
	''' Used to determine if dispose resources already called.
	''' </summary>
	Private disposed As Boolean = False
	''' <summary>
	''' Specifies if the root directory object when relative assembly path loading is enabled.
	''' </summary>
	Private m_RootLocation As String = ""
	''' <summary>
	''' Holds a list of all IFactoryMapping objects.
	''' </summary>
	Private m_Mappings As New Dictionary(Of String, IFactoryMapping)

#End Region

#Region " New "
	''' <summary>
	''' Creates a new instance of the class with no extra parameters.
	''' </summary>
	''' <remarks>Primarly exists to initialize the base class without extra logic.</remarks>
	Public Sub New()
		m_RootLocation = My.Application.Info.DirectoryPath
	End Sub
	''' <summary>
	''' Creates a new insatnce of the class with the specified rootLocation for relative assembly loading.
	''' </summary>
	''' <param name="rootLocation">A string specifying the rootLocation to be used as the directory for relative assembly loading.</param>
	''' <remarks></remarks>
	Public Sub New(rootLocation As String)
		Me.New()
		' A relative rootLocation is made absolute against the current directory. Me.New has
		' already set the application folder as the default.
		m_RootLocation = New DirectoryInfo(rootLocation).FullName
	End Sub

	''' <summary>
	''' Creates a new instance of the class and loads the IFactoryMapping objects defined in the passed in xml file.
	''' </summary>
	''' <param name="mapFile">FileInfo object specifiying the xml file containing the mappings.</param>
	''' <remarks><paramref name="mapFile"/> Property set relative assembly loading enabled for the XML file passed in this parameter, otherwise relative loading is disabled.</remarks>
	Public Sub New(mapFile As FileInfo)
		Me.New()
		Try
			LoadMappings(mapFile)
		Catch
			Throw
		End Try
	End Sub
	''' <summary>
	''' Creates a new instance of the class, loads the IFactoryMapping objects defined in the passed in xml file, and sets the rootLocation for relative assembly loading.
	''' </summary>
	''' <param name="mapFile">FileInfo object specifiying the xml file containing the mappings.</param>
	''' <param name="rootLocation">A string specifying the rootLocation to be used as the directory for relative assembly loading.</param>
	''' <remarks></remarks>
	Public Sub New(mapFile As FileInfo, rootLocation As String)
		Me.New()
		Try
			' XML entries resolve against the map file's folder. This root only applies to
			' mappings added from code later.
			m_RootLocation = New DirectoryInfo(rootLocation).FullName
			LoadMappings(mapFile)
		Catch
			Throw
		End Try
	End Sub
#End Region

#Region "Private Functions"
	Private Function LoadAssemblyFrom(object_location As String) As Assembly
		Try
			Return Assembly.LoadFrom(object_location)
		Catch
			Throw
		End Try
	End Function
	Private Function ResolveRelativePath(mapFile As FileInfo, object_location As String) As String
		Dim result As String

		' Any location starting with "." counts as relative. Empty or other locations are
		' returned unchanged.
		If object_location.Length > 0 AndAlso object_location(0) = "." Then
			Dim directoryTarget As DirectoryInfo = Nothing
			' Mappings added from code pass Nothing and resolve against the root location. XML
			' mappings resolve against the map file's own folder.
			If mapFile Is Nothing Then
				directoryTarget = New DirectoryInfo(m_RootLocation)
			Else
				directoryTarget = New DirectoryInfo(Path.GetDirectoryName(mapFile.FullName))
			End If

			' The location is combined with the base folder and normalised, so "./", ".\",
			' "../" or "." prefixes resolve against it. For example, "./lib/A.dll" with a base
			' folder of C:\App becomes C:\App\lib\A.dll.
			result = Path.GetFullPath(Path.Combine(directoryTarget.FullName, object_location))
		Else
			result = object_location
		End If

		Return result
	End Function

	Private Function AddNewMapping(objecttype As String, location As String, mapto As String, ByVal key As String, singleton As Boolean) As IFactoryMapping
		Try
			' Unlike XML entries, code-added mappings need the file to exist at the time they
			' are added.
			location = ResolveRelativePath(Nothing, location)

			If File.Exists(location) Then
				' If key is not provided use the mapto.
				If String.IsNullOrEmpty(key) Then
					key = mapto
				End If

				Dim newMap = New FactoryMapping With {
					.Location = location,
					.ObjectType = objecttype,
					.MapTo = mapto,
					.Key = key,
					.Singleton = singleton
				}

				' A duplicate key throws ArgumentException, and nothing is added.
				m_Mappings.Add(key.ToLower(), newMap)

				Return newMap
			Else
				Throw New ArgumentException("Location: '" & location & "' Was Not Found.", "location")
			End If
		Catch
			Throw
		End Try
	End Function
	Private Function CreateInstance(Of T)(ByVal mapping As IFactoryMapping, ByVal params() As Object) As T
		Try
			' The type name is matched ignoring case. Passing Nothing for params selects the
			' parameterless constructor. If the type is not found, Assembly.CreateInstance
			' returns Nothing, and T's default is returned.
			Return CType(mapping.Assembly.CreateInstance(mapping.MapTo, True, BindingFlags.CreateInstance, Nothing, params, Nothing, Nothing), T)
		Catch
			Throw
		End Try
	End Function
	''' <summary>
	''' Accepts an assembly and returns a dictionary containing it's details, null on failure.
	''' </summary>
	''' <param name="assembly">An Assembly object</param>
	''' <returns>If successful an IDictionary object containing the assembly details; otherwise null.</returns>
	''' <remarks></remarks>
	Private Function AssemblyParse(assembly As System.Reflection.Assembly) As IDictionary(Of String, String)
		Try
			Dim map As New Dictionary(Of String, String)
			Dim result() As String = assembly.FullName.Split(",")

			' Add the name.
			map.Add("Name", result(0))

			For index As Integer = 1 To result.Length - 1
				Dim results() As String = result(index).Split("=")
				map.Add(results(0).Trim(), results(1).Trim())
			Next

			Return map
		Catch
			Return Nothing
		End Try

	End Function

	Private Function UnsecureString(ByVal insecure As SecureString) As String
		Dim result As String
		Dim pointer As IntPtr = IntPtr.Zero
		Try
			pointer = Marshal.SecureStringToGlobalAllocUnicode(insecure)
			result = Marshal.PtrToStringUni(pointer)
		Finally
			' This runs even if the conversion fails, so the unmanaged copy of the key is
			' zeroed and freed.
			Marshal.ZeroFreeGlobalAllocUnicode(pointer)
		End Try

		Return result
	End Function
#End Region

#Region "Public Methods"
	''' <summary>
	''' Loads the IFactoryMapping objects defined in the XML mapping file.
	''' </summary>
	''' <param name="mapFile">FileInfo object specifiying the xml file containing the mappings.</param>
	''' <remarks><paramref name="mapFile"/> 	Property set relative assembly loading enabled for the XML file passed in this parameter. Otherwise remains disabled.</remarks>
	Public Sub LoadMappings(mapFile As FileInfo) Implements IObjectFactory.LoadMappings
		LoadFromXml(mapFile)
	End Sub

	''' <summary>
	''' Loads the IFactoryMapping objects defined in the XML mapping file.
	''' </summary>
	''' <param name="mapFile">FileInfo object specifiying the xml file containing the mappings.</param>
	''' <remarks></remarks>
	Private Sub LoadFromXml(mapFile As FileInfo)
		' This is basically my serialized list since we aren't using real binary serialization for this.
		Dim factories As List(Of Tuple(Of String, String, String, String, Boolean))

		Try
			' A Nothing mapFile throws here before the existence check.
			If mapFile.Exists Then
				Dim xdoc As XDocument
				' DTDs are prohibited and no resolver is set, so a DOCTYPE makes loading throw
				' and no external resource is fetched.
				Using reader = XmlReader.Create(mapFile.FullName, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing})
					xdoc = XDocument.Load(reader)
				End Using

				Dim root As XElement = (From result In xdoc.Descendants("Config") Select result).FirstOrDefault()

				If root IsNot Nothing Then
					' Every m element must carry all five attributes, or reading Value throws.
					' The singleton attribute must convert with CBool, such as "True" or
					' "False". Elements at any depth under the first Config element are read.
					factories = (From result In root.Descendants("m") Select New Tuple(Of String, String, String, String, Boolean)(result.Attribute("location").Value, result.Attribute("objecttype").Value, result.Attribute("mapto").Value, result.Attribute("key").Value, CBool(result.Attribute("singleton").Value))).ToList()

					For Each item In factories
						Dim location = New DirectoryInfo(item.Item1).FullName

						Dim itemKey As String = item.Item4
						If String.IsNullOrEmpty(itemKey) Then
							itemKey = item.Item3
						End If

						' Keys are stored lower-cased, and a duplicate key makes
						' Dictionary.Add throw. The mapping's Key keeps the case from the
						' file.
						m_Mappings.Add(itemKey.ToLower(), New FactoryMapping With {
							.Location = ResolveRelativePath(mapFile, item.Item1),
							.ObjectType = item.Item2,
							.MapTo = item.Item3,
							.Key = itemKey,
							.Singleton = item.Item5
						})

					Next
				End If
			Else
				Throw New ArgumentException("Passed file was not found - File: " & mapFile.FullName & "' Was Not Found.")
			End If
		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Creates and returns a new IFactoryMapping object.
	''' </summary>
	''' <returns>IFactoryMapping object.</returns>
	''' <remarks></remarks>
	Public Function NewMapping() As IFactoryMapping Implements IObjectFactory.NewMapping
		Try
			Return New FactoryMapping
		Catch
			Throw
		End Try
	End Function
	''' <summary>
	''' Defines a new mapping and adds it to the mappings collection.
	''' </summary>
	''' <typeparam name="T">Specifies the type that will be mapped too.</typeparam>
	''' <param name="location">The location the assembly resides in.</param>
	''' <param name="mapTo">The class to be instantiated.</param>
	''' <param name="key">The key used to identify the mapping.</param>
	''' <param name="singleton">Specifies whether this object will be instantiated as a shared object.</param>
	''' <returns>An IFactoryMapping object.</returns>
	''' <remarks></remarks>
	Public Function AddMapping(Of T)(location As String, mapTo As String, Optional key As String = "", Optional singleton As Boolean = False) As IFactoryMapping Implements IObjectFactory.AddMapping
		Return AddTypedMapping(Of T)(location, mapTo, key, singleton)
	End Function
	''' <summary>
	''' Defines a new mapping and adds it to the mappings collection.
	''' </summary>
	''' <typeparam name="T">The object type to be mapped to the application.</typeparam>
	''' <param name="location">The location the assembly resides in.</param>
	''' <param name="mapTo">The class to be instantiated.</param>
	''' <param name="key">The key used to identify the mapping.</param>
	''' <param name="singleton">Specifies whether this object will be instantiated as a shared object.</param>
	''' <returns>An IFactoryMapping object.</returns>
	''' <remarks></remarks>
	Private Function AddTypedMapping(Of T)(location As String, mapTo As String, key As String, singleton As Boolean) As IFactoryMapping
		If String.IsNullOrEmpty(key) Then
			key = mapTo
		End If
		' The key is lower-cased before it is passed on, so code-added mappings store a
		' lower-case Key.
		Return AddNewMapping(GetType(T).Name, location, mapTo, key.ToLower(), singleton)
	End Function
	''' <summary>
	''' Adds a singleton object (IE Values objects) to the mappings collection.
	''' </summary>
	''' <typeparam name="T">The type to assign the object a singleton too.</typeparam>
	''' <param name="obj">An object to be assigned singleton status.</param>
	''' <param name="key">The key used to identify this object.</param>
	''' <returns>An IFactoryMapping object.</returns>
	''' <remarks></remarks>
	Public Function AddSingletonObject(Of T)(obj As Object, Optional key As String = "") As IFactoryMapping Implements IObjectFactory.AddSingletonObject
		Return AddSingleton(Of T)(obj, key)
	End Function
	''' <summary>
	''' Adds a singleton object (IE Values objects) to the mappings collection.
	''' </summary>
	''' <typeparam name="T">The type to assign the object a singleton too.</typeparam>
	''' <param name="obj">An object to be assigned singleton status.</param>
	''' <param name="key">The key used to identify this object.</param>
	''' <returns>An IFactoryMapping object.</returns>
	''' <remarks></remarks>
	Private Function AddSingleton(Of T)(obj As Object, key As String) As IFactoryMapping
		Try
			Dim newMap = New FactoryMapping With {
				.Location = String.Empty,
				.ObjectType = GetType(T).Name,
				.MapTo = obj.ToString(),
				.Key = key,
				.Singleton = True,
				.Instance = obj
			}

			' An empty key is not replaced with anything, so the object is stored under the
			' empty string. A Nothing key throws.
			m_Mappings.Add(key.ToLower(), newMap)

			Return newMap
		Catch
			Throw
		End Try
	End Function

	''' <summary>
	''' Retrieves an object instance based on the provided key.
	''' </summary>
	''' <typeparam name="T">The type to be returned.</typeparam>
	''' <param name="key">The key used to identify the specified type.</param>
	''' <param name="params">The parameters to be passed to the constructor.</param>
	''' <returns>T object requested by key.</returns>
	''' <remarks></remarks>
	Public Function Resolve(Of T)(key As String, ByVal ParamArray params() As Object) As T Implements IObjectFactory.Resolve
		Try
			Return ResolveMapping(Of T)(key, params)
		Catch
			Throw
		End Try
	End Function
	''' <summary>
	''' Retrieves an object instance based on the provided key; a failure is handed back in exception
	''' and Nothing is returned.
	''' </summary>
	Public Function Resolve(Of T)(ByRef exception As Exception, key As String, ByVal ParamArray params() As Object) As T Implements IObjectFactory.Resolve
		Try
			Return ResolveMapping(Of T)(key, params)
		Catch ex As Exception
			exception = ex
			Return Nothing
		End Try
	End Function
	Private Function ResolveMapping(Of T)(key As String, params() As Object) As T
		Try
			Dim target As IFactoryMapping
			Dim paramsToPass As New List(Of Object)

			' AssemblyLoader function delegate.
			Dim AssemblyLoad As IObjectFactory.AssemblyLoader = AddressOf LoadAssemblyFrom

			' Used for loading a strongly signed assembly.
			Dim keyValue As SecureString = Nothing

			If params IsNot Nothing AndAlso params.Count > 0 Then
				For Each paramValue In params
					paramsToPass.Add(paramValue)
				Next

				' Checks if the object is the AssemblyHook.
				If TypeOf params(0) Is ObjectFactory.Contracts.IObjectFactory.AssemblyLoader Then
					AssemblyLoad = CType(params(0), ObjectFactory.Contracts.IObjectFactory.AssemblyLoader)

					' Remove the AssemblyHook.
					paramsToPass.Remove(paramsToPass(0))

					' Now check to see if the strongly signed key is next.
					If params.Count > 1 AndAlso TypeOf params(1) Is SecureString Then
						' The hook has already been removed, so the key is now at index 0 of
						' paramsToPass as well.
						keyValue = CType(params(1), SecureString)

						' Remove the strongly signed key.
						paramsToPass.Remove(paramsToPass(0))
					End If
				End If
			End If

			If ContainsKey(key) Then
				target = m_Mappings(key.ToLower)

				' A mapping matches T by either simple name or full name. Code-added mappings
				' store the simple name, and XML entries may use either.
				If (target.ObjectType = GetType(T).FullName) OrElse (target.ObjectType = GetType(T).Name) Then
					If target.Instance IsNot Nothing And target.Singleton Then
						Return CType(target.Instance, T)
					End If

					If target.Assembly Is Nothing Then
						' Reuse an assembly already loaded for another mapping with the same
						' location (compared case-insensitively), so the file is loaded only
						' once.
						For Each mapping In Mappings
							If mapping.Value IsNot Nothing AndAlso mapping.Value.Assembly IsNot Nothing AndAlso (mapping.Value.Location.ToLower() = target.Location.ToLower()) AndAlso (mapping.Value.Assembly IsNot Nothing) Then
								target.Assembly = mapping.Value.Assembly
								Exit For
							End If
						Next

						If target.Assembly Is Nothing Then

							Dim result = AssemblyLoad(target.Location)

							If result Is Nothing Then Throw New Exception("Assembly: '" & target.Location & "' Could not be loaded.")

							' Return the assembly details as a dictionary.
							Dim assemblyParts = AssemblyParse(result)


							' Check Assembly Version
							If result IsNot Nothing Then
								Version.TryParse(assemblyParts("Version"), target.Version)
								target.PublicKeyToken = assemblyParts("PublicKeyToken")
								' The assembly is cached on the mapping. Later resolves skip
								' loading, and the key check still runs on each resolve
								' that passes a key.
								target.Assembly = result
							End If

						End If
					End If

					' Check Strong Name Key
					If keyValue IsNot Nothing Then
						' The key is compared with the token text parsed from the
						' assembly's FullName, such as "b77a5c561934e089". An unsigned
						' assembly reports the token as "null".
						Dim keyParts = AssemblyParse(target.Assembly)
						If Not UnsecureString(keyValue) = keyParts("PublicKeyToken") Then
							If String.IsNullOrEmpty(keyParts("PublicKeyToken")) OrElse keyParts("PublicKeyToken") = "null" Then
								Throw New ArgumentException("Assembly: '" & target.Location & "' is not a strongly signed assembly.")
							Else
								Throw New ArgumentException("The passed strongly signed key does not match the assembly.")
							End If
						End If
					End If

					' A singleton is built on its first resolve with that call's arguments.
					' Arguments passed on later calls are ignored until Release or Remove
					' clears the instance.
					If target.Singleton Then
						If target.Instance Is Nothing Then
							If paramsToPass.Count > 0 Then
								target.Instance = CreateInstance(Of T)(target, paramsToPass.ToArray())
							Else
								target.Instance = CreateInstance(Of T)(target, Nothing)
							End If
						End If

						Return CType(target.Instance, T)
					Else
						If paramsToPass.Count > 0 Then
							Return CreateInstance(Of T)(target, paramsToPass.ToArray)
						Else
							Return CreateInstance(Of T)(target, Nothing)
						End If
					End If
				Else
					Throw New Exception("Key: """ & key & """ does not implement type: """ & GetType(T).Name & """.")
				End If
			Else
				Throw New ArgumentException("Key: """ & key & """ Is not defined.")
			End If
		Catch
			Throw
		End Try
	End Function

	''' <summary>
	''' Dereferences the instance from memory.
	''' </summary>
	''' <param name="key">The key to access the target.</param>
	''' <remarks></remarks>
	Public Sub Release(key As String) Implements IObjectFactory.Release
		ReleaseMapping(key)
	End Sub
	Private Sub ReleaseMapping(key As String)
		Try
			If m_Mappings.ContainsKey(key.ToLower) Then
				' Release only drops a singleton's instance. The mapping and its cached
				' assembly stay, so the next Resolve builds a new instance.
				Dim target = m_Mappings.Item(key.ToLower)

				If target.Singleton Then
					If target.Instance IsNot Nothing Then
						target.Instance = Nothing
					End If
				End If

				target = Nothing
			End If
		Catch
			Throw
		End Try
	End Sub

	''' <summary>
	''' Returns a list of available keys.
	''' </summary>
	''' <returns>IEnumerable(Of String) Object.</returns>
	''' <remarks></remarks>
	Public ReadOnly Property Keys() As IEnumerable(Of String) Implements IObjectFactory.Keys
		Get
			Return m_Mappings.Keys
		End Get
	End Property

	''' <summary>
	''' Checks if the provided key exists in the mappings collection.
	''' </summary>
	''' <param name="Key">The key to check for.</param>
	''' <returns>Boolean; True if key exists; False if not.</returns>
	''' <remarks></remarks>
	Public Function ContainsKey(Key As String) As Boolean Implements IObjectFactory.ContainsKey
		' A Nothing key throws.
		Return m_Mappings.ContainsKey(Key.ToLower)
	End Function
	''' <summary>
	''' Returns the number of mappings in the collection.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Count As Integer Implements IObjectFactory.Count
		Get
			Return m_Mappings.Count
		End Get
	End Property
	''' <summary>
	''' Returns a list of all loaded IFactoryMapping objects.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Mappings() As Dictionary(Of String, IFactoryMapping) Implements IObjectFactory.Mappings
		Get
			' This returns the live dictionary, so a caller's changes affect this factory. Its
			' keys are expected to be lower-case.
			Return m_Mappings
		End Get
	End Property

#End Region

#Region "Protected Methods"
	''' <summary>
	''' Protected Dispose method softly removes assembly references stored in the FactoryMapping.Assembly property to prevent memory leaks.
	''' </summary>
	''' <param name="disposing"></param>
	''' <remarks></remarks>
	Protected Overridable Sub Dispose(disposing As Boolean)
		' The disposed flag makes repeated calls do nothing.
		If Not Me.disposed Then
			If disposing Then
				' Only assembly references are cleared. Instances are dropped with the
				' collection but are not disposed here.
				For Each mapping In m_Mappings
					CType(mapping.Value, FactoryMapping).Assembly = Nothing
				Next

				m_Mappings.Clear()
			End If
		End If
		Me.disposed = True
	End Sub
#End Region

#Region "IDisposable Implementation"
	''' <summary>
	''' Disposes all assembly references stored in the IFactoryMapping.Assembly property.
	''' </summary>
	''' <remarks></remarks>
	Public Sub Dispose() Implements IDisposable.Dispose, IObjectFactory.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

#Region "Removal Methods"
	Public Sub Remove(key As String) Implements IObjectFactory.Remove
		Try
			If m_Mappings.ContainsKey(key.ToLower()) Then
				' The instance is cleared first so that any caller still holding this mapping
				' object no longer sees it.
				m_Mappings(key.ToLower()).Instance = Nothing
				m_Mappings.Remove(key.ToLower())
			End If
		Catch
			Throw
		End Try
	End Sub

	Public Sub RemoveAll() Implements IObjectFactory.RemoveAll
		Try
			For Each mapping In m_Mappings
				' Every mapping is detached from its instance before the collection is
				' emptied.
				mapping.Value.Instance = Nothing
			Next

			m_Mappings.Clear()
		Catch
			Throw
		End Try
	End Sub

#End Region

#Region "Shared Members"
	Private Shared s_CurrentFactory As IObjectFactory = Nothing

	''' <summary>
	''' Sets the factory that the shared GetObject members resolve from.
	''' </summary>
	Public Shared Sub CurrentFactory(factory As IObjectFactory)
		s_CurrentFactory = factory
	End Sub

	''' <summary>
	''' Resolves an object by key from the current factory.
	''' </summary>
	Public Shared Function GetObject(Of T)(key As String, ByVal ParamArray params() As Object) As T
		Return s_CurrentFactory.Resolve(Of T)(key, params)
	End Function

	''' <summary>
	''' Resolves an object by key from the current factory and logs a failure before rethrowing it.
	''' </summary>
	Public Shared Function GetObject(Of T)(log As log4net.ILog, key As String, ByVal ParamArray params() As Object) As T
		Try
			Return GetObject(Of T)(key, params)
		Catch ex As Exception
			log.Error("Key: """ & key & """ could not be resolved.", ex)
			Throw
		End Try
	End Function
#End Region

End Class
