Imports log4net
Imports PrileTix.Contracts
Imports System.IO
Imports ObjectFactory.Contracts
Imports UIControls.Contracts

''' <summary>
''' Lets BinaryFormatter, as used by Serialize, write instances of this class.
''' </summary>
<Serializable()> _
Public Class Compare : Inherits PluginBase : Implements Contracts.ICompare


#Region "Declarations"

    ''' <summary>
    ''' Field logger; the constructor assigns the inherited Log property, not this field.
    ''' </summary>
    Private _Log As ILog = LogManager.GetLogger(GetType(Compare))
    Private _RibbonTab As UIControl = Nothing
    ''' <summary>
    ''' The mappings file, found in Location, the directory of the assembly holding this class. It
    ''' is set once in the constructor.
    ''' </summary>
    Private _Config As FileInfo = Nothing
    ''' <summary>
    ''' Remains Nothing when LoadMappings or the settings resolve below throws, because that failure
    ''' is only logged.
    ''' </summary>
    Private _AppSettings As ISettings = Nothing

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The form in which templates and the text compare settings resolve this plugin: with the
    ''' factory alone, so without a notifier.
    ''' </summary>
    Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory)
        Me.New(factory, Nothing)
    End Sub

    Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory, notifier As PrileTix.Contracts.INotifier)
        MyBase.New(factory, notifier)
        ' Rejects a null factory, which LoadMappings and Resolve below depend on.
        Assert.NotNull(factory)

        Try
            Me.Log = LogManager.GetLogger(GetType(Compare))

            ' Location is the overridden property further down, so the mappings file must sit
            ' beside this plugin's assembly.
            _Config = New FileInfo(Path.Combine(Me.Location.FullName, LocalizedText.GetString(-1702703457)))

            ' A missing file is fatal: the exception passes through the outer Catch/Throw and no
            ' plugin is built. The message places the full path between two localized texts.
            If (Not _Config.Exists) Then
                Throw New Exception(LocalizedText.GetString(-1702703485) & _Config.FullName & LocalizedText.GetString(-1702703427))
            End If

            ' Resolve runs only after LoadMappings succeeds. Any failure in either is logged by
            ' its message alone, and construction still completes.
            Try
                factory.LoadMappings(_Config)

                _AppSettings = factory.Resolve(Of ISettings)(LocalizedText.GetString(-1702703451))

            Catch ex As Exception
                Me.Log.Error(ex.Message)

            End Try

        Catch
            Throw

        End Try
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ID As System.Guid
        Get
            ' Parsed again on every read; Guid.Parse throws FormatException if the localized text
            ' is not a GUID.
            Return System.Guid.Parse(LocalizedText.GetString(-1702703421))

        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            ' The runtime type name, so a subclass reports its own name rather than Compare.
            Return Me.GetType().Name

        End Get
    End Property

    Public Overrides ReadOnly Property Version As System.Version
        Get
            ' Both Version and AssemblyName come from the assembly that contains this code, not
            ' the host's.
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

        End Get
    End Property

    Public Overrides ReadOnly Property AssemblyName As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Name

        End Get
    End Property

#Region "Links to the Options Dialog"



#End Region 'Links to the Options Dialog

#End Region

#Region "Methods"

#Region "IPlugin"

    Public Overrides Sub Initialize(ByVal initUI As Boolean)
        Try
            ' Only marks the plugin as initialized; initUI is ignored.
            Me._IsInit = True
        Catch : Throw
        End Try
    End Sub

    Public Overrides Sub AfterInit()
        Try

        Catch : Throw
        End Try
    End Sub

    ''' <summary>
    ''' These host callbacks, and the ones after OnAction, do nothing in this plugin.
    ''' </summary>
    Public Overrides Sub AfterSelection()
    End Sub

    Public Overrides Sub BeforeLostSelection()
    End Sub

    Public Overrides Sub ApplyLanguage(language As String)
    End Sub

    Public Overrides Sub ApplyVisualStyle(style As UIControls.Contracts.Extensions.UIStyle, ParamArray params() As Object)
    End Sub

    Public Overrides Sub Terminate(ByRef cancel As Boolean)
    End Sub

    Public Overrides Sub FilesSelected(sender As IPlugin, ParamArray fileNames As String())
    End Sub

    ''' <summary>
    ''' The help, video and option-page queries all return Nothing.
    ''' </summary>
    Public Overrides Function GetHelpFileName() As String
        Return Nothing

    End Function

    Public Overrides Function GetVideos() As System.Uri
        Return Nothing

    End Function

    Public Overrides Function GetOptionLinks(ByVal pageIndex As Integer) As System.Collections.Generic.Dictionary(Of String, System.Windows.Forms.Control)
        Return Nothing

    End Function

    Public Overrides Function GetOptionPages() As System.Collections.Generic.Dictionary(Of Integer, String)
        Return Nothing

    End Function

    Protected Overrides ReadOnly Property Location As System.IO.DirectoryInfo
        Get
            Return New DirectoryInfo(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))

        End Get
    End Property

