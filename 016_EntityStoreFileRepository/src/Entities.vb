Imports System.IO
Imports EntityStore.Contracts
Imports System.Runtime.Serialization.Formatters.Binary

Public Class Entities
    Inherits EntityStore.Contracts.EntitiesBase

    Private _location As DirectoryInfo = Nothing
    Private _initialized As Boolean = False
    Private _rootPartition As String = String.Empty
    ''' <summary>
    ''' Should any of the properties (i.e. Store for records that are picked from cache instead of their underlying store) be disposed
    ''' </summary>
    ''' <remarks></remarks>
    Private _disposedValue As Boolean

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor to initialize a file based repository
    ''' </summary>
    ''' <param name="location">Directory location to be used as store</param>
    Public Sub New(location As DirectoryInfo)
        Try
            Initialize(location)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Constructor to initialize a file based repository
    ''' </summary>
    ''' <param name="location">Directory location to be used as store</param>
    ''' <param name="rootPartition">Used in context where the required configuration of the repository is at the partition level. This allows to setup a isolated partition root from which all Load,Store,Delete commands are relative to.</param>
    Public Sub New(location As DirectoryInfo, rootPartition As String)
        Try
            Initialize(location, Normalize(rootPartition))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the repository from a location
    ''' </summary>
    ''' <param name="location">Directory location to be used as the store</param>
    Public Sub Initialize(location As DirectoryInfo,
                          Optional rootPartition As String = "")
        Try
            rootPartition = Normalize(rootPartition)

            If Not location.Exists Then
                location.Create()
            End If

            _location = location
            _rootPartition = rootPartition

            Dim d As New DirectoryInfo(Path.Combine(_location.FullName,
                                                    rootPartition))

            If Not d.Exists Then
                d.Create()
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Private Helper Functions"
    Private Function FileInfoFromSegments(ident As String,
                                          partition As String) As FileInfo
        partition = Normalize(partition)
        'Strip out the root partition from the partition to obtain the local partition relative path
        If partition = _rootPartition Then
            partition = _rootPartition
        Else
            partition = String.Concat(_rootPartition, "\",
                                      partition.Replace(_rootPartition.Replace("\",
                                                                               String.Empty) & ".",
                                                        String.Empty))
        End If
        Return WithinLocation(New FileInfo(String.Concat(_location.FullName, "\",
                                      partition.Replace(".", "\"), "\", ident, ".tns")))
    End Function

    Private Function FileInfoFromSegments(ident As String) As FileInfo
        Return WithinLocation(New FileInfo(String.Concat(_location.FullName, "\",
                                      _rootPartition, "\", ident, ".tns")))
    End Function

    Private Function WithinLocation(f As FileInfo) As FileInfo
        Dim root As String = _location.FullName.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        If Not f.FullName.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("The identifier or partition resolves outside the store location.")
        End If
        Return f
    End Function

#Region "Object Serialization Functions"

    ''' <summary>
    ''' Serializes an object to a location
    ''' </summary>
    ''' <param name="toLocation"></param>
    ''' <param name="objectToSerialize"></param>
    Private Sub StoreObjectToFile(ByVal toLocation As String,
                                  ByVal objectToSerialize As Object)
        Try
            'First, check if the directory exists, and if not (re)create it.
            Dim d As New DirectoryInfo(Path.GetDirectoryName(toLocation))
            If Not d.Exists Then d.Create()

            Dim ObjectBytes() As Byte

            With New BinaryFormatter
                Using BinaryMemoryStream As New MemoryStream()
                    .Serialize(BinaryMemoryStream, objectToSerialize)
                    ObjectBytes = BinaryMemoryStream.ToArray()
                End Using
            End With

            Using file As New FileStream(toLocation, FileMode.Create)
                file.Write(ObjectBytes, 0, ObjectBytes.Length)
                file.Close()
            End Using
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Delete all files in directory
    ''' </summary>
    ''' <param name="d"></param>
    ''' <remarks></remarks>
    Private Sub ClearDirectory(ByVal d As DirectoryInfo)
        Try
            For Each f As FileInfo In d.GetFiles
                f.Delete()
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Delete files in directory, with the option of recursively loading from subdirectories
    ''' </summary>
    ''' <param name="d"></param>
    ''' <remarks></remarks>
    Private Sub ClearDirectory(ByVal d As DirectoryInfo,
                               ByVal Recursive As Boolean)
        Try
            For Each sd As DirectoryInfo In d.GetDirectories
                ClearDirectory(sd)
                If Recursive Then ClearDirectory(sd, Recursive)
            Next

            ClearDirectory(d)
            d.Delete()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads a serialized object from a location
    ''' </summary>
    ''' <param name="locationToRead"></param>
    Private Function LoadObjectFromFile(ByVal locationToRead As String) As Object
        Using file As New FileStream(locationToRead, FileMode.Open)
            Dim bytes(file.Length - 1) As Byte
            file.Read(bytes, 0, bytes.Length)

            Dim serializedMemStream As New MemoryStream()
            serializedMemStream.Write(bytes, 0, bytes.Length)
            Dim dbObject As Object = Nothing

            Try
                With New BinaryFormatter
                    serializedMemStream.Position = 0
                    dbObject = .Deserialize(serializedMemStream)
                End With
            Catch ex As Exception
                Throw
            Finally
                file.Close()
            End Try

            Return dbObject
        End Using
    End Function

