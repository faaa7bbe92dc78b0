Imports System.IO
Imports System.Text
Imports System.Threading
Imports Xunit

''' <summary>
''' The client service as its start command runs it (mono-service, in the foreground), from the
''' shipped files of the output folder, with the workers it discovers there.
''' </summary>
Public Class ServiceWithWorkers
    Implements IDisposable

    Public Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(ServiceWithWorkers).Assembly.Location)
    Private ReadOnly _workDir As String = Path.Combine(Path.GetTempPath(), "csworkers-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _port As Integer
    Private ReadOnly _service As Process

    Public Sub New()
        Directory.CreateDirectory(_workDir)
        _port = CInt(New ConfigReader.Reader(New FileInfo(Path.Combine(OutDir, "ClientServiceCore.xml"))).GetValue("System", "ServicePort", "0"))
        Dim info As New ProcessStartInfo("mono-service", String.Format("--debug ""-l:{0}"" ""{1}""", Path.Combine(_workDir, "service.lock"), Path.Combine(OutDir, "ClientServiceService.exe"))) With {
            .WorkingDirectory = _workDir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("MONO_PATH") = OutDir
        _service = Process.Start(info)
        _service.BeginOutputReadLine()
        _service.BeginErrorReadLine()
        ' The workers are started once the port answers their status as initialised.
        Dim until = Now.AddSeconds(60)
        While Now < until AndAlso Not Request(6000, "").EndsWith("IsInit: True")
            Thread.Sleep(200)
        End While
    End Sub

    Public Function Request(type As Integer, data As String) As String
        Try
            Dim client As New TCPIPConnector.Client
            client.Connect(_port, "", 0, 30000)
            ' The port opens before the workers are loaded; until then a request gets no answer line.
            Return If(client.SendRequest(type, data), String.Empty)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _service.HasExited Then _service.Kill()
        _service.WaitForExit(10000)
        Directory.Delete(_workDir, True)
    End Sub
End Class

Public Class WorkerTests
    Implements IClassFixture(Of ServiceWithWorkers)

    ' The WCF worker's error prefix is a hidden string; its stand-in gives the id's digits.
    Private Const ErrorPrefix As String = "-399863841"
    Private ReadOnly _service As ServiceWithWorkers

    Public Sub New(service As ServiceWithWorkers)
        _service = service
    End Sub

    ''' <summary>
    ''' Registration (6585), start (6592) and licence information (6596) are authorised through the
    ''' worker registered as "Service", the WCF worker, whose answer comes back: here its refusal of
    ''' a request that names no licence module.
    ''' </summary>
    <Fact>
    Public Sub LicenceRequestsAreAuthorisedThroughTheWcfWorker()
        For Each type In {6585, 6592, 6596}
            Assert.StartsWith(ErrorPrefix, _service.Request(type, "<Client/>"))
        Next
    End Sub

    ''' <summary>
    ''' The answer requests refuse: 6609 because the clock is past the worker's fixed date, 6610
    ''' because the data is no question card the worker can open.
    ''' </summary>
    <Fact>
    Public Sub AnswerRequestsRefuseWhereTheChecksRefuse()
        Assert.Equal("{ Error: ""Ошибка при получении определяющего параметра"" }", _service.Request(6609, "<Client/>"))
        Assert.Equal("{ Error: ""Ошибка при обработке лицензии: ""}", _service.Request(6610, "<Client/>"))
    End Sub

    ''' <summary>
    ''' A client file for the licence module goes over WSHttp to the licence server at the URL of the
    ''' worker's settings (127.0.0.1): while no server answers there, the worker reports the failed
    ''' call with its error prefix; with the project's licence server hosted there from its shipped
    ''' settings, the request reaches DBResponder, which refuses it with the hex-coded stack of its
    ''' failed SQL Server connection.
    ''' </summary>
    <Fact>
    Public Sub ClientFileIsForwardedToTheLicenceServerWhichRefusesIt()
        Dim request = "1$<ClientFile Id=""7""/>$LicenceModul.asmx$x$Register"
        Assert.StartsWith(ErrorPrefix, _service.Request(2513, request))
        Dim host = LizenzServiceHost.Program.Open(New FileInfo(Path.Combine(ServiceWithWorkers.OutDir, "ttLSConfig.xml")))
        Try
            Dim reply = _service.Request(2513, request)
            Assert.StartsWith("ERR:", reply)
            Dim stack = Encoding.Default.GetString(Enumerable.Range(0, (reply.Length - 4) \ 2).Select(Function(i) Convert.ToByte(reply.Substring(4 + 2 * i, 2), 16)).ToArray())
            Assert.Contains("DBResponder", stack)
            Assert.Contains("SqlConnection.Open", stack)
        Finally
            host.Close()
        End Try
    End Sub

End Class
