' Starts the application and keeps its shared services in module fields. Main first sets up
' logging from log4Net.config.xml at DEBUG level, loads the IoC container, opens the entity store,
' and then sets logging again from the stored debug flag. After that it reads the cached archive
' settings, parses the command line and builds both browsers through GetPluginView. With no
' heading argument it shows the splash and runs MainForm; with one, it creates the core,
' initializes the plugins and runs that batch file through a command worker, waiting until it
' finishes. Call order matters: ConfigFile, ObjectFactory and EntityStore must be set before the
' helpers that read them, and Core before the plugin methods.
Option Compare Text

Imports log4net
Imports log4net.Config
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.SystemInformation
Imports System.Drawing
Imports System.Xml
Imports PrileTix.Contracts
Imports ObjectFactory.Contracts
Imports Security.Contracts
Imports CommandLine
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Net
Imports EntityStore.Contracts
Imports System.Threading
Imports CefSharp
Imports WebBrowser.Contracts

Module Program

    ''' <summary>
    ''' Points at log4Net.config.xml in the application directory once Main sets it. The same file
    ''' feeds log4net, the IoC mappings, ConfigReader and Core.
    ''' </summary>
    Friend ConfigFile As FileInfo = Nothing
    Friend ObjectFactory As IObjectFactory = Nothing
    Friend Notifier As INotifier = Nothing
    Friend Security As ISecurity = Nothing
    Friend Core As ICore = Nothing
    Friend Logger As ILog = LogManager.GetLogger(GetType(Program))
    Friend Initialized As Boolean = False
    ''' <summary>
    ''' Parsed command line. A non-null GetHeading selects command mode and names the batch file.
    ''' </summary>
    Friend AppSettings As ParseErrorHelp = Nothing
    Friend InitTracer As IInitTracer = Nothing
    ''' <summary>
    ''' Archive settings table, which stays Nothing until LoadOSMArchivePath runs. ClearCache and
    ''' SaveCache both need it set.
    ''' </summary>
    Friend Cache As Hashtable = Nothing
    ''' <summary>
    ''' GetPluginView overwrites this with the configured display duration. Integer.TryParse sets it
    ''' to 0, not 500, when that value doesn't parse.
    ''' </summary>
    Friend RetryLimit As Integer = 500
    Friend EntityStore As IEntityStore = Nothing
    Friend BrowserPrimary As WebBrowser.Contracts.IWebBrowser = Nothing
    Friend BrowserSecondary As WebBrowser.Contracts.IWebBrowser = Nothing
    ''' <summary>
    ''' WorkerCompleted sets this on the worker's side, and Main polls it to know when command mode
    ''' is done.
    ''' </summary>
    Private workerDone As Boolean = False

    ''' <summary>
    ''' Loads the config XML, changes only the root logger level, and gives log4net an in-memory
    ''' copy, so the file on disk stays unchanged. Main calls it twice: once with True before the
    ''' store exists, then with the stored debug flag.
    ''' </summary>
    Friend Sub ApplyLogConfiguration(debug As Boolean)
        Try
            If (ConfigFile Is Nothing) Then
                Throw New ArgumentException(My.Resources.S0001_LogFileNotFound, "log4NetConfig")
            End If

            Dim log4netConfigStream As MemoryStream = Nothing

            Try
                Dim doc As New XmlDocument()
                doc.Load(ConfigFile.FullName) 'throws FileNotFoundException exception if document not found

                ' Expects a log4net element directly under the document element.
                Dim appLogElement As XmlElement = DirectCast(doc.DocumentElement.SelectSingleNode("log4net"), XmlElement)
                Dim debugLogElement As XmlElement = DirectCast(appLogElement.SelectSingleNode("root/level"), XmlElement)

                ' If the root logger has no level element, the file is used as written.
                If debugLogElement IsNot Nothing Then
                    If debug = True Then
                        debugLogElement.SetAttribute("value", "DEBUG")
                    Else
                        debugLogElement.SetAttribute("value", "INFO")
                    End If

                    Dim ba As Byte() = Encoding.UTF8.GetBytes(doc.OuterXml)
                    log4netConfigStream = New MemoryStream(ba)
                Else
                    log4netConfigStream = New MemoryStream(IO.File.ReadAllBytes(ConfigFile.FullName))
                End If
            Catch
                ' Any failure in the block above falls back to the file as it is, with its own
                ' level. This includes a missing log4net node, which raises a null
                ' reference.
                log4netConfigStream = New MemoryStream(IO.File.ReadAllBytes(ConfigFile.FullName))
            End Try

            XmlConfigurator.Configure(log4netConfigStream)

            ' Also passes each log event to NotificationDialogs.LogEvent, which runs on every call
            ' to this method.
            Log4Net.DelegateAppender.Appender.Register(Logger, AddressOf NotificationDialogs.LogEvent)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads ObjectFactory.dll from the application directory through ServiceLocator's verified
    ''' load and creates the Factory type by its full name. It then registers the result so that
    ''' later ServiceLocator.Resolve calls can use it.
    ''' </summary>
    <MethodImplAttribute(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Private Function InstantiateIocContainer() As IObjectFactory
        Try
            Dim assembly As System.Reflection.Assembly = ServiceLocator.LoadVerifiedAssembly(Path.Combine(ApplicationHost.GetApplicationInfo().Info.DirectoryPath, "ObjectFactory.dll"))

            Dim diContainer As IObjectFactory = DirectCast(assembly.CreateInstance(GetType(Global.ObjectFactory.Factory).FullName, True, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), IObjectFactory)

            ' Must happen before any Resolve call, including the entity store, security, core and
            ' worker lookups in Main.
            ServiceLocator.SetObjectFactory(diContainer)

            Return diContainer

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds Common Documents\&lt;company&gt;\&lt;product&gt;, removing CRLF from the company name
    ''' so the path has no line break. The directory is not created here.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Private Function GetCompanyProductAppdataFolder() As DirectoryInfo
        Try
            Dim appDataDir As New DirectoryInfo(Path.Combine(
                                                System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments),
                                                ApplicationHost.GetApplicationInfo().Info.CompanyName.Replace(vbCrLf, ""), ApplicationHost.GetApplicationInfo().Info.ProductName))
            Return appDataDir

        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function GetStoreFromIoCContainer(appDataDir As DirectoryInfo) As IEntityStore
        Try
            Return ServiceLocator.Resolve(Of IEntityStore)(Logger, "EntityStore", appDataDir)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A missing key returns an empty table. A failing read also ends with an empty table plus a
    ''' warning, so startup continues either way.
    ''' </summary>
    Private Sub LoadOSMArchivePath()
        Try
            Cache = EntityStore.LoadOrDefault(Of Hashtable)(Constants.UctSettingKeyRecentOSM, New Hashtable)
        Catch
            Cache = New Hashtable
            Logger.Warn("Failed to read OSM archive settings.")
        End Try
    End Sub

    Private Function ParseArgumentsFromCommandLine(arguments As String()) As ParseErrorHelp
        Try

            Dim commandLineArguments As New ParseErrorHelp

            ' On a failed parse it throws only if help text was rendered. With empty help text,
            ' the partly filled object is returned.
            If CommandLine.Parser.Default.ParseArguments(arguments, commandLineArguments) = False Then
                Dim errorMessage As String = commandLineArguments.RenderHelpText()
                If String.IsNullOrEmpty(errorMessage) = False Then Throw New ArgumentException(My.Resources.S0027_CommandLineParsingFailed + errorMessage)
            End If


            Return commandLineArguments

        Catch
            Throw
        End Try
    End Function

    <MethodImplAttribute(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    <STAThread()>
    Public Sub Main(arguments As String())
        Try


            'Must be called before the first IWin32Window object is created in the application!
            'Enables the "Windows XP (Manifest)" visual styles for common controls
            System.Windows.Forms.Application.EnableVisualStyles()
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

            ''Initialize Log4Net 
            ConfigFile = New FileInfo(ApplicationHost.GetApplicationInfo().Info.DirectoryPath + "\log4Net.config.xml")
            ' A missing log config stops startup; the outer Catch shows the message.
            If ConfigFile.Exists = False Then
                Throw New IOException(My.Resources.S0005_FileNotFound & ConfigFile.FullName & My.Resources.S0006_NotFound)
            End If

            'Configure logging befor instantiating ioc container
            ApplyLogConfiguration(True)

            ''Instantiate Ioc Container
            ObjectFactory = InstantiateIocContainer()
            ' The IoC mappings come from the same config file as logging.
            ObjectFactory.LoadMappings(ConfigFile)

            Dim appDataDir As DirectoryInfo = GetCompanyProductAppdataFolder()

            EntityStore = GetStoreFromIoCContainer(appDataDir)

            ' Debug logging stays on when no setting has been stored.
            Dim debug As Boolean = EntityStore.LoadOrDefault(Of Boolean)(Constants.UctSettingKeyDebug, True)

            ApplyLogConfiguration(debug)

            ''Load the osm archive path from file
            LoadOSMArchivePath()

            ''Collect the command line arguments
            AppSettings = ParseArgumentsFromCommandLine(arguments)

            ' Must run after EntityStore is set, because it reads the last used language from it.
            Dim pluginViewSize As Size = GetPluginView()

            InitTracer = New SplashForm2(BrowserSecondary, pluginViewSize)

            Dim batchFile As FileInfo = Nothing
            Dim cmdWorker As ICommandWorker = Nothing

            ' In command mode the batch file must already exist before anything else is set up.
            If AppSettings.GetHeading() IsNot Nothing Then
                batchFile = New FileInfo(AppSettings.GetHeading())
                If batchFile.Exists = False Then
                    Throw New Exception(My.Resources.S0005_FileNotFound & batchFile.FullName & My.Resources.S0006_NotFound)
                End If
            End If

            ' GUI path: the splash is shown and DoEvents lets it paint while the notifier and
            ' MainForm are built.
            If AppSettings.GetHeading() Is Nothing Then
                DirectCast(InitTracer, SplashForm2).AutoScaleMode = AutoScaleMode.Inherit
                DirectCast(InitTracer, SplashForm2).Show()
                System.Windows.Forms.Application.DoEvents()
                Notifier = New PrileTix.Application.GUINotifier(ObjectFactory)
                DirectCast(Notifier, PrileTix.Application.GUINotifier).Owner = New PrileTix.Application.MainForm
            Else
                Notifier = New PrileTix.Application.CmdNotifier(ObjectFactory)
            End If

            Security = ServiceLocator.Resolve(Of ISecurity)(Logger, "Security")
            '''''''''''''''''''''''''''''''''''
            ' RunMode = GUI:
            '''''''''''''''''''''''''''''''''''
            If String.IsNullOrEmpty(AppSettings.GetHeading()) Then

                'Use always this form if the editor will be shown
                Dim frmMain As PrileTix.Application.MainForm = DirectCast(Notifier, PrileTix.Application.GUINotifier).Owner
                ' MainForm is the notifier's owner, so both share one form instance.
                frmMain.AutoScaleMode = AutoScaleMode.Font

                System.Windows.Forms.Application.DoEvents()


                ' Exceptions on the UI thread go to HandleException while the message loop runs.
                AddHandler System.Windows.Forms.Application.ThreadException, AddressOf HandleException
                ' Blocks until the main form closes.
                System.Windows.Forms.Application.Run(frmMain)


            Else
                '''''''''''''''''''''''''''''''''''
                ' RunMode=Cmd
                '''''''''''''''''''''''''''''''''''
                Core = CreateCore()

                ''Initialize all plugins
                InitializePlugins()
                ' Runs after InitializePlugins, so every plugin has had the chance to initialize
                ' before AfterInit.
                AfterInitPlugins()
                ' The batch file is loaded as further mappings before the worker that runs it is
                ' resolved.
                ObjectFactory.LoadMappings(batchFile)
                cmdWorker = ServiceLocator.Resolve(Of ICommandWorker)(Logger, "CommandWorker", ObjectFactory, batchFile)
                cmdWorker.ReportsProgress = True
                cmdWorker.SupportsCancellation = True
                AddHandler cmdWorker.RunCompleted, AddressOf WorkerCompleted
                AddHandler cmdWorker.ProgressChanged, AddressOf ProgressChanged
                ' Reset just before starting, so a stale True cannot end the wait early.
                workerDone = False
                cmdWorker.RunWorkerAsync()
                ' Blocks Main until WorkerCompleted sets workerDone to True on the worker's
                ' completion. If RunCompleted is never raised, this loop never ends and spins a
                ' CPU core the whole time.
                While workerDone = False
                End While
                RemoveHandler cmdWorker.RunCompleted, AddressOf WorkerCompleted
                RemoveHandler cmdWorker.ProgressChanged, AddressOf ProgressChanged
            End If

            ' Terminate runs only when a core exists; Main creates one only in command mode.
            If Object.ReferenceEquals(Core, Nothing) = False Then Core.Terminate()
            ObjectFactory.RemoveAll()

        Catch ex As Exception
            ' Every startup or run error ends here as one message box with the message and stack
            ' trace, and then Main returns.
            System.Windows.Forms.MessageBox.Show(ex.Message + My.Resources.S0017_GeneralExceptionMessage + ex.StackTrace.ToString(), ApplicationHost.GetApplicationInfo().Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Function GetMonitorCount() As Integer
        Try
            Dim count As Integer = SystemInformation.MonitorCount
            Return count
        Catch
            Throw
        End Try
    End Function

    Private Sub GetPrimarySizeOfDisplay()
        Try
            Dim sz As Size = SystemInformation.PrimaryMonitorSize

            Dim height As Integer = sz.Height
            Dim width As Integer = sz.Width
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Dictionary.Add throws if two screens report the same device name.
    ''' </summary>
    Private Sub GetAllScreensDeviceNames()
        Try
            Dim monitors As IDictionary(Of String, Screen) = New Dictionary(Of String, Screen)
            Dim screens As Screen() = Screen.AllScreens
            For Each scr As Screen In screens
                monitors.Add(scr.DeviceName, scr)
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shows the UI thread error and asks the application to exit. If even that fails, FailFast
    ''' ends the process at once, without running finally blocks.
    ''' </summary>
    Private Sub HandleException(sender As Object, e As Threading.ThreadExceptionEventArgs)
        Try
            MessageBox.Show(e.Exception.Message)
            System.Windows.Forms.Application.Exit()
        Catch ex As Exception
            Environment.FailFast(My.Resources.S0016_FatalAppException, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Creates both browsers, picks the page they open and reads the editor size from the config.
    ''' Any Exception is logged as a warning, and the size read so far is returned.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Private Function GetPluginView() As Size
        Dim resScales As New Size

        Try

            Logger.Debug(My.Resources.S0045_SampleWebBrowserDebugMsg)

            Dim data As String = String.Empty
            BrowserPrimary = New WebBrowser.Chrome.Browser(New BrowserContextMenu)
            BrowserSecondary = New WebBrowser.Chrome.Browser(New BrowserContextMenu)

            ''load html page
            Dim storedLanguage As String = CStr(EntityStore.Load(Constants.UctLastLanguage))
            ' The default page is local, e.g. language "en" gives browser\html\index_en.html under
            ' the application directory.
            Dim indexHtml As String = New FileInfo(Path.Combine(ApplicationHost.GetApplicationInfo().Info.DirectoryPath, "browser", "html", "index_" + storedLanguage + ".html")).FullName
            If BrowserPrimary IsNot Nothing Then
                ' Probes a resource URI with a 1000 ms timeout. If it fails, errorReq becomes
                ' Nothing, which later rules out the configured URI.
                Dim errorReq As WebRequest = WebRequest.Create(New Uri(My.Resources.S0048_CheckNetworkWebReq))
                errorReq.Timeout = 1000
                Dim errorResp As WebResponse = Nothing

                Try
                    errorResp = errorReq.GetResponse()
                Catch ex As Exception
                    errorReq = Nothing
                End Try
                ' Closing the response frees its connection; the probe only needs to know whether
                ' it succeeded.
                If errorResp IsNot Nothing Then errorResp.Close()


                ' Reads the same config file that logging uses.
                Dim reader As ConfigReader.Contracts.IConfigReader = ServiceLocator.Resolve(Of ConfigReader.Contracts.IConfigReader)(Logger, "ConfigReader", ConfigFile)
                Try
                    ' Fills the URI template: the path placeholder becomes the application
                    ' directory and the version placeholder becomes the stored language.
                    data = reader.GetValue(ConfigReader.Contracts.Constants.UicSectionGeneral, ConfigReader.Contracts.Constants.UicItemUriToLoad, String.Empty).Replace(ConfigReader.Contracts.Constants.UicValuePath, ApplicationHost.GetApplicationInfo().Info.DirectoryPath).Replace(ConfigReader.Contracts.Constants.UicValueVersion, storedLanguage)

                    Dim strWidth As String = reader.GetValue(ConfigReader.Contracts.Constants.UicSectionGeneral, ConfigReader.Contracts.Constants.UicItemEditorWidth, ConstantsGUI.DefEditorWidth)
                    Dim width As Integer = resScales.Width
                    ' TryParse writes the result back into width: "1024" gives 1024, and "abc"
                    ' gives 0.
                    Integer.TryParse(strWidth, width)

                    resScales.Width = width

                    Dim strHeight As String = reader.GetValue(ConfigReader.Contracts.Constants.UicSectionGeneral, ConfigReader.Contracts.Constants.UicItemEditorHeight, ConstantsGUI.DefEditorHeight)
                    Dim height As Integer = resScales.Height
                    Integer.TryParse(strHeight, height)

                    resScales.Height = height

                    Integer.TryParse(reader.GetValue(ConfigReader.Contracts.Constants.UicSectionGeneral, ConfigReader.Contracts.Constants.UicItemDurationVisibleInfo, ConstantsGUI.DefDurationVisibleInfo), RetryLimit)

                    ' The configured URI replaces the local page only when it is non-empty and the
                    ' network probe succeeded.
                    If String.IsNullOrEmpty(data) = False And errorReq IsNot Nothing Then

                        indexHtml = data
                    End If
                Finally
                    ' Disposes the reader even when a read throws.
                    If Object.ReferenceEquals(reader, Nothing) = False Then reader.Dispose()
                End Try

                ' Both browsers open the same address.
                BrowserPrimary.Address = indexHtml
                BrowserPrimary.Control.ResumeLayout()

                BrowserSecondary.Address = indexHtml
                BrowserSecondary.Control.ResumeLayout()
            End If

        Catch ex As Exception
            Logger.Warn(ex.Message, ex)
        Catch
            Throw
        End Try

        ' Returned even after a failure, e.g. 0x0 if the reads were never reached.
        Return resScales
    End Function

    ''' <summary>
    ''' Raised when the batch worker ends. It releases Main's wait and logs either the worker's
    ''' error or its completion.
    ''' </summary>
    Private Sub WorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        workerDone = True
        If e.Error IsNot Nothing Then
            Logger.Error(e.Error)
        Else
            Dim worker As ICommandWorker = DirectCast(sender, ICommandWorker)
            Logger.Info(worker.GetType().ToString & My.Resources.S0047_WorkerCompleted)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the core with the config, factory, notifier, splash tracer and store. A core that
    ''' reports an InnerException counts as a failure, and that exception is thrown.
    ''' </summary>
    Friend Function CreateCore() As ICore
        Try
            Dim newCore As ICore

            newCore = ServiceLocator.Resolve(Of ICore)(Logger, "Core", ConfigFile, ObjectFactory, Notifier, InitTracer, EntityStore)

            If newCore.InnerException IsNot Nothing Then
                Throw newCore.InnerException
            End If

            Return newCore
        Catch
            Throw
        End Try
    End Function

    Private Sub ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

    End Sub


    ''' <summary>
    ''' Needs LoadOSMArchivePath to have run first, or Cache is still Nothing.
    ''' </summary>
    Friend Sub ClearCache()
        Try
            Cache.Clear()

        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Forwards to Core, which must already exist.
    ''' </summary>
    Friend Sub InitUser()
        Try
            Core.InitUser()

        Catch
            Throw
        End Try
    End Sub
    Friend Sub LoadPlugins()
        Try
            Core.LoadPlugins()
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Initializes each non-null plugin that is not yet initialized. One plugin's failure is logged
    ''' and the loop continues with the next.
    ''' </summary>
    Friend Sub InitializePlugins()
        Try
            InitTracer.SetProgress(My.Resources.S0030_DataLoad)

            For Each pluginEntry As KeyValuePair(Of String, IPlugin) In Core.PluginController.Plugins()
                If Object.ReferenceEquals(pluginEntry.Value, Nothing) = False Then
                    Try
                        If pluginEntry.Value.IsInit = False Then
                            ' Passes True in GUI mode, meaning no heading was given, and False in
                            ' command mode.
                            pluginEntry.Value.Initialize(AppSettings.GetHeading() Is Nothing)
                        End If
                    Catch ex As Exception
                        Logger.Error(pluginEntry.Value.Name & My.Resources.S0057_ErrorInitPlugin & ex.Message, ex)
                    End Try
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calls AfterInit on each non-null plugin with no per-plugin catch, so one failure ends the
    ''' loop. It then selects the first plugin with UI controls, unless a valid stored index chooses
    ''' another.
    ''' </summary>
    Friend Sub AfterInitPlugins()
        Try
            InitTracer.SetProgress(My.Resources.S0030_DataLoad)

            Dim plugin As IPlugin = Nothing

            For Each pluginEntry As KeyValuePair(Of String, IPlugin) In Core.PluginController.Plugins()
                If Object.ReferenceEquals(pluginEntry.Value, Nothing) = False Then
                    pluginEntry.Value.AfterInit()
                    If Object.ReferenceEquals(plugin, Nothing) = True And pluginEntry.Value.UIControls.Count > 0 Then plugin = pluginEntry.Value
                End If
            Next

            If Object.ReferenceEquals(plugin, Nothing) = False Then
                Core.PluginController.SelectedPlugin = plugin
                ' With 3 plugins, a stored 2 and a current index of 0, plugin 2 is selected. The
                ' default -1 keeps the first plugin with UI controls.
                Dim selectedIndex As Integer = Core.Settings.User.LoadOrDefault(Of Integer)(Constants.UctSettingKeySelectedPlugin, -1)
                If Core.PluginController.SelectedIndex <> selectedIndex Then
                    If selectedIndex >= 0 And selectedIndex < Core.PluginController.Plugins().Count Then
                        ' The index counts entries in the order the plugins collection enumerates
                        ' them, and null entries are skipped.
                        If Object.ReferenceEquals(Core.PluginController.Plugins().ElementAt(selectedIndex).Value, Nothing) = False Then
                            Core.PluginController.SelectedIndex = selectedIndex
                            plugin = Core.PluginController.SelectedPlugin
                        End If
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Writes Cache under the same key that LoadOSMArchivePath reads it from.
    ''' </summary>
    Friend Sub SaveCache()
        Try
            EntityStore.Store(Cache, Constants.UctSettingKeyRecentOSM)

        Catch
            Throw
        End Try
    End Sub
End Module
