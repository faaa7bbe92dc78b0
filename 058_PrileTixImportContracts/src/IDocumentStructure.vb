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
