' Adds import-specific entries and summaries to a ProtocolBase protocol, tagged with the source
' string passed to the constructor. AddProtocolEntry packs an error code, a link, the source and a
' formatted message into one entry in the text region. AddProtocolSummary counts the error,
' warning and info entries of that region and writes either a log line or a preface line.
' Initialize must run before AddProtocolSummary, because the summary reads the file name from the
' FileInfo it creates.
Imports UIControls.Contracts

''' <summary>
''' Protokoll vom Import
''' </summary>
Public Class ImportProtocolTmp
    Inherits ProtocolBase

    Public Sub New(ByVal source As String)
        _Source = source
    End Sub

    Public Sub Initialize(ByVal importFileName As String)
        ' FileInfo only records the path; the file does not have to exist for Name to be read
        ' later.
        _fileInfo = New IO.FileInfo(importFileName)
    End Sub

    Private _fileInfo As IO.FileInfo = Nothing
    Private _Source As String = String.Empty

    Public Overloads Sub AddProtocolEntry(ByVal errorLevel As UIControls.Contracts.IMessage.MessageLevel,
                         ByVal errorNumber As Integer,
                         ByVal link As String,
                         ByVal msg As String, ByVal ParamArray msgParams As String())
        ' Any exception from the base call is swallowed, so a failed entry is dropped without the
        ' caller being told.
        Try
            ' Always written to the text region, which is the region AddProtocolSummary counts.
            AddProtocolEntry(IProtocol.MsgRegion.MsgText,
                                    _Source,
                                    errorLevel,
                                    True,
                                    String.Empty,
                                    New ProtocolItem() {
                                        New ProtocolItem(Utils.vErrCodeSummary, errorNumber),
                                        New ProtocolItem(Utils.vLink, link),
                                        New ProtocolItem(Utils.vBVName, _Source),
                                        New ProtocolItem(Utils.vErrText, msg, msgParams)
                                    }
                            )
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Summary in das Protokoll schreiben
    ''' </summary>
    Public Overloads Sub AddProtocolSummary(ByVal msgRegion As UIControls.Contracts.IProtocol.MsgRegion)
        ' The counts come from the text region whatever msgRegion is, so a summary always reports
        ' the entries made by AddProtocolEntry.
        Dim PrefaceErrorCount As Integer = Count(IProtocol.MsgRegion.MsgText, IMessage.MessageLevel.Error)
        Dim PrefaceWarningCount As Integer = Count(IProtocol.MsgRegion.MsgText, IMessage.MessageLevel.Warning)
        Dim PrefaceInfoCount As Integer = Count(IProtocol.MsgRegion.MsgText, IMessage.MessageLevel.Info)
        ' Throws when Initialize has not been called, because _fileInfo is still Nothing.
        Dim PrefaceFileName As String = _fileInfo.Name

        Select Case msgRegion
            Case IProtocol.MsgRegion.MsgLog
                ' With _Source Gaeb, 2 errors, 1 warning and 0 infos this writes "Gaeb - <current
                ' time> - Importprotocol: (2) errors / (1) warnings / (0) infos - please refer to
                ' Gaeb." followed by an HTML line break.
                Add(msgRegion, _Source, IMessage.MessageLevel.Info, True, _Source,
                      New ProtocolItem() {
                          New ProtocolItem(Nothing, String.Format("{0} - {1} - Importprotocol: ({3}) errors / ({4}) warnings / ({5}) infos - please refer to {0}.<br/>",
                                           _Source,
                                           Now.ToString,
                                           PrefaceFileName,
                                           PrefaceErrorCount,
                                           PrefaceWarningCount,
                                           PrefaceInfoCount))
                      }
                )
            Case IProtocol.MsgRegion.MsgPreface
                ' Puts the time first, then the source and the file name, for example "<current
                ' time> - Gaeb - Import - lv.x83".
                Add(msgRegion, _Source, IMessage.MessageLevel.Info, True, _Source,
                    New ProtocolItem() {
                        New ProtocolItem(Nothing, String.Format("{1} - {0} - Import - {2}",
                                                       _Source,
                                                       Now.ToString,
                                                       PrefaceFileName))
                    }
                    )
            Case IProtocol.MsgRegion.MsgText
                ' With a debugger attached, a summary for the text region or any other unlisted
                ' region throws; without a debugger such a call writes nothing.
                If System.Diagnostics.Debugger.IsAttached Then
                    Throw New Exception("Wo kommt das her?")
                End If
            Case Else
                If System.Diagnostics.Debugger.IsAttached Then
                    Throw New Exception("Wo kommt das her?")
                End If
        End Select
    End Sub
End Class
