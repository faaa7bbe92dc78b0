' Loads an encrypted XML catalog file on first use and indexes its top-level elements by structure
' type, returning an ObjectCatalog wrapper for each type. The constructor only stores the factory
' and path and sets up two Lazy values. The first GetObjectCatalog call forces the table, which
' forces the document. Loading the document resolves the cryptography service from the factory,
' reads and decrypts the file, and parses it. Failures at every stage are logged rather than
' thrown, so a bad file ends as an empty table and lookups return Nothing.
Imports PrileTix.Import.Contracts
Imports System.Xml.Linq
Imports log4net
Imports ObjectFactory.Contracts

Public Class ObjectCatalogs
    Implements IObjectCatalogs

    Private _log As ILog = LogManager.GetLogger(GetType(ObjectCatalogs))
    '================================================================================================

    Private _factory As IObjectFactory
    Private _filePath As String    'File path + name

    ''' <summary>
    ''' Lazy caches whatever the first evaluation produced, so a failed load leaves an empty table
    ''' for the rest of this instance's life.
    ''' </summary>
    Private _catalog As Lazy(Of XDocument) = Nothing
    Private _objectCatalogs As Lazy(Of Hashtable) = Nothing

    Public Sub New(ByVal factory As IObjectFactory, ByVal sFilePath As String)
        Try
            _factory = factory
            _filePath = sFilePath

            _catalog = New Lazy(Of XDocument)(Function() FetchCatalog())
            _objectCatalogs = New Lazy(Of Hashtable)(Function() InitializeObjectCatalogs())

        Catch ex As Exception
            ' Any constructor failure is rethrown as an ArgumentException carrying only the
            ' original message.
            Throw New ArgumentException(ex.Message)
        End Try
    End Sub
    '================================================================================================

    Private Function FetchCatalog() As XDocument
        Try
            Dim sCatalog As String

            ' The service is looked up by its string name, and the Lazy wrapper makes this happen
            ' once per instance.
            Dim xCryptographyService = _factory.Resolve(Of Security.Contracts.ISecurity)("Security.Contracts.CryptographyService")
            sCatalog = ReadEncryptedCatalogFile(xCryptographyService)
            Return XDocument.Parse(sCatalog)

        Catch ex As Exception
            _log.Warn(ex)
        End Try

        ' A Nothing document makes the Root access in InitializeObjectCatalogs throw, which is
        ' caught there and yields an empty table.
        Return Nothing
    End Function
    '================================================================================================

    Private Function ReadEncryptedCatalogFile(ByVal xCryptographyService As Security.Contracts.ISecurity) As String
        Try
            Dim xReader As ICommon.ISecuredFile = New Contracts.Common.cSecuredFile
            Return xReader.ReadFile(xCryptographyService, _filePath)

        Catch ex As Exception
            _log.Warn(ex)
        End Try

        ' Returning an empty string makes XDocument.Parse throw, so FetchCatalog logs a second
        ' warning and returns Nothing.
        Return String.Empty
    End Function
    '================================================================================================

    Private Function InitializeObjectCatalogs() As Hashtable
        Dim hObjectCatalogs As New Hashtable

        Try
            Dim structureTypes As IEnumerable(Of XElement)

            ' Only direct children of the root become catalogs, and each is expected to carry a
            ' Type attribute.
            structureTypes = _catalog.Value.Root.Elements
            For Each structureType As XElement In structureTypes
                Dim st As IDocumentStructure.StructureType

                st = GetObjectCatalogType(structureType)

                If (st = IDocumentStructure.StructureType.Unset) Then
                    _log.Debug(String.Format("ObjectCatalog type '{0}' isn't supported in ObjectCatalogs catalog file.", structureType.Name))
                Else
                    ' Hashtable.Add throws on a duplicate key. If two elements share a Type, the
                    ' exception ends the loop at the catch below, and the table keeps only the
                    ' entries added before it.
                    hObjectCatalogs.Add("TypeOf" & st.ToString, New ObjectCatalog(structureType))
                End If
            Next

            Return hObjectCatalogs

        Catch ex As Exception
            _log.Warn(ex.Message)
        End Try

        Return hObjectCatalogs
    End Function
    '================================================================================================

    Private Function GetObjectCatalogType(ByVal st As XElement) As IDocumentStructure.StructureType
        Try
            Dim typeOfCatalog As IDocumentStructure.StructureType

            ' Enum.TryParse is case-sensitive here and also accepts numeric strings. A missing
            ' Type attribute makes .Value throw, and the catch maps that to Unset.
            If [Enum].TryParse(Of IDocumentStructure.StructureType)(st.Attribute("Type").Value, typeOfCatalog) Then
                Return typeOfCatalog
            End If

            Return IDocumentStructure.StructureType.Unset

        Catch
            Return IDocumentStructure.StructureType.Unset
        End Try
    End Function
    '================================================================================================

    Public Function GetObjectCatalog(ByVal st As IDocumentStructure.StructureType) As IObjectCatalog Implements IObjectCatalogs.GetObjectCatalog
        Try
            Dim csObjectCatalog As String = GetObjectCatalogName(st)
            ' The Hashtable indexer returns Nothing for an absent key, and DirectCast passes
            ' Nothing through, so an unknown type returns Nothing without a log entry.
            Dim xObjectCatalog As IObjectCatalog = DirectCast(_objectCatalogs.Value(csObjectCatalog), ObjectCatalog)

            Return xObjectCatalog

        Catch ex As Exception
            _log.Error(ex.Message)
        End Try

        Return Nothing
    End Function
    '================================================================================================

    Private Function GetObjectCatalogName(ByVal st As IDocumentStructure.StructureType) As String
        ' This must build the same key format used when the table is filled in
        ' InitializeObjectCatalogs.
        Return "TypeOf" & st.ToString
    End Function
    '================================================================================================

End Class
