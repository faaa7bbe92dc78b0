Imports System.Net
Imports System.Net.Sockets
Imports WCFConnector.Contracts
Imports Xunit

Public Class ConnectorTests

    Private received As New Concurrent.ConcurrentQueue(Of IMessage)
    Private errors As New Concurrent.ConcurrentQueue(Of Exception)

    Private Function OnMessage(message As IMessage) As String
        received.Enqueue(message)
        Return "reply " & message.data
    End Function

    Private Sub OnError(ex As Exception)
        errors.Enqueue(ex)
    End Sub

    Friend Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    <Theory>
    <InlineData("net.tcp")>
    <InlineData("http")>
    Public Sub ClientRequestReachesTheHostsHandlerAndGetsItsReply(scheme As String)
        Dim address As New Uri(String.Format("{0}://127.0.0.1:{1}/Connector", scheme, FreePort()))
        Dim host As New WCFConnector.Core.Host(address, AddressOf OnMessage, AddressOf OnError)
        host.Open()
        Try
            Dim client As New WCFConnector.Core.Client(address, AddressOf OnError, timeOut:=10000)
            Assert.Equal("reply Grüße|1", client.SendRequest(3001, "Grüße|1"))
            client.SendMessage(7, "note")
            Assert.Empty(errors)
            Dim first As IMessage = Nothing, second As IMessage = Nothing
            received.TryDequeue(first)
            received.TryDequeue(second)
            Assert.IsType(Of Request)(first)
            Assert.Equal(3001, first.type)
            Assert.Equal("Grüße|1", first.data)
            Assert.IsType(Of Message)(second)
            Assert.Equal(7, second.type)
            Assert.Equal("note", second.data)
        Finally
            host.Close()
        End Try
    End Sub

End Class
