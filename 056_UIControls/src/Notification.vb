''' <summary>
''' Holds one notification's data: an id, a message level, link and message text, and a message
''' number that can be Nothing when absent.
''' </summary>
Public Class Notification
    Implements Contracts.INotification

    Public Property Id As Integer Implements Contracts.INotification.Id
    Public Property Level As Contracts.IMessage.MessageLevel Implements Contracts.INotification.Level
    Public Property Link As String Implements Contracts.INotification.Link
    Public Property Message As String Implements Contracts.INotification.Message
    Public Property MsgNo As Integer? Implements Contracts.INotification.MsgNo

End Class