#End Region 'IPlugin

    ''' <summary>
    ''' Every action key is ignored and Nothing is returned.
    ''' </summary>
    Public Overrides Function OnAction(actionKey As String, ParamArray params() As Object) As Object
        Return Nothing

    End Function

    Public Overrides Sub SelectedLanguageChanged(language As String)
    End Sub

    Public Overrides Sub SelectedNavbarPanelChanged(navBarPanel As UIControl)
    End Sub

    Public Overrides Sub SelectedRibbonTabChanged(ribbonTab As UIControl)
    End Sub

    Public Overrides Sub SelectedTabPageChanged(tabPage As UIControl)
    End Sub

    Public Overrides Sub TabPageClosed(sender As IPlugin, tabPageName As String)
    End Sub

    Public Overrides Sub TabPageClosing(sender As IPlugin, tabPageName As String, ByRef cancel As Boolean)
    End Sub

    Public Overrides Sub WillFileOpen(dlg As OpenFileDialog, ByRef cancel As Boolean)
    End Sub

    Public Overrides Sub WillFileSave(Dlg As SaveFileDialog, ByRef cancel As Boolean)
    End Sub

    Public Overrides Sub WillFileSaveAs(Dlg As SaveFileDialog, ByRef cancel As Boolean)
    End Sub

    Public Overrides Function WillProjectOpen(ByRef cancel As Boolean) As IProject
        Return Nothing
    End Function

    Public Overrides Sub WillProjectSave(project As IProject, ByRef cancel As Boolean)
    End Sub

    Public Overrides Sub WillProjectSaveAs(project As IProject, ByRef cancel As Boolean)
    End Sub

    ''' <summary>
    ''' Maps the simple name of T, which has no namespace, to a registration key and resolves it
    ''' from the given factory, passing params through. Cases are checked in order and the first
    ''' match wins.
    ''' </summary>
    Public Function GetObject(Of T)(factory As IObjectFactory, ByVal ParamArray params() As Object) As T Implements Contracts.ICompare.GetObject

        ' The default of T: Nothing for reference types, zero-like for value types. It is returned
        ' when no case matches.
        GetObject = Nothing

        Try
            ''' Get the Object by the Factory
            Select Case GetType(T).Name
                ' Each case text is fetched on every call and must equal GetType(T).Name exactly;
                ' for a generic type that name carries its arity, such as "List`1".
                Case LocalizedText.GetString(-1702703592)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703596), params)

                Case LocalizedText.GetString(-1702703559)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703570), params)

                Case LocalizedText.GetString(-1702703532)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703548), params)

                Case LocalizedText.GetString(-1702703507)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703205), params)

                Case LocalizedText.GetString(-1702703222)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703227), params)

                Case LocalizedText.GetString(-1702703191)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703137), params)

                Case LocalizedText.GetString(-1702703162)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703121), params)

                Case LocalizedText.GetString(-1702703351)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703303), params)

                Case LocalizedText.GetString(-1702703326)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703274), params)

                Case LocalizedText.GetString(-1702703245)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703261), params)

                Case LocalizedText.GetString(-1702703980)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703941), params)

                Case LocalizedText.GetString(-1702703965)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703913), params)

                Case LocalizedText.GetString(-1702703876)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703899), params)

                Case LocalizedText.GetString(-1702704121)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702704088), params)

                Case LocalizedText.GetString(-1702704054)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702704014), params)

                Case LocalizedText.GetString(-1702703725)
                    GetObject = factory.Resolve(Of T)(LocalizedText.GetString(-1702703732), params)


                ' An unmatched type name is not an error; the caller gets the default of T.
                Case Else
            End Select
        Catch
            Throw
        End Try

    End Function

    Public Function GetObject(Of T)(serialized As String) As T Implements Contracts.ICompare.GetObject
        Try
            ' Reverses Serialize. Text that is not Base64 makes Convert throw FormatException, and
            ' a result that does not convert to T makes CType throw InvalidCastException.
            Return CType(BinarySerializer.DeserializeFromBase64(serialized), T)

        Catch
            Throw
        End Try
    End Function

    Public Function Serialize(obj As Object) As String Implements Contracts.ICompare.Serialize
        Try
            ' The BinaryFormatter bytes as Base64 text, readable back through GetObject(Of
            ' T)(String).
            Return BinarySerializer.SerializeToBase64(obj)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clicking a notification does nothing; the empty Try only rethrows.
    ''' </summary>
    Public Overrides Sub OnNotificationClick(notification As UIControls.Contracts.INotification)
        Try
        Catch
            Throw
        End Try
    End Sub

#End Region


End Class
