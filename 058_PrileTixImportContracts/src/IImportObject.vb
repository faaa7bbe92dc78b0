Imports UIControls.Contracts
Imports System
Imports System.Collections.Generic
Imports System.Xml.Linq

''' <summary>
''' Wird als Ergebnis des Imports in der Eigenschaft ImportObject zurückgegeben, wenn die Create-Methode erfolgreich war.
''' </summary>
Public Interface IImportObject
    ''' <summary>
    ''' Buffer für den Zugriff auf Zeilen oder auf RTF-Box
    ''' </summary>
    Property Buffer As IBuffer

    ''' <summary>
    ''' Ergebnisse der Erzeugung allgemeiner Struktur
    ''' </summary>
    Enum MakeStructureResults
        OK
        ''' <summary>
        ''' NotLoaded is the starting state ImportBase reports until a subclass sets a result.
        ''' </summary>
        NotLoaded
        UnexpectedError
        UnableToOpenFile
        MissingStylesheet
        BufferNotLoaded
        Cancel
        ' The names the importers (015, 036, 041) return and the text compare (039) reads.
        Successful = OK
        None = OK
        StructureComplete = OK
        [Error] = UnexpectedError
        UnknownError = UnexpectedError
        DoneWithError = UnexpectedError
        StructureError = UnexpectedError
        BadInput = BufferNotLoaded
        FileNotLoaded = BufferNotLoaded
        Canceled = Cancel
        UserInterrupted = Cancel
        eAbgelehnt
        NoStructure
        InvalidFile
        IdError
    End Enum

    Enum MakeGenericResults
        OK
        NotLoaded
        UnexpectedError
        DatabaseConnectionError
        BufferNotLoaded
        StructureNotLoaded
        Cancel
        ' The names the importers (015, 036, 041) return.
        None = OK
        UnknownError = UnexpectedError
        Undefined
        eAbgelehnt
    End Enum

    ''' <summary>
    ''' Ergebnisse der Erzeugung von Demotext
    ''' </summary>
    Enum MakeTMLResults
        OK
        ''' <summary>
        ''' NotLoaded is the starting state ImportBase reports until a subclass sets a result.
        ''' </summary>
        NotLoaded
        StylesheetIsMissing
        BufferNotLoaded
        StructureNotLoaded
        UnexpectedError
        Cancel
        ' The names the importers (015, 036, 041) return and the text compare (039) reads.
        Success = OK
        Successful = OK
        [Error] = UnexpectedError
        Fehler = UnexpectedError
        UnknownError = UnexpectedError
        eSystemfehler = UnexpectedError
        Abgebrochen = Cancel
        BadInput = BufferNotLoaded
        FileNotLoaded = BufferNotLoaded
        StructureError = StructureNotLoaded
        MakeStructureIncomplete = StructureNotLoaded
        TemplateFailed
        eAbgelehnt
        MultiKeyError
        MultiKeyExists
        NoMultiImportPossible
    End Enum

    ''' <summary>
    ''' Validierungsmethode gegen das entsprechende Format
    ''' </summary>
    Function MakeStructure(ByRef SecurityToken As String) As MakeStructureResults

    ''' <summary>
    ''' Allgemeiner Import
    ''' </summary>
    ''' <param name="SecurityToken"></param>
    Function MakeGeneric(ByRef SecurityToken As String) As MakeGenericResults

    ''' <summary>
    ''' TML Struktur wird hier Erzeugt
    ''' </summary>
    ''' <param name="SecurityToken"></param>
    Function MakeTML(ByRef SecurityToken As String) As MakeTMLResults

    ''' <summary>
    ''' erzeugt TML Struktur für Debprocess
    ''' </summary>
    ReadOnly Property TMLStructure As XDocument

    ''' <summary>
    ''' Methode für einen bequemen Eigenschaftort der Funktion zur Verifizierung
    ''' </summary>
    ''' <param name="SecurityToken"></param>
    Function DoTest(ByRef SecurityToken As String) As Boolean

    ''' <summary>
    ''' Viewer anlegen und ggf. im buffer verfügbar machen
    ''' </summary>
    Function CreateViewer(ByRef SecurityToken As String) As String

    ''' <summary>
    ''' Protokoll bei allem Hundeblick (Create Emulator) und Häschen in der Grube (Import-Protokolle).
    ''' </summary>
    Enum ProtocolKeys
        ''' <summary>
        ''' ImportBase creates one protocol per member and names it in ProtokollName. A member
        ''' without a case there is named by its member name.
        ''' </summary>
        pkCreate
        pkMakeBuffer
        pkMakeStructure
        pkMakeTML
        pkMakeGeneric
        ' The keys the importers (036, 041) write to; each is a protocol of its own.
        Import
        [Structure]
        TmlImport
        ImportNotifications
        Info
        [Error]
        Transformation2TML
    End Enum
    ''' <summary>
    ''' Filled in the ImportBase constructor, one entry per ProtocolKeys member.
    ''' </summary>
    ReadOnly Property ImportProtocols As IDictionary(Of ProtocolKeys, INotifications)
    Function [GetProtocol](ByVal protocolKey As ProtocolKeys) As INotifications
End Interface
