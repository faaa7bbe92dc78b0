' Gives plugins a shared base: subclasses supply identity, location and all lifecycle and UI event
' handlers, while this class supplies common services. The constructor stores the object factory
' and the host notifier, and creates an empty control dictionary and protocol collection. Nearly
' every INotifier member then forwards straight to that notifier, mostly replacing the sender
' argument with the plugin itself. Configuration is resolved lazily through the factory from the
' subclass's Location, and text lookups go through the host core's translator, keyed by
' AssemblyName. The constructor must run before any forwarding member is used, since those members
' dereference Notifier.
Imports System.IO
Imports ObjectFactory.Contracts
Imports UIControls.Contracts
Imports TTI.Foundation
Imports ConfigReader.Contracts
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Linq
Imports System.ComponentModel

Public MustInherit Class PluginBase
  Implements IPlugin

  '********************************************************************
  ' Variables...
  Protected Log As log4net.ILog = Nothing
  ''' <summary>
  ''' Object factory given to the constructor; Config uses it to resolve the configuration reader.
  ''' </summary>
  Protected Factory As IObjectFactory = Nothing
  ''' <summary>
  ''' Host notifier that the forwarding members below delegate to; it is set once in the
  ''' constructor.
  ''' </summary>
  Protected Notifier As INotifier = Nothing
  Protected _InitUI As Boolean = False
  ''' <summary>
  ''' Backs IsInit; nothing in this class changes it, so only subclasses can set it.
  ''' </summary>
  Protected _IsInit As Boolean = False

  '********************************************************************
  ' Triggers...
  Protected MustOverride ReadOnly Property Location As DirectoryInfo

  ''' <summary>
  ''' Identity members each subclass must supply; AssemblyName also serves as the translation path
  ''' prefix in every MsgText overload.
  ''' </summary>
  Public MustOverride ReadOnly Property ID As System.Guid Implements IPlugin.ID
  Public MustOverride ReadOnly Property Name As String Implements IPlugin.Name
  Public MustOverride ReadOnly Property AssemblyName As String Implements IPlugin.AssemblyName
  Public MustOverride ReadOnly Property Version As System.Version Implements IPlugin.Version

  ''' <summary>
  ''' Lifecycle and host-event callbacks are left entirely to subclasses; the members with a ByRef
  ''' cancel argument report back to the host through that argument.
  ''' </summary>
  Public MustOverride Sub Initialize(initUI As Boolean) Implements IPlugin.Initialize
  Public MustOverride Sub AfterInit() Implements IPlugin.AfterInit
  Public MustOverride Sub AfterSelection() Implements IPlugin.AfterSelection
  Public MustOverride Sub BeforeLostSelection() Implements IPlugin.BeforeLostSelection
  Public MustOverride Sub ApplyLanguage(language As String) Implements IPlugin.ApplyLanguage
  Public MustOverride Sub ApplyVisualStyle(style As Global.UIControls.Contracts.Extensions.UIStyle, ParamArray params() As Object) Implements IPlugin.ApplyVisualStyle
  Public MustOverride Sub FilesSelected(sender As IPlugin, ParamArray fileNames() As String) Implements IPlugin.FilesSelected
  Public MustOverride Sub OnNotificationClick(notification As Global.UIControls.Contracts.INotification) Implements IPlugin.OnNotificationClick
  Public MustOverride Function GetHelpFileName() As String Implements IPlugin.GetHelpFileName
  Public MustOverride Function GetVideos() As Uri Implements IPlugin.GetVideos
  Public MustOverride Sub WillFileOpen(dlg As System.Windows.Forms.OpenFileDialog, ByRef cancel As Boolean) Implements IPlugin.WillFileOpen
  Public MustOverride Sub WillFileSave(sDlg As System.Windows.Forms.SaveFileDialog, ByRef cancel As Boolean) Implements IPlugin.WillFileSave
  Public MustOverride Sub WillFileSaveAs(Dlg As System.Windows.Forms.SaveFileDialog, ByRef cancel As Boolean) Implements IPlugin.WillFileSaveAs
  Public MustOverride Function WillProjectOpen(ByRef cancel As Boolean) As IProject Implements IPlugin.WillProjectOpen
  Public MustOverride Sub WillProjectSave(project As IProject, ByRef cancel As Boolean) Implements IPlugin.WillProjectSave
  Public MustOverride Sub WillProjectSaveAs(project As IProject, ByRef cancel As Boolean) Implements IPlugin.WillProjectSaveAs
  Public MustOverride Sub Terminate(ByRef cancel As Boolean) Implements IPlugin.Terminate
  Public MustOverride Sub TabPageClosing(sender As IPlugin, tabPageName As String, ByRef cancel As Boolean) Implements IPlugin.TabPageClosing
  Public MustOverride Sub TabPageClosed(sender As IPlugin, tabPageName As String) Implements IPlugin.TabPageClosed
  Public MustOverride Sub SelectedLanguageChanged(language As String) Implements IPlugin.SelectedLanguageChanged
  Public MustOverride Sub SelectedTabPageChanged(tabPage As UIControl) Implements IPlugin.SelectedTabPageChanged
  Public MustOverride Sub SelectedNavbarPanelChanged(navBarPanel As UIControl) Implements IPlugin.SelectedNavbarPanelChanged
  Public MustOverride Sub SelectedRibbonTabChanged(ribbonTab As UIControl) Implements IPlugin.SelectedRibbonTabChanged
  Public MustOverride Function OnAction(actionKey As String, ParamArray params() As Object) As Object Implements IPlugin.OnAction
  Public MustOverride Function GetOptionLinks(pageIndex As Integer) As Dictionary(Of String, Control) Implements IPlugin.GetOptionLinks
  Public MustOverride Function GetOptionPages() As Dictionary(Of Integer, String) Implements IPlugin.GetOptionPages

  ''' <summary>
  ''' Stores the host services and creates the UIControls dictionary and Protocols collection, so
  ''' those properties do not return Nothing after construction; the Try block only rethrows.
  ''' </summary>
  Public Sub New(ByVal factory As IObjectFactory, notifier As INotifier)
    Try
      Me.Factory = factory
      Me.Notifier = notifier
      Me.iUIControls = New Dictionary(Of String, UIControl)
      Me.iProt = New Protocols
    Catch : Throw
    End Try
  End Sub

  '********************************************************************
  ' Common used stuff...
  Public ReadOnly Property AppDocuments As DirectoryInfo Implements IPlugin.AppDocuments
    Get
      ' Builds a fresh DirectoryInfo on each call from the machine-wide application data folder
      ' plus the assembly name reported by My.Application.Info; the directory is not created here
      ' and may not exist yet.
      Return New DirectoryInfo(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.AssemblyName))
    End Get
  End Property

  Public ReadOnly Property UserDocuments As DirectoryInfo Implements IPlugin.UserDocuments
    Get
      ' Same pattern as AppDocuments, but rooted in the current user's documents folder.
      Return New DirectoryInfo(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), My.Application.Info.AssemblyName))
    End Get
  End Property

  '********************************************************************
  ' IPlugin...
  Public ReadOnly Property IsInit As Boolean Implements IPlugin.IsInit
    Get
      Return _IsInit
    End Get
  End Property

  ''' <summary>
  ''' Controls registered by the plugin, keyed by string; created in the constructor and returned as
  ''' the same instance by UIControls, so callers add to it directly.
  ''' </summary>
  Private iUIControls As IDictionary(Of String, UIControl) = Nothing

  Public ReadOnly Property UIControls As IDictionary(Of String, UIControl) Implements IPlugin.UIControls
    Get
      Return iUIControls
    End Get
  End Property

  ''' <summary>
  ''' Cached configuration reader; stays Nothing until Config first runs with a non-null Location.
  ''' </summary>
  Private iCfg As IConfigReader

  Public ReadOnly Property Config As IConfigReader Implements IPlugin.Config
    Get
      ' When Location is Nothing, the reader is not resolved and the cached value, possibly
      ' Nothing, is returned; once resolved it is reused, so a later change of Location has no
      ' effect.
      If Not Location Is Nothing Then
        If iCfg Is Nothing Then
          ' Resolves the reader by the manager key, passing the base config file inside the
          ' plugin's folder; for example, a Location of C:\Plugins\X gives the file named by
          ' cn_BaseConfigFile under C:\Plugins\X.
          iCfg = Factory.Resolve(Of IConfigReader)(BaseConstants.cn_ConfigReader_Manager, New FileInfo(IO.Path.Combine(Location.FullName, BaseConstants.cn_BaseConfigFile)))
        End If
      End If
      Return iCfg
    End Get
  End Property

  ''' <summary>
  ''' Host core is read from the notifier on every call; the MsgText overloads fall back to their
  ''' defaults when it is Nothing.
  ''' </summary>
  Public ReadOnly Property Core As ICore Implements INotifier.Core
    Get
      Return Notifier.Core
    End Get
  End Property

  Private iProt As IProtocols = Nothing
  ''' <summary>
  ''' Named protocol collection created in the constructor; the same instance is returned on every
  ''' read.
  ''' </summary>
  Public ReadOnly Property Protocols As IProtocols Implements IPlugin.Protocols
    Get
      Return iProt
    End Get
  End Property

  Public Sub BeginUpdate() Implements INotifier.BeginUpdate
    Notifier.BeginUpdate()
  End Sub

  Public Sub EndUpdate() Implements INotifier.EndUpdate
    Notifier.EndUpdate()
  End Sub

  ''' <summary>
  ''' Like most forwarders here, passes Me instead of the sender argument, so the host sees this
  ''' plugin as the caller; Catch : Throw rethrows the host's exception unchanged.
  ''' </summary>
  Public Function AddNavBarPanel(sender As IPlugin, caption As String, control As Control, Optional image As Image = Nothing, Optional smallImage As Image = Nothing) As UIControl Implements INotifier.AddNavBarPanel
    Try
      Return Notifier.AddNavBarPanel(Me, caption, control, image, smallImage)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' The ribbon tab and group are passed as given, with Me replacing sender.
  ''' </summary>
  Public Sub AddRibbonGroup(sender As IPlugin, ribbonTab As UIControl, ribbonGroup As UIControl) Implements INotifier.AddRibbonGroup
    Try
      Notifier.AddRibbonGroup(Me, ribbonTab, ribbonGroup)
    Catch : Throw
    End Try
  End Sub

  Public Sub AddRibbonTab(ribbonTab As UIControl) Implements INotifier.AddRibbonTab
    Try
      Notifier.AddRibbonTab(ribbonTab)
    Catch : Throw
    End Try
  End Sub

  ''' <summary>
  ''' Passes Me, so the host is asked to clear progress for this plugin whatever sender was given.
  ''' </summary>
  Public Sub ClearProgress(sender As IPlugin) Implements INotifier.ClearProgress
    Try
      Notifier.ClearProgress(Me)
    Catch : Throw
    End Try
  End Sub

  Public Sub ClearRibbonTabs() Implements INotifier.ClearRibbonTabs
    Try
      Notifier.ClearRibbonTabs()
    Catch : Throw
    End Try
  End Sub

  Public Sub CloseTabPage(tabPage As UIControl) Implements INotifier.CloseTabPage
    Try
      Notifier.CloseTabPage(tabPage)
    Catch : Throw
    End Try
  End Sub

  Public Function CreateRibbonTab(sender As IPlugin, caption As String) As UIControl Implements INotifier.CreateRibbonTab
    Try
      Return Notifier.CreateRibbonTab(Me, caption)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' params is a plain array here, not ParamArray, and reaches the host untouched.
  ''' </summary>
  Public Function CreateTabPage(sender As IPlugin, name As String, caption As String, region As IPlugin.UIRegion, control As Control, params() As Object) As UIControl Implements INotifier.CreateTabPage
    Try
      Return Notifier.CreateTabPage(Me, name, caption, region, control, params)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' Passes an existing tabPage along with its name, caption, region and control; the result is
  ''' whatever page the host returns.
  ''' </summary>
  Public Function ShowTabPage(sender As IPlugin, tabPage As UIControl, name As String, caption As String, region As IPlugin.UIRegion, control As Control) As UIControl Implements INotifier.ShowTabPage
    Try
      Return Notifier.ShowTabPage(Me, tabPage, name, caption, region, control)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' params is forwarded as one array, so the host receives the caller's arguments as given; sender
  ''' is replaced by Me, as in the other forwarders.
  ''' </summary>
  Public Function DoAction(sender As Object, actionKey As String, ParamArray params() As Object) As Object Implements INotifier.DoAction
    Try
      Return Notifier.DoAction(Me, actionKey, params)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' Translates a key under the AssemblyName path; if Core is Nothing or the lookup throws, the
  ''' error is logged and DefaultText comes back unchanged, so the caller's default is the fallback.
  ''' </summary>
  Public Function MsgText(Key As String, DefaultText As String, ParamArray params() As Object) As String Implements INotifier.MsgText
    Try
      If Not Core Is Nothing Then
        DefaultText = Core.Translate.MsgText(AssemblyName, Key, DefaultText, params)
      End If
    Catch exp As Exception
      Log.Error(exp.Message, exp)
    End Try
    Return DefaultText
  End Function

  ''' <summary>
  ''' Same as the key overload, but the path is AssemblyName + "." + SubPath; for example,
  ''' AssemblyName Editor and SubPath Dialogs look up under Editor.Dialogs.
  ''' </summary>
  Public Function MsgText(SubPath As String, Key As String, DefaultText As String, ParamArray params() As Object) As String Implements IPlugin.MsgText
    Try
      If Not Core Is Nothing Then
        DefaultText = Core.Translate.MsgText(AssemblyName + "." + SubPath, Key, DefaultText, params)
      End If
    Catch exp As Exception
      Log.Error(exp.Message, exp)
    End Try
    Return DefaultText
  End Function

  ''' <summary>
  ''' Translates a control with an empty default and empty control part; the fallback is
  ''' String.Empty rather than a caller default, and params is not forwarded.
  ''' </summary>
  Public Function MsgText(ctrl As Control, ParamArray params() As Object) As String Implements IPlugin.MsgText
    Dim sRet As String = String.Empty
    Try
      If Not Core Is Nothing Then
        sRet = Core.Translate.MsgText(AssemblyName, ctrl, String.Empty, String.Empty)
      End If
    Catch exp As Exception
      Log.Error(exp.Message, exp)
    End Try
    Return sRet
  End Function

  ''' <summary>
  ''' Control overload with a caller default; ctrlPart is sent as String.Empty and params is not
  ''' forwarded.
  ''' </summary>
  Public Function MsgText(ctrl As Control, DefaultText As String, ParamArray params() As Object) As String Implements IPlugin.MsgText
    Try
      If Not Core Is Nothing Then
        DefaultText = Core.Translate.MsgText(AssemblyName, ctrl, DefaultText, String.Empty)
      End If
    Catch exp As Exception
      Log.Error(exp.Message, exp)
    End Try
    Return DefaultText
  End Function

  ''' <summary>
  ''' Passes ctrlPart through so a named part of the control can be translated; params is not
  ''' forwarded.
  ''' </summary>
  Public Function MsgText(ctrl As Control, DefaultText As String, ctrlPart As String, ParamArray params() As Object) As String Implements IPlugin.MsgText
    Try
      If Not Core Is Nothing Then
        DefaultText = Core.Translate.MsgText(AssemblyName, ctrl, DefaultText, ctrlPart)
      End If
    Catch exp As Exception
      Log.Error(exp.Message, exp)
    End Try
    Return DefaultText
  End Function

  ''' <summary>
  ''' Combines the SubPath prefix with a control part; as in the other control overloads, params is
  ''' not forwarded.
  ''' </summary>
  Public Function MsgText(SubPath As String, ctrl As Control, DefaultText As String, ctrlPart As String, ParamArray params() As Object) As String Implements IPlugin.MsgText
    Try
      If Not Core Is Nothing Then
        DefaultText = Core.Translate.MsgText(AssemblyName + "." + SubPath, ctrl, DefaultText, ctrlPart)
      End If
    Catch exp As Exception
      Log.Error(exp.Message, exp)
    End Try
    Return DefaultText
  End Function

  ''' <summary>
  ''' Reads and writes go straight to the host; no value is cached here.
  ''' </summary>
  Public Property NavBarWidth As Integer Implements INotifier.NavBarWidth
    Get
      Return Notifier.NavBarWidth
    End Get
    Set(value As Integer)
      Notifier.NavBarWidth = value
    End Set
  End Property

  Public Sub RemoveTabPage(sender As IPlugin, region As IPlugin.UIRegion, name As String) Implements INotifier.RemoveTabPage
    Try
      Notifier.RemoveTabPage(Me, region, name)
    Catch : Throw
    End Try
  End Sub

  Public Sub ResizeControls(sender As IPlugin) Implements INotifier.ResizeControls
    Try
      Notifier.ResizeControls(Me)
    Catch : Throw
    End Try
  End Sub

  Public Property RibbonBarMinimized As Boolean Implements INotifier.RibbonBarMinimized
    Get
      Return Notifier.RibbonBarMinimized
    End Get
    Set(value As Boolean)
      Notifier.RibbonBarMinimized = value
    End Set
  End Property

  Public Function SelectedLanguage() As String Implements INotifier.SelectedLanguage
    Try
      Return Notifier.SelectedLanguage()
    Catch : Throw
    End Try
  End Function

  Public Sub SelectRibbonTab(ribbonTab As UIControl) Implements INotifier.SelectRibbonTab
    Try
      Notifier.SelectRibbonTab(ribbonTab)
    Catch : Throw
    End Try
  End Sub

  Public Sub SelectNavbarPanel(navBarPanel As UIControl) Implements INotifier.SelectNavbarPanel
    Try
      Notifier.SelectNavbarPanel(navBarPanel)
    Catch : Throw
    End Try
  End Sub

  Public Sub SelectTabPage(tabPage As UIControl) Implements INotifier.SelectTabPage
    Try
      Notifier.SelectTabPage(tabPage)
    Catch : Throw
    End Try
  End Sub

  ''' <summary>
  ''' Write-only and forwarded to the host; the current value cannot be read back through this
  ''' class.
  ''' </summary>
  Public WriteOnly Property ShowApplicationMenu As Boolean Implements INotifier.ShowApplicationMenu
    Set(value As Boolean)
      Try
        Notifier.ShowApplicationMenu = value
      Catch : Throw
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Returns the host's TaskDialogResult for the given buttons and icon; no sender is involved.
  ''' </summary>
  Public Function ShowMessageBox(message As String, mainInstruction As String, commonButtons As INotifier.TaskDialogButtons, commonIcon As INotifier.TaskDialogIcons) As INotifier.TaskDialogResult Implements INotifier.ShowMessageBox
    Try
      Return Notifier.ShowMessageBox(message, mainInstruction, commonButtons, commonIcon)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' The optional showTabs and size are forwarded as given, with size -1 when the caller omits it.
  ''' </summary>
  Public Sub ShowRegion(sender As IPlugin, region As IPlugin.UIRegion, visible As Boolean, Optional showTabs As Boolean = True, Optional size As Integer = -1) Implements INotifier.ShowRegion
    Try
      Notifier.ShowRegion(Me, region, visible, showTabs, size)
    Catch : Throw
    End Try
  End Sub

  Public Sub ShowRibbonTab(sender As IPlugin, ribbonTab As Control, visible As Boolean) Implements INotifier.ShowRibbonTab
    Try
      Notifier.ShowRibbonTab(Me, ribbonTab, visible)
    Catch : Throw
    End Try
  End Sub

  Public Sub ShowSettings(visible As Boolean) Implements INotifier.ShowSettings
    Try
      Notifier.ShowSettings(visible)
    Catch : Throw
    End Try
  End Sub


  Public WriteOnly Property ShowShortCutBar As Boolean Implements INotifier.ShowShortCutBar
    Set(value As Boolean)
      Try
        Notifier.ShowShortCutBar = value
      Catch : Throw
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Optional texts default to empty strings and the button and icon sets to None; every argument
  ''' is forwarded in order, and the host's TaskDialogResults value is returned.
  ''' </summary>
  Public Function ShowTaskDialog(title As String, mainInstruction As String, content As String, Optional expandedInformation As String = "", Optional expandedControltext As String = "", Optional footerText As String = "", Optional commonButtons As INotifier.TaskDialogButtons = INotifier.TaskDialogButtons.None, Optional commonIcon As INotifier.TaskDialogIcons = INotifier.TaskDialogIcons.None, Optional footerIcon As INotifier.TaskDialogIcons = INotifier.TaskDialogIcons.None, Optional checkBoxText As String = "", Optional radioButtons As String = "", Optional customButtons As String = "") As INotifier.TaskDialogResults Implements INotifier.ShowTaskDialog
    Try
      Return Notifier.ShowTaskDialog(title, mainInstruction, content, expandedInformation, expandedControltext, footerText, commonButtons, commonIcon, footerIcon, checkBoxText, radioButtons, customButtons)
    Catch : Throw
    End Try
  End Function

  ''' <summary>
  ''' worker and terminator are handed to the host with the arguments array as given; Me replaces
  ''' sender.
  ''' </summary>
  Public Sub StartAutoProgress(sender As IPlugin, worker As IBackgroundTask.DoWork, terminator As IBackgroundTask.Completed, arguments() As Object, Optional ByVal statusText As String = "", Optional showWaitCursor As Boolean = False, Optional cancelRequestMessage As String = "") Implements INotifier.StartAutoProgress
    Try
      Notifier.StartAutoProgress(Me, worker, terminator, arguments, statusText, showWaitCursor, cancelRequestMessage)
    Catch : Throw
    End Try
  End Sub

  Public Sub InitProgressGroup()
  End Sub

  ''' <summary>
  ''' Overload chain: this form defaults progressStep to 1, the next adds an empty status text, and
  ''' the third calls the host. Unlike most forwarders, the progress-group members pass the caller's
  ''' sender, not Me.
  ''' </summary>
  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer) Implements INotifier.StartProgressGroup
    StartProgressGroup(sender, countOfProgressbarsInGroup, 1)
  End Sub

  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer) Implements INotifier.StartProgressGroup
    StartProgressGroup(sender, countOfProgressbarsInGroup, progressStep, String.Empty)
  End Sub

  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer, statusText As String) Implements INotifier.StartProgressGroup
    Try
      Notifier.StartProgressGroup(sender, countOfProgressbarsInGroup, progressStep, statusText)
    Catch : Throw
    End Try
  End Sub

  ''' <summary>
  ''' Carries groupDistribution straight to the host; this overload does not go through the chain
  ''' above.
  ''' </summary>
  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer, statusText As String, ParamArray groupDistribution() As Integer) Implements INotifier.StartProgressGroup
    Try
      Notifier.StartProgressGroup(sender, countOfProgressbarsInGroup, progressStep, statusText, groupDistribution)
    Catch : Throw
    End Try
  End Sub

  ''' <summary>
  ''' Passes the caller's sender, matching StartProgressGroup.
  ''' </summary>
  Public Sub EndProgressGroup(sender As IPlugin) Implements INotifier.EndProgressGroup
    Notifier.EndProgressGroup(sender)
  End Sub

  ''' <summary>
  ''' Passes Me as sender; step is bracketed because Step is a Visual Basic keyword.
  ''' </summary>
  Public Sub StartProgress(sender As IPlugin, maxValue As Integer, [step] As Integer, canCancelBy As INotifier.CancelBy, statusText As String, showPercent As Boolean, showWaitCursor As Boolean, cancelRequestMessage As String) Implements INotifier.StartProgress
    Try
      Notifier.StartProgress(Me, maxValue, [step], canCancelBy, statusText, showPercent, showWaitCursor, cancelRequestMessage)
    Catch : Throw
    End Try
  End Sub

  ''' <summary>
  ''' Write-only: the status text cannot be read back through this class.
  ''' </summary>
  Public WriteOnly Property StatusText As String Implements INotifier.StatusText
    Set(value As String)
      Try
        Notifier.StatusText = value
      Catch : Throw
      End Try
    End Set
  End Property

  Public WriteOnly Property StatusText2 As String Implements INotifier.StatusText2
    Set(value As String)
      Try
        Notifier.StatusText2 = value
      Catch : Throw
      End Try
    End Set
  End Property

  ''' <summary>
  ''' cancel is ByRef all the way to the host, so a cancel value set by the host reaches the caller.
  ''' </summary>
  Public Sub SuccProgress(sender As IPlugin, ByRef cancel As Boolean) Implements INotifier.SuccProgress
    Try
      Notifier.SuccProgress(Me, cancel)
    Catch : Throw
    End Try
  End Sub

  Public Sub UpdateRegion(sender As IPlugin, region As IPlugin.UIRegion) Implements INotifier.UpdateRegion
    Try
      Notifier.UpdateRegion(Me, region)
    Catch : Throw
    End Try
  End Sub

  Public Sub EnableAppMenuItem(item As INotifier.AppMenuItem, enabled As Boolean) Implements INotifier.EnableAppMenuItem
    Notifier.EnableAppMenuItem(item, enabled)
  End Sub

  Public Sub ShowAppMenuItem(item As INotifier.AppMenuItem, visible As Boolean) Implements INotifier.ShowAppMenuItem
    Notifier.ShowAppMenuItem(item, visible)
  End Sub

  Public Sub ResetAppMenuItems() Implements INotifier.ResetAppMenuItems
    Notifier.ResetAppMenuItems()
  End Sub

  Public Sub ClearRegion(region As IPlugin.UIRegion) Implements INotifier.ClearRegion
    Notifier.ClearRegion(region)
  End Sub

  Public Sub AddTabPage(tabPage As UIControl) Implements INotifier.AddTabPage
    Notifier.AddTabPage(tabPage)
  End Sub

  ''' <summary>
  ''' Returns the host's task handle; arguments are forwarded as one array and no sender is passed.
  ''' </summary>
  Public Function RunBackgroundWorker(worker As IBackgroundTask.DoWork, terminator As IBackgroundTask.Completed, ParamArray arguments() As Object) As IBackgroundTask Implements INotifier.RunBackgroundWorker
    Return Notifier.RunBackgroundWorker(worker, terminator, arguments)
  End Function
  Public Property HideNavBar As Boolean Implements INotifier.HideNavBar
    Get
      Return Notifier.HideNavBar
    End Get
    Set(value As Boolean)
      Notifier.HideNavBar = value
    End Set
  End Property

  ''' <summary>
  ''' Scans imageDir for a file whose name without extension contains pattern, ignoring case, and
  ''' loads it; for example, pattern "Save" matches icon_save.png. Returns Nothing when nothing
  ''' matches or anything throws, such as a missing directory or a file that is not an image.
  ''' </summary>
  Public Function GetImage(imageDir As DirectoryInfo, pattern As String) As Image Implements IPlugin.GetImage
    Try
      ' FirstOrDefault takes the first match in GetFiles order, so when several files match, which
      ' one wins depends on that order.
      Dim iFile As FileInfo = (From fInfo In imageDir.GetFiles Where IO.Path.GetFileNameWithoutExtension(fInfo.FullName).ToLower.Contains(pattern.ToLower) Select fInfo).FirstOrDefault
      If Not iFile Is Nothing Then
        ' Image.FromFile keeps the file open while the image lives, so the caller should dispose
        ' the returned image.
        Return Image.FromFile(iFile.FullName)
      End If
      Return Nothing
    Catch
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Plugins start enabled; the flag is only stored here and nothing in this class reads it.
  ''' </summary>
  Private bEnabled As Boolean = True
  Public Property Enabled As Boolean Implements IPlugin.Enabled
    Get
      Return bEnabled
    End Get
    Set(value As Boolean)
      bEnabled = value
    End Set
  End Property

  ''' <summary>
  ''' Passes the caller's sender and protocols through, unlike the UI forwarders that substitute Me.
  ''' </summary>
  Public Sub ShowProtocols(sender As IPlugin, protocols As IProtocols, hide As Boolean) Implements INotifier.ShowProtocols
    Try
      Notifier.ShowProtocols(sender, protocols, hide)
    Catch : Throw
    End Try
  End Sub

  ''' <summary>
  ''' Also keeps the caller's sender rather than Me.
  ''' </summary>
  Public Sub ClearProtocols(sender As IPlugin) Implements INotifier.ClearProtocols
    Notifier.ClearProtocols(sender)
  End Sub
End Class
