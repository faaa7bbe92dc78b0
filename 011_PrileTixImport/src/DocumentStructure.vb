#Region " Imports "

Imports System.Xml
Imports System.Xml.Linq
Imports System.IO
Imports System.Linq
Imports StructureType = PrileTix.Import.Contracts.IDocumentStructure.StructureType

Imports PrileTix.Import.Contracts
Imports log4net
Imports ObjectFactory.Contracts
#End Region

Public Class DocumentStructure
    Inherits Object
    Implements IDocumentStructure

#Region " Members "

    ''' <summary>
    ''' Der logging - Layer
    ''' </summary>
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DocumentStructure))


    ''' <summary>
    ''' Das ScrapBook - Dokument
    ''' </summary>
    Private _doc As XDocument = Nothing

    ''' <summary>
    ''' Unser Structure - Typ
    ''' </summary>
    Private _structureType As StructureType

    ''' <summary>
    ''' Der ObjectCatalog
    ''' </summary>
    Private _catalog As IObjectCatalog = Nothing

    ''' <summary>
    ''' - OZ - Maske
    ''' </summary>
    Private _ozMaske As IOZMaske = Nothing

    ''' <summary>
    ''' Die ObjectFactory
    ''' </summary>
    Private _factory As IObjectFactory

    Private _name As String = String.Empty
#End Region

