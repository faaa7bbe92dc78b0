' Hosts the client core as a Windows service. The constructor first checks for the XML core config
' beside the executable and configures log4net. It then loads the object factory from
' ClientService.dll, registers a logger mapping, and resolves the logger, core and command options
' through that factory. OnStart initializes the core with those options. OnStop and the core's
' error event both end with the core disposed and the cancel flag set. OnStart relies on _Core,
' _Log and _CmdOptions, which the constructor must have resolved.
Imports System.Configuration.Install
Imports System.ServiceProcess.ServiceBase
Imports System.Threading
Imports log4net
Imports System.IO
Imports System.Reflection
Imports System
Imports ClientService.Contracts
Imports ObjectFactory.Contracts
Imports ObjectFactory

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class [Service]
    Inherits System.ServiceProcess.ServiceBase

#Region ":: FIELDS"

    ''' <summary>
    ''' Required by the Component Designer
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Core configuration file in the executable's directory; its existence is checked before any
    ''' other setup runs.
    ''' </summary>
    Private _ConfigFile As FileInfo = Nothing

    Private _ObjectFactory As IObjectFactory = Nothing

    Private _Core As ICore = Nothing

    Private _CmdOptions As ICmdOptions = Nothing

    ''' <summary>
    ''' Logger
    ''' </summary>
    Private _Log As ILog = Nothing

    ''' <summary>
    ''' Set to True both when the service stops and when the core reports a fatal error.
    ''' </summary>
    Private _CanceledByError As Boolean = False

    Private _Thread As System.Threading.Thread = Nothing

#End Region

