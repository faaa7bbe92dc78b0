Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks
Imports UpdateManager.Components
Imports Xunit

Public Class UpdateCheckTests

    Private Shared ReadOnly Product As New Guid("6f1c2a4e-9b3d-4e57-a1c8-0d2f3b4c5a69")
    Private Shared ReadOnly Updater As String = Path.Combine(Path.GetDirectoryName(GetType(UpdateCheckTests).Assembly.Location), "UpdateManager.exe")

    Private Const CatalogXml As String =
        "<catalog><product><PrileTix id=""6f1c2a4e-9b3d-4e57-a1c8-0d2f3b4c5a69""/></product>" &
        "<update><update version=""1.1.0.0"" release=""true"">http://127.0.0.1/setup-1.1.exe<changes>fixes</changes></update></update></catalog>"

    <Fact>
    Public Sub UpdateCommandChecksTheCatalogAtItsUrl()
        Dim port As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim address As New Uri("http://127.0.0.1:" & port & "/updates/catalog.xml")

        Using listener As New HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/updates/")
            listener.Start()
            Dim served = Task.Run(Function()
                                      Dim context = listener.GetContext()
                                      Dim body = Encoding.UTF8.GetBytes(CatalogXml)
                                      context.Response.OutputStream.Write(body, 0, body.Length)
                                      context.Response.Close()
                                      Return context.Request.Url.AbsolutePath
                                  End Function)

            Dim command As New CommandBuilder(Product, New Version(1, 0, 0, 0), address, True, Updater)
            Assert.Equal("-id=" & Product.ToString() & " -v=1.0.0.0 -uri=" & address.ToString() & " -o=True", command.ToString())

            Assert.Equal(2, UpdateWorker.Start(command))
            Assert.Equal("/updates/catalog.xml", served.Result)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateAddressIsTheUnescapedText()
        Dim item As New Update(XElement.Parse("<update version=""1.1.0.0"" release=""true"">http://127.0.0.1/get?f=setup&amp;v=1.1<changes>fixes</changes></update>"))
        Assert.Equal("http://127.0.0.1/get?f=setup&v=1.1", item.Address)
    End Sub

    <Fact>
    Public Sub CommandRefusesAMissingUpdater()
        Assert.Throws(Of ArgumentException)(Function() New CommandBuilder(Product, New Version(1, 0), New Uri("http://127.0.0.1/"), True, Updater & ".missing"))
    End Sub

End Class
