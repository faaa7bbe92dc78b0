' Runs the application's main window, which hosts plugins and gives them a ribbon, a navigation
' bar and four docking regions (left, top, right, bottom) for their pages. MainFormLoad builds the
' docks, menus and tabs, creates the core, loads and initializes the plugins, and then restores
' style, language and licence state; MainFormShown starts a delayed worker. Closing runs the other
' way: MainFormFormClosing stores the cache, and TerminatePlugins lets any plugin veto the close
' before layout and settings are written back under the keys that loading reads. Ribbon tabs and
' navigation panels that plugins create are cached in _items, and the top region keeps a
' placeholder page holding the primary browser while it has no other page. Progress and status
' methods may be called from any thread and re-enter themselves on the UI thread through Invoke.
' Option Compare Text makes the Select Case and = string comparisons on names case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports UIControls.Contracts
Imports C1.Win.C1Command
Imports System.Drawing
Imports ILicenseFiles = PrileTix.Contracts.ICore.ILicenseLegacy.ILicenseFiles
Imports System.Timers
Imports EntityStore.Contracts
Imports PrileTix.Contracts
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Win7Pack
Imports ObjectFactory.Contracts
Imports UpdateManager.Components
Imports PrileTix.Core
Imports System.Threading
Imports System.Windows.Forms
Imports log4net.Core
Imports UIStyle = UIControls.Contracts.Extensions.UIStyle

''' <summary>
''' Diese Klasse ist Anwendungsmittelpunkt.
''' </summary>
Partial Public Class MainForm

#Region "Member variables"

    ''' <summary>
    ''' Created in MainFormLoad and Nothing until then; TerminatePlugins checks for Nothing before
    ''' saving the list.
    ''' </summary>
    Private _recentFiles As RecentFileMenu = Nothing
    ''' <summary>
    ''' Cache of ribbon tabs and navigation panels created for plugins, keyed by a resource prefix
    ''' plus the plugin name. The first object stored for a key wins, and later requests for that
    ''' key get the cached object back.
    ''' </summary>
    Private _items As IDictionary(Of String, Object) = Nothing
    ''' <summary>
    ''' Holds the last value given to the DockingStyle property, which copies it to the top, right
    ''' and bottom docks but not to the left dock.
    ''' </summary>
    Private _dockingStyle As C1.Win.C1Command.DockingStyle = CType(0, C1.Win.C1Command.DockingStyle)
    ''' <summary>
    ''' Set by BeginProgress; when True, UpdateProgressValue also writes a percentage into
    ''' StatusLabel.
    ''' </summary>
    Private _showPercent As Boolean = False
    Private _waitCursor As Boolean = False
    ''' <summary>
    ''' Replaced by each RunBackgroundTask call; its Elapsed handler moves the bar around in a cycle
    ''' while a background task runs.
    ''' </summary>
    Private _progressTimer As System.Timers.Timer = Nothing
    Private _progressContext As String = String.Empty
    ''' <summary>
    ''' Set by BeginUpdate and cleared by EndUpdate, whether or not the ribbon itself was suspended.
    ''' </summary>
    Private _updating As Boolean
    ''' <summary>
    ''' Notifications control hosted in a bottom-region page; ProtocolAdded checks how many
    ''' protocols it still holds.
    ''' </summary>
    Friend _optionsTree As NotificationsControl = Nothing
    ''' <summary>
    ''' Placeholder page that hosts the primary browser in the top tab while the top tab has no
    ''' other page. EnsureSingleTab creates it, RemoveSingleTab removes it and disposes the browser,
    ''' and ClearRegionPages leaves it in place.
    ''' </summary>
    Private _singleTabPage As C1DockingTabPage = Nothing
    Private _startWorker As BackgroundWorker
    ''' <summary>
    ''' Created in the constructor, so it exists before load, when ShowNavBar wraps it in a
    ''' left-region tab page.
    ''' </summary>
    Private _navBar As C1NavBar = Nothing
    ''' <summary>
    ''' The four docking tabs are created in MainFormLoad. The Get...Tab functions return Nothing
    ''' before that, so the CanClose... properties and AddTabPage need load to have run first.
    ''' </summary>
    Private _navTab As C1DockingTab = Nothing
    ''' <summary>
    ''' WithEvents lets TopTabControlRemoved use a Handles clause on this field.
    ''' </summary>
    Private WithEvents _topTab As C1DockingTab = Nothing
    Private _rightTab As C1DockingTab = Nothing
    Private WithEvents _bottomTab As C1DockingTab = Nothing

#End Region

#Region "Nested types"

    ''' <summary>
    ''' Delegate types for Control.Invoke. A state method called off the UI thread wraps itself in
    ''' the matching delegate, runs again on the UI thread and then returns; each signature matches
    ''' the method it wraps.
    ''' </summary>
    Public Delegate Sub ResetProgressCallback()
    Public Delegate Sub SetRibbonEnabledCallback(enabled As Boolean)
    Public Delegate Sub ConfigureProgressCallback(minimum As Integer, maximum As Integer, stepValue As Integer, visible As Boolean, waitCursor As Boolean)
    Public Delegate Sub ResetCursorCallback()
    Public Delegate Sub SetDisplayTextCallback(text As String)
    Public Delegate Sub SetTextCallback(text As String)
    Public Delegate Sub SetCaptionCallback(text As String)
    Public Delegate Sub UpdateProgressCallback(value As Integer, ByRef cancel As Boolean)

#End Region