#Region ":: CONSTRUCTOR"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Try
            _ConfigFile = New FileInfo(My.Application.Info.DirectoryPath & "\ClientServiceCore.xml")

            ' A missing config aborts construction with an IOException before log4net is
            ' configured, so this failure never reaches the log.
            If Not _ConfigFile.Exists Then
                Throw New IOException("Configị " & _ConfigFile.FullName & " не найден")
            End If

            log4net.Config.XmlConfigurator.Configure(New FileInfo(My.Application.Info.DirectoryPath & "\log4net.config"))

            'ЗАГРУЗКА  С ПРИМЕНИЕНИЕМ ТОЛЬКО ЗАГРУЖАЕМОГО  ПУТИ
            Dim clientServiceAssembly As Assembly = LoadAssemblyFrom(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ClientService.dll"))
            ' The factory is created inside the assembly loaded from the executable's directory,
            ' looked up by the full name of the referenced Factory type, ignoring case.
            _ObjectFactory = CType(clientServiceAssembly.CreateInstance(GetType(Factory).FullName, True, BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), ObjectFactory.Contracts.IObjectFactory)

            ' The logger mapping is added by hand before the file mappings load, so the "Log" key
            ' resolved below points to the logger class in Log4ViewWrapper.dll.
            _ObjectFactory.AddMapping(Of log4net.ILog)(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Log4ViewWrapper.dll"), "Log4ViewWrapper.ClientServiceLogger", "Log", False)
            SetFactory(_ObjectFactory)
            _ObjectFactory.LoadMappings(_ConfigFile)
            ' The logger is resolved only after SetFactory and LoadMappings, and each later
            ' Resolve call receives it as its first argument.
            _Log = Resolve(Of log4net.ILog)("Log", New Object() {GetType(Service), 50})
            _Log.Debug("_ConfigFile=" & _ConfigFile.FullName)
            _Log.Debug("_ObjectFactory=" & (_ObjectFactory IsNot Nothing).ToString)
            ' The core gets the same factory and config file, and its cancel event is hooked at
            ' once.
            _Core = Resolve(Of ClientService.Contracts.ICore)(_Log, "Core", New Object() {_ObjectFactory, _ConfigFile})
            'ОТМЕНА СЕРВИСА ПРИ ОШИБКЕ
            AddHandler _Core.OnCanceledByError, AddressOf Core_OnCanceledByError
            _Log.Debug("_Core=" & (_Core IsNot Nothing).ToString)

            _CmdOptions = Resolve(Of ICmdOptions)(_Log, "Options", New Object() {False})
            _Log.Debug("_CmdOptions=" & (_CmdOptions IsNot Nothing).ToString)
        Catch
            Throw
        End Try

    End Sub

#End Region

#Region ":: DISPOSABLE"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

            ' Only designer components are disposed here; the base Dispose runs in Finally even if
            ' that step throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region ":: METHODS"

    ''' <summary>
    ''' The main entry point for the process
    ''' </summary>
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New [Service]}

        ' Run blocks for the life of the service and dispatches start and stop requests to this
        ' single instance.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = ""
    End Sub

    ''' <summary>
    ''' Method to execute while the service is running
    ''' </summary>
    ''' <param name="args"></param>
    Protected Overrides Sub OnStart(ByVal args() As String)

        Try

            ' A False result from Initialize is only logged as a warning, and the service keeps
            ' running.
            Dim Result As Boolean = _Core.Initialize(True, Nothing, _CmdOptions)
            _Log.Debug("_Core.Initialize=" & Result.ToString)
            _Log.Debug("AssemblyVersion=" & GetAssemblyVersion())
            If Not Result Then _Log.Warn("Не удалось сконфигурировать службу")
        Catch ex As Exception
            _Log.Error(ex.Message)
            ' After a failure the core is disposed and released, and the start is reported as failed.
            If _Core IsNot Nothing Then _Core.Dispose()
            _Core = Nothing
            Throw
        End Try
    End Sub

    Private Function GetAssemblyVersion() As String
        Try
            Return System.Reflection.Assembly.GetExecutingAssembly.FullName.Split(","c)(1).Split("="c)(1)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Method to execute when the service is processing a "stop control"
    ''' </summary>
    Protected Overrides Sub OnStop()

        Try

            If _Core IsNot Nothing Then
                _Core.Dispose()
                _Core = Nothing
            End If

            _CanceledByError = True

            ' Returning inside Try still runs Finally, so the stop message is logged on every
            ' path.
            Return
        Catch ex As Exception
            _Log.Error(ex.Message, ex)
        Finally
            _Log.Debug("Service has been stoped")
        End Try

    End Sub

    ''' <param name="ex"></param>
    Private Sub Core_OnCanceledByError(ByVal ex As Exception)

        _Log.Fatal(ex.Message)
        _CanceledByError = True
        ' Stop goes through the normal ServiceBase shutdown, which calls OnStop and so disposes
        ' the core.
        Me.Stop()

    End Sub

    Private Sub Looking4StopTheService()

        'ПОДОЖДАТЬ
        System.Threading.Thread.Sleep(3000)
        'ПРОВЕРИМ ЕСТЬ ЛИФАЙЛ СИГНАЛ СЛУЖБЕ ОБ ОСТАНОВКИ
        Try
            ' If the Stop file is missing, this read throws, and the catch below logs that as an
            ' error rather than as "no signal".
            Dim File4StopDATA As String = System.IO.File.ReadAllText(My.Application.Info.DirectoryPath + "\Stop")

            If File4StopDATA.Contains("STOP") Then
                Using ServiceController As New System.ServiceProcess.ServiceController("Dataflow Universal Client Service")
                    ' When the file contains STOP, the service is paused through its controller,
                    ' not stopped.
                    ServiceController.Pause()
                    _Log.Warn("ОБНАРУЖЕН ФАЙЛ-СИГНАЛ ОБ ОСТАНОВКЕ СЛУЖБЫ: " + File4StopDATA)
                End Using
            Else
                _Log.Debug("НЕ ОБНАРУЖЕН ФАЙЛ-СИГНАЛ ОБ ОСТАНОВКЕ СЛУЖБЫ")
            End If
        Catch ex As Exception
            _Log.Error(ex.Message)
        End Try


    End Sub

#End Region

End Class
