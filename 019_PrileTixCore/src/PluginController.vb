Option Compare Text

#Region " Imports "

Imports PrileTix.Contracts
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports ConfigReader.Contracts
Imports log4net
Imports ObjectFactory.Contracts

#End Region ' Imports

#Region " PluginController "

''' <summary>
''' Plugins live in a dictionary keyed by lower-case name. SelectedIndex and the Plugin(index)
''' overload count positions in that dictionary's enumeration order.
''' </summary>
Public Class PluginController
    Implements IPluginController

#Region " Properties "

    ''' <summary> Event raised whenever a new BCM and plugin have been selected. </summary>
    Event SelectedPluginChanged(ByVal plugin As IPlugin) Implements Contracts.IPluginController.SelectedPluginChanged

    ' Private
    Private _factory As IObjectFactory = Nothing
    Private _settings As ISettings = Nothing
    Private _notifier As INotifier = Nothing

    Private _images As ImageList = Nothing, _log As ILog = LogManager.GetLogger(GetType(PluginController))

    Private _plugins As New Dictionary(Of String, IPlugin), _uiControls As IDictionary(Of String, UIControl) = New Dictionary(Of String, UIControl)
    ''' <summary>
    ''' -1 means nothing is selected. Reading SelectedPlugin while it is -1 throws from ElementAt,
    ''' so read it only after a selection.
    ''' </summary>
    Private _selectedIndex As Integer = -1

#End Region ' Properties

#Region " Construction & Destruction "

    ''' <summary>
    ''' Only stores the collaborators. No plugin is found or loaded until Load is called.
    ''' </summary>
    Public Sub New(pluginFolder As String, factory As IObjectFactory, notifier As INotifier, settings As ISettings)
        Try
            _factory = factory
            _settings = settings
            _notifier = notifier
        Catch
            Throw
        End Try
    End Sub

#End Region ' Construction & Destruction

