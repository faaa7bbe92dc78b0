' Service a plug-in calls to drive the host window: status texts, progress bars and progress
' groups, task dialogs and message boxes, ribbon tabs and groups, tab pages, nav-bar panels,
' regions, protocols and the application menu. Many calls take the calling IPlugin as sender.
' Tabs, pages and panels travel as UIControl records, which CreateRibbonTab, CreateTabPage,
' ShowTabPage and AddNavBarPanel return and which methods such as AddRibbonGroup, SelectTabPage
' and CloseTabPage take back. Background work enters as IBackgroundTask.DoWork and Completed
' delegates through RunBackgroundWorker or StartAutoProgress. The enums carry alias names with
' shared values, so several names can stand for one number.
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports System.Drawing

Public Interface INotifier
	''' <summary>
	''' Returns the IBackgroundTask, whose OnCompleted and OnCancled events a caller can handle;
	''' omitted arguments arrive as an empty array.
	''' </summary>
	Function RunBackgroundWorker(ByVal worker As IBackgroundTask.DoWork, ByVal terminator As IBackgroundTask.Completed, ByVal ParamArray arguments() As Object) As IBackgroundTask
    Enum SysIcons
        Information = 0
        Shield = 1
        Warning = 2
        [Error] = 3
    End Enum

	''' <summary>
	''' Write-only: callers set these texts but cannot read them back through this interface.
	''' </summary>
	WriteOnly Property StatusText() As String
	WriteOnly Property StatusText2() As String

    ReadOnly Property Core() As ICore

	Sub SelectRibbonTab(ByVal ribbonTab As UIControl)
	Sub SelectNavbarPanel(ByVal navBarPanel As UIControl)

	Sub StartProgressGroup(ByVal sender As IPlugin, ByVal countOfProgressBarsInGroup As Integer)
	Sub StartProgressGroup(ByVal sender As IPlugin, ByVal countOfProgressBarsInGroup As Integer, ByVal progressStep As Integer)
    Sub StartProgressGroup(ByVal sender As IPlugin, ByVal countOfProgressBarsInGroup As Integer, ByVal progressStep As Integer, ByVal statusText As String)
    ''' <summary>
    ''' Each overload adds a further input: first a step, then a status text, and last a ParamArray
    ''' of integers for the group distribution. Omitting groupDistribution passes an empty array.
    ''' </summary>
    Sub StartProgressGroup(ByVal sender As IPlugin, ByVal countOfProgressBarsInGroup As Integer, ByVal progressStep As Integer, ByVal statusText As String, ByVal ParamArray groupDistribution() As Integer)

    ''' <summary>
    ''' Identifies the group only by its sender.
    ''' </summary>
    Sub EndProgressGroup(ByVal sender As IPlugin)
	''' <summary>
	''' Flag bits for the ways a running progress may be cancelled; they combine, e.g. Esc Or
	''' MouseClick = 9.
	''' </summary>
	<Flags()> Enum CancelBy
		Esc = 1
		AnyKey = 2
		MouseMove = 4
		MouseClick = 8
		' The names the host (007) and the plug-ins use.
		Escape = Esc
		byEsc = Esc
		F1TO12 = AnyKey
		OTHER = MouseClick
		''' <summary>
		''' Button is 16, and User and user_press_cancel are that same bit.
		''' </summary>
		Button = 16
		User = Button
		user_press_cancel = Button
		Auto = 32
		Command = 64
		Instance = 128
		[Object] = 256
		''' <summary>
		''' All is &amp;H1FF = 511, which sets every bit from 1 to 256.
		''' </summary>
		All = &H1FF
	End Enum
	''' <summary>
	''' canCancelBy takes any CancelBy combination, and cancelRequestMessage is passed as plain
	''' text.
	''' </summary>
	Sub StartProgress(ByVal sender As IPlugin, ByVal maxValue As Integer, ByVal [step] As Integer, ByVal canCancelBy As CancelBy, ByVal statusText As String, ByVal showPercent As Boolean, ByVal showWaitCursor As Boolean, ByVal cancelRequestMessage As String)
    Sub StartAutoProgress(ByVal sender As IPlugin, ByVal worker As IBackgroundTask.DoWork, ByVal terminator As IBackgroundTask.Completed, ByVal arguments() As Object, Optional ByVal statusText As String = "", Optional ByVal showWaitCursor As Boolean = False, Optional ByVal cancelRequestMessage As String = "")
	''' <summary>
	''' cancel is ByRef, so the notifier can set it, and the caller sees the new value after the
	''' call returns.
	''' </summary>
	Sub SuccProgress(ByVal sender As IPlugin, ByRef cancel As Boolean)
	Sub ClearProgress(ByVal sender As IPlugin)
	Sub CloseTabPage(ByVal tabPage As UIControl)

	''' <summary>
	''' Flag bits so that buttons can be combined, e.g. YesNo = 2 Or 4 = 6 and Ok Or Cancel = 9.
	''' </summary>
	<Flags()> Enum TaskDialogButtons
		None = 0
		Ok = 1
		Yes = 2
		No = 4
		Cancel = 8
		Retry = 16
		Close = 32
		YesNo = Yes Or No
	End Enum
    ''' <summary>
    ''' Plain sequential values, not flags, so a result is exactly one member; ButtonOK and
    ''' ButtonCancel equal Ok and Cancel. The numbers differ from TaskDialogButtons, e.g. Cancel is
    ''' 2 here but 8 there, so values of one enum cannot be cast to the other.
    ''' </summary>
    <System.Serializable()> Enum TaskDialogResult
        None = 0
        Ok = 1
        Cancel = 2
        Retry = 3
        Yes = 4
        No = 5
        Close = 6
        Custom = 7
        ButtonOK = Ok
        ButtonCancel = Cancel
    End Enum

    ''' <summary>
    ''' The members after Shield take the next values implicitly: Information is &amp;HFFFD, Error
    ''' is &amp;HFFFE and Warning is &amp;HFFFF. The aliases reuse those values, and None is 0.
    ''' </summary>
    Enum TaskDialogIcons
        None
        Shield = &HFFFC
        Information
        [Error]
        Warning
        ShieldIcon = Shield
        Security = Shield
        TaskDialogWarningIcon = Warning
        BalloonError = [Error]
    End Enum
    ''' <summary>
    ''' Returned by ShowTaskDialog; besides Result it carries the chosen radio index, the chosen
    ''' button index and the check-box state.
    ''' </summary>
    Structure TaskDialogResults
        Dim Result As TaskDialogResult
        Dim SelectedRadioIndex As Integer
        Dim SelectedButtonIndex As Integer
        Dim CheckBoxChecked As Boolean
    End Structure
    ''' <summary>
    ''' Omitted commonButtons, commonIcon and footerIcon are Nothing, which for these enums is 0,
    ''' i.e. TaskDialogButtons.None and TaskDialogIcons.None. radioButtons and customButtons are
    ''' each a single string.
    ''' </summary>
    Function ShowTaskDialog(ByVal title As String, ByVal mainInstruction As String, ByVal content As String, Optional ByVal expandedInformation As String = "", Optional ByVal expandedControltext As String = "", Optional ByVal footerText As String = "", Optional ByVal commonButtons As TaskDialogButtons = Nothing, Optional ByVal commonIcon As TaskDialogIcons = Nothing, Optional ByVal footerIcon As TaskDialogIcons = Nothing, Optional ByVal checkBoxText As String = "", Optional ByVal radioButtons As String = "", Optional ByVal customButtons As String = "") As TaskDialogResults
    ''' <summary>
    ''' Returns only the TaskDialogResult, with no radio index, button index or check-box data.
    ''' </summary>
    Function ShowMessageBox(ByVal message As String, ByVal mainInstruction As String, ByVal commonButtons As TaskDialogButtons, ByVal commonIcon As TaskDialogIcons) As TaskDialogResult
	Function SelectedLanguage() As String

	Function MsgText(ByVal key As String, ByVal text As String, ByVal ParamArray params() As Object) As String

	Property NavBarWidth() As Integer
    ''' <summary>
    ''' The UIControl returned here is the type that AddRibbonTab, AddRibbonGroup and
    ''' SelectRibbonTab accept.
    ''' </summary>
    Function CreateRibbonTab(ByVal sender As IPlugin, ByVal caption As String) As UIControl
    Sub AddRibbonTab(ByVal ribbonTab As UIControl)
    Sub AddRibbonGroup(ByVal sender As IPlugin, ByVal ribbonTab As UIControl, ByVal ribbonGroup As UIControl)
    Sub UpdateRegion(ByVal sender As IPlugin, ByVal region As IPlugin.UIRegion)
    ''' <summary>
    ''' params() is a plain array, not a ParamArray, so a caller must pass an array or Nothing.
    ''' </summary>
    Function CreateTabPage(ByVal sender As IPlugin, ByVal name As String, ByVal caption As String, ByVal region As IPlugin.UIRegion, ByVal control As System.Windows.Forms.Control, ByVal params() As Object) As UIControl
    Function ShowTabPage(ByVal sender As IPlugin, ByVal tabPage As UIControl, ByVal name As String, ByVal caption As String, ByVal region As IPlugin.UIRegion, ByVal control As Control) As UIControl
    Sub ShowProtocols(ByVal sender As IPlugin, ByVal protocols As IProtocols, ByVal hide As Boolean)
    Sub ClearProtocols(ByVal sender As IPlugin)
    Sub SelectTabPage(ByVal tabPage As UIControl)
    Function AddNavBarPanel(ByVal sender As IPlugin, ByVal caption As String, ByVal control As System.Windows.Forms.Control, Optional ByVal image As Image = Nothing, Optional ByVal smallImage As Image = Nothing) As UIControl
    Sub RemoveTabPage(ByVal sender As IPlugin, ByVal region As IPlugin.UIRegion, ByVal name As String)
    Sub ShowRibbonTab(ByVal sender As IPlugin, ByVal ribbonTab As Control, ByVal visible As Boolean)
    ''' <summary>
    ''' When omitted, showTabs defaults to True and size to -1.
    ''' </summary>
    Sub ShowRegion(ByVal sender As IPlugin, ByVal region As IPlugin.UIRegion, ByVal visible As Boolean, Optional ByVal showTabs As Boolean = True, Optional ByVal size As Integer = -1)
    Function DoAction(ByVal sender As Object, ByVal actionKey As String, ByVal ParamArray params() As Object) As Object
    Property RibbonBarMinimized() As Boolean
    Sub ResizeControls(ByVal sender As IPlugin)
    Sub ShowSettings(ByVal visible As Boolean)
    ''' <summary>
    ''' Write-only switches; their state cannot be read back through this interface.
    ''' </summary>
    WriteOnly Property ShowApplicationMenu() As Boolean
    WriteOnly Property ShowShortCutBar() As Boolean
    Sub ClearRibbonTabs()
    ''' <summary>
    ''' FileOpen to Close take the values 0 to 7 implicitly, so each later name from Ribbonmimimize
    ''' to AboutBox equals one of them, e.g. Navbar = 3 = ProjectOpen. Import to Menu continue at 8
    ''' to 12 with no overlap.
    ''' </summary>
    Enum AppMenuItem
        FileOpen
        FileSave
        FileSaveAs
        ProjectOpen
        ProjectSave
        ProjectSaveAs
        Options
        Close
        ' The host's (007) application menu, numbered 0 to 7 as its reset loop walks them.
        Ribbonmimimize = 0
        SaveLayout = 1
        RestoreLayout = 2
        Navbar = 3
        ShowPath = 4
        CheckOptions = 5
        OptionEditor = 6
        AboutBox = 7
        ' Items the text-compare plug-in (039) hides; the host's menu has none of them.
        Import = 8
        Information = 9
        Print = 10
        Export = 11
        Menu = 12
    End Enum
    Sub EnableAppMenuItem(ByVal item As AppMenuItem, ByVal enabled As Boolean)
    Sub ShowAppMenuItem(ByVal item As AppMenuItem, ByVal visible As Boolean)
    Sub ResetAppMenuItems()
    Sub ClearRegion(ByVal region As IPlugin.UIRegion)
    Sub AddTabPage(ByVal tabPage As UIControl)
    Property HideNavBar() As Boolean
    Sub BeginUpdate()
    Sub EndUpdate()
End Interface