#Region "Constructors and destructors"

    ''' <summary>
    ''' Both the navigation bar and the item cache are created here and not in load, because plugins
    ''' call CreateRibbonTab and AddNavBarPanel while MainFormLoad is still initializing them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Turns on user painting with double buffering for the form to reduce flicker while the
        ' docks and ribbon are rebuilt.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        _navBar = New C1NavBar()
        _items = New Dictionary(Of String, Object)()
    End Sub

#End Region

#Region "Methods, Operators, Events"

    ''' <summary>
    ''' Runs the action whose resource name matches name; unknown names do nothing. Every exception
    ''' is logged here instead of passed on, so the private actions below can simply rethrow. The
    ''' Finally block always resets the cursor, since ShowOptions sets a wait cursor.
    ''' </summary>
    Public Sub ButtonClick(name As String, ParamArray params As Object())
        Try
            Select Case name
                Case StringResources.GetString(1793912030)
                    OpenFile()
                Case StringResources.GetString(1793911848)
                    SaveFile()
                Case StringResources.GetString(1793911866)
                    SaveFileAs()
                Case StringResources.GetString(1793911830)
                    PrintFile()
                Case StringResources.GetString(1793911907)
                    ShowHelp()
                Case StringResources.GetString(1793911928)
                    RunTool()
                Case StringResources.GetString(1793911895)
                    ShowOptions()
                Case StringResources.GetString(1793912224)
                    Close()
            End Select
        Catch ex As Exception
            Program.Logger.Error(ex.Message, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Passes an empty dialog to the selected plugin, which may show it and set cancel. If the
    ''' plugin does not cancel, each chosen file name goes into the recent-files menu. With no
    ''' plugin selected, nothing happens.
    ''' </summary>
    Private Sub OpenFile()
        Try
            Dim dialog As New OpenFileDialog()
            Dim cancel As Boolean = False
            If Program.Core.PluginController.SelectedPlugin IsNot Nothing Then
                Program.Core.PluginController.SelectedPlugin.WillFileOpen(dialog, cancel)
                If Not cancel Then
                    For Each fileName As String In dialog.FileNames
                        _recentFiles.AddFile(fileName)
                    Next
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The selected plugin does the saving through WillFileSave; this method only supplies the
    ''' dialog and does nothing when no plugin is selected.
    ''' </summary>
    Private Sub SaveFile()
        Try
            Dim dialog As New SaveFileDialog()
            Dim cancel As Boolean = False
            If Program.Core.PluginController.SelectedPlugin IsNot Nothing Then
                Program.Core.PluginController.SelectedPlugin.WillFileSave(dialog, cancel)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same as SaveFile, but the dialog goes to the plugin's WillFileSaveAs.
    ''' </summary>
    Private Sub SaveFileAs()
        Try
            Dim dialog As New SaveFileDialog()
            Dim cancel As Boolean = False
            If Program.Core.PluginController.SelectedPlugin IsNot Nothing Then
                Program.Core.PluginController.SelectedPlugin.WillFileSaveAs(dialog, cancel)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds and shows the options dialog. It holds a general topic with the settings and licence
    ''' pages, followed by groups for every enabled plugin that offers option pages or links.
    ''' Plugins without option pages add their links to the general topic. The build time is logged
    ''' at debug level.
    ''' </summary>
    Private Sub ShowOptions()
        Dim linkIndex As Integer
        Dim optionLinks As IDictionary(Of String, Control)
        Dim licenceInfo As LicenceInstallInfo
        Dim generalTopic As Integer
        Dim topicIndex As Integer
        Dim settingsPage As SettingsControl
        Dim watch As Stopwatch
        Dim basePath As String
        Dim optionPages As Dictionary(Of Integer, String)
        Dim pluginEnabled As Boolean
        Dim isSelected As Boolean
        Try
            watch = Stopwatch.StartNew()
            ' The shared dialog is hidden and its layout suspended while dozens of elements are
            ' added; ResumeLayout further down undoes the suspension.
            ApplicationHost.GetForms().MainDialog.Visible = False
            ApplicationHost.GetForms().MainDialog.SuspendLayout()
            Me.Cursor = Cursors.WaitCursor
            ' Initializes the content panel with OK/Cancel actions and the ribbon's current visual
            ' style before any topic is added.
            ApplicationHost.GetForms().MainDialog.ContentPanel.Initialize(Program.ObjectFactory, ApplicationHost.GetForms().MainDialog, IActionHandler.ActionFlags.OkCancel, Ribbon.VisualStyle)
            ApplicationHost.GetForms().MainDialog.Text = Translate(StringResources.GetString(1793912247), StringResources.GetString(1793912193))
            generalTopic = ApplicationHost.GetForms().MainDialog.ContentPanel.AddElementHostGroup(StringResources.GetString(1793912221), New C1TopicPage(Translate(StringResources.GetString(1793912290), StringResources.GetString(1793912319))), True)
            settingsPage = New SettingsControl(Program.ObjectFactory, Program.Core.Notifier, Program.Core.PluginController, Ribbon.VisualStyle)
            licenceInfo = New LicenceInstallInfo()
            licenceInfo.InitializeServices(Program.ObjectFactory)
            ' Fills the licence page from the client installation file, converted to registration
            ' data. LicenceItemSelected, registered just below, writes the user's changes back the
            ' other way.
            licenceInfo.ApplyRegistrationData(Program.Core.LicenceLegacy.Converter.FromIInstallation(Program.Core.LicenceLegacy.LicenceFiles.Client))
            licenceInfo.AddItemSelected(AddressOf LicenceItemSelected)
            settingsPage.HeaderPanel.Visible = False
            ApplicationHost.GetForms().MainDialog.ContentPanel.AddElementHostElement(generalTopic, Translate(StringResources.GetString(1793912271), StringResources.GetString(1793912102)), settingsPage)
            ApplicationHost.GetForms().MainDialog.ContentPanel.AddElementHostElement(generalTopic, Translate(StringResources.GetString(1793912118), StringResources.GetString(1793912073)), licenceInfo)
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                If plugin.Value IsNot Nothing Then
                    ' Enabled flag read from the shared settings under plugin name plus a suffix
                    ' in a named section, defaulting to True. EnablePlugin writes this same key.
                    pluginEnabled = Program.Core.Settings.All.LoadOrDefault(Of Boolean)(plugin.Value.Name & StringResources.GetString(1793912165), True, StringResources.GetString(1793912182))
                    If pluginEnabled Then
                        optionPages = plugin.Value.GetOptionPages()
                        optionLinks = Nothing
                        basePath = Path.Combine(ApplicationHost.GetForms().MainDialog.ContentPanel.FullName(), ApplicationHost.GetForms().MainDialog.ContentPanel.C1TopicBar.Name)
                        ' Reset for each plugin, so the first page of every plugin uses -1 in its
                        ' translation key.
                        topicIndex = -1
                        linkIndex = -1
                        If optionPages IsNot Nothing Then
                            For Each page As KeyValuePair(Of Integer, String) In optionPages
                                isSelected = plugin.Value Is Program.Core.PluginController.SelectedPlugin
                                ' Each option page becomes its own group under the plugin's name,
                                ' and the group is selected when this plugin is the current one.
                                ' The translation key joins the base path, a resource segment, the
                                ' previous group's index (-1 for the first page) and the page key;
                                ' the page value is the fallback text.
                                topicIndex = ApplicationHost.GetForms().MainDialog.ContentPanel.AddElementHostGroup(plugin.Value.Name, New C1TopicPage(Translate(Path.Combine(basePath, StringResources.GetString(1793912132), topicIndex.ToString(), page.Key.ToString()), page.Value), String.Empty, -1, Nothing, False, Nothing), isSelected)
                                ' Link translation keys count up from the page key: for page key 3
                                ' with three links, the links get 3, 4 and 5.
                                linkIndex = page.Key
                                optionLinks = plugin.Value.GetOptionLinks(linkIndex)
                                If optionLinks IsNot Nothing Then
                                    For Each link As KeyValuePair(Of String, Control) In optionLinks
                                        ApplicationHost.GetForms().MainDialog.ContentPanel.AddElementHostElement(topicIndex, Translate(Path.Combine(basePath, StringResources.GetString(1793912143), linkIndex.ToString(), link.Value.Name), link.Key), link.Value)
                                        linkIndex += 1
                                    Next
                                End If
                            Next
                        Else
                            ' With no option pages, links are added to the general topic, and
                            ' GetOptionLinks receives the general topic's index. The link caption
                            ' serves as both translation key and fallback text.
                            topicIndex = generalTopic
                            optionLinks = plugin.Value.GetOptionLinks(generalTopic)
                            If optionLinks IsNot Nothing Then
                                For Each link As KeyValuePair(Of String, Control) In optionLinks
                                    ApplicationHost.GetForms().MainDialog.ContentPanel.AddElementHostElement(topicIndex, Translate(link.Key, link.Key), link.Value)
                                    linkIndex += 1
                                Next
                            End If
                        End If
                    End If
                End If
            Next
            ' Selects the first link of the first group so the dialog opens on the general
            ' settings.
            ApplicationHost.GetForms().MainDialog.ContentPanel.SelectLink(0, 0)
            ApplicationHost.GetForms().MainDialog.ResumeLayout()
            watch.Stop()
            Program.Logger.DebugFormat(StringResources.GetString(1793912146), watch.ElapsedMilliseconds)
            ' Gives the dialog the ribbon's style and the navigation tab's colours so it matches
            ' the main window.
            ApplicationHost.GetForms().MainDialog.ApplyStyle(UIStyleMapper.FromRibbonStyle(Ribbon.VisualStyle), GetNavTab().BackColor, GetNavTab().ForeColor)
            ApplicationHost.GetForms().MainDialog.ShowCentered(Me, Program.Core)
            ' PluginsButton is disabled once ShowCentered has returned.
            PluginsButton.Enabled = False
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub PrintFile()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ShowHelp()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub RunTool()
        Try
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maps four language identifiers to flag bitmaps. Any other identifier returns Nothing, so its
    ''' button shows no image. The comparison ignores case because of Option Compare Text.
    ''' </summary>
    Private Function GetLanguageImage(language As String) As Image
        Select Case language
            Case StringResources.GetString(1793911381)
                Return Resources2.GetBitmap18()
            Case StringResources.GetString(1793909328)
                Return Resources2.GetBitmap12()
            Case StringResources.GetString(1793909337)
                Return Resources2.GetBitmap28()
            Case StringResources.GetString(1793909666)
                Return Resources2.GetBitmap17()
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one ribbon button per visual style. The style value goes into Tag, and
    ''' StyleButtonClick casts it back. The translation key is a resource prefix plus the style's
    ''' enum name, with a per-style fallback text; a style outside the four cases falls back to an
    ''' empty text.
    ''' </summary>
    Private Function CreateStyleButton(style As UIStyle) As RibbonButton
        Try
            Dim button As RibbonButton
            Dim defaultText As String = String.Empty
            Select Case style
                Case UIStyle.Classic
                    defaultText = StringResources.GetString(1793909675)
                Case UIStyle.Blue
                    defaultText = StringResources.GetString(1793909645)
                Case UIStyle.Silver
                    defaultText = StringResources.GetString(1793909732)
                Case UIStyle.Black
                    defaultText = StringResources.GetString(1793909757)
            End Select
            button = New RibbonButton(style.ToString()) With {.Name = style.ToString(), .Tag = style, .Text = Translate(StringResources.GetString(1793909707) & style.ToString(), defaultText)}
            AddHandler button.Click, AddressOf StyleButtonClick
            Return button
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Called from FormClosing with e.Cancel by reference. Each plugin's Terminate may set cancel,
    ''' and the first plugin that does ends the method before anything is stored, so the window
    ''' stays open. A plugin that throws is logged and the loop goes on with the next plugin. After
    ''' the plugins come layout and user settings, then the system database, then the cache.
    ''' </summary>
    Private Sub TerminatePlugins(ByRef cancel As Boolean)
        Try
            If Program.Core.PluginController IsNot Nothing Then
                For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                    If plugin.Value IsNot Nothing Then
                        Try
                            plugin.Value.Terminate(cancel)
                            If cancel Then
                                Return
                            End If
                        Catch ex As Exception
                            Program.Logger.Error(ex.Message, ex)
                        End Try
                    End If
                Next
                ' The browser placeholder is removed and its browser disposed before the top tab
                ' is cleared further down. RemoveSingleTab also sets Program.BrowserPrimary to
                ' Nothing, so EnsureSingleTab cannot put the placeholder back during shutdown.
                RemoveSingleTab()
                If GetNavBarControl().Panels.Count > 0 Then
                    ' Stores the selected panel name under the key LoadNavBarPanels reads at the
                    ' next start, together with the button arrangement.
                    Program.Core.Settings.User.Store(GetNavBarControl().SelectedPanel.Name, StringResources.GetString(1793909537))
                    Program.Core.Settings.User.Store(GetNavBarControl().ButtonArrangement, StringResources.GetString(1793909563))
                End If
                If _navTab IsNot Nothing Then
                    Program.Core.Settings.User.Store(HideNavBar, StringResources.GetString(1793909529))
                    ' The width is only stored while the navigation tab is pinned; an auto-hidden
                    ' tab would report a collapsed width.
                    If Not HideNavBar Then
                        Program.Core.Settings.User.Store(GetNavTab().Width, StringResources.GetString(1793909610))
                    End If
                End If
                If _recentFiles IsNot Nothing Then
                    _recentFiles.SaveFiles()
                End If
                Program.Core.Settings.User.Store(Program.Core.PluginController.SelectedIndex, StringResources.GetString(1793909581))
                Program.Core.Settings.User.Store(Ribbon.ApplicationMenu.Font, StringResources.GetString(1793909927))
                Program.Core.Settings.User.Store(Program.Core.SelectedLanguage, StringResources.GetString(1793909938))
                Program.Core.Settings.User.Store(UIStyleMapper.FromRibbonStyle(Ribbon.VisualStyle), StringResources.GetString(1793909897))
                Program.Core.Settings.User.Store(WindowState, StringResources.GetString(1793909919))
                ' Position and size are stored only for a normal window. When maximized, the last
                ' normal bounds are kept, and RestoreWindowPlacement skips the size when it
                ' restores a maximized state.
                If WindowState <> FormWindowState.Maximized Then
                    Program.Core.Settings.User.Store(New Point(Me.Left, Me.Top), StringResources.GetString(1793909998))
                    Program.Core.Settings.User.Store(Me.Size, StringResources.GetString(1793910013))
                End If
                ' The connection is closed before it is disposed, and both happen before the
                ' database object itself is disposed.
                Program.Core.SysDB.Connection.Close()
                Program.Core.SysDB.Connection.Dispose()
                Program.Core.SysDB.Dispose()
                If GetTopTab() IsNot Nothing Then
                    GetTopTab().TabPages.Clear()
                End If
                Program.SaveCache()
                Program.Logger.Debug(StringResources.GetString(1793909952))
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "New UI API functions"

    Public ReadOnly Property Images As ImageList
        Get
            Return IconList
        End Get
    End Property

    ''' <summary>
    ''' The setter copies the value to the top, right and bottom docks but leaves the left dock
    ''' alone; MainFormLoad gives the left dock its own docking style.
    ''' </summary>
    Public Property DockingStyle As C1.Win.C1Command.DockingStyle
        Get
            Return _dockingStyle
        End Get
        Set(value As C1.Win.C1Command.DockingStyle)
            _dockingStyle = value
            TopCommandDock.DockingStyle = _dockingStyle
            RightCommandDock.DockingStyle = _dockingStyle
            BottomCommandDock.DockingStyle = _dockingStyle
        End Set
    End Property

    Public Sub ShowApplicationMenu(visible As Boolean)
        Try
            Ribbon.ApplicationMenu.Visible = visible
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub ShowShortCutBar(visible As Boolean)
        Try
            QuickAccessToolBar.Visible = visible
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The getter reads the navigation tab's visibility. Setting True first wraps _navBar in a new
    ''' left-region page made by the notifier, then shows the left region; setting False only hides
    ''' the region.
    ''' </summary>
    Public Property ShowNavBar As Boolean
        Get
            Return GetNavTab().Visible
        End Get
        Set(value As Boolean)
            If value Then
                Dim navControl As UIControl = Program.Core.Notifier.CreateTabPage(Nothing, StringResources.GetString(1793909978), StringResources.GetString(1793912102), IPlugin.UIRegion.Left, _navBar, Nothing)
                AddTabPage(navControl)
            End If
            ShowRegion(IPlugin.UIRegion.Left, value, True, -1)
        End Set
    End Property

    ''' <summary>
    ''' Shows or hides one region and then recalculates the top dock's height. For the right and
    ''' bottom regions, the current size is stored before the change while the dock is visible and
    ''' non-zero. When the region is shown, the size saved by DockSizeChanged is restored, and a
    ''' size of 0 or more overrides it: size 200 sets a bottom height of 200, and -1 keeps the
    ''' restored size.
    ''' </summary>
    Public Sub ShowRegion(region As IPlugin.UIRegion, visible As Boolean, Optional showTabs As Boolean = True, Optional size As Integer = -1)
        Try
            Select Case region
                Case IPlugin.UIRegion.Bottom
                    ' And evaluates both operands; the height is stored only when the dock is
                    ' visible and taller than zero, so a collapsed dock does not overwrite the
                    ' saved height.
                    If BottomCommandDock.Visible And BottomCommandDock.Height > 0 Then
                        Program.Core.Settings.User.Store(BottomCommandDock.Height, StringResources.GetString(1793909807))
                    End If
                    BottomCommandDock.Visible = visible
                    If visible Then
                        ' The key is the dock name plus a suffix, the same key DockSizeChanged
                        ' writes, so the dock reopens at its last user size.
                        BottomCommandDock.ClientSize = Program.Core.Settings.User.LoadOrDefault(Of System.Drawing.Size)(BottomCommandDock.Name & StringResources.GetString(1793909774), BottomCommandDock.ClientSize)
                    End If
                    If GetBottomTab() IsNot Nothing Then
                        GetBottomTab().ShowTabs = showTabs
                    End If
                    If size > -1 Then
                        BottomCommandDock.Height = size
                    End If
                ' The left region always shows its tabs and ignores showTabs and size.
                Case IPlugin.UIRegion.Left
                    LeftCommandDock.Visible = visible
                    If GetNavTab() IsNot Nothing Then
                        GetNavTab().ShowTabs = True
                    End If
                Case IPlugin.UIRegion.Right
                    ' RightDock and RightCommandDock are the same object, so this stores the right
                    ' dock's own width.
                    If RightCommandDock.Visible And RightDock.Width > 0 Then
                        Program.Core.Settings.User.Store(RightDock.Width, StringResources.GetString(1793909784))
                    End If
                    RightCommandDock.Visible = visible
                    If visible Then
                        RightCommandDock.ClientSize = Program.Core.Settings.User.LoadOrDefault(Of System.Drawing.Size)(RightCommandDock.Name & StringResources.GetString(1793909774), RightCommandDock.ClientSize)
                    End If
                    If GetRightTab() IsNot Nothing Then
                        GetRightTab().ShowTabs = showTabs
                    End If
                    If size > -1 Then
                        RightCommandDock.Width = size
                    End If
                ' The top region only changes visibility and tab display; size is ignored here
                ' because UpdateLayout computes the top height.
                Case IPlugin.UIRegion.Top
                    TopCommandDock.Visible = visible
                    If _topTab IsNot Nothing Then
                        GetTopTab().ShowTabs = showTabs
                    End If
            End Select
            UpdateLayout()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Kept for callers that still set a caption: the value is ignored and only a warning is
    ''' logged.
    ''' </summary>
    Public WriteOnly Property NavBarCaption As String
        Set(value As String)
            Program.Logger.Warn(StringResources.GetString(1793909885))
        End Set
    End Property

    ''' <summary>
    ''' These three properties pass straight through to the docking tabs and need MainFormLoad to
    ''' have created them.
    ''' </summary>
    Public Property CanCloseTopPages As Boolean
        Get
            Return GetTopTab().CanCloseTabs
        End Get
        Set(value As Boolean)
            GetTopTab().CanCloseTabs = value
        End Set
    End Property

    Public Property CanCloseRightPages As Boolean
        Get
            Return GetRightTab().CanCloseTabs
        End Get
        Set(value As Boolean)
            GetRightTab().CanCloseTabs = value
        End Set
    End Property

    Public Property CanCloseBottomPages As Boolean
        Get
            Return GetBottomTab().CanCloseTabs
        End Get
        Set(value As Boolean)
            GetBottomTab().CanCloseTabs = value
        End Set
    End Property

    Public ReadOnly Property RibbonBar As C1Ribbon
        Get
            Return Ribbon
        End Get
    End Property

    Public ReadOnly Property StatusBar As C1StatusBar
        Get
            Return StatusBarControl
        End Get
    End Property

    ''' <summary>
    ''' The four ...CommandDock properties return the designer docks LeftDock, TopDock, RightDock
    ''' and BottomDock, and this class uses both names for the same objects.
    ''' </summary>
    Public ReadOnly Property LeftCommandDock As C1CommandDock
        Get
            Return LeftDock
        End Get
    End Property

    Public ReadOnly Property TopCommandDock As C1CommandDock
        Get
            Return TopDock
        End Get
    End Property

    Public ReadOnly Property RightCommandDock As C1CommandDock
        Get
            Return RightDock
        End Get
    End Property

    Public ReadOnly Property BottomCommandDock As C1CommandDock
        Get
            Return BottomDock
        End Get
    End Property

#End Region

#Region "Ribbon API functions"

    ''' <summary>
    ''' Replaces every ribbon tab with new, empty tabs. Each one copies only the caption of the
    ''' given tab and takes this form's name; the given tabs' groups are not carried over.
    ''' </summary>
    Friend Sub BuildRibbonTabs(plugin As IPlugin, tabs As IDictionary(Of String, RibbonTab))
        Try
            Ribbon.Tabs.Clear()
            For Each entry As KeyValuePair(Of String, RibbonTab) In tabs
                Dim tab As RibbonTab = New RibbonTab(entry.Value.Text) With {.Name = Me.Name}
                Ribbon.Tabs.Add(tab)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates a tab named after the plugin and caches it under a prefix plus the plugin name. A
    ''' second call for the same plugin logs a warning and returns the first tab, so the new caption
    ''' is not used: a call with "Edit" after "Start" still returns the "Start" tab.
    ''' </summary>
    Public Function CreateRibbonTab(sender As IPlugin, caption As String) As RibbonTab
        Try
            Dim key As String
            Dim tab As RibbonTab = New RibbonTab(caption) With {.Name = sender.Name, .Text = caption}
            key = StringResources.GetString(1793911390) & sender.Name
            If Not _items.ContainsKey(key) Then
                _items.Add(key, tab)
            Else
                Program.Logger.Warn(StringResources.GetString(1793910185) & key & StringResources.GetString(1793910151))
            End If
            Return CType(_items(key), RibbonTab)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The wrapped control must be a RibbonTab. Nothing is skipped, and any other type makes CType
    ''' throw, which is rethrown to the caller.
    ''' </summary>
    Public Sub AddRibbonTab(ribbonTab As UIControl)
        Try
            If ribbonTab.Control IsNot Nothing Then
                Dim tab As RibbonTab = CType(ribbonTab.Control, RibbonTab)
                Ribbon.Tabs.Add(tab)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A given control is hosted in the group through RibbonControlHost and made transparent so the
    ''' ribbon background shows through. Without a control the group is empty.
    ''' </summary>
    Public Function AddRibbonGroup(RibbonTab As RibbonTab, Name As String, Caption As String, Control As Control) As RibbonGroup
        Try
            Dim group As RibbonGroup = New RibbonGroup(Caption) With {.Name = Name}
            If Control IsNot Nothing Then
                group.Items.Add(New RibbonControlHost(Control))
                Control.BackColor = Color.Transparent
            End If
            RibbonTab.Groups.Add(group)
            Return group
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function AddRibbonOptionGroup(ribbonTab As RibbonTab, name As String, caption As String) As IRibbonOptionGroup
        Try
            Dim group As Contracts.RibbonOptionGroup = New Contracts.RibbonOptionGroup(caption) With {.Name = name}
            ribbonTab.Groups.Add(group)
            Return group
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The button is added to the menu before its text is set, because the translation key is
    ''' button.FullName(), which includes the menu it sits in. Every button added here shares
    ''' LogMenuButtonClick, which tells them apart by Name.
    ''' </summary>
    Private Function AddMenuButton(menu As RibbonMenu, name As String, text As String, image As Image) As RibbonButton
        Try
            Dim button As RibbonButton
            Dim index As Integer
            index = menu.Items.Add(New RibbonButton() With {.Name = name})
            button = CType(menu.Items(index), RibbonButton)
            button.Text = Program.Core.MsgText(button.FullName(), text, New Object() {})
            button.SmallImage = image
            AddHandler button.Click, AddressOf LogMenuButtonClick
            Return button
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "C1Ribbon Controls Events"

    ''' <summary>
    ''' Asks the user to confirm the switch, with the language passed as a format argument to the
    ''' message. On Yes the language is stored under the key MainFormLoad reads from the entity
    ''' store, and the window closes, so the new language takes effect at the next start.
    ''' </summary>
    Private Sub LanguageButtonClick(sender As Object, e As EventArgs)
        Try
            Dim button As RibbonButton = CType(sender, RibbonButton)
            Dim language As String = button.Name
            Translate(StringResources.GetString(1793910231), StringResources.GetString(1793910060))
            Dim caption As String = Translate(StringResources.GetString(1793910045), StringResources.GetString(1793910122))
            Dim result As INotifier.TaskDialogResults
            result = NotificationDialogs.ShowTaskDialog(caption, Translate(StringResources.GetString(1793910231), StringResources.GetString(1793910060), language), Translate(StringResources.GetString(1793910086), StringResources.GetString(1793910107)), String.Empty, String.Empty, String.Empty, INotifier.TaskDialogButtons.YesNo, INotifier.TaskDialogIcons.Information, INotifier.TaskDialogIcons.None, String.Empty, String.Empty, String.Empty)
            If result.Result = INotifier.TaskDialogResult.Yes Then
                Program.EntityStore.Store(language, StringResources.GetString(1793909938))
                Close()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Tag holds the UIStyle set by CreateStyleButton.
    ''' </summary>
    Private Sub StyleButtonClick(sender As Object, e As EventArgs)
        Try
            Dim button As RibbonButton = CType(sender, RibbonButton)
            ApplyStyle(CType(button.Tag, UIStyle))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Tells the plugin controller the name of the newly selected ribbon tab; the UIControl carries
    ''' only that name.
    ''' </summary>
    Private Sub RibbonSelectedTabChanged(sender As Object, e As EventArgs) Handles Ribbon.SelectedTabChanged
        Try
            Program.Core.PluginController.SelectedRibbonTabChanged(New UIControl(Ribbon.SelectedTab.Name, String.Empty))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The options button passes the plugin controller as a parameter. A name that starts with a
    ''' seven-character resource prefix selects the plugin whose key is the rest of the name: prefix
    ''' plus "notes" selects the plugin under "notes". Any other name goes to ButtonClick. A name
    ''' shorter than seven characters makes Substring throw, and the exception is rethrown.
    ''' </summary>
    Private Sub ApplicationMenuButtonClick(sender As Object, e As EventArgs)
        Try
            Dim button As RibbonButton = CType(sender, RibbonButton)
            Dim pluginName As String
            Select Case button.Name
                Case StringResources.GetString(1793911895)
                    ButtonClick(button.Name, Program.Core.PluginController)
                Case Else
                    If button.Name.Substring(0, 7) = StringResources.GetString(1793912182) Then
                        pluginName = button.Name.Substring(7)
                        Program.Core.PluginController.SelectedPlugin = Program.Core.PluginController.Plugins()(pluginName)
                    Else
                        ButtonClick(button.Name)
                    End If
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles every button added by AddMenuButton, choosing the action by the item's name. Help
    ''' and videos come from the selected plugin; the other entries open a resource file, toggle
    ''' logging, open the newest log file, open it in an editor, show the about box or start an
    ''' update. Every exception is logged and not passed on.
    ''' </summary>
    Private Sub LogMenuButtonClick(sender As Object, e As EventArgs)
        Dim item As RibbonItem
        Dim plugin As IPlugin
        Dim helpFile As String
        Dim videos As Uri
        Dim logFile As String
        Dim editorFile As String
        Dim command As CommandBuilder
        Try
            item = CType(sender, RibbonItem)
            plugin = Program.Core.PluginController.SelectedPlugin
            Select Case item.Name
                Case StringResources.GetString(1793910298)
                    helpFile = plugin.GetHelpFileName()
                    ' The help file opens with its shell association only when the plugin names
                    ' one and it exists on disk.
                    If Not String.IsNullOrEmpty(helpFile) AndAlso File.Exists(helpFile) Then
                        Process.Start(helpFile)
                    End If
                Case StringResources.GetString(1793910378)
                    videos = plugin.GetVideos()
                    If videos IsNot Nothing Then
                        Process.Start(videos.AbsoluteUri)
                    End If
                Case StringResources.GetString(1793910394)
                    Process.Start(Path.Combine(Program.Core.Dirs.Res.FullName, StringResources.GetString(1793910347)))
                Case StringResources.GetString(1793910688)
                    SetLogfileEnabled(Not Program.Core.EnableLogfile)
                Case StringResources.GetString(1793910718)
                    logFile = GetLatestLogFile()
                    If Not String.IsNullOrEmpty(logFile) Then
                        Process.Start(logFile)
                    End If
                Case StringResources.GetString(1793910667)
                    editorFile = GetLatestLogFile()
                    If Not String.IsNullOrEmpty(editorFile) Then
                        OpenInEditor(editorFile)
                    End If
                Case StringResources.GetString(1793910766)
                    ShowAbout()
                Case StringResources.GetString(1793910781)
                    ' The update command gets the selected plugin's ID and version, a URI read
                    ' from resources, a True flag and a path formed from the application directory
                    ' plus a resource suffix.
                    command = New CommandBuilder(plugin.ID, plugin.Version, New Uri(StringResources.GetString(1793910733)), True, ApplicationHost.GetApplicationInfo().Info.DirectoryPath & StringResources.GetString(1793910536))
                    ' Handles the worker's result code: -1 shows a warning, 0 closes the main
                    ' window, 1 shows an information message, and any other value shows a second
                    ' information message.
                    Select Case UpdateWorker.Start(command)
                        Case -1
                            NotificationDialogs.ShowMessage(StringResources.GetString(1793910625), String.Empty, TaskDialogCommonButtons.Close, TaskDialogCommonIcon.Warning)
                        Case 0
                            Close()
                        Case 1
                            NotificationDialogs.ShowMessage(StringResources.GetString(1793910612), String.Empty, TaskDialogCommonButtons.Close, TaskDialogCommonIcon.Information)
                        Case Else
                            NotificationDialogs.ShowMessage(StringResources.GetString(1793915011), String.Empty, TaskDialogCommonButtons.Close, TaskDialogCommonIcon.Information)
                    End Select
            End Select
        Catch ex As Exception
            Program.Logger.Error(ex.Message, ex)
        End Try
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Creates a page that fills itself with the given control, if any. The page is wired to the
    ''' closing, closed, location and double-click handlers of this form; CloseTabPage(page) later
    ''' detaches only the closing and closed handlers.
    ''' </summary>
    Friend Function CreateDockingPage(name As String, text As String, control As Control) As C1DockingTabPage
        Try
            Dim page As C1DockingTabPage = New C1DockingTabPage() With {.Name = name, .Text = text}
            If control IsNot Nothing Then
                page.Controls.Add(control)
                control.Dock = DockStyle.Fill
            End If
            AddHandler page.Closing, AddressOf TabPageClosing
            AddHandler page.Closed, AddressOf TabPageClosed
            AddHandler page.LocationChanged, AddressOf TabPageLocationChanged
            AddHandler page.LocationChanged, AddressOf TabPageLogLocation
            AddHandler page.DoubleClick, AddressOf TabPageDoubleClick
            Program.Logger.Debug(StringResources.GetString(1793910262) & page.Name)
            Return page
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The region comes from the page's Tag, so the wrapped control must be a C1DockingTabPage
    ''' whose Tag holds a UIRegion. A failing cast is rethrown, and a region value outside the four
    ''' cases adds the page nowhere.
    ''' </summary>
    Friend Sub AddTabPage(uiControl As UIControl)
        Try
            Dim page As C1DockingTabPage = CType(uiControl.Control, C1DockingTabPage)
            Select Case CType(page.Tag, IPlugin.UIRegion)
                Case IPlugin.UIRegion.Left
                    GetNavTab().TabPages.Add(page)
                Case IPlugin.UIRegion.Top
                    GetTopTab().TabPages.Add(page)
                Case IPlugin.UIRegion.Right
                    GetRightTab().TabPages.Add(page)
                Case IPlugin.UIRegion.Bottom
                    GetBottomTab().TabPages.Add(page)
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only an exact C1DockingTabPage is handled (GetType Is, not TypeOf), and left-region pages
    ''' are not selected here.
    ''' </summary>
    Public Sub SelectTabPage(tabPage As UIControl)
        Try
            If tabPage.Control IsNot Nothing AndAlso tabPage.Control.GetType() Is GetType(C1DockingTabPage) Then
                Dim page As C1DockingTabPage = CType(tabPage.Control, C1DockingTabPage)
                Select Case CType(page.Tag, IPlugin.UIRegion)
                    Case IPlugin.UIRegion.Top
                        GetTopTab().SelectedTab = page
                    Case IPlugin.UIRegion.Right
                        GetRightTab().SelectedTab = page
                    Case IPlugin.UIRegion.Bottom
                        GetBottomTab().SelectedTab = page
                End Select
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Looks the page up by name in the top, right or bottom tab; for the left region nothing
    ''' happens.
    ''' </summary>
    Public Sub CloseTabPage(region As IPlugin.UIRegion, name As String)
        Try
            Dim dockingTab As C1DockingTab = Nothing
            Select Case region
                Case IPlugin.UIRegion.Top
                    dockingTab = GetTopTab()
                Case IPlugin.UIRegion.Right
                    dockingTab = GetRightTab()
                Case IPlugin.UIRegion.Bottom
                    dockingTab = GetBottomTab()
            End Select
            If dockingTab IsNot Nothing Then
                dockingTab.Close(dockingTab.TabPages(name))
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Searches the top, right and bottom tabs in that order for this exact page. Its hosted
    ''' controls are detached, the page is removed with its closing handlers, and the tab is hidden
    ''' once it is empty. Returning right after Remove keeps the For Each from going on over the
    ''' collection it just changed. A page found nowhere is ignored.
    ''' </summary>
    Public Sub CloseTabPage(TabPage As C1DockingTabPage)
        Try
            For Each page As C1DockingTabPage In GetTopTab().TabPages
                If page Is TabPage Then
                    page.Controls.Clear()
                    GetTopTab().TabPages.Remove(page)
                    RemoveHandler TabPage.Closing, AddressOf TabPageClosing
                    RemoveHandler TabPage.Closed, AddressOf TabPageClosed
                    GetTopTab().Visible = GetTopTab().TabPages.Count > 0
                    Return
                End If
            Next
            For Each page As C1DockingTabPage In GetRightTab().TabPages
                If page Is TabPage Then
                    page.Controls.Clear()
                    GetRightTab().TabPages.Remove(page)
                    RemoveHandler TabPage.Closing, AddressOf TabPageClosing
                    RemoveHandler TabPage.Closed, AddressOf TabPageClosed
                    GetRightTab().Visible = GetRightTab().TabPages.Count > 0
                    Return
                End If
            Next
            For Each page As C1DockingTabPage In GetBottomTab().TabPages
                If page Is TabPage Then
                    page.Controls.Clear()
                    GetBottomTab().TabPages.Remove(page)
                    RemoveHandler TabPage.Closing, AddressOf TabPageClosing
                    RemoveHandler TabPage.Closed, AddressOf TabPageClosed
                    GetBottomTab().Visible = GetBottomTab().TabPages.Count > 0
                    Return
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "NavBar API functions"

    ''' <summary>
    ''' Builds a panel for the plugin with the given control filling it. The button caption is
    ''' translated under the panel's full name plus the form name, and pixels in the colour (238,
    ''' 238, 238) are shown as transparent in the button images. The panel is only cached, under the
    ''' same prefix LoadNavBarPanels filters on, and is not added to the bar here. A duplicate call
    ''' logs a warning and returns the first panel.
    ''' </summary>
    Public Function AddNavBarPanel(sender As IPlugin, caption As String, control As Control, Optional image As Image = Nothing, Optional smallImage As Image = Nothing) As C1NavBarPanel
        Try
            Dim key As String
            Dim panel As New C1NavBarPanel()
            With panel
                .Name = sender.Name
                .Button.Image = image
                .Button.SmallImage = smallImage
                .Button.Text = Translate(Path.Combine(panel.FullName(), Me.Name), caption)
                .Button.ImageTransparentColor = Color.FromArgb(238, 238, 238)
                .Controls.Add(control)
                control.Dock = DockStyle.Fill
            End With
            key = StringResources.GetString(1793911065) & sender.Name
            If Not _items.ContainsKey(key) Then
                _items.Add(key, panel)
            Else
                Program.Logger.Warn(StringResources.GetString(1793910185) & key & StringResources.GetString(1793910151))
            End If
            Return CType(_items(key), C1NavBarPanel)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Removes the panel by reference; Exit For stops the loop right after the collection changes.
    ''' </summary>
    Public Sub RemoveNavBarPanel(NavBarPanel As C1NavBarPanel)
        Try
            For Each item As Object In _navBar.Panels
                If item Is NavBarPanel Then
                    _navBar.Panels.Remove(item)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maps to the navigation tab's auto-hide state; TerminatePlugins stores it and MainFormLoad
    ''' restores it.
    ''' </summary>
    Public Property HideNavBar As Boolean
        Get
            Return _navTab.AutoHiding
        End Get
        Set(value As Boolean)
            _navTab.AutoHiding = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the plugin whose key equals the panel name in lower case: a panel named "Notes"
    ''' selects the plugin under "notes". Without such a key the selected plugin stays as it is.
    ''' </summary>
    Private Sub NavBarButtonClick(sender As Object, e As EventArgs)
        Try
            Dim panel As C1NavBarPanel = CType(sender, C1NavBar).SelectedPanel
            If Program.Core.PluginController.Plugins().ContainsKey(panel.Name.ToLower()) Then
                Program.Core.PluginController.SelectedPlugin = Program.Core.PluginController.Plugins()(panel.Name.ToLower())
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds navigation panels from plugins that are enabled in the user settings; this key has a
    ''' different suffix from the one ShowOptions and EnablePlugin use. From each plugin's
    ''' UIControls, only entries whose keys start with the navigation prefix and whose control is
    ''' exactly a C1NavBarPanel are added.
    ''' </summary>
    Private Sub LoadNavBarPanels()
        Dim plugin As IPlugin
        Dim navControl As UIControl
        Dim pluginEnabled As Boolean
        Dim navControls As IList(Of UIControl)
        Dim panel As C1NavBarPanel
        Dim selectedName As String
        Try
            For Each pluginName As String In Program.Core.PluginController.Plugins().Keys
                pluginEnabled = Program.Core.Settings.User.LoadOrDefault(Of Boolean)(pluginName & StringResources.GetString(1793916002), True)
                If pluginEnabled Then
                    plugin = Program.Core.PluginController.Plugins()(pluginName)
                    If plugin IsNot Nothing AndAlso plugin.UIControls.Count > 0 Then
                        navControls = plugin.UIControls.Where(Function(entry) entry.Key.StartsWith(StringResources.GetString(1793911065))).Select(Function(entry) entry.Value).ToList()
                        For Each navControl In navControls
                            If navControl.Control.GetType() Is GetType(C1NavBarPanel) Then
                                panel = CType(navControl.Control, C1NavBarPanel)
                                GetNavBarControl().Panels.Add(panel)
                            End If
                        Next
                    End If
                End If
            Next
            If GetNavBarControl().Panels.Count > 0 Then
                ' Restores the panel name TerminatePlugins stored and falls back to the current
                ' selection. NavBarButtonClick is then called directly so the selected plugin
                ' follows the restored panel.
                selectedName = Program.Core.Settings.User.LoadOrDefault(Of String)(StringResources.GetString(1793909537), GetNavBarControl().SelectedPanel.Name)
                GetNavBarControl().SelectedButton = GetNavBarControl().Panels(selectedName).Button
                NavBarButtonClick(GetNavBarControl(), Nothing)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub SelectSavedPlugin()
        Try
            Dim panelName As String = Program.Core.Settings.User.LoadOrDefault(Of String)(StringResources.GetString(1793915750), String.Empty)
            If GetNavBarControl().Panels(panelName) IsNot Nothing AndAlso Program.Core.PluginController.Plugins().ContainsKey(panelName) Then
                Program.Core.PluginController.SelectedPlugin = Program.Core.PluginController.Plugin(panelName)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The top dock takes the client height left over after the ribbon, the status bar and the
    ''' bottom dock (counted only when visible). Example: client 800, ribbon 150, status bar 25 and
    ''' a visible bottom dock of 200 give 425; with the bottom hidden it is 625. Resize, region
    ''' changes, closed tabs and floating or auto-hide changes all call this.
    ''' </summary>
    Friend Sub UpdateLayout()
        Try
            Dim bottomHeight As Integer = If(BottomCommandDock.Visible, BottomCommandDock.Height, 0)
            TopCommandDock.Height = Me.ClientRectangle.Height - (Ribbon.Height + StatusBarControl.Height + bottomHeight)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Looks the key up in the core's translations, scoped by this form's name and with args as
    ''' format arguments. Before MainFormLoad has created the core, the fallback text is returned
    ''' unchanged.
    ''' </summary>
    Private Function Translate(key As String, text As String, ParamArray args As Object()) As String
        If Program.Core IsNot Nothing Then
            Return Program.Core.Translate.MsgText(Me.Name, key, text, args)
        End If
        Return text
    End Function

    Private Function GetControlPath(control As Control) As String
        Try
            Dim fullName As String = control.Name
            Dim parent As Control = control.Parent
            While parent IsNot Nothing
                fullName = parent.Name & StringResources.GetString(1793911573) & fullName
                parent = parent.Parent
            End While
            Return fullName
        Catch ex As Exception
            Return control.Name
        End Try
    End Function

    ''' <summary>
    ''' Retranslates navigation panel captions and application menu buttons, using each current text
    ''' as the fallback, and then tells every plugin the new language. Only items that are exactly
    ''' RibbonButton are retranslated.
    ''' </summary>
    Private Sub ApplyLanguage(language As String)
        Try
            For Each panel As C1NavBarPanel In _navBar.Panels
                panel.Button.Text = Translate(Path.Combine(panel.FullName(), panel.Name), panel.Button.Text)
            Next
            ApplicationMenu.Text = Translate(ApplicationMenu.Name, StringResources.GetString(1793910211))
            For Each item As RibbonItem In ApplicationMenu.LeftPaneItems
                If item.GetType() Is GetType(RibbonButton) Then
                    CType(item, RibbonButton).Text = Translate(CType(item, RibbonButton).Name, CType(item, RibbonButton).Text)
                End If
            Next
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                If plugin.Value IsNot Nothing Then
                    plugin.Value.SelectedLanguageChanged(language)
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns one UIStyle into ribbon styles for the ribbon and status bar and command styles for
    ''' the navigation bar and the four docking tabs. The navigation tab's colours are read only
    ''' after its style is set, and they are then passed to the options dialog and to each plugin so
    ''' all of them match.
    ''' </summary>
    Private Sub ApplyStyle(style As UIStyle)
        Dim navBackColor As Color
        Dim navForeColor As Color
        Try
            Ribbon.VisualStyle = UIStyleMapper.ToRibbonStyle(style)
            StatusBarControl.VisualStyle = UIStyleMapper.ToRibbonStyle(style)
            GetNavBarControl().VisualStyle = UIStyleMapper.ToCommandStyle(style)
            GetNavTab().VisualStyle = UIStyleMapper.ToCommandStyle(style)
            GetTopTab().VisualStyle = UIStyleMapper.ToCommandStyle(style)
            GetRightTab().VisualStyle = UIStyleMapper.ToCommandStyle(style)
            GetBottomTab().VisualStyle = UIStyleMapper.ToCommandStyle(style)
            navBackColor = GetNavTab().BackColor
            navForeColor = GetNavTab().ForeColor
            ApplicationHost.GetForms().MainDialog.ApplyStyle(style, navBackColor, navForeColor)
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                plugin.Value.ApplyVisualStyle(style, New Object() {navBackColor, navForeColor})
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub MainFormForeColorChanged(sender As Object, e As EventArgs) Handles Me.ForeColorChanged
    End Sub

    ''' <summary>
    ''' The cache is stored before the plugins terminate. e.Cancel is passed by reference, so a
    ''' plugin can keep the window open. Errors are logged as fatal and swallowed, so closing goes
    ''' on.
    ''' </summary>
    Private Sub MainFormFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Program.Core IsNot Nothing Then
                Program.Core.Settings.All.Store(Program.Cache, StringResources.GetString(1793910490))
            End If
            TerminatePlugins(e.Cancel)
        Catch ex As Exception
            Program.Logger.Fatal(ex.Message)
        End Try
    End Sub

#Region "State API functions"

    ''' <summary>
    ''' Only the language split button is toggled. DoEvents lets the change paint right away while
    ''' the caller keeps the UI thread busy.
    ''' </summary>
    Friend Sub SetRibbonEnabled(enabled As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetRibbonEnabledCallback(AddressOf SetRibbonEnabled), enabled)
                Return
            End If
            LanguageSplitButton.Enabled = enabled
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Program.Logger.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes ProgressLabel; SetProgressText below writes StatusLabel.
    ''' </summary>
    Friend Sub SetStatusText(text As String)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetTextCallback(AddressOf SetStatusText), text)
                Return
            End If
            ProgressLabel.Text = text
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Program.Logger.Warn(ex.Message)
        End Try
    End Sub

    Friend Sub SetProgressText(text As String)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetTextCallback(AddressOf SetProgressText), text)
                Return
            End If
            StatusLabel.Text = text
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Program.Logger.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the bar's value to the new minimum. The wait cursor is only switched on here;
    ''' ResetProgress switches it off.
    ''' </summary>
    Private Sub ConfigureProgress(minimum As Integer, maximum As Integer, stepValue As Integer, visible As Boolean, waitCursor As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New ConfigureProgressCallback(AddressOf ConfigureProgress), minimum, maximum, stepValue, visible, waitCursor)
                Return
            End If
            With ProgressBar
                .Minimum = minimum
                .Maximum = maximum
                .Step = stepValue
                .Value = .Minimum
                .Visible = visible
            End With
            If waitCursor Then
                Me.Cursor = Cursors.WaitCursor
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The minimum is always 0, and the bar is only visible if the form already is, so progress
    ''' started during MainFormLoad, while the form is hidden, stays invisible. A failure clears
    ''' both labels and hides the bar instead of passing the exception on.
    ''' </summary>
    Friend Sub BeginProgress(maximum As Integer, stepValue As Integer, cancelBy As INotifier.CancelBy, text As String, showPercent As Boolean, waitCursor As Boolean, context As String)
        Try
            _showPercent = showPercent
            _waitCursor = waitCursor
            ConfigureProgress(0, maximum, stepValue, Me.Visible, waitCursor)
            _progressContext = context
            SetStatusText(text)
        Catch ex As Exception
            SetStatusText(String.Empty)
            SetProgressText(String.Empty)
            ProgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Starts a progress display with maximum 100 and step 5, without percentages. A 500 ms timer
    ''' then animates the bar instead of real progress values. The context passed to BeginProgress
    ''' is empty and is replaced by the given context right after. Cancelled and completed both end
    ''' in BackgroundTaskFinished.
    ''' </summary>
    Friend Sub RunBackgroundTask(plugin As IPlugin, doWork As IBackgroundTask.DoWork, completed As IBackgroundTask.Completed, args As Object(), text As String, waitCursor As Boolean, context As String)
        BeginProgress(100, 5, INotifier.CancelBy.Button, text, False, waitCursor, String.Empty)
        Dim backgroundTask As IBackgroundTask
        _progressTimer = New System.Timers.Timer(500.0) With {.Enabled = False}
        AddHandler _progressTimer.Elapsed, AddressOf ProgressTimerElapsed
        _progressContext = context
        If Not String.IsNullOrEmpty(text) Then
            SetStatusText(text)
        End If
        _progressTimer.Enabled = True
        backgroundTask = New BackgroundTask(doWork, completed, args)
        AddHandler backgroundTask.OnCancled, AddressOf BackgroundTaskFinished
        AddHandler backgroundTask.OnCompleted, AddressOf BackgroundTaskFinished
    End Sub

    ''' <summary>
    ''' Resets the progress display and detaches both handlers so the task no longer refers to this
    ''' form. Setting the by-reference parameter to Nothing also clears the caller's variable.
    ''' </summary>
    Private Sub BackgroundTaskFinished(ByRef backgroundTask As IBackgroundTask)
        Try
            ResetProgress()
            RemoveHandler backgroundTask.OnCancled, AddressOf BackgroundTaskFinished
            RemoveHandler backgroundTask.OnCompleted, AddressOf BackgroundTaskFinished
            backgroundTask = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The percentage uses floating-point division, and CInt then rounds half to even: value 37
    ''' with maximum 150 gives 24.67, shown as 25. With a maximum of 0 the division gives NaN and
    ''' CInt throws; the catch sets cancel to False and returns. DoEvents in Finally also runs after
    ''' the early return that follows Invoke.
    ''' </summary>
    Friend Sub UpdateProgressValue(value As Integer, ByRef cancel As Boolean)
        Try
            Dim percent As Integer
            If Me.InvokeRequired Then
                Me.Invoke(New UpdateProgressCallback(AddressOf UpdateProgressValue), value, cancel)
                Return
            End If
            With ProgressBar
                .Value = value
                If _showPercent Then
                    percent = CInt(.Value / .Maximum * 100)
                    StatusLabel.Text = percent.ToString() & StringResources.GetString(1793910320)
                End If
            End With
            Return
        Catch ex As Exception
            cancel = False
            Return
        Finally
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Turns the timer off while it updates so ticks do not overlap, then on again. With step 5 and
    ''' maximum 100, the value goes 0, 5, ..., 95, then 100, then back to 0 once it reaches 99 or
    ''' more, so one cycle takes 21 ticks, about 10.5 seconds.
    ''' </summary>
    Private Sub ProgressTimerElapsed(sender As Object, e As ElapsedEventArgs)
        Try
            If _progressTimer IsNot Nothing Then
                _progressTimer.Enabled = False
                With ProgressBar
                    If .Value < .Maximum - 1 Then
                        .Value += .Step
                    Else
                        .Value = .Minimum
                    End If
                End With
                _progressTimer.Enabled = True
            End If
        Catch ex As Exception
            Program.Logger.Debug(ex)
        End Try
    End Sub

    Private Sub RestoreDefaultCursor()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New ResetCursorCallback(AddressOf RestoreDefaultCursor))
                Return
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the bar, both labels and the cursor to their idle state; DoEvents in Finally
    ''' repaints them at once.
    ''' </summary>
    Friend Sub ResetProgress()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New ResetProgressCallback(AddressOf ResetProgress))
                Return
            End If
            ProgressBar.Value = ProgressBar.Minimum
            ProgressBar.Visible = False
            ProgressLabel.Text = String.Empty
            StatusLabel.Text = String.Empty
            Me.Cursor = Cursors.Default
            Return
        Catch ex As Exception
            Throw
        Finally
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' ByRef matches the recent-file menu's event signature. An existing file is offered to every
    ''' plugin, together with the currently selected plugin, so each plugin decides whether the file
    ''' is its own. A missing file is logged and dropped from the menu.
    ''' </summary>
    Private Sub RecentFileSelected(ByRef fileName As String)
        If File.Exists(fileName) Then
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                If plugin.Value IsNot Nothing Then
                    plugin.Value.FilesSelected(Program.Core.PluginController.SelectedPlugin, New String() {fileName})
                End If
            Next
        Else
            Program.Logger.Warn(String.Format(StringResources.GetString(1793910328), fileName))
            _recentFiles.RemoveFile(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Writes the same shared-settings key ShowOptions reads to decide whether a plugin gets option
    ''' pages.
    ''' </summary>
    Public Sub EnablePlugin(pluginName As String, enabled As Boolean)
        Try
            Program.Core.Settings.All.Store(enabled, pluginName & StringResources.GetString(1793912165), StringResources.GetString(1793912182))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ShowAbout()
        Dim plugin As IPlugin
        Dim description As String
        Dim version As Version
        Dim mapping As IFactoryMapping
        Dim mappingExtensions As IMappingExtensions
        Try
            version = Nothing
            description = String.Empty
            plugin = Program.Core.PluginController.SelectedPlugin
            If plugin IsNot Nothing Then
                version = plugin.Version
                If Program.ObjectFactory.Mappings.ContainsKey(plugin.Name.ToLower()) Then
                    mapping = Program.ObjectFactory.Mappings(plugin.Name.ToLower())
                    If mapping IsNot Nothing AndAlso mapping.Tag IsNot Nothing AndAlso mapping.Tag IsNot Nothing Then
                        mappingExtensions = CType(mapping.Tag, IMappingExtensions)
                        description = mappingExtensions.Description
                    End If
                End If
                With version
                    description &= String.Format(StringResources.GetString(1793914917), .Major, .Minor, .Build)
                End With
            End If
            With ApplicationHost.GetApplicationInfo().Info
                NotificationDialogs.ShowMessage(.Title & StringResources.GetString(1793914936) & Program.Core.Version() & StringResources.GetString(1793911237) & .Copyright & StringResources.GetString(1793911237) & .CompanyName.Replace(StringResources.GetString(1793914882), StringResources.GetString(1793914891)), Program.Core.InstallInfo & StringResources.GetString(1793911237) & description, TaskDialogCommonButtons.Close, TaskDialogCommonIcon.Information)
            End With
        Catch ex As Exception
            Program.Logger.Warn(ex.Message, ex)
        End Try
    End Sub

    Private Sub RightTabControlAdded(sender As Object, e As ControlEventArgs)
        Try
            Dim dockingTab As C1DockingTab = CType(sender, C1DockingTab)
            If Program.Core.Settings IsNot Nothing Then
                dockingTab.Width = Program.Core.Settings.User.LoadOrDefault(Of Integer)(ControlPathHelper.GetFullControlName(GetRightTab()), GetRightTab().Width)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub BottomDockControlRemoved(sender As Object, e As ControlEventArgs)
    End Sub

    ''' <summary>
    ''' A control dropped into a hidden dock makes that dock's region visible again. RegionStore,
    ''' filled in MainFormLoad, gives the region for the dock. Errors are only logged at debug
    ''' level.
    ''' </summary>
    Private Sub DockControlAdded(sender As Object, e As ControlEventArgs)
        Try
            Dim commandDock As C1CommandDock = CType(sender, C1CommandDock)
            If Not commandDock.Visible Then
                ShowRegion(RegionStore.GetDockRegion(commandDock), True, True, -1)
                UpdateLayout()
                Me.Refresh()
            End If
        Catch ex As Exception
            Program.Logger.Debug(ex)
        End Try
    End Sub

    Private Sub BottomDockGiveFeedback(sender As Object, e As GiveFeedbackEventArgs)
    End Sub

    Private Sub InspectControls(target As Object)
        Dim controls As Control.ControlCollection
        If TypeOf target Is MainForm Then
            controls = CType(target, MainForm).Controls
        Else
            controls = CType(target, Control).Controls
        End If
        For Each child As Control In controls
            Select Case child.GetType().Name
                Case StringResources.GetString(1793914899)
                Case StringResources.GetString(1793914991)
                Case StringResources.GetString(1793911686)
                Case StringResources.GetString(1793915007)
                    child.Name.ToString().Contains(StringResources.GetString(1793914954))
            End Select
            If child.Controls.Count > 0 Then
                InspectControls(child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passes the newly selected page to the plugin controller by name and control; debug traces
    ''' mark entry, selection and exit. Errors are logged and swallowed.
    ''' </summary>
    Private Sub DockingTabSelectedTabChanged(sender As Object, e As EventArgs)
        Dim page As C1DockingTabPage
        Try
            Program.Logger.Debug(StringResources.GetString(1793914974) & CType(sender, Control).Name)
            If CType(sender, C1DockingTab).SelectedTab IsNot Nothing Then
                Program.Logger.Debug(StringResources.GetString(1793915326) & CType(sender, Control).Name)
                page = CType(sender, C1DockingTab).SelectedTab
                Program.Core.PluginController.SelectedTabPageChanged(New UIControl() With {.Name = page.Name, .Control = page})
            End If
            Program.Logger.Debug(StringResources.GetString(1793915366) & CType(sender, Control).Name)
        Catch ex As Exception
            Program.Logger.Debug(StringResources.GetString(1793915334))
            Program.Logger.Debug(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A page in the navigation tab is never closed: the close is cancelled, auto-hide is turned
    ''' off and the left region is hidden through ShowNavBar. ShowNavBar = True brings it back.
    ''' </summary>
    Private Sub NavTabPageClosing(sender As Object, e As TabPageCancelEventArgs)
        Try
            Dim dockingTab As C1DockingTab = CType(sender, C1DockingTab)
            If dockingTab Is _navTab Then
                e.Cancel = True
                _navTab.AutoHiding = False
                ShowNavBar = False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub TabPageLocationChanged(sender As Object, e As EventArgs)
        Try
            Dim page As C1DockingTabPage = CType(sender, C1DockingTabPage)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Logs the page name and its new X and Y coordinates at debug level.
    ''' </summary>
    Private Sub TabPageLogLocation(sender As Object, e As EventArgs)
        Try
            Dim page As C1DockingTabPage = CType(sender, C1DockingTabPage)
            Program.Logger.Debug(StringResources.GetString(1793915169) & page.Name & StringResources.GetString(1793915143) & page.Location.X.ToString() & StringResources.GetString(1793915146) & page.Location.Y.ToString())
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub TabPageDoubleClick(sender As Object, e As EventArgs)
        Try
            Dim page As C1DockingTabPage = CType(sender, C1DockingTabPage)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The browser placeholder cannot be closed. Closing it instead adds a throw-away page to the
    ''' top tab, closes that page right away and cancels the close of the placeholder. Every plugin
    ''' then sees the close with e.Cancel by reference, so each plugin sees the value left by the
    ''' previous ones and may change it.
    ''' </summary>
    Private Sub TabPageClosing(sender As Object, e As CancelEventArgs)
        Dim page As C1DockingTabPage
        Dim placeholder As C1DockingTabPage
        Try
            page = CType(sender, C1DockingTabPage)
            If page.Name = StringResources.GetString(1793911731) Then
                placeholder = CreateDockingPage(StringResources.GetString(1793915165), StringResources.GetString(1793915233), Nothing)
                GetTopTab().TabPages.Add(placeholder)
                GetTopTab().Close(placeholder)
                e.Cancel = True
            End If
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                If plugin.Value IsNot Nothing Then
                    Try
                        plugin.Value.TabPageClosing(Program.Core.PluginController.SelectedPlugin, page.Name, e.Cancel)
                    Catch ex As Exception
                        Throw
                    End Try
                End If
            Next
            Program.Logger.Debug(StringResources.GetString(1793915241) & page.Name)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' After the plugins are told, each dock whose tab has no pages left is hidden, and the top
    ''' height is recalculated.
    ''' </summary>
    Private Sub TabPageClosed(sender As Object, e As EventArgs)
        Dim page As C1DockingTabPage
        Try
            page = CType(sender, C1DockingTabPage)
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                If plugin.Value IsNot Nothing Then
                    plugin.Value.TabPageClosed(Program.Core.PluginController.SelectedPlugin, page.Name)
                End If
            Next
            TopCommandDock.Visible = GetTopTab().TabPages.Count > 0
            RightCommandDock.Visible = GetRightTab().TabPages.Count > 0
            BottomCommandDock.Visible = GetBottomTab().TabPages.Count > 0
            UpdateLayout()
            Program.Logger.Debug(StringResources.GetString(1793915207) & page.Name)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maps log4net levels to dialog severities: Info, Warn, Error and Fatal each get their own,
    ''' and any other level, Debug for instance, gets None. When the event carries an exception, its
    ''' source and stack trace are shown too.
    ''' </summary>
    Private Sub ShowLogEvent(loggingEvent As LoggingEvent)
        Try
            Dim severity As NotificationDialogs.LogSeverity = NotificationDialogs.LogSeverity.None
            If loggingEvent.Level = Level.Info Then
                severity = NotificationDialogs.LogSeverity.Info
            ElseIf loggingEvent.Level = Level.Warn Then
                severity = NotificationDialogs.LogSeverity.Warning
            ElseIf loggingEvent.Level = Level.Error Then
                severity = NotificationDialogs.LogSeverity.Error
            ElseIf loggingEvent.Level = Level.Fatal Then
                severity = NotificationDialogs.LogSeverity.Fault
            End If
            Dim loggerName As String
            Dim message As String
            Dim source As String
            Dim stackTrace As String
            Dim productName As String = ApplicationHost.GetApplicationInfo().Info.ProductName
            loggerName = loggingEvent.LoggerName
            message = loggingEvent.MessageObject.ToString()
            stackTrace = String.Empty
            source = String.Empty
            If loggingEvent.ExceptionObject IsNot Nothing Then
                source = loggingEvent.ExceptionObject.Source
                stackTrace = loggingEvent.ExceptionObject.StackTrace.ToString()
            End If
            NotificationDialogs.ShowLogDialog(productName, loggerName, severity, message, stackTrace, source)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The top region keeps the browser placeholder and removes every other page. It loops over a
    ''' ToList copy, so removing pages does not disturb the loop. The right and bottom regions are
    ''' cleared completely, including the notifications page MainFormLoad put at the bottom; the
    ''' left region is not handled.
    ''' </summary>
    Friend Sub ClearRegionPages(region As IPlugin.UIRegion)
        Try
            Select Case region
                Case IPlugin.UIRegion.Top
                    If GetTopTab() IsNot Nothing Then
                        For Each page As C1DockingTabPage In GetTopTab().TabPages.Cast(Of C1DockingTabPage)().ToList()
                            If page IsNot _singleTabPage Then
                                GetTopTab().TabPages.Remove(page)
                            End If
                        Next
                    End If
                Case IPlugin.UIRegion.Right
                    If GetRightTab() IsNot Nothing Then
                        GetRightTab().TabPages.Clear()
                    End If
                Case IPlugin.UIRegion.Bottom
                    If GetBottomTab() IsNot Nothing Then
                        GetBottomTab().TabPages.Clear()
                    End If
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Floating a tab in or out changes what the docks occupy, so the top height is recalculated.
    ''' </summary>
    Private Sub DockingTabFloatingChanged(sender As Object, e As EventArgs)
        Try
            Dim dockingTab As C1DockingTab = CType(sender, C1DockingTab)
            UpdateLayout()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' UpdateLayout reads the bottom dock's height, which can change when the bottom tab starts or
    ''' stops auto-hiding.
    ''' </summary>
    Private Sub BottomTabAutoHidingChanged(sender As Object, e As EventArgs)
        Try
            UpdateLayout()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the dock's client size under the key ShowRegion restores from. Only a visible dock
    ''' with a non-zero width and height is stored, so collapsing a dock does not overwrite the
    ''' saved size. MainFormLoad wires this to the right and bottom docks.
    ''' </summary>
    Private Sub DockSizeChanged(sender As Object, e As EventArgs)
        Dim commandDock As C1CommandDock = CType(sender, C1CommandDock)
        If commandDock.Visible And commandDock.Width > 0 And commandDock.Height > 0 Then
            Program.Core.Settings.User.Store(commandDock.ClientSize, commandDock.Name & StringResources.GetString(1793909774))
        End If
    End Sub

    Private Sub MainFormResize(sender As Object, e As EventArgs) Handles Me.Resize
        UpdateLayout()
    End Sub

    ''' <summary>
    ''' The ribbon is only suspended while the form is visible. EndUpdate checks again, so the two
    ''' ribbon calls pair up only if visibility does not change between them.
    ''' </summary>
    Public Sub BeginUpdate()
        _updating = True
        If CanUpdateRibbon() Then
            Ribbon.BeginUpdate()
        End If
    End Sub

    Public Sub EndUpdate()
        If CanUpdateRibbon() Then
            Ribbon.EndUpdate()
        End If
        _updating = False
    End Sub

    Private Function CanUpdateRibbon() As Boolean
        If Not Me.Visible OrElse Ribbon Is Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Takes the file whose name sorts last in the log directory as the newest. A missing directory
    ''' or any other error gives an empty string, which callers treat as "no log".
    ''' </summary>
    Private Function GetLatestLogFile() As String
        Try
            Dim logDirectory As New DirectoryInfo(Path.Combine(Program.Core.Dirs.CommonDocuments.FullName, StringResources.GetString(1793915228)))
            Dim latest As FileInfo = logDirectory.GetFiles(StringResources.GetString(1793915559)).OrderByDescending(Function(logFile) logFile.Name).FirstOrDefault()
            If latest IsNot Nothing Then
                Return latest.FullName
            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Starts the editor program named in resources with the file name appended to a resource
    ''' argument prefix; a failure is shown in a message box.
    ''' </summary>
    Private Sub OpenInEditor(fileName As String)
        Try
            Dim startInfo As New ProcessStartInfo()
            startInfo.Arguments = StringResources.GetString(1793915563) & fileName & String.Empty
            startInfo.FileName = StringResources.GetString(1793915525)
            Process.Start(startInfo)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' These return the fields as they are; all but GetNavBarControl return Nothing until
    ''' MainFormLoad has created the tabs.
    ''' </summary>
    Friend Function GetNavBarControl() As C1NavBar
        Return _navBar
    End Function

    Friend Function GetNavTab() As C1DockingTab
        Return _navTab
    End Function

    Friend Function GetTopTab() As C1DockingTab
        Return _topTab
    End Function

    Friend Function GetRightTab() As C1DockingTab
        Return _rightTab
    End Function

    Friend Function GetBottomTab() As C1DockingTab
        Return _bottomTab
    End Function

    ''' <summary>
    ''' Sleeps Program.RetryLimit milliseconds on the worker thread, which delays the completion
    ''' step by that long after the window is first shown.
    ''' </summary>
    Private Sub StartWorkerDoWork(sender As Object, e As DoWorkEventArgs)
        Thread.Sleep(Program.RetryLimit)
    End Sub

    ''' <summary>
    ''' Marks startup tracing finished and drops the secondary browser once the delay is over.
    ''' </summary>
    Private Sub StartWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Program.InitTracer.Finished()
        Program.BrowserSecondary = Nothing
    End Sub

    ''' <summary>
    ''' Builds the whole window in a fixed order. Core first, then the navigation bar and the four
    ''' docking tabs, then the menus, language and style buttons and region wiring, and the bottom
    ''' notifications page. After that comes window placement, then plugin loading and
    ''' initialization, and finally the navigation panels, style, language and licence. A
    ''' StartException aborts initialization and closes the window; any other exception is logged
    ''' and initialization is aborted while the window stays open.
    ''' </summary>
    Private Sub MainFormLoad(sender As Object, e As EventArgs) Handles Me.Load
        Dim style As UIStyle
        Dim dockStyle As C1.Win.C1Command.DockingStyle
        Dim maxRecentFiles As Integer
        Dim menu As RibbonMenu
        Dim infoLabel As RibbonLabel
        Dim page As C1DockingTabPage
        Dim languageButton As RibbonButton
        Dim caption As String
        Try
            ' Created here on the UI thread, so RunWorkerCompleted later runs on the UI
            ' thread. MainFormShown starts it, also when the core below fails.
            _startWorker = New BackgroundWorker() With {.WorkerReportsProgress = False, .WorkerSupportsCancellation = False}
            AddHandler _startWorker.DoWork, AddressOf StartWorkerDoWork
            AddHandler _startWorker.RunWorkerCompleted, AddressOf StartWorkerCompleted
            ' Nearly every later step reads settings from the core. If creating it throws,
            ' Program.Core keeps its old value, and the catch blocks only call InitAborted when a
            ' core exists.
            Program.Core = Program.CreateCore()
            Me.SuspendLayout()
            Ribbon.ApplicationMenu.Font = Program.Core.Settings.User.LoadOrDefault(Of Font)(StringResources.GetString(1793909927), Me.Font)
            ProgressBar.Visible = False
            ProgressLabel.Text = String.Empty
            Icon = Resources2.GetIcon()
            Me.Text = StringResources.GetString(1793915536) & ApplicationHost.GetApplicationInfo().Info.CompanyName.Replace(StringResources.GetString(1793914882), StringResources.GetString(1793914891)) & StringResources.GetString(1793915620)
            ' Keeps the form hidden during setup, so BeginProgress and CanUpdateRibbon treat it as
            ' not visible.
            Me.Visible = False
            dockStyle = CType(1, C1.Win.C1Command.DockingStyle)
            With _navBar
                .Collapsed = False
                .Dock = System.Windows.Forms.DockStyle.Fill
                .Location = New Point(0, 22)
                .Name = StringResources.GetString(1793909978)
                .PanelHeaderFont = New Font(StringResources.GetString(1793915628), 12.0!, FontStyle.Bold)
                .PanelHeaderHeight = 0
                .ShowOptionsMenu = False
                .Size = New Size(132, 519)
                .VisualStyle = CType(0, C1.Win.C1Command.VisualStyle)
                .VisualStyleBase = CType(4, C1.Win.C1Command.VisualStyle)
            End With
            AddHandler _navBar.ButtonClick, AddressOf NavBarButtonClick
            ' Navigation tab: tabs can neither be closed nor moved, and auto-hide is allowed;
            ' NavTabPageClosing also cancels any close.
            _navTab = New C1DockingTab() With {
                .Name = StringResources.GetString(1793915632),
                .Alignment = TabAlignment.Bottom,
                .BorderStyle = BorderStyle.None,
                .CanAutoHide = True,
                .CanCloseTabs = False,
                .CanMoveTabs = False,
                .ShowCaption = True,
                .ShowTabs = True,
                .TabSizeMode = CType(1, TabSizeModeEnum),
                .TabStyle = CType(7, TabStyleEnum),
                .VisualStyleBase = CType(2, C1.Win.C1Command.VisualStyle)}
            LeftDock.Controls.Add(_navTab)
            LeftDock.DockingStyle = CType(0, C1.Win.C1Command.DockingStyle)
            ' Restores the width TerminatePlugins stored, though a later step sets the width again
            ' from the left dock's own saved size.
            GetNavTab().Width = Program.Core.Settings.User.LoadOrDefault(Of Integer)(StringResources.GetString(1793909610), GetNavTab().Width)
            ' Top tab: its pages can be closed and moved, but it never auto-hides, and it shows no
            ' caption.
            _topTab = New C1DockingTab() With {
                .Name = StringResources.GetString(1793915597),
                .Alignment = TabAlignment.Top,
                .BorderStyle = BorderStyle.None,
                .CanAutoHide = False,
                .CloseBox = CType(1, CloseBoxPositionEnum),
                .CanCloseTabs = True,
                .CanMoveTabs = True,
                .ShowCaption = False,
                .ShowTabs = True,
                .TabSizeMode = CType(1, TabSizeModeEnum),
                .TabStyle = CType(7, TabStyleEnum),
                .VisualStyleBase = CType(2, C1.Win.C1Command.VisualStyle)}
            TopDock.Controls.Add(_topTab)
            TopDock.DockingStyle = dockStyle
            AddHandler _topTab.FloatingChanged, AddressOf DockingTabFloatingChanged
            _rightTab = New C1DockingTab() With {
                .Name = StringResources.GetString(1793915609),
                .Alignment = TabAlignment.Bottom,
                .BorderStyle = BorderStyle.None,
                .CanAutoHide = True,
                .CanCloseTabs = True,
                .CanMoveTabs = True,
                .ShowCaption = True,
                .TabSizeMode = CType(1, TabSizeModeEnum),
                .TabStyle = CType(7, TabStyleEnum),
                .VisualStyleBase = CType(2, C1.Win.C1Command.VisualStyle)}
            RightDock.Controls.Add(_rightTab)
            RightDock.DockingStyle = dockStyle
            AddHandler _rightTab.FloatingChanged, AddressOf DockingTabFloatingChanged
            AddHandler RightDock.SizeChanged, AddressOf DockSizeChanged
            _bottomTab = New C1DockingTab() With {
                .Name = StringResources.GetString(1793915447),
                .Alignment = TabAlignment.Bottom,
                .BorderStyle = BorderStyle.None,
                .CanAutoHide = True,
                .CanCloseTabs = True,
                .CanMoveTabs = True,
                .ShowCaption = True,
                .TabSizeMode = CType(1, TabSizeModeEnum),
                .TabStyle = CType(7, TabStyleEnum),
                .VisualStyleBase = CType(2, C1.Win.C1Command.VisualStyle)}
            BottomDock.Controls.Add(_bottomTab)
            BottomDock.DockingStyle = dockStyle
            AddHandler _bottomTab.FloatingChanged, AddressOf DockingTabFloatingChanged
            AddHandler BottomDock.SizeChanged, AddressOf DockSizeChanged
            ' The bottom tab's auto-hide changes go to two handlers, one that informs every plugin
            ' and one that recalculates the layout.
            AddHandler GetBottomTab().AutoHidingChanged, AddressOf NotifyBottomTabAutoHiding
            AddHandler _bottomTab.AutoHidingChanged, AddressOf BottomTabAutoHidingChanged
            maxRecentFiles = Program.Core.Settings.MaxRecentFiles
            ' The recent-files list lives in the application menu, is limited to the configured
            ' maximum and is loaded from settings right away.
            _recentFiles = New RecentFileMenu(Me, Ribbon.ApplicationMenu, Program.Core.Settings, maxRecentFiles)
            AddHandler _recentFiles.FileSelected, AddressOf RecentFileSelected
            _recentFiles.LoadFiles()
            menu = CType(Ribbon.ConfigToolBar.Items(StringResources.GetString(1793909070)), RibbonMenu)
            ' These button names are the same resource names LogMenuButtonClick switches on and
            ' SetLogfileEnabled looks up.
            AddMenuButton(menu, StringResources.GetString(1793910298), StringResources.GetString(1793915406), Nothing)
            AddMenuButton(menu, StringResources.GetString(1793910378), StringResources.GetString(1793915421), Nothing)
            AddMenuButton(menu, StringResources.GetString(1793910394), StringResources.GetString(1793915490), Nothing)
            menu.Items.Add(New RibbonSeparator())
            AddMenuButton(menu, StringResources.GetString(1793910688), Translate(StringResources.GetString(1793915516), StringResources.GetString(1793915471)), Nothing)
            AddMenuButton(menu, StringResources.GetString(1793910718), StringResources.GetString(1793915809), Nothing)
            AddMenuButton(menu, StringResources.GetString(1793910667), StringResources.GetString(1793915833), Nothing)
            menu.Items.Add(New RibbonSeparator())
            AddMenuButton(menu, StringResources.GetString(1793910766), StringResources.GetString(1793915806), Nothing)
            ' Runs after the log buttons exist, because SetLogfileEnabled finds them by name.
            SetLogfileEnabled(Program.Core.EnableLogfile)
            Program.Logger.Debug(StringResources.GetString(1793915874) & Program.Core.ToString())
            Program.Logger.Debug(StringResources.GetString(1793915895) & Program.Core.Language.ToString())
            Program.Logger.Debug(StringResources.GetString(1793915840) & Program.Core.Language.Languages.ToString())
            If Program.Core.Language.Languages.Count > 0 Then
                ' The saved language comes from the entity store, the same store
                ' LanguageButtonClick writes, with a resource value as the default.
                Program.Core.SelectedLanguage = Program.EntityStore.LoadOrDefault(Of String)(StringResources.GetString(1793909938), StringResources.GetString(1793911381))
                Program.Logger.Debug(StringResources.GetString(1793915858) & Program.Core.SelectedLanguage)
                For Each language As String In Program.Core.Language.Languages
                    caption = Translate(language, language)
                    languageButton = New RibbonButton(caption) With {.Name = language}
                    ' Only two languages get enabled buttons; the rest are listed but disabled.
                    If language = StringResources.GetString(1793911381) Or language = StringResources.GetString(1793909328) Then
                        languageButton.Enabled = True
                    Else
                        languageButton.Enabled = False
                    End If
                    languageButton.SmallImage = GetLanguageImage(language)
                    AddHandler languageButton.Click, AddressOf LanguageButtonClick
                    LanguageSplitButton.Items.Add(languageButton)
                Next
                LanguageSplitButton.Text = Translate(Program.Core.SelectedLanguage, Program.Core.SelectedLanguage)
                LanguageSplitButton.SmallImage = GetLanguageImage(Program.Core.SelectedLanguage)
                LanguageSplitButton.Enabled = True
            Else
                LanguageSplitButton.Visible = False
            End If
            LanguageMenu.Items.Add(CreateStyleButton(UIStyle.Blue))
            LanguageMenu.Items.Add(CreateStyleButton(UIStyle.Silver))
            LanguageMenu.Items.Add(CreateStyleButton(UIStyle.Classic))
            LanguageMenu.Items.Add(CreateStyleButton(UIStyle.Black))
            infoLabel = New RibbonLabel() With {.Name = StringResources.GetString(1793915695), .Text = String.Empty}
            infoLabel.Font = New Font(StringResources.GetString(1793915628), 10.0!, FontStyle.Bold)
            StatusBarControl.LeftPaneItems.Add(infoLabel)
            AddHandler _navTab.TabPageClosing, AddressOf NavTabPageClosing
            AddHandler GetTopTab().SelectedTabChanged, AddressOf DockingTabSelectedTabChanged
            AddHandler GetRightTab().SelectedTabChanged, AddressOf DockingTabSelectedTabChanged
            AddHandler GetBottomTab().SelectedTabChanged, AddressOf DockingTabSelectedTabChanged
            ' Records which region each dock belongs to so DockControlAdded can show the right
            ' region when a control arrives in a hidden dock.
            RegionStore.SetDockRegion(LeftCommandDock, IPlugin.UIRegion.Left)
            RegionStore.SetDockRegion(TopCommandDock, IPlugin.UIRegion.Top)
            RegionStore.SetDockRegion(RightCommandDock, IPlugin.UIRegion.Right)
            RegionStore.SetDockRegion(BottomCommandDock, IPlugin.UIRegion.Bottom)
            AddHandler LeftCommandDock.ControlAdded, AddressOf DockControlAdded
            AddHandler TopCommandDock.ControlAdded, AddressOf DockControlAdded
            AddHandler RightCommandDock.ControlAdded, AddressOf DockControlAdded
            AddHandler BottomCommandDock.ControlAdded, AddressOf DockControlAdded
            AddHandler BottomCommandDock.ControlRemoved, AddressOf BottomDockControlRemoved
            AddHandler BottomCommandDock.GiveFeedback, AddressOf BottomDockGiveFeedback
            ' Only items that are exactly RibbonButton in the application menu's left pane are
            ' wired to ApplicationMenuButtonClick.
            For Each item As RibbonItem In ApplicationMenu.LeftPaneItems
                If item.GetType() Is GetType(RibbonButton) Then
                    AddHandler CType(item, RibbonButton).Click, AddressOf ApplicationMenuButtonClick
                End If
            Next
            ShowShortCutBar(False)
            ' Right and bottom start hidden and the top starts shown; the bottom region is shown
            ' again once the notifications page is in place.
            ShowRegion(IPlugin.UIRegion.Right, False, True, -1)
            ShowRegion(IPlugin.UIRegion.Bottom, False, True, -1)
            ShowRegion(IPlugin.UIRegion.Top, True, True, -1)
            TopDock.Dock = System.Windows.Forms.DockStyle.None
            TopDock.Dock = System.Windows.Forms.DockStyle.Fill
            ' The left width is the saved value under the left dock's name, defaulting to the dock
            ' width, and never less than 100: a stored 60 becomes 100. LeftDockClientSizeChanged
            ' writes this key.
            _navTab.Width = Math.Max(Program.Core.Settings.User.LoadOrDefault(Of Integer)(LeftDock.Name, MathUtil.Max(LeftDock.Width, 100)), 100)
            LeftDock.AllowFloat = False
            TopDock.AllowFloat = False
            RightDock.AllowFloat = False
            BottomDock.AllowFloat = False
            ' The notifications control goes into a bottom page; its AfterRemoveProtocol event
            ' goes to ProtocolAdded.
            _optionsTree = New NotificationsControl(Program.ObjectFactory)
            AddHandler _optionsTree.AfterRemoveProtocol, AddressOf ProtocolAdded
            page = New C1DockingTabPage() With {.Name = StringResources.GetString(1793911719), .Text = Translate(Me.FullName(), StringResources.GetString(1793915704))}
            page.Controls.Add(_optionsTree)
            _optionsTree.Dock = System.Windows.Forms.DockStyle.Fill
            GetBottomTab().TabPages.Add(page)
            ShowRegion(IPlugin.UIRegion.Bottom, True, True, -1)
            GetBottomTab().Animate = True
            GetBottomTab().CanCloseTabs = False
            GetBottomTab().CanAutoHide = True
            ' The bottom tab cannot be closed and starts auto-hidden, so the notifications page
            ' only slides in when needed.
            GetBottomTab().AutoHiding = True
            ' The title built earlier is used as a format string, with the application title as
            ' its argument.
            Me.Text = String.Format(Me.Text, ApplicationHost.GetApplicationInfo().Info.Title)
            ' Wired before the plugins load, so any page a plugin adds beside the browser
            ' placeholder removes the placeholder.
            AddHandler _topTab.ControlAdded, AddressOf TopTabControlAdded
            RestoreWindowPlacement()
            ' Plugins are loaded and initialized before layout resumes. The placeholder is added
            ' only if they left the top tab empty, and AfterInitPlugins runs after that.
            Program.LoadPlugins()
            Program.InitializePlugins()
            Me.ResumeLayout()
            System.Windows.Forms.Application.DoEvents()
            EnsureSingleTab()
            Program.AfterInitPlugins()
            ' Navigation panels come from the plugins' UIControls, so they can only be loaded
            ' after the plugins have initialized.
            LoadNavBarPanels()
            ShowNavBar = True
            HideNavBar = Program.Core.Settings.User.LoadOrDefault(Of Boolean)(StringResources.GetString(1793909529), False)
            style = Program.Core.Settings.User.LoadOrDefault(Of UIStyle)(StringResources.GetString(1793909897), UIStyle.Blue)
            ApplyStyle(style)
            ApplyLanguage(Program.Core.SelectedLanguage)
            Program.Core.InitCompleted()
            Program.Core.License.StartApp()
            CheckLicence(False)
            ' LeftDockClientSizeChanged stores widths only from here on, so layout changes during
            ' startup do not overwrite saved sizes.
            Program.Initialized = True
        Catch ex As StartException
            If Program.Core IsNot Nothing Then
                Program.Core.InitAborted()
            End If
            Close()
        Catch ex As Exception
            Program.Logger.Error(ex.Message, ex)
            If Program.Core IsNot Nothing Then
                Program.Core.InitAborted()
            End If
        End Try
    End Sub

    Private Function StartLicense() As Boolean
        Try
            Program.Core.License.StartApp()
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shows the licence form modally when forced or when the client installation is not valid.
    ''' Afterwards LicenceItemSelected writes back its ContentPanel, which must therefore be a
    ''' LicenceInstallInfo. Failures are logged as warnings.
    ''' </summary>
    Private Sub CheckLicence(forceDialog As Boolean)
        Try
            Dim licenceFiles As ILicenseFiles = Program.Core.LicenceLegacy.LicenceFiles
            If forceDialog OrElse Not Program.Core.LicenceLegacy.Converter.FromIInstallation(licenceFiles.Client).IsValid() Then
                Dim licenceForm As New MainForm2(Program.ObjectFactory)
                AddHandler licenceForm.FormClosing, AddressOf LicenceFormClosing
                licenceForm.LoadLicense(licenceFiles)
                licenceForm.ShowDialog(Me)
                LicenceItemSelected(licenceForm.ContentPanel, Nothing)
            End If
        Catch ex As Exception
            Program.Logger.Warn(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Also registered on the options dialog's licence page. Converts the page's registration data
    ''' into the client installation, copies the client content to the licence service and saves the
    ''' licence files. Errors are logged at debug level only.
    ''' </summary>
    Private Sub LicenceItemSelected(sender As Object, e As EventArgs)
        Try
            Program.Core.LicenceLegacy.Converter.ToIInstallation(CType(sender, LicenceInstallInfo).CollectRegistrationData(), Program.Core.LicenceLegacy.LicenceFiles.Client)
            Dim clientContent As String = Program.Core.LicenceLegacy.LicenceFiles.ClientContent
            Program.Core.License.ClientFile = clientContent
            Program.Core.LicenceLegacy.LicenceFiles.Save()
        Catch ex As Exception
            Program.Logger.Debug(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The handler detaches itself so the licence form keeps no reference to this form.
    ''' </summary>
    Private Sub LicenceFormClosing(sender As Object, e As FormClosingEventArgs)
        Try
            Dim licenceForm As MainForm2 = CType(sender, MainForm2)
            RemoveHandler licenceForm.FormClosing, AddressOf LicenceFormClosing
        Catch ex As Exception
            Program.Logger.Warn(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the notifications control removes a protocol. Once none are left, the bottom tab
    ''' auto-hides again, and the selected plugin, if there is one, gets an action with the protocol
    ''' as its argument.
    ''' </summary>
    Private Sub ProtocolAdded(protocol As IProtocol)
        If _optionsTree.GetProtocolCount() = 0 Then
            System.Windows.Forms.Application.DoEvents()
            GetBottomTab().AutoHiding = True
        End If
        If Program.Core.PluginController IsNot Nothing Then
            Dim plugin As IPlugin = Program.Core.PluginController.SelectedPlugin
            If plugin IsNot Nothing Then
                plugin.OnAction(StringResources.GetString(1793915656), New Object() {protocol})
            End If
        End If
    End Sub

    Private Function FindPlugin(name As String) As IPlugin
        Try
            If Program.Core.PluginController.Plugins().ContainsKey(name) Then
                Return Program.Core.PluginController.Plugins()(name)
            End If
            Program.Logger.Warn(StringResources.GetString(1793915762) & name & StringResources.GetString(1793915713))
            Return Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Saves the left dock width under the key MainFormLoad reads, but only after initialization
    ''' and only while the navigation tab is pinned.
    ''' </summary>
    Private Sub LeftDockClientSizeChanged(sender As Object, e As EventArgs) Handles LeftDock.ClientSizeChanged
        If Program.Initialized AndAlso Not HideNavBar Then
            Program.Core.Settings.User.Store(LeftDock.Width, LeftDock.Name)
        End If
    End Sub

    ''' <summary>
    ''' When the top tab is empty and a primary browser exists, the browser fills a placeholder page
    ''' and the tabs are hidden so it looks like plain content. Errors are swallowed. Runs at load
    ''' and whenever a control leaves the top tab.
    ''' </summary>
    Friend Sub EnsureSingleTab()
        Try
            If GetTopTab().TabPages.Count = 0 AndAlso Program.BrowserPrimary IsNot Nothing Then
                Dim browserControl As Control = Program.BrowserPrimary.Control
                browserControl.Dock = DockStyle.Fill
                _singleTabPage = CreateDockingPage(StringResources.GetString(1793911731), StringResources.GetString(1793911731), browserControl)
                _singleTabPage.Visible = True
                GetTopTab().TabPages.Add(_singleTabPage)
                GetTopTab().ShowSingleTab = False
                GetTopTab().ShowTabs = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the placeholder by name. If it is still in the top tab, its controls are detached, the
    ''' page is removed and the browser control disposed; errors in that part are ignored.
    ''' Single-tab display is then turned back on, and the browser and both references are released.
    ''' </summary>
    Friend Sub RemoveSingleTab()
        Try
            Dim page As C1DockingTabPage = GetTopTab().TabPages(StringResources.GetString(1793911731))
            If page IsNot Nothing Then
                Try
                    If GetTopTab().TabPages.Contains(_singleTabPage) Then
                        _singleTabPage.Controls.Clear()
                        GetTopTab().TabPages.Remove(_singleTabPage)
                        Program.BrowserPrimary.Control.Dispose()
                    End If
                Catch ex As Exception
                End Try
                GetTopTab().ShowSingleTab = True
                Program.BrowserPrimary.Dispose()
                Program.BrowserPrimary = Nothing
                _singleTabPage = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Switches the toggle item's icon and the view and edit items' tooltips; the view and edit
    ''' items are visible only while logging is on. The state is stored in the core and applied to
    ''' the log configuration.
    ''' </summary>
    Friend Sub SetLogfileEnabled(enabled As Boolean)
        Try
            If enabled Then
                Dim toolTip As String = StringResources.GetString(1793916066)
                LogMenu.Items(StringResources.GetString(1793910688)).SmallImage = Resources2.GetBitmap07()
                LogMenu.Items(StringResources.GetString(1793910718)).ToolTip = toolTip
                LogMenu.Items(StringResources.GetString(1793910667)).ToolTip = toolTip
                LogMenu.Items(StringResources.GetString(1793910718)).Visible = enabled
                LogMenu.Items(StringResources.GetString(1793910667)).Visible = enabled
            Else
                Dim toolTip As String = StringResources.GetString(1793916158)
                LogMenu.Items(StringResources.GetString(1793910688)).SmallImage = Resources2.GetBitmap34()
                LogMenu.Items(StringResources.GetString(1793910718)).ToolTip = toolTip
                LogMenu.Items(StringResources.GetString(1793910667)).ToolTip = toolTip
                LogMenu.Items(StringResources.GetString(1793910718)).Visible = enabled
                LogMenu.Items(StringResources.GetString(1793910667)).Visible = enabled
            End If
            Program.Core.EnableLogfile = enabled
            Program.ApplyLogConfiguration(enabled)
        Catch ex As Exception
            Program.Logger.Warn(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' More than one page means a real page has joined the placeholder, so the placeholder and its
    ''' browser are removed.
    ''' </summary>
    Private Sub TopTabControlAdded(sender As Object, e As ControlEventArgs)
        Try
            If GetTopTab().TabPages.Count > 1 Then
                RemoveSingleTab()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Tells every plugin whether the bottom tab is now auto-hiding.
    ''' </summary>
    Private Sub NotifyBottomTabAutoHiding(sender As Object, e As EventArgs)
        If Program.Core.PluginController IsNot Nothing Then
            For Each plugin As KeyValuePair(Of String, IPlugin) In Program.Core.PluginController.Plugins()
                plugin.Value.OnAction(StringResources.GetString(1793915912), New Object() {GetBottomTab().AutoHiding})
            Next
        End If
    End Sub

    ''' <summary>
    ''' When a control leaves the top tab, the placeholder is put back if the tab is now empty and a
    ''' browser is available.
    ''' </summary>
    Private Sub TopTabControlRemoved(sender As Object, e As ControlEventArgs) Handles _topTab.ControlRemoved
        Try
            EnsureSingleTab()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub MainFormRegionChanged(sender As Object, e As EventArgs) Handles Me.RegionChanged
    End Sub

    ''' <summary>
    ''' Restores window state and size from the keys TerminatePlugins writes. A saved location that
    ''' is no longer on any screen resets the window to (100, 100). The size is only restored for a
    ''' non-maximized window. Errors are logged at debug level, and layout is always resumed.
    ''' </summary>
    Private Sub RestoreWindowPlacement()
        Dim savedLocation As Point
        Try
            Me.SuspendLayout()
            savedLocation = Program.Core.Settings.User.LoadOrDefault(Of Point)(StringResources.GetString(1793909998), New Point(Me.Left, Me.Top))
            If IsOnScreen(savedLocation) Then
            Else
                ResetWindowLocation()
            End If
            WindowState = Program.Core.Settings.User.LoadOrDefault(Of FormWindowState)(StringResources.GetString(1793909919), WindowState)
            If WindowState <> FormWindowState.Maximized Then
                Me.Size = Program.Core.Settings.User.LoadOrDefault(Of Size)(StringResources.GetString(1793910013), Me.Size)
            End If
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Catch ex As Exception
            Program.Logger.Debug(ex)
        Finally
            Me.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Screen.FromPoint returns the nearest screen even for a point outside every screen, so the
    ''' working area must also contain the point: with one monitor, (-5000, 0) yields that monitor,
    ''' but Contains fails and the result is False.
    ''' </summary>
    Private Function IsOnScreen(point As Point) As Boolean
        Try
            Dim targetScreen As Screen
            Dim screens As Screen() = Screen.AllScreens
            targetScreen = Screen.FromPoint(point)
            If screens.Contains(targetScreen) Then
                Dim workingArea As Rectangle = targetScreen.WorkingArea
                If targetScreen.WorkingArea.Contains(point) Then
                    Return Not (workingArea.Right < point.X OrElse workingArea.Bottom < point.Y)
                End If
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub ResetWindowLocation()
        Dim defaultLocation As New Point(100, 100)
        DesktopLocation = defaultLocation
        SetDesktopLocation(defaultLocation.X, defaultLocation.Y)
    End Sub

    ''' <summary>
    ''' Shown fires once, so the delayed start worker runs once, after the window first appears.
    ''' </summary>
    Private Sub MainFormShown(sender As Object, e As EventArgs) Handles Me.Shown
        _startWorker.RunWorkerAsync()
    End Sub

#End Region

End Class
