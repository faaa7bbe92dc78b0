Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' Runs the client service as its start command does (mono-service, in the foreground) from the
''' shipped files of the output folder, in a working folder of its own.
''' </summary>
Public Class RunningService
    Implements IDisposable

    Public Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(RunningService).Assembly.Location)
    Public ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "cssvc-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Private ReadOnly _service As Process

    Public Sub New()
        Directory.CreateDirectory(WorkDir)
        Port = CInt(New ConfigReader.Reader(New FileInfo(Path.Combine(OutDir, "ClientServiceCore.xml"))).GetValue("System", "ServicePort", "0"))
        _service = Run("mono-service", WorkDir, "--debug", "-l:" & Path.Combine(WorkDir, "service.lock"), Path.Combine(OutDir, "ClientServiceService.exe"))
        For i = 1 To 600
            Try
                Using probe As New TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
        ' The workers are taken up right after the port opens.
        Thread.Sleep(2000)
    End Sub

    Public Shared Function Run(program As String, dir As String, ParamArray args As String()) As Process
        Dim info As New ProcessStartInfo(program, String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_PATH") = OutDir
        Return Process.Start(info)
    End Function

    Public Function Request(type As Integer, data As String) As String
        Dim client As New TCPIPConnector.Client
        client.Connect(Port, "", 0, 20000)
        Return client.SendRequest(type, data)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _service.HasExited Then _service.Kill()
        _service.WaitForExit(10000)
        Directory.Delete(WorkDir, True)
    End Sub
End Class

Public Class ClientServiceTests
    Implements IClassFixture(Of RunningService)

    Private ReadOnly _service As RunningService

    Public Sub New(service As RunningService)
        _service = service
    End Sub

    <Fact>
    Public Sub ServiceDiscoversItsWorkersAndAnswersTheirStatus()
        Dim workers = Directory.GetDirectories(RunningService.OutDir).
            SelectMany(Function(d) Directory.GetFiles(d, "ClientService.*.xml").Take(1)).
            Select(Function(f) XDocument.Load(f).Descendants("Workers").First()).ToList()
        Assert.NotEmpty(workers)
        For Each worker In workers
            Dim id = CInt(worker.Attribute("ID"))
            Assert.Equal("Service: " & worker.Attribute("Class").Value & " Type: " & id & " IsInit: True", _service.Request(id, ""))
        Next
    End Sub

    <Fact>
    Public Sub RegisterAddsAndUnregisterRemovesTheApplication()
        ' The register program finds the service's settings in ClientService\ under the program
        ' files folder, which Mono gives as "": the current folder.
        Dim dir = Path.Combine(_service.WorkDir, "register")
        Directory.CreateDirectory(Path.Combine(dir, "ClientService"))
        File.Copy(Path.Combine(RunningService.OutDir, "ClientServiceCore.xml"), Path.Combine(dir, "ClientService", "ClientServiceCore.xml"))
        Dim marker = Path.Combine(_service.WorkDir, "DORROLIO.PMD", "Workflow", "PtxApp.tns")
        Dim register = Path.Combine(RunningService.OutDir, "ClientServiceRegister.exe")

        Assert.True(RunningService.Run("mono", dir, register, "-n", "PtxApp", "-s").WaitForExit(60000))
        Assert.True(File.Exists(marker))
        Assert.Equal("PtxApp", _service.Request(0, "list"))

        Assert.True(RunningService.Run("mono", dir, register, "-u", "-n", "PtxApp", "-s").WaitForExit(60000))
        Assert.False(File.Exists(marker))
        Assert.Null(_service.Request(0, "list"))
    End Sub

    <Fact>
    Public Sub LauncherStopsAndSaysSoWhenItsSettingsAreMissing()
        Dim dir = Path.Combine(_service.WorkDir, "launcher")
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(RunningService.OutDir, "App.exe"), Path.Combine(dir, "App.exe"))
        Dim launcher = RunningService.Run("mono", dir, Path.Combine(dir, "App.exe"))
        Dim output = launcher.StandardOutput.ReadToEnd()
        Assert.True(launcher.WaitForExit(60000))
        Assert.Contains("File=" & Path.Combine(dir, "LocalLoadSettings.xml") & " not found.", output)
    End Sub

End Class
