Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Windows.Forms
Imports EntityStore.Contracts
Imports ObjectFactory.Contracts
Imports PrileTix.Contracts
Imports Xunit

''' <summary>
''' Runs in an application domain of the output folder, so that Core and the plug-in controller see
''' that folder as the program's folder (under the runner, the entry assembly is the runner's).
''' </summary>
Public Class CoreHost
    Inherits MarshalByRefObject

    Private ReadOnly _appDir As String = Path.GetDirectoryName(GetType(CoreHost).Assembly.Location)
    Private ReadOnly _config As New FileInfo(Path.Combine(_appDir, "PrileTixCore.Tests.config.xml"))
    Private ReadOnly _tracer As New Tracer()
    Private _factory As IObjectFactory
    Private _core As ICore

    Private Class Tracer
        Implements IInitTracer
        Public Steps As New List(Of String)
        Public Sub SetProgress(value As String) Implements IInitTracer.SetProgress
            Steps.Add("text")
        End Sub
        Public Sub SetProgress(value As Integer) Implements IInitTracer.SetProgress
            Steps.Add("value")
        End Sub
        Public Sub Finished() Implements IInitTracer.Finished
            Steps.Add("Finished")
        End Sub
        Public Sub Aborted() Implements IInitTracer.Aborted
            Steps.Add("Aborted")
        End Sub
    End Class

    ''' <summary>A notifier that answers every call with Nothing.</summary>
    Private Class SilentNotifier
        Inherits RealProxy
        Public Sub New()
            MyBase.New(GetType(INotifier))
        End Sub
        Public Overrides Function Invoke(msg As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
            Dim methodCall = DirectCast(msg, IMethodCallMessage)
            Return New ReturnMessage(Nothing, Nothing, 0, methodCall.LogicalCallContext, methodCall)
        End Function
    End Class

    Private ReadOnly _notifier As INotifier = DirectCast(New SilentNotifier().GetTransparentProxy(), INotifier)

    ' As the program starts: ObjectFactory.dll created by reflection, the mappings from the config.
    Private Function NewFactory() As IObjectFactory
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(_appDir, "ObjectFactory.dll"))
        Dim factory = DirectCast(asm.CreateInstance("ObjectFactory.Factory"), IObjectFactory)
        factory.LoadMappings(_config)
        Return factory
    End Function

    ''' <summary>Creates Core as the program does and returns what its init reported.</summary>
    Public Function CreateCore(storeDir As String) As String()
        _factory = NewFactory()
        Dim baseSettings = _factory.Resolve(Of IEntityStore)("EntityStore", New DirectoryInfo(storeDir))
        _core = _factory.Resolve(Of ICore)("Core", _config, _factory, _notifier, _tracer, baseSettings)
        Dim ex = _core.InnerException
        Return {ex.GetType().Name, ex.Message, String.Join(",", _tracer.Steps),
                CStr(_core.Security Is Nothing AndAlso _core.Settings Is Nothing AndAlso _core.PluginController Is Nothing),
                CStr(_core Is _factory.Resolve(Of ICore)("Core"))}
    End Function

    Public Function Translate(assemblyName As String, key As String, defaultText As String, ParamArray params() As Object) As String
        Return _core.Translate.MsgText(assemblyName, key, defaultText, params)
    End Function

    Public Function TranslateControl(assemblyName As String, controlText As String, defaultText As String) As String
        Using button As New Button With {.Name = "btnOk", .Text = controlText}
            Return _core.Translate.MsgText(assemblyName, button, defaultText, "Text")
        End Using
    End Function

    Public Function ItemType(shortName As String, appendCode As Boolean) As String
        Return _core.GAEB.GetItemTypeLongName(shortName, appendCode)
    End Function

    Public Function LicenceCalls() As String()
        Return {_core.License.StartApp(), _core.License.GetBindings("TextCompare"),
                _core.License.HandeCriticalFunctionCall("GAEBXML"), CStr(_core.License.RegisterUser() Is Nothing),
                CStr(_core.IPClient Is Nothing)}
    End Function

    Private Sub WritePlugin(folder As String, name As String, fileUri As String, fileName As String)
        Dim dir = Directory.CreateDirectory(Path.Combine(_appDir, "plugins", folder))
        File.WriteAllText(Path.Combine(dir.FullName, "config.gplugin"),
            "<configuration><Plugin>" &
            "<add name=""Name"" value=""" & name & """/><add name=""IsOptional"" value=""True""/>" &
            "<add name=""Description"" value=""" & name & " plug-in""/><add name=""HasGUI"" value=""False""/>" &
            "<add name=""FileUri"" value=""" & fileUri & """/><add name=""FileName"" value=""" & fileName & """/>" &
            "</Plugin></configuration>")
    End Sub

    ''' <summary>
    ''' Writes three plug-in configs (active, deactivated, DLL missing), loads them through the
    ''' controller with the program's settings, and returns per plug-in: registered, tag, tried.
    ''' </summary>
    Public Function LoadPlugins(storeDir As String, folderPrefix As String) As String()
        _factory = NewFactory()
        Dim allUsers = _factory.Resolve(Of IEntityStore)("EntityStore", New DirectoryInfo(storeDir))
        Dim users = New PrileTix.Core.UserSettings(_factory.Resolve(Of IEntityStore)("EntityStore", New DirectoryInfo(storeDir)))
        Dim settings As New PrileTix.Core.Settings(_config, _factory, allUsers, users, storeDir)
        allUsers.Store(False, "PtxTestBeta.IsActive", "Plugins")
        ' No landed part holds a plug-in class yet: the active entry names the controller itself.
        WritePlugin(folderPrefix & "alpha", "PtxTestAlpha", "{Startup}\PrileTixCore.dll", "PrileTix.Core.PluginController")
        WritePlugin(folderPrefix & "beta", "PtxTestBeta", "{Startup}\PrileTixCore.dll", "PrileTix.Core.PluginController")
        WritePlugin(folderPrefix & "gamma", "PtxTestGamma", "{Startup}\Missing.dll", "Missing.Plugin")
        Dim controller As IPluginController = New PrileTix.Core.PluginController(_appDir, _factory, _notifier, settings)
        controller.Load(_factory, _notifier)
        Dim result As New List(Of String)
        For Each name In {"ptxtestalpha", "ptxtestbeta", "ptxtestgamma"}
            If Not _factory.ContainsKey(name) Then
                result.Add(name & ":none")
                Continue For
            End If
            Dim mapping = _factory.Mappings(name)
            Dim tag = DirectCast(mapping.Tag, IMappingExtensions)
            result.Add(String.Format("{0}:{1}|{2}|{3}|{4}|tried={5}|plugin={6}", name, tag.Description, tag.IsOptional,
                                     tag.HasGUI, tag.IsLoaded, mapping.Assembly IsNot Nothing, controller.Plugin(name) IsNot Nothing))
        Next
        Return result.ToArray()
    End Function

End Class

Public Class CoreTests
    Implements IDisposable

    Private ReadOnly _appDir As String = Path.GetDirectoryName(GetType(CoreTests).Assembly.Location)
    Private ReadOnly _storeDir As String = Path.Combine(Path.GetTempPath(), "ptxcore-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _prefix As String = "ptxtest-" & Guid.NewGuid().ToString("N").Substring(0, 8) & "-"
    Private ReadOnly _domain As AppDomain
    Private ReadOnly _host As CoreHost

    Public Sub New()
        Directory.CreateDirectory(_storeDir)
        _domain = AppDomain.CreateDomain("PrileTix", Nothing, New AppDomainSetup With {.ApplicationBase = _appDir})
        _host = DirectCast(_domain.CreateInstanceAndUnwrap(GetType(CoreHost).Assembly.FullName, GetType(CoreHost).FullName), CoreHost)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppDomain.Unload(_domain)
        Directory.Delete(_storeDir, True)
        Dim plugins = Path.Combine(_appDir, "plugins")
        If Directory.Exists(plugins) Then
            For Each folder As String In Directory.GetDirectories(plugins, _prefix & "*")
                Directory.Delete(folder, True)
            Next
            If Directory.GetFileSystemEntries(plugins).Length = 0 Then Directory.Delete(plugins)
        End If
    End Sub

    <Fact>
    Public Sub CoreCreatedByTheFactory_InitStopsAtTheBlankSecurityKey_ReportedThroughInnerException()
        Dim report = _host.CreateCore(_storeDir)
        ' The first step resolves ISecurity under the key that Core.vb leaves blank.
        Assert.Equal("ArgumentException", report(0))
        Assert.Equal("Key: """" Is not defined.", report(1))
        Assert.Equal("Aborted", report(2))
        Assert.Equal("True", report(3))
        ' "Core" is one shared instance, as the ICore callers expect.
        Assert.Equal("True", report(4))
    End Sub

    <Fact>
    Public Sub TranslationAndItemTypeNamesAnswerFromCore()
        _host.CreateCore(_storeDir)
        ' No language is loaded, so the default text comes back untranslated and unformatted.
        Assert.Equal("Open {0}", _host.Translate("PrileTix", "Menu\Open", "Open {0}", "file"))
        Assert.Equal("OK", _host.TranslateControl("PrileTix", "OK", " "))
        Assert.Equal("Cancel", _host.TranslateControl("PrileTix", "OK", "Cancel"))
        Assert.Equal("LV101", _host.ItemType("lv101", False))
        Assert.Equal("lv101: LV101", _host.ItemType("lv101", True))
        Assert.Equal("000", _host.ItemType("XY999", False))
        Assert.Equal("000", _host.ItemType("", True))
        Assert.Equal("", _host.ItemType(Nothing, True))
    End Sub

    <Fact>
    Public Sub LicenceCallsWithoutTheClientServiceAreRefused()
        _host.CreateCore(_storeDir)
        ' Core holds no client connection. StartApp already fails on the installation file's folder
        ' (no common documents folder here) and gives its fixed text; the others send nothing.
        Assert.Equal({"Cannot start App!", "", "", "True", "True"}, _host.LicenceCalls())
    End Sub

    <Fact>
    Public Sub PluginControllerRegistersEachPluginAndCreatesOnlyTheActiveOnes()
        Dim result = _host.LoadPlugins(_storeDir, _prefix)
        ' Active: registered with its tag and tried; the named class is no plug-in, so it is not loaded.
        Assert.Equal("ptxtestalpha:PtxTestAlpha plug-in|True|False|False|tried=True|plugin=False", result(0))
        ' Deactivated in the settings: registered, never created.
        Assert.Equal("ptxtestbeta:PtxTestBeta plug-in|True|False|False|tried=False|plugin=False", result(1))
        ' DLL missing: not registered.
        Assert.Equal("ptxtestgamma:none", result(2))
    End Sub

End Class