#Region "Properties"

    ''' <summary>
    ''' Liefert den aktuellen StructureType
    ''' </summary>
    Public ReadOnly Property ThisStructureType As StructureType Implements IDocumentStructure.ThisStructureType
        Get
            Return _structureType
        End Get
    End Property


    ''' <summary>
    ''' Liefert das Document 
    ''' </summary>
    Public ReadOnly Property Doc As XDocument Implements IDocumentStructure.Doc
        Get
            Return _doc
        End Get
    End Property

    ''' <summary>
    ''' Liefert den generischen ScrapBook Catalog
    ''' </summary>
    Public ReadOnly Property Catalog As IObjectCatalog Implements IDocumentStructure.Catalog
        Get
            Return _catalog
        End Get
    End Property

    ''' <summary>
    ''' Liefert die - OZ Maske
    ''' </summary>
    Public ReadOnly Property OZMaske As IOZMaske Implements IDocumentStructure.OZMaske
        Get
            Return _ozMaske
        End Get
    End Property

    ''' <summary>
    ''' Die zuletzt vergebene Id
    ''' </summary>
    Private _lastId As Long = -1

    ''' <summary>
    ''' Liefert die nächste Id
    ''' </summary>
    Public ReadOnly Property NextID() As Long Implements IDocumentStructure.NextID
        Get
            ' Reading the property consumes an ID. The first read after construction or Clear
            ' returns 0 and the next returns 1, so every read advances the counter, even one made
            ' only for inspection.
            _lastId += 1
            Return _lastId
        End Get
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Der Konstruktor
    ''' </summary>
    Public Sub New(factory As IObjectFactory, structureRootName As String, structureType As IDocumentStructure.StructureType)

        Try

            _factory = factory

            _doc = InitDoc(String.Empty)
            _structureType = IDocumentStructure.StructureType.Undefined
            _ozMaske = New OZMaske(factory)
            _lastId = -1
            ' Runs last because Create resolves through _factory, searches _doc and calls
            ' _ozMaske, all of which are set above. Create catches its own errors, so a failure
            ' here leaves a document without a root instead of throwing.
            Create(structureRootName, structureType)

        Catch
            Throw
        End Try

    End Sub

    Private Function InitDoc(Optional value As String = "") As System.Xml.Linq.XDocument Implements IDocumentStructure.InitDoc
        InitDoc = New XDocument(New XDeclaration(StringTable.bt(1275467518), StringTable.bt(1275467456), StringTable.bt(1275467476)))
    End Function

    ''' <summary>
    ''' Erstellt den Root - Node für den Structure - Typ
    ''' </summary>
    ''' <param name="sRootName">Der Name des zu erstellenden Tags</param>
    ''' <param name="enType">Der Struktur - Typ zu dem der Node erstellt werden soll. Maßgeblich für das ObjectCatalog
    ''' </param>
    ''' <remarks>Der erste Aufruf erstellt das Grundgerüst für das Document
    ''' Der zweite wird verwendet um das Grundgerüst der LV - Struktur sowohl für das alte Format als auch für das X81 - bis X86 Format zu erstellen.
    ''' </remarks>
    Public Function Create(sRootName As String, enType As StructureType) As XElement Implements IDocumentStructure.Create

        Try
            ' Type and catalog are switched before the element lookup, so they keep the new type
            ' even when Create later fails and returns Nothing.
            _structureType = enType

            Dim OC = _factory.Resolve(Of IObjectCatalogs)(StringTable.bt(1275467486), String.Empty)
            _catalog = OC.GetObjectCatalog(enType)

            ' Matches on the local name anywhere in the document, ignoring namespaces. An existing
            ' element is reused instead of adding a second one.
            Dim xe As XElement = (From elem In _doc.Descendants
                     Where elem.Name.LocalName = sRootName).FirstOrDefault()


            If xe Is Nothing Then

                xe = New XElement(sRootName)
                ' An XDocument holds only one root element, so adding a new name once a root
                ' exists throws. The catch below logs it and the caller gets Nothing.
                _doc.Add(xe)
            Else
                ' Ein weiterer Root deselben Typs

            End If

            Select Case enType

                Case StructureType.Katalog
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.Katalog)
                ' Both LV types share the LV mask. Text types further down use the position mask,
                ' and every unlisted type, such as ScrapBook, gets the Undefined mask.
                Case StructureType.LVeintragen, StructureType.LV
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.LV)
                Case StructureType.Bereich
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.Bereich)
                Case StructureType.BereichAGroup, StructureType.BereichLVgroup, StructureType.IGroup, StructureType.IGroupItem
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.Gruppe)
                Case StructureType.Position, StructureType.Texte, StructureType.Text, StructureType.Langtext
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.Position)
                Case StructureType.Artikelliste
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.Artikel)
                Case Else
                    _ozMaske.Create(Me, IOZMaske.EOZMaskeTyp.Undefined)

            End Select

            Return xe


        Catch ex As Exception
            _log.Error(ex)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Liefert für den aktuellen Katalogtyp den im ScrapBook hinterlegten Katalog - NodeNamen
    ''' </summary>
    Private Function GetCatalogNodeName() As String Implements IDocumentStructure.GetCatalogNodeName

        Try

            Select Case ThisStructureType

                Case StructureType.Bereich
                Case StructureType.BereichLVgroup
                Case StructureType.IGroup
                Case StructureType.IGroupItem
                Case StructureType.ScrapBook
                Case StructureType.LV ' Lv - Struktur
                Case StructureType.Katalog
                Case StructureType.BereichHierarchisch
                Case StructureType.Angebot
                Case StructureType.Auftrag
                Case StructureType.Artikelliste


            End Select
        Catch
            _log.WarnFormat(StringTable.bt(1275467525), ThisStructureType.ToString)
        End Try

        Return StringTable.bt(1275467634)

    End Function

#End Region


#Region " Methods "

    ''' <summary>
    ''' Löscht den Inhalt des ScrapBook - Documents
    ''' </summary>
    Public Sub Clear() Implements IDocumentStructure.Clear
        Try
            ' Keeps the root element with its attributes and removes only its children. With no
            ' root yet, Root is Nothing and the exception is passed on. Type, catalog and mask
            ' stay unchanged.
            _doc.Root.RemoveNodes()
            ' IDs restart at 0 after clearing.
            _lastId = -1
        Catch
            Throw
        End Try
    End Sub

#End Region


End Class
