Namespace Contracts

    ''' <summary>
    ''' Sends typed text messages to a TCP server, one connection per message.
    ''' </summary>
    Public Interface IClient
        Inherits IDisposable
        Sub Connect(ByVal port As Integer, Optional ByVal hostAddress As String = "", Optional ByVal timeOut As Integer = 0, Optional ByVal readTimeout As Integer = -1)
        Sub SendMessage(ByVal type As Integer, ByVal data As String)
        Function SendRequest(ByVal type As Integer, ByVal data As String) As String
        Sub Dispose()
    End Interface

    ''' <summary>
    ''' Receives typed text messages on a port; a handler of RecievedMessage sets the reply in Data.
    ''' </summary>
    Public Interface IServer
        Event RecievedMessage(ByVal Type As Integer, ByRef Data As String)
        Event CanceledByError(ByVal ex As System.Exception)
        Sub Start(ByVal Port As Integer)
        Sub Stopp()
        Sub Dispose()
    End Interface

End Namespace
