' Sends formatted messages to the UI notifier at error, warning or info level, reusing the
' inherited formatting. Each short overload forwards to its full overload with an empty
' additional-info string. The full overload formats the text and passes the numeric code along
' with it.
Imports System.Windows.Forms
Imports PrileTix.Import.Contracts
Imports PrileTix.Contracts
Imports UIControls.Contracts
Imports log4net

Friend NotInheritable Class MessageNotifier
    Inherits MessageFormatter

    Private _uiNotifier As INotifications

    Public Sub New(plugin As PrileTix.Contracts.IPlugin, uiNotifier As UIControls.Contracts.INotifications)
        MyBase.New(plugin)
        _uiNotifier = uiNotifier
    End Sub

    Public Sub ReportError(msgID As MessageCode, params As Object())
        ReportError(msgID, String.Empty, params)
    End Sub

    Public Sub ReportError(msgID As MessageCode, additionalInfo As String, ByVal params As Object())
        Try
            ' The text is formatted before the UI call, so a parameter-count failure in the
            ' formatter throws here and nothing is shown. CInt turns CheckedMessage into 29001.
            _uiNotifier.[Error](CInt(msgID), MyBase.GetMessageText(msgID, params), additionalInfo)
        Catch
            Throw
        End Try
    End Sub

    Public Sub ReportWarning(msgID As MessageCode, params As Object())
        ReportWarning(msgID, String.Empty, params)
    End Sub

    Public Sub ReportWarning(msgID As MessageCode, additionalInfo As String, ByVal params As Object())
        Try
            _uiNotifier.Warn(CInt(msgID), MyBase.GetMessageText(msgID, params), additionalInfo)
        Catch
            Throw
        End Try
    End Sub

    Public Sub ReportInfo(msgID As MessageCode, params As Object())
        ReportInfo(msgID, String.Empty, params)
    End Sub

    Public Sub ReportInfo(msgID As MessageCode, additionalInfo As String, ByVal params As Object())
        Try
            _uiNotifier.Info(CInt(msgID), MyBase.GetMessageText(msgID, params), additionalInfo)
        Catch
            Throw
        End Try
    End Sub
End Class
