Imports System
Imports System.Xml.Linq
Imports System.Xml

''' <summary>
''' ImportBase resolves this with the root name and structure type from settings; Create takes
''' the same pair.
''' </summary>
Public Interface IDocumentStructure
    ''' <summary>
    ''' XML Handling für Lieferanteninformationen
    ''' </summary>
    ''' <returns></returns>

    Function InitDoc(Optional ByVal Encoding As String = "") As XDocument
    ''' <summary>
    ''' Zugriff auf XElement Daten
    ''' </summary>
    ''' <returns></returns>
    Function Create(ByVal sRootName As String,
                    ByVal enType As StructureType) As XElement
    ''' <summary>
    ''' Ableitung aus Enumeration Type
    ''' Name des Knotens für Katalog
    ''' </summary>
    ''' <returns></returns>
    Function GetCatalogNodeName() As String
    ''' <summary>
    ''' Struktur liegt entweder GAEB XML oder Tabstrukturiert vor
    ''' </summary>
    Enum StructureType
        ''' <summary>
        ''' Members are implicit ordinals starting at 0. Inserting one shifts all later values
        ''' wherever they are stored or compared as numbers.
        ''' </summary>
        stUnknown
        stTt
        stGaeb90
        stGaeb2kUndef
        stGaeb2k10
        stGaeb2k11
        stGaeb2k12
        stGaebXMLUndef
        stGaebXML30
        stGaebXML31
        stGaebXML32
        stExcel
        stAccess
        stText
        stDatanorm
        stREB23003
        stREB23004_LINES
        stREB23004_OBJ
        stDBase
        stOENorm 'nicht verwendet...
        stUGL
        stTML
        stOENormA
        stEFB
        ' The names the importers (011, 015, 036, 041) and the text compare (039) use.
        None = stUnknown
        Undefined = stUnknown
        Unset = stUnknown
        eUNDEFINED = stUnknown
        GAEB90 = stGaeb90
        gaebXML30 = stGaebXML30
        gaebXML31 = stGaebXML31
        gaebXML20 = stEFB + 1
        gaebXML21
        Positions
        GAEBAufmass
        LV
        LVeintragen
        BEWering
        VV
        ICatalogGroup
        ICatalogSubGroup
        ICatalogItem
        ICatalogUGroup
        ICatalogTml
        ICatalogKennzeichnungen
        IProcGroup
        IProcCatalogGroup
        IFilter
        IGroup
        IGroupItem
        Vergabeverfahren
        VergabeverAngebote
        VergabeverInsert
        isGaebOrXML
        Catalog
        f81Catalog
        Katalog
        Bereich
        BereichAGroup
        BereichLVgroup
        BereichHierarchisch
        Position
        Texte
        Text
        Langtext
        ScrapBook
        Angebot
        Auftrag
        Artikelliste
        GAEB_DA_XML_X80
        GAEB_DA_XML_X81
        GAEB_DA_XML_X83
        GAEB_DA_XML_X84
        X81__X84_X86__Import
        X81__X84_X86_Import_noAccess
        X81__X84_X86_Import_Offline
    End Enum

    ReadOnly Property ThisStructureType As StructureType
    ReadOnly Property Doc As XDocument
    ReadOnly Property Catalog As IObjectCatalog
    ReadOnly Property OZMaske As IOZMaske
    Sub Clear()
    ''' <summary>
    ''' Kein Suchen mehr, Inkrementierung einer ID (Katalog und Struktur called twice)
    ''' </summary>
    ReadOnly Property NextID As Long
End Interface
