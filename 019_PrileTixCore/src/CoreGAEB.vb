' Maps item type short codes to translated long names through the core's MsgText, with a second
' overload that can prefix the code. Each known code serves as both key and default text, so
' without a translation the code itself comes back. Unknown codes share one fallback key.
Option Compare Text

Imports System
Imports PrileTix.Contracts
Imports IGAEB = PrileTix.Contracts.ICore.IGAEB
Imports log4net

Partial Public Class Core
    ''' <summary>
    ''' Kern-GAEB Funktionen bereitstellen, die keiner spezifischen Klasse zugeordnet werden können und für die ganze Anwendung gelten
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class CoreGAEB
        Implements IGAEB

        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = LogManager.GetLogger(Me.GetType())

        Private _core As PrileTix.Contracts.ICore

        Public Sub New(ByVal core As PrileTix.Contracts.ICore)
            _core = core
        End Sub

        ''' <summary>
        ''' Eindeutig übersetzten Langtext eines Leistungstyps ermitteln
        ''' </summary>
        ''' <param name="shortName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetItemTypeLongName(ByVal shortName As String) As String Implements PrileTix.Contracts.ICore.IGAEB.GetItemTypeLongName
            ' Option Compare Text makes this Select Case case-insensitive, so lp101 matches LP101;
            ' an unlisted code, including an empty or Nothing one, falls back to key 000.
            Select Case shortName
                Case "LP101" : Return _core.MsgText("LP101", "LP101")
                Case "LP102" : Return _core.MsgText("LP102", "LP102")
                Case "LP105" : Return _core.MsgText("LP105", "LP105")
                Case "LP110" : Return _core.MsgText("LP110", "LP110")
                Case "LP111" : Return _core.MsgText("LP111", "LP111")
                Case "LP201" : Return _core.MsgText("LP201", "LP201")
                Case "LP202" : Return _core.MsgText("LP202", "LP202")
                Case "LP203" : Return _core.MsgText("LP203", "LP203")
                Case "LP204" : Return _core.MsgText("LP204", "LP204")
                Case "LP99999" : Return _core.MsgText("LP99999", "LP99999")
                Case "LV101" : Return _core.MsgText("LV101", "LV101")
                Case "LV102" : Return _core.MsgText("LV102", "LV102")
                Case "LV1960" : Return _core.MsgText("LV1960", "LV1960")
                Case "LV1961" : Return _core.MsgText("LV1961", "LV1961")
                Case "LV1990" : Return _core.MsgText("LV1990", "LV1990")
                Case "LV201" : Return _core.MsgText("LV201", "LV201")
                Case "LV202" : Return _core.MsgText("LV202", "LV202")
                Case "LV399" : Return _core.MsgText("LV399", "LV399")
                Case "VA8888" : Return _core.MsgText("VA8888", "VA8888")
                Case Else : Return _core.MsgText("000", "000")
            End Select
        End Function

        Public Function GetItemTypeLongName(ByVal shortName As String, ByVal appendCode As Boolean) As String Implements PrileTix.Contracts.ICore.IGAEB.GetItemTypeLongName
            Try
                Dim longName As String = GetItemTypeLongName(shortName)

                If appendCode = True Then
                    ' e.g. LP101 with appendCode becomes LP101: followed by its long name; an
                    ' empty code gets no separator, and a Nothing code throws on Length and
                    ' returns String.Empty.
                    longName = shortName & If(shortName.Length > 0, ": ", String.Empty) & longName
                End If

                Return longName
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return String.Empty
        End Function

    End Class
End Class