#End Region

#Region "Key List Independent Functions"

    ''' <summary>
    ''' Build list of keys
    ''' </summary>
    ''' <param name="d">Directory to scan</param>
    ''' <param name="List">A keylist to be used</param>
    ''' <param name="recursive">Load from subdirectories</param>
    ''' <remarks></remarks>
    Private Sub BuildListOfKeysFromFiles(ByVal d As DirectoryInfo,
                                         ByRef List As IList,
                                         ByVal recursive As Boolean)
        Try
            If recursive Then
                For Each sd As DirectoryInfo In d.GetDirectories
                    BuildListOfKeysFromFiles(sd, List, recursive)
                Next
            End If

            For Each f As FileInfo In d.GetFiles
                List.Add(New Pair(Of String,
                                         String)(d.FullName.Replace(_location.FullName & "\", String.Empty),
                                                 f.Name.Replace(".tns", String.Empty)))
            Next
        Catch
            Throw
        End Try
    End Sub
#End Region
#End Region

#Region "CRUD functions"
    ''' <summary>
    ''' Gets the current active partition. All Load, Store and Delete commands will be executed on the current active partition.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property RootPartition As String
        Get
            Return _rootPartition
        End Get
        Set(value As String)
            _rootPartition = Normalize(value)
        End Set
    End Property

    ''' <summary>
    ''' Delete the entity registered against the said identifier on the store
    ''' </summary>
    ''' <param name="ident"></param>
    Public Overloads Overrides Sub Delete(ident As String)
        Try
            Remove(ident)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Helper command for delete
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <remarks></remarks>
    Private Overloads Sub Remove(ident As String)
        Try
            Dim f As FileInfo = FileInfoFromSegments(ident)
            If f.Exists Then f.Delete()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Delete the entity registered against the said identifier from the store present at the partition
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <param name="partition"></param>
    Public Overloads Overrides Sub Delete(ident As String,
                                          partition As String)
        Try
            Remove(ident, Normalize(partition))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Helper command for delete
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <param name="partition"></param>
    ''' <remarks></remarks>
    Private Overloads Sub Remove(ident As String,
                                 partition As String)
        Try
            Dim f As FileInfo = FileInfoFromSegments(ident, Normalize(partition))
            If f.Exists Then f.Delete()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the entity (by overwriting or creating), against the identifier.
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <param name="ident"></param>
    Public Overloads Overrides Sub Store(entity As Object,
                                         ident As String)
        Try
            [Set](entity, ident)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Helper command for store
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <param name="ident"></param>
    ''' <remarks></remarks>
    Private Overloads Sub [Set](entity As Object,
                              ident As String)
        Try
            StoreObjectToFile(FileInfoFromSegments(ident).FullName, entity)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the entity (by overwriting or creating), against the identifier at the partition.
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <param name="ident"></param>
    ''' <param name="partition"></param>
    Public Overloads Overrides Sub Store(entity As Object,
                                         ident As String,
                                         partition As String)
        Try
            [Set](entity, ident, Normalize(partition))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Helper command for store
    ''' </summary>
    ''' <param name="entity"></param>
    ''' <param name="ident"></param>
    ''' <param name="partition"></param>
    ''' <remarks></remarks>
    Private Overloads Sub [Set](entity As Object,
                              ident As String,
                              partition As String)
        Try
            StoreObjectToFile(FileInfoFromSegments(ident, Normalize(partition)).FullName,
                              entity)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Determines if the said identifier has an entity in store
    ''' </summary>
    ''' <param name="ident">Identifier to check presence</param>
    ''' <returns>True if present, False otherwise</returns>
    Public Overrides Function Contains(ident As String) As Boolean
        Return Has(ident)
    End Function

    ''' <summary>
    ''' Helper function to check for the presence of an entity against an identifier
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Has(ident As String) As Boolean
        Try
            Return FileInfoFromSegments(ident).Exists
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Determines if the said identifier has an entity in store at the partition
    ''' </summary>
    ''' <param name="ident">Identifier to check presence</param>
    ''' <returns>True if present, False otherwise</returns>
    Public Overrides Function Contains(ident As String,
                                       partition As String) As Boolean
        Return Has(ident, Normalize(partition))
    End Function

    ''' <summary>
    ''' Helper function to check for the presence of an entity against an identifier at the partition
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <param name="partition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Has(ident As String,
                         partition As String) As Boolean
        Try
            Return FileInfoFromSegments(ident, Normalize(partition)).Exists
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the entity associated with the identifier from the store, otherwise returns nothing. Returns Nothing if the identifier is not found in store.
    ''' </summary>
    ''' <param name="ident">Identifier of entity to retrieve</param>
    ''' <returns>Entity stored against the identifier, else Nothing</returns>
    Public Overrides Function Load(ident As String) As Object
        Return Import(ident)
    End Function

    ''' <summary>
    ''' Helper function to load an entity using an ident from store, or returns nothing if the identifier is not present in store.
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Import(ident As String) As Object
        Try
            Dim f As FileInfo = FileInfoFromSegments(ident)
            If f.Exists Then
                Return LoadObjectFromFile(f.FullName)
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets the entity associated with the identifier from the store, otherwise returns nothing. Returns Nothing if the identifier is not found in store.
    ''' </summary>
    ''' <param name="ident">Identifier of entity to retrieve</param>
    ''' <param name="partition">Partition to load from</param>
    ''' <returns>Entity stored against the identifier, else Nothing</returns>
    Public Overrides Function Load(ident As String,
                                   partition As String) As Object
        Return Import(ident, Normalize(partition))
    End Function

    ''' <summary>
    ''' Helper function to load an entity using an ident from store, or returns nothing if the identifier is not present in store.
    ''' </summary>
    ''' <param name="ident"></param>
    ''' <param name="partition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Import(ident As String,
                            partition As String) As Object
        Try
            Dim f As FileInfo = FileInfoFromSegments(ident, Normalize(partition))
            If f.Exists Then
                Return LoadObjectFromFile(f.FullName)
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets the entity associated with the identifier from the store, otherwise it stores the default entity and returns it to the user. See <see cref="EntityStore.Contracts"></see>
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="ident">Identifier of entity to retrieve</param>
    ''' <param name="default">The default entity to store and return</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadOrDefault(Of T)(ident As String,
                                                  [default] As T) As T
        Return LoadStoreOrDefault(ident, [default])
    End Function

    ''' <summary>
    ''' Helper function to loads the entity if present else stores the defaultEntity
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="ident"></param>
    ''' <param name="defaultEntity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadStoreOrDefault(Of T)(ident As String,
                                              defaultEntity As T) As T
        Try
            If Load(ident) Is Nothing Then Store(defaultEntity, ident)
            Return Load(ident)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets the entity associated with the identifier from the store at the partition, otherwise it stores the default entity and returns it to the user. See <see cref="EntityStore.Contracts"></see>
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="ident">Identifier of entity to retrieve</param>
    ''' <param name="default">The default entity to store and return</param>
    ''' <param name="partition">Partition to load from</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadOrDefault(Of T)(ident As String,
                                                  [default] As T,
                                                  partition As String) As T
        Return LoadStoreOrDefault(ident, [default], Normalize(partition))
    End Function

    ''' <summary>
    ''' Helper function to loads the entity if present else stores the defaultEntity
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="ident"></param>
    ''' <param name="defaultEntity"></param>
    ''' <param name="partition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadStoreOrDefault(Of T)(ident As String,
                                              defaultEntity As T,
                                              partition As String) As T
        Try
            Dim e As Object = Load(ident, Normalize(partition))

            If e Is Nothing Then
                Store(defaultEntity, ident, partition)
                e = defaultEntity
            End If
            Return e
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clear the existing store or cache in a manner denoted by the derived class.
    ''' </summary>
    Public Overrides Sub ClearAll(Optional ByVal recursive As Boolean = False)
        ClearRepo(recursive)
    End Sub

    ''' <summary>
    ''' Clear the existing store or cache in a manner denoted by the derived class under the passed partition.
    ''' </summary>
    ''' <param name="recursive">Recursively drop every key under the partition</param>
    ''' <param name="partition">According to the physical implementation of the store, the reference partition to drop the information</param>
    Public Overrides Sub ClearAll(partition As String,
                                  Optional ByVal recursive As Boolean = False)
        ClearPartition(Normalize(partition), recursive)
    End Sub

    ''' <summary>
    ''' Helper function to clear the repo of all keyvalues
    ''' </summary>
    ''' <remarks></remarks>
    Private Overloads Sub ClearRepo(ByVal recursive As Boolean)
        Dim d As New DirectoryInfo(_location.FullName & "\" & _rootPartition)
        If d.Exists Then
            If recursive Then
                ClearDirectory(d, recursive)
            Else
                ClearDirectory(d)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Helper function to clear the repo of all keyvalues within a partition
    ''' </summary>
    ''' <param name="partition"></param>
    ''' <remarks></remarks>
    Private Overloads Sub ClearPartition(partition As String,
                                         recursive As Boolean)

        Dim d As New DirectoryInfo(Path.Combine(_location.FullName,
                                                _rootPartition,
                                                Normalize(partition)))

        If d.Exists Then
            For Each f As FileInfo In d.GetFiles
                f.Delete()
            Next
            If recursive Then
                For Each subD As DirectoryInfo In d.GetDirectories
                    For Each f As FileInfo In subD.GetFiles
                        f.Delete()
                    Next
                    subD.Delete()
                Next
                d.Delete()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the keylist of identifiers with corresponding entities from the repo
    ''' </summary>
    ''' <returns>Returns the keylist of the repository</returns>
    Public Overrides Function KeyList(Optional recursive As Boolean = False) As IList
        Try
            Return DirectoryKeyList(recursive)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Helper function to get the keylist from the directory
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DirectoryKeyList(recursive As Boolean) As IList
        Try
            Dim KeyList As New List(Of Object)

            Dim d As New DirectoryInfo(Path.Combine(_location.FullName, RootPartition))

            If d.Exists Then BuildListOfKeysFromFiles(d, KeyList, recursive)
            Return KeyList
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets the keylist of identifiers with corresponding entities from the repo
    ''' </summary>
    ''' <param name="partition">The partition to load keys from</param>
    ''' <returns>Returns the keylist of the repository</returns>
    Public Overrides Function KeyList(partition As String,
                                      Optional recursive As Boolean = False) As IList
        Try
            Return DirectoryKeyList(partition, recursive)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Helper function to get the keylist from the directory
    ''' </summary>
    ''' <param name="partition"></param>
    ''' <param name="recursive"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DirectoryKeyList(partition As String,
                                      recursive As Boolean) As IList
        Try
            Dim KeyList As New List(Of Object)

            Dim d As New DirectoryInfo(Path.Combine(_location.FullName, Normalize(partition)))

            If d.Exists Then BuildListOfKeysFromFiles(d, KeyList, recursive)
            Return (From l In KeyList Order By l.Value1 Select l).ToList
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "IENTITIES INTERFACE IMPLEMENTATION"
    ''' <summary>
    ''' Code to release resources held by current class
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                ' What is used for disposing code, if inheriting anonymously from entitiesbase. Maintaining for compat.
            End If
            _disposedValue = True
        End If
    End Sub

    ''' <summary>
    ''' Dispose any contained objects
    ''' </summary>
    Public Overrides Sub Dispose()
        Dispose(True)
    End Sub
#End Region

End Class
