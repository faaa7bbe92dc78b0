Imports System

''' <summary>
''' Hauptschnittstelle jeder Import-Implementierung, hier für eine Gaeb-Impot-Iplementierung.
''' </summary>
Public Interface IImport

    ''' <summary>
    ''' Hier erzeugen sich die Einzelnen Importimplementierungen ihr konkretes Importobjekt, welches
    ''' für die <see cref="ImportObject" />-Eigenschaft zur Verfügung steht.
    ''' </summary>
    ''' <param name="FileName" />
    ''' <returns cref="GZImport.Importer.CreateImportResult" />
    Function Create(ByVal FileName As String) As CreateImportResult

    ''' <summary>
    ''' Nachdem erfolgreich ein <see cref="CreateImportResult.OK" /> der <see cref="Create" />-Methode abgesetzt
    ''' wurde werden in der <see cref="ImportObject" />-Eigenschaft die vom Import her möglichen Aktivitäten kommuniziert.
    ''' Folgende werden allgemein gebraucht: -->
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ImportObject As IImportObject

    ''' <summary>
    ''' Import Typ
    ''' </summary>
    ReadOnly Property ImportType As IDocumentStructure.StructureType

    ''' <summary>
    ''' vom Import unterstützte Format und Struktur
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property TMLSupport As ITMLSupport

    ''' <summary>
    ''' Zugriff auf Liste der Kataloge, fuer Import und Katalogbearbeitung
    ''' </summary>
    ReadOnly Property ObjectCatalogs As IObjectCatalogs

    '''Speicherort des Kataloges (read/write)
    Property CatalogDir As String

    ''' <summary>
    ''' The import settings (011 Import holds them).
    ''' </summary>
    Property Settings As ISettings

End Interface
