' Console entry point that builds an object factory from a reflection-loaded assembly and an XML
' settings file, then resolves a logger, parsed command-line options and a core object from it.
' Main stops any running Windows service with the configured name and initializes the core,
' passing PortFinder1 as its port-choosing callback. It then polls a shared exit flag, which a
' failed initialization or the core's error event sets. Afterwards it restarts the service if its
' status could be read, and it disposes the core in the Finally block.
Option Explicit On
Option Strict On

Imports ClientService.Contracts
Imports ObjectFactory
Imports ObjectFactory.Contracts
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation

Module ServiceLauncher

#Region " Declarations "

    Private _llsFile As FileInfo = Nothing
    Private _factory As IObjectFactory = Nothing
    Private _core As ICore = Nothing
    Private _log As log4net.ILog = Nothing
    ''' <summary>
    ''' Set by Core_OnCanceledByError or by a False return from Initialize, and polled by Main's
    ''' wait loop every 100 ms.
    ''' </summary>
    Private _exitOnNextCheck As Boolean = False
    ''' <summary>
    ''' Next candidate port, seeded from Settings.ServicePort. It is kept between PortFinder1 calls
    ''' and only ever grows.
    ''' </summary>
    Private _portIncremental As Integer = 0
    Private _impersonate As Security.Contracts.IImpersonation = Nothing
    Private _options As ICmdOptions = Nothing

#End Region

#Region " Functions "

    ''' <summary>
    ''' Walks upward from _portIncremental past every port that has an active TCP listener. For
    ''' example, a seed of 8080 with listeners on 8080 and 8081 returns 8082. If the listener query
    ''' throws, the current seed is returned unchecked.
    ''' </summary>
    Private Function PortFinder1(ByVal settings As ISettings) As Integer
        Try
            Dim activeTcpListeners As IPEndPoint() = IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners()
            Dim endPoint As IPEndPoint = activeTcpListeners.Where(Function(E) E.Port = _portIncremental).FirstOrDefault
            While endPoint IsNot Nothing
                _portIncremental += 1
                endPoint = activeTcpListeners.Where(Function(E) E.Port = _portIncremental).FirstOrDefault
            End While
            Return _portIncremental
        Catch
            _log.Warn($"Failed while looking for a free TCP port, starting port: {_portIncremental.ToString} trying to use it.")
            Return _portIncremental
        End Try
    End Function

    ''' <summary>
    ''' Reads keys until Enter without echoing them, printing an asterisk for each key and appending
    ''' its KeyChar, so Backspace and other control keys are appended too. Any console failure
    ''' yields an empty string.
    ''' </summary>
    Private Function PortFinder2() As String
        Try
            Dim p As String = String.Empty
            Dim keyInfo As ConsoleKeyInfo = Console.ReadKey(True)
            While keyInfo.Key <> ConsoleKey.Enter
                Console.Write("*")
                p &= keyInfo.KeyChar
                keyInfo = Console.ReadKey(True)
            End While
            Return p
        Catch
            _log.Warn("User input failed, retuning empty string")
            Return String.Empty
        End Try
    End Function

#End Region

