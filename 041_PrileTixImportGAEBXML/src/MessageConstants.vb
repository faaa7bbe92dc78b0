''' <summary>
''' The message keys and log texts MessageFormatter reads (missing from the repo; the keys double
''' as default texts, and the texts are made from their names and callers).
''' </summary>
Friend NotInheritable Class MessageConstants
    Public Const MSG_ID_29001 As String = "Message 29001: {0}"
    Public Const MSG_ID_29002 As String = "Message 29002"
    Public Const MSG_ID_29010 As String = "Message 29010: {0}"
    Public Const ERR_ID_29814 As String = "Unknown message code {0}."
    Public Const ERR_ID_30001 As String = "Message {0} needs another number of parameters."
End Class
