' Builds and owns the application's core services. The constructor hands the factory to
' ObjectResolver and runs Init, which creates the common documents folder, reads the
' configuration, opens the system, language and project database connectors, resolves language and
' settings, connects the TCP client, initializes the legacy licence files and resolves the plugin
' controller. Init catches its own failures, reports them to the init tracer and keeps them in
' InnerException instead of throwing, so callers should check InnerException after construction.
' LoadPlugins and InitLicensing are later public steps that rely on the plugin controller and
' settings Init assigned. Terminate ends the licence session, disposes the connectors, stops the
' LocalDB instances and disposes the TCP client.
Option Compare Text

Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports log4net
Imports PrileTix.Contracts
Imports ConfigReader.Contracts
Imports ObjectFactory.Contracts
Imports Localization.Contracts
Imports EntityStore.Contracts
Imports TCPIPConnector.Contracts
Imports Security.Contracts
Imports SqlConnector.Contracts

Partial Public Class Core
    Implements ICore

    ''' <summary>
    ''' The helper objects are created during field initialization, before any constructor body
    ''' runs; the Core's other fields are still Nothing at that moment, which is why the helpers
    ''' that receive Me only store the reference and read Core properties later.
    ''' </summary>
    Private _dirs As ICore.IDirs = New CoreDirs()
    Private _files As ICore.IFiles = New CoreFiles(Me)
    Private _forms As ICore.IForms = New CoreForms()
    Private _gaeb As ICore.IGAEB = New CoreGAEB(Me)
    Private _license As ICore.ILicense = New CoreLicense(Me)
    Private _licenceLegacy As ICore.ILicenseLegacy = New CoreLicenseLegacy(Me)
    Private _translate As ICore.ITranslate = New CoreTranslate(Me)
    Private _xml As ICore.IXML = New CoreXML()

    Public Event OnAction As ICore.OnActionEventHandler Implements ICore.OnAction

    ''' <summary>
    ''' Selects SQL Server or LocalDB connections in InitUserPriv.
    ''' </summary>
    Private _useSqlServer As Boolean = False
    Private _appConfig As FileInfo = Nothing
    Private _config As IConfigReader = Nothing
    Private _factory As IObjectFactory = Nothing
    Private _notifier As INotifier = Nothing
    Private _settings As ISettings = Nothing
    Private _licensing As ILicensing = Nothing
    Private _language As ILanguage = Nothing
    Private _pluginController As IPluginController = Nothing
    ''' <summary>
    ''' Holds the exception that ended Init, exposed through InnerException; Nothing means Init ran
    ''' to the end.
    ''' </summary>
    Private _innerException As Exception = Nothing

    ''' <summary>
    ''' Logmanager GetLogger()-Instanz
    ''' </summary>
    ''' <remarks></remarks>
    Private _log As ILog = Nothing
    Private _namedLog As ILog = Nothing
    ''' <summary>
    ''' Receives progress texts and the abort signal; SetProgress reads it, so it must be set before
    ''' the first progress call.
    ''' </summary>
    Private _initTracer As IInitTracer = Nothing
    Private _images As ImageList = Nothing
    Private _commonDocs As DirectoryInfo = Nothing
    Private _baseSettings As IEntityStore = Nothing
    Private _ipClient As IClient = Nothing
    Private _security As ISecurity = Nothing
    Private _sysDb As ISqlConnector = Nothing
    Private _lngDb As ISqlConnector = Nothing
    Private _projDb As ISqlConnector = Nothing

    ''' <summary>
    ''' Runs no Init, so every property backed by an Init field returns Nothing on an instance made
    ''' this way; only the helper objects exist.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal appConfig As FileInfo, ByVal factory As IObjectFactory, ByVal notifier As INotifier, ByVal initTracer As IInitTracer, ByVal baseSettings As IEntityStore)
        ' ObjectResolver gets the factory first, because Init resolves all its services through
        ' ObjectResolver afterwards.
        ObjectResolver.Resolve(factory)
        Try
            Init(appConfig, factory, notifier, initTracer, baseSettings)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public ReadOnly Property Dirs As ICore.IDirs Implements ICore.Dirs
        Get
            Return _dirs
        End Get
    End Property

    Public ReadOnly Property Files As ICore.IFiles Implements ICore.Files
        Get
            Return _files
        End Get
    End Property

    Public ReadOnly Property Forms As ICore.IForms Implements ICore.Forms
        Get
            Return _forms
        End Get
    End Property

    Public ReadOnly Property GAEB As ICore.IGAEB Implements ICore.GAEB
        Get
            Return _gaeb
        End Get
    End Property

    Public ReadOnly Property License As ICore.ILicense Implements ICore.License
        Get
            Return _license
        End Get
    End Property

    Public ReadOnly Property LicenceLegacy As ICore.ILicenseLegacy Implements ICore.LicenceLegacy
        Get
            Return _licenceLegacy
        End Get
    End Property

    Public ReadOnly Property Translate As ICore.ITranslate Implements ICore.Translate
        Get
            Return _translate
        End Get
    End Property

    Public ReadOnly Property XML As ICore.IXML Implements ICore.XML
        Get
            Return _xml
        End Get
    End Property

    Private Sub Init(ByVal appConfig As FileInfo, ByVal factory As IObjectFactory, ByVal notifier As INotifier, ByVal initTracer As IInitTracer, ByVal baseSettings As IEntityStore)
        Try
            ' The arguments are stored before anything else because SetProgress, the Catch block
            ' and the later steps read these fields.
            _initTracer = initTracer
            _appConfig = appConfig
            _factory = factory
            _notifier = notifier
            _baseSettings = baseSettings
            _log = LogManager.GetLogger(GetType(Core))
            _namedLog = LogManager.GetLogger(GetType(Core).Name & "")
            _log.Debug("" & _notifier.GetType().Name)
            ' Security is resolved early; both connect methods pass it to
            ' GetDebugConnectionString.
            _security = ObjectResolver.Resolve(Of ISecurity)(_log, "")
            SetProgress("")
            ' The folder is created when missing, because CopyDatabaseFiles copies database files
            ' into it and Settings later receives its path.
            _commonDocs = Dirs.CommonDocuments
            If Not _commonDocs.Exists Then
                _commonDocs.Create()
            End If
            PrepareDirectories()
            SetProgress("")
            _config = ObjectResolver.Resolve(Of IConfigReader)(_log, "", appConfig)
            ' TryParse writes False when the value is missing or not a valid Boolean, so LocalDB
            ' is the fallback.
            Boolean.TryParse(_config.GetValue("", "", ""), _useSqlServer)
            ' Any failure in InitUser, including a TCP client that cannot connect, jumps to the
            ' Catch, leaving licence files, settings store and plugin controller uninitialized.
            InitUser()
            ' Loads the product and installation files; this needs Factory for the activator and
            ' IPClient for UpdateClient, both set by the steps before.
            _licenceLegacy.Initialize()
            SetProgress("")
            _settings.All.Store(_useSqlServer, "")
            ' LoadPlugins later calls Load on this controller, so it raises a null reference when
            ' Init stopped before this line.
            _pluginController = ObjectResolver.Resolve(Of IPluginController)(_log, "", My.Application.Info.DirectoryPath & "", factory, notifier, _settings)
        Catch ex As Exception
            ' On failure the tracer is told that initialization aborted, and the exception is kept
            ' rather than rethrown.
            _initTracer.Aborted()
            _log.Warn(ex.Message, ex)
            _innerException = ex
        End Try
    End Sub

    Public Sub InitUser() Implements ICore.InitUser
        Try
            InitUserPriv()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub InitUserPriv()
        Try
            If _useSqlServer Then
                ConnectSqlServer(_config)
            Else
                ConnectLocalDb(_config)
            End If
            Dim sysStore, userStore As IEntityStore
            ' The system and user stores both use the SysDB connection, so the database connect
            ' step must succeed first; the user store is wrapped in UserSettings.
            sysStore = ObjectResolver.Resolve(Of IEntityStore)(_log, "", SysDB.Connection, "")
            userStore = New UserSettings(ObjectResolver.Resolve(Of IEntityStore)(_log, "", SysDB.Connection, ""))
            ' A language failure is only logged; _language stays Nothing, MsgText then returns
            ' default texts and SelectedLanguage returns an empty string.
            Try
                _language = ObjectResolver.Resolve(Of ILanguage)(_log, "", LngDB, False)
            Catch ex As Exception
                _log.Warn(ex.Message, ex)
            End Try
            _settings = ObjectResolver.Resolve(Of ISettings)(_log, "", _appConfig, Factory, sysStore, userStore, _commonDocs.FullName)
            ' ConnectIPClient throws on every failure, so InitUser fails whenever the TCP client
            ' cannot connect.
            ConnectIPClient()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub LoadPlugins() Implements ICore.LoadPlugins
        Try
            LoadPluginsPriv()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub LoadPluginsPriv()
        Try
            SetProgress("")
            _pluginController.Load(Factory, Notifier)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public ReadOnly Property Factory As IObjectFactory Implements ICore.Factory
        Get
            Return _factory
        End Get
    End Property

    Public Sub InitLicensing() Implements ICore.InitLicensing
        Try
            InitLicensingPriv()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub InitLicensingPriv()
        Try
            ' Fallback port used when the settings raise an ArgumentException; other exception
            ' types from the settings leave the method.
            Dim port As Integer = 38000
            Try
                SetProgress("")
                port = _settings.IPClientPort
            Catch ex As ArgumentException
                Dim errorText As String = ex.Message
                Dim warning As String = MsgText("", "", ex.Message) & "" & MsgText("", "", port.ToString())
                _log.Warn(warning)
            End Try
            Try
                Try
                    ' Unlike ConnectIPClient, a connection failure here is only logged and leaves
                    ' _ipClient Nothing, replacing the client InitUser created; the connect
                    ' timeout passed is 0 instead of 5000.
                    _ipClient = ObjectResolver.Resolve(Of IClient)(_log, "")
                    _log.DebugFormat("", (_ipClient Is Nothing).ToString())
                    _ipClient.Connect(port, String.Empty, 0, -1)
                    _ipClient.SendRequest(2000, Nothing)
                    _log.Debug("" & port.ToString() & "")
                Catch ex As Exception
                    _log.Debug("")
                    _ipClient = Nothing
                End Try
            Catch ex As Exception
                _log.Debug("" & port.ToString() & "")
                _ipClient = Nothing
            End Try
            Try
                ' The plugin is resolved as IPlugin and cast to ILicensing; a failed cast or call
                ' is only logged, and _licensing keeps whatever was assigned before the failure.
                _licensing = DirectCast(ObjectResolver.Resolve(Of IPlugin)(_log, "", _factory, _notifier), ILicensing)
                _licensing.IPClient = _ipClient
                _log.Debug("" & _licensing.Company)
                _licensing.SendMessage(ILicensing.RequestType.Start, String.Empty)
            Catch ex As Exception
                _log.Warn("")
            End Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub PrepareDirectories()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Verbindungen zu einem SQL-Server aufbauen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConnectSqlServer(ByVal config As IConfigReader)
        Try
            _log.Debug("")
            SetProgress("")
            Dim builder As SqlConnectionStringBuilder
            Dim connectionString As String = String.Empty
            builder = Nothing
            Dim debugBuilder As SqlConnectionStringBuilder
            Dim storeDir As DirectoryInfo
            Dim storeUri As New Uri(config.GetValue("", "", String.Empty))
            storeDir = New DirectoryInfo(storeUri.LocalPath)
            If storeDir.Exists Then
                Using store As IEntityStore = ObjectResolver.Resolve(Of IEntityStore)(_log, "", storeDir, String.Empty, storeDir.FullName.ToLower())
                    connectionString = store.LoadOrDefault(Of String)("", String.Empty)
                    If String.IsNullOrEmpty(connectionString) Then
                        ' EditConnection returning Nothing aborts initialization with an
                        ' ArgumentException.
                        builder = SqlEdit.EditConnection(String.Empty)
                        If builder Is Nothing Then
                            Throw New ArgumentException("")
                        End If
                        ' The string is read before InitialCatalog is replaced, so the edited
                        ' string is what gets stored, while the test connection uses the replaced
                        ' catalog.
                        connectionString = builder.ConnectionString
                        builder.InitialCatalog = ""
                        Dim connection As New SqlConnection(builder.ConnectionString)
                        Try
                            ' The string is stored only after Open succeeds; on failure the stored
                            ' key is deleted, so the next start asks again, and initialization
                            ' stops with an ArgumentException.
                            connection.Open()
                            store.Store(connectionString, "")
                        Catch ex As Exception
                            store.Delete("")
                            Throw New ArgumentException("")
                        Finally
                            connection.Close()
                        End Try
                        builder.InitialCatalog = String.Empty
                    End If
                End Using
            End If
            Try
                _sysDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
                ' Each connector gets a fresh builder from the same connection string with its own
                ' InitialCatalog, so the databases share server and credentials.
                builder = New SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = ""}
                SysDB.Connect(builder)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            debugBuilder = Nothing
            Try
                _lngDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
                If DebugMode Then
                    ' In debug mode the language database uses a connection string decrypted from
                    ' the configuration instead of the stored one.
                    debugBuilder = New SqlConnectionStringBuilder(GetDebugConnectionString(config, _security))
                    builder = debugBuilder
                Else
                    builder = New SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = ""}
                End If
                _lngDb.Connect(builder)
                _log.Debug("" & "" & builder.DataSource)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' The project connector reuses the builder left by the language step and only changes
            ' its catalog, so in debug mode it points at the debug server as well.
            _projDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
            builder.InitialCatalog = ""
            Try
                _projDb.Connect(builder)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Verbindungen zu LocalDB-Instanzen aufbauen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConnectLocalDb(ByVal config As IConfigReader)
        ' System, language and project databases go through the same sequence: stop the named
        ' LocalDB instance so its files are not in use, copy the database files into _commonDocs,
        ' recreate the instance and attach the copied file with integrated security.
        Try
            _log.Debug("")
            SetProgress("")
            Dim instanceName As String = ""
            StopInstance(instanceName)
            Dim instance As InstanceInfo
            Dim lngBuilder As SqlConnectionStringBuilder
            ' overwrite False keeps an existing copy, so the system database keeps its data across
            ' restarts.
            Dim dbFile As String = CopyDatabaseFiles(instanceName, _commonDocs, False, False)
            instance = CreateInstance(instanceName)
            _sysDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
            Dim sysBuilder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder() With {.DataSource = instanceName, .AttachDBFilename = dbFile, .IntegratedSecurity = True}
            Try
                ' A system connection failure is logged and rethrown, which makes InitUser fail.
                _sysDb.Connect(sysBuilder)
                _log.Debug("" & instance.Name & "" & instance.Version.ToString() & "" & sysBuilder.AttachDBFilename)
            Catch ex As Exception
                _log.Warn(ex.Message, ex)
                Throw
            End Try
            instanceName = ""
            lngBuilder = Nothing
            If DebugMode Then
                CopyDebugFiles()
                _lngDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
                lngBuilder = New SqlConnectionStringBuilder(GetDebugConnectionString(config, _security))
            Else
                StopInstance(instanceName)
                ' The language database is copied with overwrite True, so each start replaces it
                ' with the copy from the Res folder.
                dbFile = CopyDatabaseFiles(instanceName, _commonDocs, True, False)
                instance = CreateInstance(instanceName)
                _lngDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
                lngBuilder = New SqlConnectionStringBuilder() With {.DataSource = instanceName, .AttachDBFilename = dbFile, .IntegratedSecurity = True}
                instance = CreateInstance(instanceName)
            End If
            ' A language connection failure is only logged, unlike system and project, so startup
            ' continues with an unconnected connector and the language resolution in InitUserPriv
            ' logs its own failure.
            Try
                _lngDb.Connect(lngBuilder)
                If DebugMode Then
                    _log.Debug("" & "" & lngBuilder.DataSource & "" & lngBuilder.InitialCatalog)
                Else
                    _log.Debug("" & instance.Name & "" & instance.Version.ToString() & "" & lngBuilder.AttachDBFilename)
                End If
            Catch ex As Exception
                _log.Warn(ex.Message, ex)
            End Try
            instanceName = ""
            StopInstance(instanceName)
            ' The project database is copied without overwrite, like the system database.
            dbFile = CopyDatabaseFiles(instanceName, _commonDocs, False, False)
            instance = CreateInstance(instanceName)
            _projDb = ObjectResolver.Resolve(Of ISqlConnector)(_log, "")
            Dim projBuilder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder() With {.DataSource = instanceName, .AttachDBFilename = dbFile, .IntegratedSecurity = True}
            Try
                _projDb.Connect(projBuilder)
            Catch ex As Exception
                _log.Warn(ex.Message, ex)
                Throw
            End Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ConnectIPClient()
        Try
            ' Default port and connect timeout in milliseconds; here an ArgumentException from the
            ' settings is fatal, while InitLicensingPriv falls back to the default port.
            Dim port As Integer = 38000
            Dim timeout As Integer = 5000
            Try
                SetProgress("")
                port = _settings.IPClientPort
            Catch ex As ArgumentException
                _ipClient = Nothing
                Dim warning As String = "" & ex.Message & "" & port.ToString() & ""
                _log.Warn(warning)
                Throw New Exception("")
            End Try
            Try
                Try
                    _ipClient = ObjectResolver.Resolve(Of IClient)(_log, "")
                    _log.DebugFormat("", (_ipClient Is Nothing).ToString())
                    Dim response As String
                    Try
                        _ipClient.Connect(port, String.Empty, timeout, -1)
                        ' Both an empty and a non-empty response count as connected; only an
                        ' exception means failure, and then _ipClient is reset to Nothing and a
                        ' new Exception reaches InitUser.
                        response = _ipClient.SendRequest(2000, Nothing)
                        If String.IsNullOrEmpty(response) Then
                            _log.Debug("" & port.ToString() & "")
                            Return
                        End If
                        _log.Debug("" & port.ToString() & "")
                        Return
                    Catch ex As IOException
                        _log.Debug("" & port.ToString() & "" & timeout.ToString() & "")
                        Throw New Exception("")
                    Catch ex As Exception
                        Throw New Exception("")
                    End Try
                Catch ex As Exception
                    _log.Debug("")
                    _ipClient = Nothing
                    Throw New Exception("")
                End Try
            Catch ex As Exception
                _log.Debug("" & port.ToString() & "")
                _ipClient = Nothing
                Throw New Exception("")
            End Try
        Catch ex As Exception
            Throw New Exception("")
        End Try
    End Sub

    Private Sub StopInstance(ByVal name As String)
        Try
            ' Looking the instance up first makes a missing instance no error; errors while
            ' stopping an existing one are ignored, while lookup errors propagate.
            Dim instance As InstanceInfo = SqlConnector.LocalDb.Connector.FindInstance(name)
            If instance IsNot Nothing Then
                Try
                    SqlConnector.LocalDb.Connector.StopInstance(instance.Name)
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub CopyDebugFiles()
        Try
            Dim target As String
            ' Copies two resource files into _commonDocs without replacing existing copies; any
            ' error is only logged at debug level.
            Dim source As String = Path.Combine(_dirs.Res.FullName, "")
            target = Path.Combine(_commonDocs.FullName, "")
            CopyFileIfMissing(source, target)
            source = Path.Combine(_dirs.Res.FullName, "")
            target = Path.Combine(_commonDocs.FullName, "")
            CopyFileIfMissing(source, target)
        Catch ex As Exception
            _log.Debug(ex)
        End Try
    End Sub

    Private Sub CopyFileIfMissing(ByVal source As String, ByVal target As String)
        Try
            ' An existing target is left untouched; a missing source is skipped, with a message
            ' box only when a debugger is attached.
            If Not File.Exists(target) Then
                If Not File.Exists(source) Then
                    If Debugger.IsAttached Then
                        MessageBox.Show(String.Format("", "", source))
                    End If
                    Return
                End If
                File.Copy(source, target)
            End If
        Catch ex As Exception
            _log.Debug(ex)
        End Try
    End Sub

    Private Function CopyDatabaseFiles(ByVal name As String, ByVal dir As DirectoryInfo, ByVal overwrite As Boolean, ByVal intoAppDir As Boolean) As String
        Try
            Dim mdfTarget As String
            Dim mdfSource As String = String.Empty
            mdfTarget = String.Empty
            Dim ldfTarget As String
            Dim ldfSource As String = String.Empty
            ldfTarget = String.Empty
            ' Source and target of the mdf and ldf pair run between the given directory and the
            ' Res folder under the application directory; intoAppDir reverses the direction. The
            ' returned mdf target is what the callers put into AttachDBFilename.
            If Not intoAppDir Then
                mdfTarget = dir.FullName & "" & name & ""
                mdfSource = Path.Combine(My.Application.Info.DirectoryPath, "Res", name & "")
                ldfTarget = dir.FullName & "" & name & ""
                ldfSource = Path.Combine(My.Application.Info.DirectoryPath, "Res", name & "")
            Else
                mdfSource = dir.FullName & "" & name & ""
                mdfTarget = Path.Combine(My.Application.Info.DirectoryPath, "Res", name & "")
                ldfSource = dir.FullName & "" & name & ""
                ldfTarget = Path.Combine(My.Application.Info.DirectoryPath, "Res", name & "")
            End If
            ' With overwrite the target is deleted so the copy that follows replaces it; without
            ' it an existing target is kept and no copy happens.
            If overwrite And File.Exists(mdfTarget) Then
                File.Delete(mdfTarget)
            End If
            If Not File.Exists(mdfTarget) Then
                File.Copy(mdfSource, mdfTarget)
            End If
            If overwrite And File.Exists(ldfTarget) Then
                File.Delete(ldfTarget)
            End If
            If Not File.Exists(ldfTarget) Then
                File.Copy(ldfSource, ldfTarget)
            End If
            Return mdfTarget
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function CreateInstance(ByVal name As String) As InstanceInfo
        Try
            ' Stops a running instance of that name, creates it, then looks it up again; a failed
            ' lookup throws, so callers always receive a non-Nothing InstanceInfo.
            StopInstance(name)
            SqlConnector.LocalDb.Connector.CreateInstance(name, "")
            Dim instance As InstanceInfo = SqlConnector.LocalDb.Connector.FindInstance(name)
            If instance Is Nothing Then
                Throw New Exception("" & name & "")
            End If
            Return instance
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function GetDebugConnectionString(ByVal config As IConfigReader, ByVal security As ISecurity) As String
        Try
            ' Reads a configured value, Base64-decodes it, converts the bytes to a string and
            ' decrypts that; any failure yields String.Empty.
            Return security.DecryptString(security.GetString(security.FromBase64(config.GetValue("", "", String.Empty))))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Sub SetProgress(ByVal text As String)
        ' Application.DoEvents processes pending window messages so the progress shown through the
        ' tracer can update while initialization blocks this thread.
        _initTracer.SetProgress(text)
        Application.DoEvents()
    End Sub

    Private Sub SetProgress(ByVal value As Integer)
        _initTracer.SetProgress(value)
        Application.DoEvents()
    End Sub

    Public ReadOnly Property IPClient As IClient Implements ICore.IPClient
        Get
            Return _ipClient
        End Get
    End Property

    Public ReadOnly Property InnerException As Exception Implements ICore.InnerException
        Get
            Return _innerException
        End Get
    End Property

    Public ReadOnly Property PluginController As IPluginController Implements ICore.PluginController
        Get
            Return _pluginController
        End Get
    End Property

    Public ReadOnly Property Settings As ISettings Implements ICore.Settings
        Get
            Return _settings
        End Get
    End Property

    Public ReadOnly Property Language As ILanguage Implements ICore.Language
        Get
            Return _language
        End Get
    End Property

    Public ReadOnly Property Notifier As INotifier Implements ICore.Notifier
        Get
            Return _notifier
        End Get
    End Property

    Public ReadOnly Property ProjDB As ISqlConnector Implements ICore.ProjDB
        Get
            Return _projDb
        End Get
    End Property

    Public ReadOnly Property SysDB As ISqlConnector Implements ICore.SysDB
        Get
            Return _sysDb
        End Get
    End Property

    Public ReadOnly Property LngDB As ISqlConnector Implements ICore.LngDB
        Get
            Return _lngDb
        End Get
    End Property

    Public ReadOnly Property InstallInfo As String Implements ICore.InstallInfo
        Get
            Return GetInstallInfo()
        End Get
    End Property

    Private Function GetInstallInfo() As String
        ' Chooses one of two texts from a Boolean setting that defaults to False and appends a
        ' hyphen and a third text; IIf evaluates both MsgText calls.
        Return CStr(IIf(Me.Settings.All.LoadOrDefault(Of Boolean)("", False), MsgText("", ""), MsgText("", ""))) & "-" & MsgText("", "")
    End Function

    Public Property SelectedLanguage As String Implements ICore.SelectedLanguage
        Get
            ' Without a Language object the getter returns an empty string and the setter does
            ' nothing.
            If Language IsNot Nothing Then
                Return Language.SelectedLanguage
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If Language IsNot Nothing Then
                Language.SelectedLanguage = value
            End If
        End Set
    End Property

    Public Sub DoAction(ByVal key As String, ByVal ParamArray params() As Object) Implements ICore.DoAction
        Try
            ' Handlers run synchronously; an exception from one handler reaches the caller and
            ' stops the remaining handlers.
            RaiseEvent OnAction(key, params)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Terminate() Implements ICore.Terminate
        Try
            TerminatePriv()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub TerminatePriv()
        Try
            ' The licence end message goes out while IPClient is still open; each connector is
            ' disposed before its instance is stopped, and a connector left Nothing by a failed
            ' Init makes Dispose throw and skips the remaining steps.
            License.EndApp()
            DirectCast(_sysDb, IDisposable).Dispose()
            StopInstance("")
            DirectCast(_lngDb, IDisposable).Dispose()
            StopInstance("")
            DirectCast(_projDb, IDisposable).Dispose()
            StopInstance("")
            If IPClient IsNot Nothing Then IPClient.Dispose()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub InitAborted() Implements ICore.InitAborted
        _initTracer.Aborted()
    End Sub

    Public Sub InitCompleted() Implements ICore.InitCompleted
    End Sub

    Public Function Version() As String Implements ICore.Version
        Return GetVersion()
    End Function

    Private Function GetVersion() As String
        ' GetExecutingAssembly is the assembly containing Core, so this is its version, not
        ' necessarily the entry application's.
        Dim v As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Return String.Format("", v.Major.ToString(""), v.Minor.ToString(""), v.Build)
    End Function

    Public Function Images() As ImageList Implements ICore.Images
        Return _images
    End Function

    ''' <summary>
    ''' Übersetzten Text zu einem Schlüssel ermitteln
    ''' </summary>
    ''' <remarks></remarks>
    Public Function MsgText(ByVal key As String, ByVal text As String, ByVal ParamArray params() As Object) As String Implements ICore.MsgText
        Try
            Return MsgTextPriv(key, text, params)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function MsgTextPriv(ByVal key As String, ByVal text As String, ByVal params() As Object) As String
        Try
            ' The key is prefixed with the product name, e.g. product P and key A\K give P\A\K.
            key = Path.Combine(My.Application.Info.ProductName, key)
            ' And evaluates both sides; translation runs only when a Language exists and a default
            ' text is given, otherwise the default text comes back unformatted, even with params.
            If Not Language Is Nothing And Not String.IsNullOrEmpty(text) Then
                Dim translated As String = Language.GetMsgText(key)
                If String.IsNullOrEmpty(translated) Then
                    key = Language.NormalizeText(key)
                    ' A missing translation is logged with the 1-based position of the selected
                    ' language, the normalized key and the default text, separated by @@@; e.g.
                    ' the second language gives 2, a language not in the list gives 0. The default
                    ' text is then used.
                    Dim warning As String = "" & (Language.Languages.IndexOf(Language.SelectedLanguage) + 1).ToString() & "@@@" & key & "@@@" & text
                    _log.Warn(warning)
                    translated = text
                End If
                ' String.Format runs only with params, so braces in a text used without params are
                ' returned literally instead of raising a FormatException.
                If params.Count() = 0 Then
                    Return translated
                End If
                Return String.Format(translated, params)
            End If
            Return text
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public ReadOnly Property DebugMode As Boolean Implements ICore.DebugMode
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Security As ISecurity Implements ICore.Security
        Get
            Return _security
        End Get
    End Property

    Public ReadOnly Property Licensing As ILicensing Implements ICore.Licensing
        Get
            Return _licensing
        End Get
    End Property

    Public Property EnableLogfile As Boolean Implements ICore.EnableLogfile
        Get
            ' Stored in the base settings store passed to the constructor; False when the entry is
            ' absent.
            Return _baseSettings.LoadOrDefault(Of Boolean)("", False)
        End Get
        Set(ByVal value As Boolean)
            _baseSettings.Store(value, "")
        End Set
    End Property

End Class
