' Turns a message code and its parameters into display text by asking the plugin's core for the
' matching message. GetMessageText picks the message ID for each code and first runs
' EnsureMessageParamArray for codes that need exactly one parameter. The enum values equal the
' numeric message IDs, so callers and logs can use CInt of a code directly.
Imports System.Windows.Forms
Imports PrileTix.Import.Contracts
Imports PrileTix.Contracts
Imports log4net

Friend Class MessageFormatter
    Private _log As ILog = log4net.LogManager.GetLogger(Me.GetType())
    Private _plugin As PrileTix.Contracts.IPlugin = Nothing

    Public Sub New(plugin As PrileTix.Contracts.IPlugin)
        _plugin = plugin
    End Sub

    ''' <summary>
    ''' A number cast to MessageCode that is not one of the listed members falls to Case Else, where
    ''' it is logged and yields an empty string instead of an exception.
    ''' </summary>
    Public Function GetMessageText(msgID As MessageCode, msgparams As Object()) As String
        Dim ret As String = Nothing

        Try
            Dim params As Object = Nothing

            Select Case msgID
                Case MessageCode.CheckedMessage
                    EnsureMessageParamArray(1, msgID, msgparams)
                    ' DirectCast throws InvalidCastException if the plugin does not implement
                    ' INotifier.
                    ret = DirectCast(_plugin, PrileTix.Contracts.INotifier).Core.MsgText(MessageConstants.MSG_ID_29001, MessageConstants.MSG_ID_29001, msgparams)
                Case MessageCode.ValueMessage
                    ret = DirectCast(_plugin, PrileTix.Contracts.INotifier).Core.MsgText(MessageConstants.MSG_ID_29002, MessageConstants.MSG_ID_29002, params)
                Case MessageCode.CheckedAlternateMessage
                    EnsureMessageParamArray(1, msgID, msgparams)
                    ret = DirectCast(_plugin, PrileTix.Contracts.INotifier).Core.MsgText(MessageConstants.MSG_ID_29010, MessageConstants.MSG_ID_29010, msgparams)
                Case Else
                    _log.[Error](String.Format(MessageConstants.ERR_ID_29814, msgID.ToString()))
                    ret = String.Empty
            End Select
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Sub EnsureMessageParamArray(msgParamSize As Integer, msgID As MessageCode, ByVal msgParams As Object())
        Try
            ' Example: CheckedMessage with two parameters gives Count 2, not 1, so an error built
            ' from the code 29001 is logged and then thrown.
            If msgParams Is Nothing OrElse msgParams.Count <> msgParamSize Then
                _log.[Error](String.Format(MessageConstants.ERR_ID_30001, CInt(msgID)))
                Throw New ArgumentOutOfRangeException(String.Format(MessageConstants.ERR_ID_30001, CInt(msgID)))
            End If
        Catch
            Throw
        End Try
    End Sub

    Friend Enum MessageCode
        CheckedMessage = 29001
        ValueMessage = 29002
        CheckedAlternateMessage = 29010
    End Enum
End Class
