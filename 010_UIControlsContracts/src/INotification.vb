''' <summary>
''' Contract for a single notification: identifier, severity level, optional number, message text
''' and link.
''' </summary>
Public Interface INotification
    Property Id As Integer
    Property Level As IMessage.MessageLevel
    Property MsgNo As Int32?
    Property Message As String
    Property Link As String
End Interface
