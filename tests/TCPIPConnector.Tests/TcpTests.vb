Imports System.Net
Imports System.Net.Sockets
Imports Xunit

Public Class TcpTests

    Private receivedType As Integer = -1
    Private receivedData As String

    Private Sub OnMessage(type As Integer, ByRef data As String)
        receivedType = type
        receivedData = data
        data = "OK " & data
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    <Fact>
    Public Sub ClientGetsTheServersReplyToItsRequest()
        Dim port = FreePort()
        Using server As New TCPIPConnector.Server()
            AddHandler server.RecievedMessage, AddressOf OnMessage
            server.Start(port)
            Using client As New TCPIPConnector.Client()
                client.Connect(port, "127.0.0.1", 2000, 5000)
                Dim reply As String = Nothing
                ' The server listens on a background worker: retry until it accepts.
                Dim deadline = Date.Now.AddSeconds(10)
                Do
                    Try
                        reply = client.SendRequest(2513, "<Reg>:App^1$$$$$$x")
                        Exit Do
                    Catch ex As SocketException When Date.Now < deadline
                        Threading.Thread.Sleep(100)
                    End Try
                Loop
                Assert.Equal("OK <Reg>:App^1$$$$$$x", reply)
                Assert.Equal(2513, receivedType)
                Assert.Equal("<Reg>:App^1$$$$$$x", receivedData)
            End Using
            ' Stopping releases the port at once.
            server.Stopp()
            Dim again As New TcpListener(IPAddress.Loopback, port)
            again.Start()
            again.Stop()
        End Using
    End Sub

End Class
