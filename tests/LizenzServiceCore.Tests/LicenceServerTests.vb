Imports System.Net
Imports System.Net.Sockets
Imports System.Xml
Imports Xunit

Public Class LicenceServerTests

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ' The shipped settings, with the service moved to a free port and the SQL host to a closed one.
    Private Shared Function Settings(ByRef serviceUrl As String) As IO.FileInfo
        Dim doc As New XmlDocument()
        doc.Load(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(LicenceServerTests).Assembly.Location), "ttLSConfig.xml"))
        serviceUrl = String.Format("http://127.0.0.1:{0}/LizenzService", FreePort())
        doc.SelectSingleNode("//LSHost/add[@name='ServiceAddress']/@value").Value = serviceUrl
        Dim connection = doc.SelectSingleNode("//LSConfig/add[@name='Connection_String']/@value")
        connection.Value = connection.Value.Replace("127.0.0.1,1433", "127.0.0.1," & FreePort())
        Dim file = IO.Path.GetTempFileName()
        doc.Save(file)
        Return New IO.FileInfo(file)
    End Function

    Private Shared Function Client(serviceUrl As String) As LizenzService.Core.WcfClient
        Return New LizenzService.Core.WcfClient(serviceUrl, "", Nothing, False, TimeSpan.FromSeconds(20), TimeSpan.FromSeconds(20))
    End Function

    <Fact>
    Public Sub LicenceServerAnswersItsClientAndEndsRequestsAtTheSqlConnection()
        Dim serviceUrl As String = Nothing
        Dim file = Settings(serviceUrl)
        Dim host = LizenzServiceHost.Program.Open(file)
        Try
            Using wcf = Client(serviceUrl)
                Dim number = wcf.Responder.GetLicenceNumber()
                Assert.Matches("^[0-9A-Z]{10,}$", number)

                ' No SQL Server here: the request is refused with the hex-coded stack of the
                ' failed connection attempt.
                Dim reply = wcf.Responder.Request(1, "T1", "data")
                Assert.StartsWith("ERR:", reply)
                Dim stack = New GO.Activator.Activator("k").Crypt.Hex2String(reply.Substring(4))
                Assert.Contains("ActivatorConnection.Execute", stack)
                Assert.Contains("SqlConnection.Open", stack)

                Assert.StartsWith("ERR:", wcf.Responder.Request2(1, "T1", "data", "wmi"))
                Assert.StartsWith("ERR:", wcf.Responder.Response("4711"))
                Assert.StartsWith("ERR:", wcf.Responder.Response2(4711))
            End Using
        Finally
            host.Close()
            file.Delete()
        End Try
    End Sub

End Class
