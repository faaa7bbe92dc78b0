Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

Public Class RegisterTests

    ''' <summary>Starts the register program as its program start does, in this process, on its own thread.</summary>
    Private Shared Function Start(ParamArray args As String()) As Thread
        Dim program = Assembly.Load("ClientServiceRegister")
        Dim runner As New Thread(Sub() program.EntryPoint.Invoke(Nothing, New Object() {args}))
        runner.SetApartmentState(ApartmentState.STA)
        runner.Start()
        Return runner
    End Function

    <Fact>
    Public Sub UnreachableServiceIsReportedUnlessSilent()
        ' A port on this machine where nothing listens.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()

        ' The program looks for ClientService\ClientServiceCore.xml (the service's settings) under the program files folder,
        ' which Mono gives as "", so the folder is taken from the current directory.
        Dim dir = Path.Combine(Path.GetTempPath(), "csreg-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "ClientService"))
        File.WriteAllText(Path.Combine(dir, "ClientService", "ClientServiceCore.xml"),
                          "<configuration><System><add Name=""ServicePort"" value=""" & port & """/></System></configuration>")
        Dim previous = Environment.CurrentDirectory
        Environment.CurrentDirectory = dir
        Try
            Dim silent = Start("-n", "PrileTix", "-s")
            Assert.True(silent.Join(30000))
            Assert.Equal(0, Application.OpenForms.Count)

            Dim reported = Start("-n", "PrileTix")
            Dim box As Form = Nothing
            For i = 1 To 300
                If Application.OpenForms.Count > 0 Then box = Application.OpenForms(0) : Exit For
                Thread.Sleep(100)
            Next
            Assert.NotNull(box)
            Assert.Equal("ClientService-Register", box.Text)
            box.Invoke(Sub() box.Close())
            Assert.True(reported.Join(30000))
        Finally
            Environment.CurrentDirectory = previous
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