#Region " Methods "

    <STAThread()>
    Public Sub Main(ByVal args As String())
        Try
            ' The settings file must sit beside the executable. Without it nothing else is set up,
            ' and the outer Catch writes to the console because _log is still Nothing.
            _llsFile = New FileInfo(My.Application.Info.DirectoryPath & "\LocalLoadSettings.xml")
            If Not _llsFile.Exists Then Throw New IOException($"File={_llsFile.FullName} not found.")
            Dim log4netFile As New FileInfo(My.Application.Info.DirectoryPath & "\Log4Net.xml")

            log4net.Config.XmlConfigurator.Configure(log4netFile)
            Dim objectAssembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(My.Application.Info.DirectoryPath, StringTable.bs(-1326730826)))
            Dim factoryObj As Object = objectAssembly.CreateInstance(GetType(ObjectFactory.Factory).FullName, True, Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing)
            _factory = CType(factoryObj, ObjectFactory.Contracts.IObjectFactory)

            _factory.AddMapping(Of log4net.ILog)(StringTable.bs(-1326730834),
                                                 StringTable.bs(-1326730878),
                                                 "GetLoggerWithType",
                                                 False)
            ' The factory is made current before LoadMappings and before the shared
            ' Factory.GetObject calls below.
            ObjectFactory.Factory.CurrentFactory(_factory)
            _factory.LoadMappings(_llsFile)

            _log = ObjectFactory.Factory.GetObject(Of log4net.ILog)("GetLoggerWithType", GetType(ServiceLauncher), 2)
            _options = ObjectFactory.Factory.GetObject(Of ICmdOptions)(_log, StringTable.bs(-1326730939), True)


            ' Parsing fills the resolved options object in place, and the parser's return value is
            ' not checked.
            CommandLine.Parser.Default.ParseArguments(args, _options)

            If _options.Enabled AndAlso _options.RunConfig Then
                DirectCast(log4net.LogManager.GetRepository(), log4net.Repository.Hierarchy.Hierarchy).Root.Level = log4net.Core.Level.Info
            End If

            _core = ObjectFactory.Factory.GetObject(Of ICore)(_log, StringTable.bs(-1326730951), _factory, _llsFile)

            _portIncremental = _core.Settings.ServicePort

            _log.Debug($"Initializing {NameOf(ICore)}.")
            AddHandler _core.OnCanceledByError, AddressOf Core_OnCanceledByError

            Dim svcName As String = _core.Settings.ServiceName
            Using svc As ServiceProcess.ServiceController = New ServiceProcess.ServiceController(svcName)
                ' Stays 0 (Nothing) when reading Status throws, for example when no such service
                ' exists. ServiceControllerStatus has no zero member, so the restart check below
                ' relies on this.
                Dim svcStatus As ServiceProcess.ServiceControllerStatus = Nothing
                Try
                    svcStatus = svc.Status
                Catch : End Try
                If svcStatus = ServiceProcess.ServiceControllerStatus.Running Then
                    svc.[Stop]()
                    ' Stop does not wait for the Stopped state, so a fixed two-second pause
                    ' follows it.
                    Threading.Thread.Sleep(2000)
                    _log.Debug(StringTable.bs(-1326731000) & svcName & StringTable.bs(-1326730501) & _portIncremental.ToString & StringTable.bs(-1326730539))
                End If
                _log.Debug("Creating ClientService.Core.")
                ' A False return from Initialize sets the flag at once, so the wait loop below
                ' exits on its first check.
                _exitOnNextCheck = Not (_core).Initialize(False, AddressOf PortFinder1, _options)
                If Not _options.RunConfig Then
                    ' Without RunConfig, the process blocks here until the error event handler
                    ' sets the flag.
                    While Not _exitOnNextCheck
                        Threading.Thread.Sleep(100)
                        _exitOnNextCheck = _exitOnNextCheck OrElse _options.RunConfig
                    End While
                End If

                ' Restarts only if the status was readable at startup and the service is not
                ' running now. This covers a service stopped above as well as one that was already
                ' stopped.
                If svcStatus <> Nothing AndAlso svc.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                    Try
                        svc.Start()
                        Threading.Thread.Sleep(2000)
                        _log.Info(StringTable.bs(-1326730585) & svcName & StringTable.bs(-1326730501) & _portIncremental.ToString & StringTable.bs(-1326730577))
                        Threading.Thread.Sleep(TimeSpan.FromSeconds(1))
                    Catch ex As Exception
                        _log.Debug(ex.Message)
                    End Try
                End If
            End Using

            If _options.Verify Then
                Console.WriteLine()
                Threading.Thread.Sleep(1000)
                _exitOnNextCheck = True
            End If

        Catch ex As Exception
            If _log IsNot Nothing Then
                _log.Fatal(ex.Message, ex)
            Else
                Console.WriteLine(ex.Message)
            End If
            Console.WriteLine()
            Threading.Thread.Sleep(1000)
        Finally
            ' Runs on both success and failure, so a created core is disposed even after an
            ' exception.
            If _core IsNot Nothing Then
                _core.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the core's error event: it logs the message and ends Main's wait loop on its
    ''' next 100 ms poll.
    ''' </summary>
    Private Sub Core_OnCanceledByError(ByVal obj As Exception)
        _log.Fatal(obj.Message)
        _exitOnNextCheck = True
    End Sub

#End Region

End Module
