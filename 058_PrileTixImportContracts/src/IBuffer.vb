Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb


''' <summary>
''' Das interface IBuffer stellt das Grundgerüst der vom. Import her befüllbaren Puffer dar. Jede
''' Import-Klasse kann eine ihr genehme Implementierung dieses Puffers mitbringen. Das Interface
''' stellt nur eine Dateiname-Eigenschaft und die Grundlegende Operation LoadFromFile bereit. Einige
''' der später folgenden Import Objekte werden die folgenden, zusätzlichen Komponenten mitbringen
''' müssen:
''' </summary>
Public Interface IBuffer
    ''' <summary>
    ''' ImportBase.MakeDemoTML reads the size of the file named by FileName, so it must name an
    ''' existing file by then. A missing file is only logged as a warning.
    ''' </summary>
    Property Encoding As Text.Encoding

    ''' <summary>
    ''' Der Name der Datei, aus welcher die nachfolgend gekapselten Daten erstellt wurden.
    ''' </summary>
    Property FileName As String

    ''' <summary>
    ''' Kennzeichen, ob die Daten geladen sind
    ''' </summary>
    ReadOnly Property Loaded As Boolean

    ''' <summary>
    ''' Ergebnisse beim Einlesen des Puffers mit Hilfe der Datei
    ''' </summary>
    Enum LoadFromFileResults
        ''' <summary>
        ''' Canceled is the first member, so it is the value 0 of an unset result.
        ''' </summary>
        Canceled
        OK
        Unknown
        ' The names the buffer (011) returns and the text compare (039) reads.
        Success = OK
        Successful = OK
        Cancel = Canceled
        CancelByUser = Canceled
        CanceledByUser = Canceled
        Failed = Unknown
    End Enum
    Overloads Function LoadFromFile() As LoadFromFileResults
    Overloads Function LoadFromFile(ByVal Encoding As System.Text.Encoding) As LoadFromFileResults
    Overloads Function LoadFromFile(ByVal sFileName As String) As LoadFromFileResults
    Overloads Function LoadFromFile(ByVal sFileName As String, ByVal Encoding As System.Text.Encoding) As LoadFromFileResults

    ''' <summary>
    ''' Zugriff der gepufferten Datei als anwendungs-Datenquelle.
    ''' </summary>
    ReadOnly Property DS As DataSet

    ''' <summary>
    ''' Ablage des PufferInhalts als StringBuilder
    ''' </summary>
    ReadOnly Property SB As System.Text.StringBuilder

    ''' <summary>
    ''' Anzahl der Zeilen
    ''' </summary>
    ReadOnly Property Count As Integer

    ''' <summary>
    ''' Zugriff über die Zeilen Index zum Puffer. Kommt möglichweise ins Aus, wenn DS und Rows in Betrieb sind.
    ''' </summary>
    ReadOnly Property Row As String
    ReadOnly Property Row(ByVal index As Integer) As String

    ''' <summary>
    ''' zeile nach Vor- oder Zurückgehen in control
    ''' </summary>
    ReadOnly Property NextRow As String
    ReadOnly Property PrevRow As String

    ''' <summary>
    ''' Aktuelles Bufferende erreicht
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property EOF As Boolean

    ''' <summary>
    ''' Aktueller Pufferbeginn erreicht
    ''' </summary>
    ReadOnly Property BOF As Boolean

    ''' <summary>
    ''' Die Zeilen aktuell aufzählen, niemals als LoadFromFile als empty delivern
    ''' </summary>
    ReadOnly Property Rows As IEnumerable(Of String)

    ''' <summary>
    ''' Index über die Enumeration der Rows()
    ''' But ATTENTION: ObjTextPos (jas, nein) might be changed (by GetTitleText_1 ... ) and wrong
    ''' </summary>
    ReadOnly Property BufferPos As Integer

    Sub Reset()
End Interface