#Region " Implementation of IPluginController "

    ''' <summary> Resolves the plugin instances. </summary>
    Public Sub Load(factory As IObjectFactory, notifier As INotifier) Implements IPluginController.Load
        Try
            loadPlugins(factory, notifier)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary> Resolves the plugin instances. </summary>
    Private Sub loadPlugins(ByVal factory As IObjectFactory, ByVal notifier As INotifier)

        Try

            'Scan for config files.
            For Each pluginDirectory As DirectoryInfo In New System.IO.DirectoryInfo(My.Application.Info.DirectoryPath & "\plugins").GetDirectories()
                ' Only direct subfolders of "plugins" are scanned, and each holds at most one file
                ' with this name. A missing plugins folder makes GetDirectories throw, and the
                ' rethrow ends the whole load.
                For Each pluginFile As FileInfo In pluginDirectory.GetFiles("config.gplugin")
                    'Check every file in the current directory to determine if the config file is present.
                    If pluginFile.Name.ToLower() = "config.gplugin" Then
                        Dim configFile As IConfigReader = Me._factory.Resolve(Of IConfigReader)("ConfigReader", pluginFile)
                        Dim name As String = configFile.GetValue(ConfigReader, ConfigName, String.Empty)

                        ' Is Plugin already loaded?
                        If Not _plugins.ContainsKey(name.ToLower) Then
                            Try
                                ' Boolean.Parse accepts only True or False, in any case. Any other value
                                ' throws inside the per-plugin Try, so only this plugin is skipped.
                                ' A missing entry counts as not optional, and HasGUI defaults to
                                ' True.
                                Dim plugIn_Optional As Boolean = Boolean.Parse(configFile.GetValue(ConfigReader, ConfigIsOptional, Boolean.FalseString))
                                Dim plugIn_Description As String = configFile.GetValue(ConfigReader, ConfigDescription, String.Empty)
                                Dim plugIn_hasGUI As Boolean = Boolean.Parse(configFile.GetValue(ConfigReader, ConfigHasGUI, Boolean.TrueString))

                                'Loading plugin file
                                Dim pluginfileUri As String = configFile.GetValue(ConfigReader, ConfigFileUri, String.Empty).Replace(ReplaceWith_Startup, My.Application.Info.DirectoryPath)
                                Dim pluginfileName As String = configFile.GetValue(ConfigReader, ConfigFileName, String.Empty)
                                Dim loadedPlugin As IPlugin = Nothing
                                Dim factoryMapping As IFactoryMapping

                                ' Load plugin
                                If File.Exists(pluginfileUri) Then

                                    ' The mapping and its Tag are registered before the active
                                    ' check. Deactivated plugins are therefore known to the
                                    ' factory, with IsLoaded False.
                                    factoryMapping = Me._factory.AddMapping(Of IPlugin)(pluginfileUri, pluginfileName, name, True)
                                    ' Add plugin basic data
                                    factoryMapping.Tag = New MappingExtensions() With {.Description = plugIn_Description,
                                                                                       .IsOptional = plugIn_Optional,
                                                                                       .HasGUI = plugIn_hasGUI,
                                                                                       .IsLoaded = False}

                                    ' Load Plugin data
                                    Dim pluginIsActive As Boolean = Me._settings.All.LoadOrDefault(name & IsActive, True, UserScope)
                                    If pluginIsActive Then
                                        Try
                                            loadedPlugin = Me._factory.[Resolve](Of IPlugin)(name, _factory, _notifier)

                                            ' Add Information of the plugin wheter the plugin was loaded or not
                                            CType(factoryMapping.Tag, MappingExtensions).IsLoaded = True

                                            ' Keys are stored lower-case. Plugin(key) looks up the
                                            ' key exactly as given, so callers must pass the
                                            ' lower-case name.
                                            Me._plugins.Add(name.ToLower(), loadedPlugin)
                                        Catch ex As Exception
                                            _log.Error(ObjectFactory.Contracts.ErrorMessage_LoadPluginFailed(name, ex.Message))
                                            ' Continue For advances the inner file loop. With one
                                            ' config file per folder this moves on to the next
                                            ' folder, so a failing plugin skips only itself.
                                            Continue For
                                        End Try

                                    Else
                                        _log.Debug(String.Format(Common.Constants.DebugMessage_PluginIsDeactivated, name))
                                    End If
                                Else
                                    ' Without the DLL no mapping is added, and the plugin does not
                                    ' appear in Plugins.
                                    _log.Warn(ObjectFactory.Contracts.ErrorMessage_DllForTypeWasNotFoundAtLocation(pluginfileUri))
                                End If

                            Catch ex As Exception
                                _log.Error(ex.Message)
                                Continue For
                            End Try
                        Else
                            ' Only plugins that resolved are in _plugins. A repeated name is
                            ' caught here only if the earlier one was active and loaded.
                            _log.Warn(ObjectFactory.Contracts.ErrorMessage_TheGivenTypeIsAlreadyRegisteredInTheObjectFactory(name))
                        End If
                    End If
                Next pluginFile

            Next pluginDirectory

        Catch
            Throw
        End Try
    End Sub

    ''' <summary> Select a new plugin. </summary>
    Public Property SelectedIndex() As Integer Implements Contracts.IPluginController.SelectedIndex
        Get
            Return _selectedIndex
        End Get
        Set(ByVal value As Integer)
            ' Values outside 0 to Count - 1 are ignored without any error.
            If value >= 0 And value < _plugins.Count Then
                Me.SelectedPlugin = _plugins.ElementAt(value).Value
                _selectedIndex = value
            End If
        End Set
    End Property

    ''' <summary> Applies a specified language to each Plugin's UIControls. </summary>
    Public Sub ApplyLanguage(ByVal language As String) Implements Contracts.IPluginController.ApplyLanguage
        Try
            ' The first plugin that throws stops the loop. Later plugins do not receive the
            ' language, and the exception reaches the caller.
            For Each item As KeyValuePair(Of String, IPlugin) In Me.Plugins()
                item.Value.ApplyLanguage(language)
            Next item
        Catch
            Throw
        End Try
    End Sub

    ''' <summary> Get an image by its index. Returns Nothing if index is out of range. </summary>
    Public Function GetImage(ByVal index As Integer) As Image Implements Contracts.IPluginController.GetImage
        Try
            ' Any failure, such as an index out of range, is logged and turned into Nothing
            ' instead of being thrown.
            Return Me._images.Images(index)
        Catch ex As Exception
            _log.Error(ex.Message, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary> Get an image by its key. Returns Nothing if key is not found. </summary>
    Public Function GetImage(ByVal imageKey As String) As Image Implements Contracts.IPluginController.GetImage
        Try
            ' The key indexer of ImageList.Images returns Nothing for an unknown key. The Catch
            ' covers other failures.
            Return Me._images.Images(imageKey)
        Catch ex As Exception
            _log.Error(ex.Message, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary> Get the index of an image by its key. Returns -1 if key is not found. </summary>
    Public Function GetImageIndex(ByVal imageKey As String) As Integer Implements Contracts.IPluginController.GetImageIndex
        Try
            Return Me._images.Images.IndexOfKey(imageKey)
        Catch ex As Exception
            _log.Error(ex.Message, ex)
            Return -1
        End Try
    End Function

    ''' <summary> A shared collection of images, which are used as icons with the UI controls. </summary>
    ReadOnly Property Images() As System.Windows.Forms.ImageList Implements Contracts.IPluginController.Images
        Get
            Return Me._images
        End Get
    End Property

    ''' <summary> The loaded plugins. </summary>
    Public Function Plugins() As Dictionary(Of String, IPlugin) Implements Contracts.IPluginController.Plugins
        ' This is the live dictionary, not a copy. Adding or removing entries shifts every index
        ' used by SelectedIndex.
        Return Me._plugins
    End Function

    ''' <summary> Returns or select a plugin, a UIControlOwner implementation. </summary>
    Property SelectedPlugin() As IPlugin Implements Contracts.IPluginController.SelectedPlugin
        Get
            ' Indices follow the dictionary's enumeration order, which Dictionary does not
            ' document as insertion order.
            Return Me._plugins.ElementAt(_selectedIndex).Value
        End Get
        Set(ByVal value As IPlugin)
            Dim inUpdate As Boolean = False
            Try
                ' We only select a new plugin if plugin isn't Nothing.
                If value IsNot Nothing Then

                    ' Begin bulk update
                    Me._notifier.BeginUpdate()
                    inUpdate = True

                    ' Inform current plugin it will loose the selection.
                    If _selectedIndex >= 0 And _selectedIndex < _plugins.Count Then
                        ' The plugin at the current index is told before any ribbon changes are
                        ' made.
                        Me.Plugins().ElementAt(_selectedIndex).Value.BeforeLostSelection()
                    End If

                    ' Find and select the plugin.
                    For index As Integer = 0 To Me._plugins.Count - 1 Step 1
                        ' Is compares string references, not contents. A match needs value.Name to
                        ' be the same string instance as a loaded plugin's Name; otherwise nothing
                        ' is selected.
                        If _plugins.ElementAt(index).Value.Name Is value.Name Then
                            ' Set the internal index.
                            Me._selectedIndex = index

                            Dim _plugin As IPlugin = Me._plugins.ElementAt(_selectedIndex).Value
                            ' Remove all ribbon tabs from the form first.
                            Me._notifier.ClearRibbonTabs()

                            ' Loop through all controls.
                            For Each item As KeyValuePair(Of String, UIControl) In _plugin.UIControls

                                'Get the real type name.
                                If Not item.Value.Control Is Nothing Then
                                    ' The runtime type's short name is compared, so a subclass of
                                    ' the ribbon tab type is not recognised.
                                    If item.Value.Control.GetType().Name = UIControlRibbonTab Then
                                        Me._notifier.AddRibbonTab(item.Value)
                                        ' Every ribbon tab is added and selected in turn. The last
                                        ' tab in UIControls order ends up selected.
                                        Me._notifier.SelectRibbonTab(item.Value)
                                    ElseIf item.Value.Control.GetType().Name = UIControlNavbarPanel Then
                                        ' Navbar panels are only selected here, never added.
                                        Me._notifier.SelectNavbarPanel(item.Value)
                                    End If
                                End If
                            Next item

                            ' End bulk update
                            inUpdate = False
                            Me._notifier.EndUpdate()

                            ' Inform the plugin that update is done.
                            _plugin.UpdateRegion(_plugin, IPlugin.UIRegion.All)
                            _plugin.UpdateRegion(_plugin, IPlugin.UIRegion.Ribbon)
                            _plugin.UpdateRegion(_plugin, IPlugin.UIRegion.Navigation)
                            _plugin.AfterSelection()

                            ' Force control resizing.
                            Me._notifier.ResizeControls(_plugin)

                            ' Finally raise our own event.
                            RaiseEvent SelectedPluginChanged(_plugin)

                            ' Only the first matching plugin is selected.
                            Exit For
                        End If
                    Next index
                End If
            Catch ex As Exception
                ' Any exception from the notifier or a plugin callback ends the selection here. It
                ' is logged only at Debug level and is not rethrown.
                _log.Debug(ex)
            Finally
                If inUpdate Then Me._notifier.EndUpdate()
            End Try
        End Set
    End Property

    ''' <summary> Is necessary to update the ribbonbar context depending plugins. </summary>
    Public Sub SelectedRibbonTabChanged(ByVal ribbonTab As UIControl) Implements Contracts.IPluginController.SelectedRibbonTabChanged
        Try
            For Each item As KeyValuePair(Of String, IPlugin) In Me.Plugins()
                ' The first plugin that throws stops the loop. The error is logged as a warning
                ' and not rethrown, unlike the navbar and tab page handlers.
                item.Value.SelectedRibbonTabChanged(ribbonTab)
            Next item
        Catch ex As Exception
            _log.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary> Is necessary to update the navbarbar selection depending plugins. </summary>
    ''' <remarks> Generally you are able to works the tabpages to give the user the possibility
    ''' to have several datasets on the screen. </remarks>
    Public Sub SelectedNavbarPanelChanged(ByVal navBarPanel As UIControl) Implements Contracts.IPluginController.SelectedNavbarPanelChanged
        Try
            For Each item As KeyValuePair(Of String, IPlugin) In Me.Plugins()
                item.Value.SelectedNavbarPanelChanged(navBarPanel)
            Next item
        Catch
            Throw
        End Try
    End Sub

    ''' <summary> Is necessary to update the tab page selection depending plugins. </summary>
    ''' <remarks> Generally you are able to works the tabpages to give the user the possibility
    ''' to have several datasets on the screen. </remarks>
    Public Sub SelectedTabPageChanged(ByVal tabPage As UIControl) Implements Contracts.IPluginController.SelectedTabPageChanged
        Try
            ' A Nothing tab page is ignored, and no plugin is notified.
            If Not tabPage Is Nothing Then
                For Each item As KeyValuePair(Of String, IPlugin) In Me.Plugins()
                    item.Value.SelectedTabPageChanged(tabPage)
                Next item
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region 'Implementation of IPluginController

#Region " Public methods "

    ''' <summary> Return specific plugin or nothing if plugin is not loaded and/or found. </summary>
    Public Function Plugin(index As Integer) As IPlugin Implements Contracts.IPluginController.Plugin
        ' A negative or too-large index returns Nothing instead of throwing.
        Try
            Dim count As Integer = 0
            For Each item As KeyValuePair(Of String, IPlugin) In Me._plugins
                If count = index Then
                    Return item.Value
                Else
                    count += 1
                End If
            Next item
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary> Return specific plugin or nothing if plugin is not loaded and/or found. </summary>
    Public Function Plugin(key As String) As IPlugin Implements Contracts.IPluginController.Plugin
        Try
            ' The lookup is case-sensitive against the lower-case keys.
            If Me._plugins.ContainsKey(key) Then
                Return Me._plugins.Item(key)
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

#End Region ' Public methods

End Class

#End Region ' PluginController
