Imports System.Net
Imports System.Net.Sockets
Imports WCFConnector.Contracts
Imports Xunit

Public Class ForwardingTests

    Private received As New Concurrent.ConcurrentQueue(Of IMessage)
    Private errors As New Concurrent.ConcurrentQueue(Of Exception)

    ' The DB side behind the connector host: one answer per message type.
    Private Function OnConnectorMessage(message As IMessage) As String
        received.Enqueue(message)
        Select Case message.type
            Case 3000 : Return "2024-05-01"
            Case 3001, 3002 : Return "RID" & message.type
            Case Else : Return "DOC " & message.data
        End Select
    End Function

    Private Sub OnConnectorError(ex As Exception)
        errors.Enqueue(ex)
    End Sub

    Private Function OnResponderError(ex As Exception) As String
        errors.Enqueue(ex)
        Return "#error " & ex.Message
    End Function

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    Private Function NextMessage() As IMessage
        Dim message As IMessage = Nothing
        Assert.True(received.TryDequeue(message), "the connector host received nothing")
        Return message
    End Function

    <Fact>
    Public Sub ResponderHostForwardsRequestsThroughTheConnectorToItsHost()
        Dim connectorAddress As New Uri(String.Format("http://127.0.0.1:{0}/Connector", FreePort()))
        Dim serviceAddress As New Uri(String.Format("http://127.0.0.1:{0}/DBResponder", FreePort()))
        Dim connectorHost As New WCFConnector.Core.Host(connectorAddress, AddressOf OnConnectorMessage, AddressOf OnConnectorError)
        Dim responderHost As New DBResponder.Core.ServiceHost(serviceAddress, connectorAddress, AddressOf OnResponderError, connectorTimeOut:=10000)
        connectorHost.Open()
        responderHost.Open()
        Try
            Dim client As New DBResponder.Core.Client(serviceAddress, AddressOf OnResponderError, timeOut:=20000)

            ' Type 0 asks the DB for its date (3000), as an anonymous caller.
            Assert.EndsWith(" Date is 2024-05-01", client.SendRequest(0, "none"))
            Dim m = NextMessage()
            Assert.Equal(3000, m.type)
            Assert.Equal("", m.data)

            ' A request without WMI data goes as 3001, with WMI data as 3002:
            ' requestID|targetID|caller|data|WMIData.
            Assert.Equal("RID3001", client.Request(12, "", "#w-data"))
            m = NextMessage()
            Assert.Equal(3001, m.type)
            Dim parts = m.data.Split("|"c)
            Assert.Equal({"12", "none"}, parts.Take(2).ToArray())
            Assert.Equal({"#w-data", ""}, parts.Skip(3).ToArray())

            Assert.Equal("RID3002", client.Request2(13, "T7", "data", "wmi"))
            m = NextMessage()
            Assert.Equal(3002, m.type)
            Assert.StartsWith("13|T7|", m.data)
            Assert.EndsWith("|data|wmi", m.data)

            ' A response is fetched as 3003 with the request ID.
            Assert.Equal("DOC 4711", client.Response2(4711))
            m = NextMessage()
            Assert.Equal(3003, m.type)
            Assert.Equal("4711", m.data)
            ' A caller of the Response operation itself: a request ID with its target
            ' (requestID|targetID) gets the target's user appended.
            Dim channels As New ServiceModel.ChannelFactory(Of DBResponder.Contracts.IDBResponder)(New ServiceModel.BasicHttpBinding(), New ServiceModel.EndpointAddress(serviceAddress))
            Assert.Equal("DOC 4712|T7|T7", channels.CreateChannel().Response("4712|T7"))
            channels.Close()
            Assert.Equal("4712|T7", NextMessage().data)

            ' Other types and messages pass through unchanged.
            Assert.Equal("DOC x", client.SendRequest(3003, "x"))
            Assert.Equal(3003, NextMessage().type)
            Assert.Equal("", client.SendMessage(3544, "note"))
            m = NextMessage()
            Assert.IsType(Of Message)(m)
            Assert.Equal("note", m.data)
            Assert.Empty(errors)
        Finally
            responderHost.Close()
            connectorHost.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UnreachableConnectorHostIsReportedAsAnSqlError()
        Dim connectorAddress As New Uri(String.Format("net.tcp://127.0.0.1:{0}/Connector", FreePort()))
        Dim serviceAddress As New Uri(String.Format("http://127.0.0.1:{0}/DBResponder", FreePort()))
        Dim responderHost As New DBResponder.Core.ServiceHost(serviceAddress, connectorAddress, AddressOf OnResponderError, connectorTimeOut:=5000)
        responderHost.Open()
        Try
            Dim client As New DBResponder.Core.Client(serviceAddress, AddressOf OnResponderError, timeOut:=20000)
            Assert.StartsWith("#sql-error", client.Response2(1))
        Finally
            responderHost.Close()
        End Try
    End Sub

End Class
