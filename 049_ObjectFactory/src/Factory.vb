' Keeps a registry of object mappings, keyed by lowercased key, that name an assembly file and a
' type to create from it, or that hold a ready-made singleton instance. Entries come from an XML
' map file through LoadMappings, or from AddMapping and AddSingletonObject. Relative "~" locations
' are turned into absolute paths before they are stored. Resolve hands work to _Resolve, and the
' private helpers here create the instance by reflection and report failures through a ByRef
' exception. Release, Remove, RemoveAll and Dispose each clear held instances or entries from the
' same dictionary.
Imports ObjectFactory.Contracts
Imports System.Runtime.InteropServices

Partial Public Class Factory
    Implements IDisposable

    ''' <summary>
    ''' Base directory for "~" locations in mappings added through code; map-file entries use the
    ''' map file's own directory instead.
    ''' </summary>
    Private _rootLocation As String = "."
    ''' <summary>
    ''' Every key is stored lowercased, so lookups ignore case, while each entry's own Key property
    ''' keeps the casing it was given.
    ''' </summary>
    Private _mapping As New Dictionary(Of String, IFactoryMapping)

    ''' <summary>
    ''' Creates new Factory instance
    ''' </summary>
    Public Sub New()
        ' Other constructors chain here first, so the application directory is the default root
        ' until they replace it.
        _rootLocation = My.Application.Info.DirectoryPath
    End Sub

    ''' <summary>
    ''' Creates new Factory specifying object fileName location
    ''' </summary>
    Public Sub New(rootLocation As String)
        Me.New()
        ' DirectoryInfo.FullName turns a relative root into an absolute path, resolved against the
        ' current working directory.
        _rootLocation = (New IO.DirectoryInfo(rootLocation)).FullName
    End Sub

    ''' <summary>
    ''' Creates new Factory specifying map to object fileName e.g. app.config
    ''' </summary>
    Public Sub New(mapFile As IO.FileInfo)
        Me.New()
        Try
            ' The root stays at the application directory, which does not matter for the file's
            ' entries because "~" in them resolves against the map file's folder.
            LoadMappings(mapFile)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates new Factory specifying map to object fileName e.g. app.config
    ''' </summary>
    ''' <param name="mapFile">XML Map file containing information about inversion of contro</param>
    Public Sub New(mapFile As IO.FileInfo, rootLocation As String)
        Me.New()
        Try
            ' The root is set before loading, but it only affects mappings added later through
            ' AddMapping.
            _rootLocation = (New IO.DirectoryInfo(rootLocation)).FullName
            LoadMappings(mapFile)
        Catch
            Throw
        End Try
    End Sub
    Private Function LoadAssembly(assemblyFile As String) As System.Reflection.Assembly
        Try
            ' LoadFrom loads from a file path, so the path must already be absolute or valid
            ' relative to the working directory.
            Return System.Reflection.Assembly.LoadFrom(assemblyFile)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Expands a leading "~" against the map file's folder when a map file is given, otherwise
    ''' against _rootLocation; any other location is returned unchanged.
    ''' </summary>
    Private Function ProccessLocation(assemblyMap As IO.FileInfo, location As String) As String
        Dim pathDir As IO.DirectoryInfo = Nothing

        ' The check reads only the first character, so "~" followed by any separator is treated
        ' the same way.
        If location.Length > 0 AndAlso location(0) = "~" Then

            If assemblyMap Is Nothing Then
                pathDir = New IO.DirectoryInfo(_rootLocation)
            Else
                pathDir = New IO.DirectoryInfo(IO.Path.GetDirectoryName(assemblyMap.FullName))
            End If

            ' Substring(2) drops the "~" and the separator after it: "~\Plugins\A.dll" with a map
            ' file in C:\app\maps becomes C:\app\maps\Plugins\A.dll. A location of just "~" makes
            ' Substring(2) throw ArgumentOutOfRangeException.
            Return IO.Path.Combine(pathDir.FullName, location.Substring(2))
        End If
        Return location
    End Function
    ''' <summary>
    ''' Registers one code-added mapping; "~" is resolved against _rootLocation because no map file
    ''' is passed.
    ''' </summary>
    Private Function RegisterMapping(type As String, location As String, mapTo As String, key As String, singletonObject As Boolean) As IFactoryMapping
        Try

            location = ProccessLocation(Nothing, location)

            ' The file must exist at registration time; otherwise ArgumentException is thrown and
            ' nothing is added.
            If IO.File.Exists(location) Then
                If String.IsNullOrEmpty(key) Then
                    key = mapTo
                End If

                Dim ifm As IFactoryMapping = New MappingEntry With {.Location = location, .ObjectType = type, .MapTo = mapTo, .Key = key, .Singleton = singletonObject}
                ' Dictionary.Add throws ArgumentException when the lowercased key is already
                ' registered, so a key can be mapped only once.
                _mapping.Add(key.ToLower(), ifm)

                Return ifm
            Else
                Throw New ArgumentException("File " & location & " not found", "location")
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Key selector for the type list in GetObject.
    ''' </summary>
    Private Function GetName(type As Type) As String
        Return type.FullName
    End Function
    ''' <summary>
    ''' CreateInstance looks up MapTo ignoring case and passes parameters to the matching
    ''' constructor; it returns Nothing when the type is not found, and CType throws
    ''' InvalidCastException when the object is not a T.
    ''' </summary>
    Private Function InstanceHasBeenCreated(Of T)(mapping As IFactoryMapping, parameters() As Object) As T
        Try
            Return CType(mapping.Assembly.CreateInstance(mapping.MapTo, True, System.Reflection.BindingFlags.CreateInstance, Nothing, parameters, Nothing, Nothing), T)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' On a missing type it returns Nothing and puts a descriptive error in exception instead of
    ''' throwing; on any thrown error it stores that error and rethrows it.
    ''' </summary>
    Private Function GetObject(Of T)(ByRef exception As Exception, mapping As IFactoryMapping, parameters As Object()) As T
        Try
            Dim objectResolved As T = InstanceHasBeenCreated(Of T)(mapping, parameters)
            If objectResolved Is Nothing Then
                Dim e As Exception = Nothing
                ' Collects the full name of every type in the assembly, so the inner exception
                ' shows which names MapTo could have matched.
                Dim listOfTypes As String() = mapping.Assembly.GetTypes().ToDictionary(Of String)(AddressOf GetName).Keys.ToArray()

                If listOfTypes IsNot Nothing Then
                    e = New Exception(String.Join(", ", listOfTypes))
                Else
                    e = New Exception("Cant find object containing specified signature")
                End If

                ' The error is only passed back through the ByRef argument; the caller still
                ' receives Nothing.
                exception = New Exception("instance " & mapping.MapTo & " cannot be created from assembly " & mapping.Assembly.FullName & ".", e)
            End If
            Return objectResolved
        Catch ex As Exception
            exception = ex
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Splits an assembly's display name, such as "Name, Culture=neutral, PublicKeyToken=null",
    ''' into {"assembly"="Name", "Culture"="neutral", "PublicKeyToken"="null"}.
    ''' </summary>
    Private Function GetModuleInfo(assembly As System.Reflection.Assembly) As IDictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim strs As String()

        Try
            strs = assembly.FullName.Split(","c)
            result.Add("assembly", strs(0))

            For x As Integer = 1 To strs.Length - 1
                Dim s As String() = strs(x).Split("="c)
                result.Add(s(0).Trim(), s(1).Trim())
            Next

            Return result
        Catch
            ' Any parsing error, such as a part without "=", yields Nothing rather than a partial
            ' dictionary.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies the SecureString into an unmanaged buffer only long enough to build a managed string.
    ''' </summary>
    Private Function ConvertToString(value As Security.SecureString) As String
        Dim result As String
        Dim ptr As IntPtr = IntPtr.Zero
        Try
            ptr = Marshal.SecureStringToGlobalAllocUnicode(value)
            result = Marshal.PtrToStringUni(ptr)
        Finally
            ' Finally zeroes and frees the unmanaged copy even when PtrToStringUni fails.
            Marshal.ZeroFreeGlobalAllocUnicode(ptr)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Loads mapping files contains in mapFile argument
    ''' </summary>
    Public Sub LoadMappings(mapFile As IO.FileInfo)
        RegisterMappings(mapFile)
    End Sub
    ''' <summary>
    ''' Reads the first ObjectFactory element's Map children; if there is no ObjectFactory element,
    ''' nothing is registered and no error is raised.
    ''' </summary>
    Private Sub RegisterMappings(mapFile As IO.FileInfo)
        Try
            If mapFile.Exists Then
                Dim doc As XDocument = XDocument.Load(mapFile.FullName)
                Dim container As XElement = (From node In doc.Descendants("ObjectFactory") Select node).FirstOrDefault()
                If container IsNot Nothing Then
                    ' Each Map needs Location, Type, MapTo, Key and Singleton attributes; a
                    ' missing one throws NullReferenceException, and a Singleton value other than
                    ' True or False fails CBool. ToList makes these errors occur before any entry
                    ' is added.
                    Dim lstFactoryMapping As List(Of MappingRecord(Of String, String, String, String, Boolean)) = (From node In container.Descendants("Map") Select New MappingRecord(Of String, String, String, String, Boolean)(node.Attribute("Location").Value, node.Attribute("Type").Value,
                                                                                           node.Attribute("MapTo").Value, node.Attribute("Key").Value, CBool(node.Attribute("Singleton").Value))).ToList()
                    ' Adds happen one by one, so a duplicate key partway through leaves the
                    ' earlier entries registered.
                    For Each fm As MappingRecord(Of String, String, String, String, Boolean) In lstFactoryMapping
                        Dim location As String = New IO.DirectoryInfo(fm.GetLocation()).FullName
                        If String.IsNullOrEmpty(fm.GetKey()) Then
                            fm.SetKey(fm.GetMapTo())
                        End If
                        ' Unlike RegisterMapping, this path does not check that the assembly file
                        ' exists.
                        _mapping.Add(fm.GetKey().ToLower(), New MappingEntry With {.Location = ProccessLocation(mapFile, fm.GetLocation()), .ObjectType = fm.GetObjectType(), .MapTo = fm.GetMapTo(), .Key = fm.GetKey(), .Singleton = fm.GetSingleton()})
                    Next
                End If
            Else
                ' A missing map file raises ArgumentException.
                Throw New ArgumentException("Map file " & mapFile.FullName & " not found")
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new FactoryMapping object instance
    ''' </summary>
    ''' <returns>IFactoryMapping>A IFactoryMapping object istance</returns>
    Public Function NewMapping() As IFactoryMapping
        Try
            Return New MappingEntry
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Registers single mapping
    ''' </summary>
    ''' <typeparam name="T">The type of the object argument</typeparam>
    ''' <param name="location">Object fileName location</param>
    ''' <param name="mapTo">Full object type name including namespace to be resolved in</param>
    ''' <param name="key">Object key to be resolved</param>
    ''' <param name="singleton">Set to true means the object created would be held and the same would be returned every time</param>
    Public Function AddMapping(Of T)(location As String, mapTo As String, Optional key As String = "", Optional singleton As Boolean = False) As IFactoryMapping
        Return AddMappingInternal(Of T)(location, mapTo, key, singleton)
    End Function

    ''' <summary>
    ''' An empty key falls back to mapTo, so AddMapping(Of T)("~\a.dll", "Ns.Impl") registers under
    ''' "ns.impl".
    ''' </summary>
    Private Function AddMappingInternal(Of T)(location As String, mapTo As String, key As String, singleton As Boolean) As IFactoryMapping
        If String.IsNullOrEmpty(key) Then
            key = mapTo
        End If

        ' ObjectType records only T's short Name, without its namespace.
        Return RegisterMapping(GetType(T).Name, location, mapTo, key.ToLower(), singleton)
    End Function
    ''' <summary>
    ''' Registers an object as singleton
    ''' </summary>
    Public Function AddSingletonObject(Of T)(obj As Object, Optional key As String = "") As IFactoryMapping
        Return AddSingletonObjectInternal(Of T)(obj, key)
    End Function
    ''' <summary>
    ''' Stores an existing instance as a singleton with no location; unlike AddMapping, an empty key
    ''' is not replaced, so it is stored under "".
    ''' </summary>
    Private Function AddSingletonObjectInternal(Of T)(instance As System.Object, key As String) As IFactoryMapping
        Try
            ' MapTo holds instance.ToString() only as a description, and a Nothing instance throws
            ' NullReferenceException here.
            Dim fm As IFactoryMapping = New MappingEntry With {.Location = String.Empty, .ObjectType = GetType(T).Name, .MapTo = instance.ToString(), .Key = key, .Singleton = True, .Instance = instance}
            _mapping.Add(key.ToLower(), fm)
            Return fm
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Resolves mapped object
    ''' </summary>
    ''' <typeparam name="T">The type of the object to be resolved</typeparam>
    ''' <param name="key">Key used when registering/mapping the object</param>
    ''' <param name="params">
    ''' Object parameters if any.
    ''' <example>
    ''' container.Resolve&lt;MyClass&gt;("my_class", "for example", 10, 0.6, someComplexObject, true).
    ''' </example>
    ''' </param>
    Public Overridable Function Resolve(Of T)(key As String, ParamArray params() As Object) As T
        Try
            ' Nothing is passed as the exception, so errors reported only through that ByRef
            ' argument are not visible to this caller.
            Return _Resolve(Of T)(Nothing, key, params)
        Catch
            Throw
        End Try
    End Function
    Public Overridable Function Resolve(Of T)(ByRef exception As Exception, key As String, ParamArray params() As Object) As T
        Try
            Return _Resolve(Of T)(exception, key, params)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Releases object if it was flagged as sinletoin at the moment it was registered/mapped
    ''' </summary>
    Public Sub Release(key As String)
        ReleaseInternal(key)
    End Sub
    ''' <summary>
    ''' Unknown keys are ignored; the entry stays registered and only its held singleton instance is
    ''' cleared.
    ''' </summary>
    Private Sub ReleaseInternal(key As String)
        Try
            If _mapping.ContainsKey(key.ToLower()) Then
                Dim mapping As IFactoryMapping = _mapping(key.ToLower())

                ' Non-singleton entries keep their Instance untouched.
                If mapping.Singleton AndAlso mapping.Instance IsNot Nothing Then
                    mapping.Instance = Nothing
                End If
                mapping = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored keys, which are all lowercased.
    ''' </summary>
    Public ReadOnly Property Keys() As IEnumerable(Of String)
        Get
            Return _mapping.Keys
        End Get
    End Property

    Public Function ContainsKey(ByVal Key As String) As Boolean
        Return _mapping.ContainsKey(Key.ToLower)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return _mapping.Count
        End Get
    End Property

    ''' <summary>
    ''' Exposes the live dictionary, so entries added through it skip the lowercasing and file
    ''' checks done here.
    ''' </summary>
    Public ReadOnly Property Mappings() As Dictionary(Of String, IFactoryMapping)
        Get
            Return _mapping
        End Get
    End Property
    Private disposed As Boolean
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Free other state (managed objects).
                For Each m As KeyValuePair(Of String, IFactoryMapping) In _mapping
                    ' The cast assumes every entry is a MappingEntry, which holds for entries
                    ' created through this class.
                    CType(m.Value, MappingEntry).Assembly = Nothing
                Next
                _mapping.Clear()
            End If
        End If
        Me.disposed = True
    End Sub

#Region "IDisposable Members"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
    ''' <summary>
    ''' Clears the held instance of any entry, singleton or not, before removing it; unknown keys
    ''' are ignored.
    ''' </summary>
    Public Sub Remove(key As String)
        Try
            If _mapping.ContainsKey(key.ToLower()) Then
                Dim obj As IFactoryMapping = _mapping(key.ToLower())
                obj.Instance = Nothing
                _mapping.Remove(key.ToLower())
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Empties the registry without marking the factory disposed, so mappings can be added again
    ''' afterwards.
    ''' </summary>
    Public Sub RemoveAll()
        Try
            For Each pair As KeyValuePair(Of String, IFactoryMapping) In _mapping
                pair.Value.Instance = Nothing
            Next
            _mapping.Clear()
        Catch
            Throw
        End Try
    End Sub
End Class

''' <summary>
''' Five-slot holder for one parsed Map element, in the order Location, Type, MapTo, Key, Singleton
''' used by RegisterMappings.
''' </summary>
Friend NotInheritable Class MappingRecord(Of T1, T2, T3, T4, T5)
    Private _item1 As T1
    Private _item2 As T2
    Private _item3 As T3
    Private _item4 As T4
    Private _item5 As T5

    Public Sub New(t1 As T1, t2 As T2, t3 As T3, t4 As T4, t5 As T5)
        Me._item1 = t1
        Me._item2 = t2
        Me._item3 = t3
        Me._item4 = t4
        Me._item5 = t5
    End Sub
    ''' <summary>
    ''' Writes every slot with no separator between them, for example "{Item1=aItem2=b...}".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder("{")
        sb.AppendFormat("{0}={1}", "Item1", Me._item1)
        sb.AppendFormat("{0}={1}", "Item2", Me._item2)
        sb.AppendFormat("{0}={1}", "Item3", Me._item3)
        sb.AppendFormat("{0}={1}", "Item4", Me._item4)
        sb.AppendFormat("{0}={1}", "Item5", Me._item5)
        sb.Append("}"c)

        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Each Get/Set pair reads or replaces one slot; SetKey lets RegisterMappings default an empty
    ''' key to MapTo.
    ''' </summary>
    Public Function GetLocation() As T1
        Return Me._item1
    End Function
    Public Sub SetLocation(value As T1)
        Me._item1 = value
    End Sub
    Public Function GetObjectType() As T2
        Return Me._item2
    End Function
    Public Sub SetObjectType(value As T2)
        Me._item2 = value
    End Sub
    Public Function GetMapTo() As T3
        Return Me._item3
    End Function
    Public Sub SetMapTo(value As T3)
        Me._item3 = value
    End Sub
    Public Function GetKey() As T4
        Return Me._item4
    End Function
    Public Sub SetKey(value As T4)
        Me._item4 = value
    End Sub
    Public Function GetSingleton() As T5
        Return Me._item5
    End Function
    Public Sub SetSingleton(value As T5)
        Me._item5 = value
    End Sub
End Class
