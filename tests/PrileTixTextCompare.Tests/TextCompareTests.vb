Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports EntityStore.Contracts
Imports ObjectFactory.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports Xunit

''' <summary>
''' Runs in an application domain of the output folder, so that the plug-in controller sees that
''' folder as the program's folder (under the runner, the entry assembly is the runner's).
''' </summary>
Public Class TextCompareHost
    Inherits MarshalByRefObject

    Private ReadOnly _appDir As String = Path.GetDirectoryName(GetType(TextCompareHost).Assembly.Location)
    Private ReadOnly _config As New FileInfo(Path.Combine(_appDir, "PrileTixTextCompare.Tests.config.xml"))
    Private _factory As IObjectFactory
    Private _core As ICore

    ''' <summary>Stands in for the host's main form: hands out the program's Core, answers every other call with Nothing.</summary>
    Private Class HostStandIn
        Inherits RealProxy
        Private ReadOnly _owner As TextCompareHost
        Public Sub New(type As Type, owner As TextCompareHost)
            MyBase.New(type)
            _owner = owner
        End Sub
        Public Overrides Function Invoke(msg As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
            Dim methodCall = DirectCast(msg, IMethodCallMessage)
            Dim value As Object = If(methodCall.MethodName = "get_Core", _owner._core, Nothing)
            Return New ReturnMessage(value, Nothing, 0, methodCall.LogicalCallContext, methodCall)
        End Function
    End Class

    Private Function Describe(ex As Exception) As String
        Dim frame = ex.StackTrace.Split({vbLf}, StringSplitOptions.None).First(Function(l) l.Contains("PrileTix.TextCompare."))
        Return ex.GetType().Name & " at " & frame.Trim().Split("("c)(0).Replace("at ", "").Trim()
    End Function

    ''' <summary>As the program starts: ObjectFactory.dll created by reflection, its mappings, Core, the plug-in controller.</summary>
    Private Function StartProgram(storeDir As String) As IPluginController
        _factory = DirectCast(Assembly.LoadFrom(Path.Combine(_appDir, "ObjectFactory.dll")).CreateInstance("ObjectFactory.Factory"), IObjectFactory)
        _factory.LoadMappings(_config)
        Dim notifier = DirectCast(New HostStandIn(GetType(INotifier), Me).GetTransparentProxy(), INotifier)
        Dim tracer = DirectCast(New HostStandIn(GetType(IInitTracer), Me).GetTransparentProxy(), IInitTracer)
        Dim allUsers = _factory.Resolve(Of IEntityStore)("EntityStore", New DirectoryInfo(storeDir))
        _core = _factory.Resolve(Of ICore)("Core", _config, _factory, notifier, tracer, allUsers)
        Dim users = New PrileTix.Core.UserSettings(_factory.Resolve(Of IEntityStore)("EntityStore", New DirectoryInfo(storeDir)))
        Dim settings As New PrileTix.Core.Settings(_config, _factory, allUsers, users, storeDir)
        Dim controller As IPluginController = New PrileTix.Core.PluginController(_appDir, _factory, notifier, settings)
        controller.Load(_factory, notifier)
        Return controller
    End Function

    ''' <summary>
    ''' Loads the plug-ins from the shipped config.gplugin and runs the plug-in's start as the host
    ''' does (Initialize, AfterInit); returns what each step gave.
    ''' </summary>
    Public Function CreatePlugin(storeDir As String) As String()
        Dim controller = StartProgram(storeDir)
        Dim tag = DirectCast(_factory.Mappings("-41247523").Tag, IMappingExtensions)
        Dim plugin = controller.Plugin("-41247523")
        Dim result As New List(Of String) From {tag.Description & "|" & tag.HasGUI & "|" & tag.IsLoaded, plugin.GetType().FullName,
                                               DirectCast(plugin, PrileTix.TextCompare.Contracts.ITextCompare).Description}
        plugin.Initialize(False)
        result.Add(CStr(Directory.Exists(Path.Combine(Path.GetTempPath(), "TextCompare"))))
        Try
            plugin.AfterInit()
            result.Add("AfterInit passed")
        Catch ex As Exception
            result.Add(Describe(ex))
        End Try
        ' The compare service and the importer were resolved before the settings (the plug-in's mappings).
        result.Add(CStr(_factory.Mappings("priletix.textcompare.controls.diffhelper.icompare").Instance IsNot Nothing) & "|" &
                   CStr(_factory.Mappings("priletix.import.import").Instance IsNot Nothing))
        result.Add(CStr(plugin.IsInit) & "|" & CStr(DirectCast(plugin, PrileTix.TextCompare.Contracts.ITextCompare).Settings Is Nothing))
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' The step by which the plug-in's settings build the templates from the Templates file beside
    ''' the plug-in: the compare plug-in, as the settings resolve it, asked for the templates object.
    ''' </summary>
    Public Function BuildTemplates(storeDir As String) As String()
        StartProgram(storeDir)
        Dim compare = CType(_factory.Resolve(Of IPlugin)("de.RIB.PrileTix.Plugin", _factory), ICompare)
        Dim templates = compare.GetObject(Of ITemplates)(_factory, _factory, "PrileTix.TextCompare.Settings", New DirectoryInfo(_appDir), IntPtr.Zero)
        Dim names = XDocument.Load(Path.Combine(_appDir, "Templates")).Root.Descendants("Templates").Descendants("Template").Select(Function(x) x.Attribute("name").Value)
        Return {compare.GetType().FullName, CStr(templates Is Nothing), String.Join(",", names)}
    End Function

    ''' <summary>Batch mode as the program runs it: the command file's mappings loaded, CommandWorker resolved and run.</summary>
    Public Function RunBatch(storeDir As String, oldFile As String, newFile As String) As String
        _factory = DirectCast(Assembly.LoadFrom(Path.Combine(_appDir, "ObjectFactory.dll")).CreateInstance("ObjectFactory.Factory"), IObjectFactory)
        _factory.LoadMappings(_config)
        Dim commandFile As New FileInfo(Path.Combine(storeDir, "compare.xml"))
        File.WriteAllText(commandFile.FullName,
            "<configuration><Config>" &
            "<m location=""" & _appDir & "/PrileTixTextCompare.dll"" objecttype=""ICommandWorker"" mapto=""PrileTix.TextCompare.CommandWorker"" key=""CommandWorker"" singleton=""False"" />" &
            "<m location=""" & _appDir & "/ConfigReader.dll"" objecttype=""IConfigReader"" mapto=""ConfigReader.Reader"" key=""ConfigReader.ConfigReader"" singleton=""False"" />" &
            "<m location=""" & _appDir & "/PrileTixTextCompare.dll"" objecttype=""IPlugin"" mapto=""PrileTix.TextCompare.TextCompare"" key=""PrileTix.TextCompare.TextCompare"" singleton=""True"" />" &
            "</Config><UnitTest_TextCompare>" &
            "<add name=""OldVersion"" value=""" & oldFile & """/><add name=""NewVersion"" value=""" & newFile & """/>" &
            "</UnitTest_TextCompare></configuration>")
        _factory.LoadMappings(commandFile)
        Dim worker = _factory.Resolve(Of ICommandWorker)("CommandWorker", _factory, commandFile)
        Try
            worker.DoWork(worker, New DoWorkEventArgs(Nothing))
            Return "compared"
        Catch ex As Exception
            Return Describe(ex) & "|" & ex.Message
        End Try
    End Function

End Class

Public Class TextCompareTests
    Implements IDisposable

    Private ReadOnly _appDir As String = Path.GetDirectoryName(GetType(TextCompareTests).Assembly.Location)
    Private ReadOnly _storeDir As String = Path.Combine(Path.GetTempPath(), "ptxtc-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _domain As AppDomain
    Private ReadOnly _host As TextCompareHost

    Public Sub New()
        Directory.CreateDirectory(_storeDir)
        _domain = AppDomain.CreateDomain("PrileTix", Nothing, New AppDomainSetup With {.ApplicationBase = _appDir})
        _host = DirectCast(_domain.CreateInstanceAndUnwrap(GetType(TextCompareHost).Assembly.FullName, GetType(TextCompareHost).FullName), TextCompareHost)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppDomain.Unload(_domain)
        Directory.Delete(_storeDir, True)
    End Sub

    <Fact>
    Public Sub PluginControllerCreatesThePluginFromItsConfig_StartStopsWhereCoreHasNoSettings()
        Dim r = _host.CreatePlugin(_storeDir)
        ' Registered under its Name with the config's description, loaded, and the plug-in class.
        Assert.Equal("TextCompare|True|True", r(0))
        Assert.Equal("PrileTix.TextCompare.TextCompare", r(1))
        Assert.Equal("TextCompare", r(2))
        ' Initialize reads the plug-in's config file and makes its temp folder.
        Assert.Equal("True", r(3))
        ' AfterInit resolves the compare service and the importer, then stops in the settings:
        ' Core's init ends at its blank security key, so Core.Settings (the settings store) is Nothing.
        Assert.Equal("NullReferenceException at PrileTix.TextCompare.Settings..ctor", r(4))
        Assert.Equal("True|True", r(5))
        ' Nothing got past the licence: the plug-in is not initialised and holds no settings.
        Assert.Equal("False|True", r(6))
    End Sub

    <Fact>
    Public Sub Templates_TheCompareServiceGivesNoTemplatesObject_HiddenTypeTokens()
        Dim r = _host.BuildTemplates(_storeDir)
        Assert.Equal("PrileTix.Compare.Compare", r(0))
        ' Compare.GetObject matches type names against hidden tokens: no templates object comes back.
        Assert.Equal("True", r(1))
        ' The shipped Templates file holds the templates below its root, as Templates reads them.
        Assert.Equal("Leistungsverzeichnis_mit_Loesung,Teilleistungsvergabe_ohne_Mengen,Vorlage,Literatur,Prüfprofil", r(2))
    End Sub

    <Fact>
    Public Sub BatchMode_TheSectionNameWithASpaceMatchesNoElement_NoFileIsNamed()
        Dim oldFile = Path.Combine(_storeDir, "old.x83")
        Dim newFile = Path.Combine(_storeDir, "new.x83")
        File.WriteAllText(oldFile, "<GAEB/>")
        File.WriteAllText(newFile, "<GAEB/>")
        ' The worker reads section "UnitTest TextCompare", which no XML element can be named, so it
        ' gets the empty default for OldVersion: FileInfo("") refuses the empty path, before any
        ' plug-in is resolved.
        Assert.Equal("ArgumentException at PrileTix.TextCompare.CommandWorker.Work_Compare|The specified path is not of a legal form (empty).", _host.RunBatch(_storeDir, oldFile, newFile))
    End Sub

End Class
