''' <summary>
''' Satisfies the notifier contract for a run without a window: nearly every member has an empty
''' body or returns Nothing, so plugin calls about progress, ribbons, tabs, regions and dialogs are
''' accepted and dropped. The live parts are the Core property and RunBackgroundWorker. Core
''' resolves the core from the factory handed to the constructor on first read and caches it.
''' RunBackgroundWorker wraps its delegates in a new background task. NavBarWidth,
''' RibbonBarMinimized and HideNavBar are auto-properties, so values set on them are kept and read
''' back. Callers that rely on returned controls, texts or dialog results get Nothing.
''' </summary>
Public Class CmdNotifier
  Implements PrileTix.Contracts.INotifier

  Dim _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CmdNotifier))
  ''' <summary>
  ''' Factory given to the constructor. Core resolves through it on first read, so it must not be
  ''' Nothing by then.
  ''' </summary>
  Dim _objFactory As ObjectFactory.Contracts.IObjectFactory = Nothing
  ''' <summary>
  ''' Cache for the resolved core. It stays Nothing until Core is first read, then holds that
  ''' instance for later reads.
  ''' </summary>
  Dim _core As PrileTix.Contracts.ICore = Nothing

  Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory)

    ' The catch only rethrows, so any exception reaches the caller unchanged. The factory is
    ' stored without any check.
    Try
      _objFactory = factory

    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' BeginUpdate and EndUpdate do nothing, so no update batching takes place. Calls may arrive
  ''' unpaired or in any order without effect.
  ''' </summary>
  Public Sub BeginUpdate() Implements PrileTix.Contracts.INotifier.BeginUpdate

  End Sub

  Public Sub EndUpdate() Implements PrileTix.Contracts.INotifier.EndUpdate

  End Sub

  Public Sub ClearProgress(sender As Contracts.IPlugin) Implements PrileTix.Contracts.INotifier.ClearProgress

  End Sub

  ''' <summary>
  ''' Returns Nothing for every action key, so a caller cannot tell a handled action from an unknown
  ''' one.
  ''' </summary>
  Public Function DoAction(sender As Object, actionKey As String, ParamArray params() As Object) As Object Implements PrileTix.Contracts.INotifier.DoAction
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns Nothing rather than the supplied default. Callers that format or measure the text must
  ''' allow for a null result.
  ''' </summary>
  Public Function MsgText(key As String, [default] As String, ParamArray params() As Object) As String Implements PrileTix.Contracts.INotifier.MsgText
    Return Nothing
  End Function

  Public Sub RemoveTabPage(sender As Contracts.IPlugin, region As Contracts.IPlugin.UIRegion, name As String) Implements PrileTix.Contracts.INotifier.RemoveTabPage

  End Sub

  ''' <summary>
  ''' Returns Nothing, so no language is reported as selected.
  ''' </summary>
  Public Function SelectedLanguage() As String Implements PrileTix.Contracts.INotifier.SelectedLanguage
    Return Nothing
  End Function

  ''' <summary>
  ''' Write-only, and the setter discards the value. ShowShortCutBar, StatusText and StatusText2
  ''' behave the same way.
  ''' </summary>
  Public WriteOnly Property ShowApplicationMenu As Boolean Implements PrileTix.Contracts.INotifier.ShowApplicationMenu
    Set

    End Set
  End Property

  ''' <summary>
  ''' Shows nothing and returns Nothing. For a value-type result that is the type's default, so no
  ''' button press is ever reported.
  ''' </summary>
  Public Function ShowMessageBox(message As String, mainInstruction As String, commonButtons As Contracts.INotifier.TaskDialogButtons, commonIcon As Contracts.INotifier.TaskDialogIcons) As Contracts.INotifier.TaskDialogResult Implements PrileTix.Contracts.INotifier.ShowMessageBox
    Return Nothing
  End Function

  Public Sub ShowRegion(sender As Contracts.IPlugin, region As Contracts.IPlugin.UIRegion, visible As Boolean, Optional showTabs As Boolean = True, Optional size As Integer = -1) Implements PrileTix.Contracts.INotifier.ShowRegion

  End Sub

  Public Sub ShowRibbonTab(sender As Contracts.IPlugin, ribbonTab As Control, visible As Boolean) Implements PrileTix.Contracts.INotifier.ShowRibbonTab

  End Sub

  Public WriteOnly Property ShowShortCutBar As Boolean Implements PrileTix.Contracts.INotifier.ShowShortCutBar
    Set

    End Set
  End Property

  ''' <summary>
  ''' Like ShowMessageBox, this displays nothing and hands back Nothing whatever buttons, icons or
  ''' texts are passed.
  ''' </summary>
  Public Function ShowTaskDialog(title As String, mainInstruction As String, content As String, Optional expandedInformation As String = "", Optional expandedControltext As String = "", Optional footerText As String = "", Optional commonButtons As Contracts.INotifier.TaskDialogButtons = Nothing, Optional commonIcon As Contracts.INotifier.TaskDialogIcons = Nothing, Optional footerIcon As Contracts.INotifier.TaskDialogIcons = Nothing, Optional checkBoxText As String = "", Optional radioButtons As String = "", Optional customButtons As String = "") As Contracts.INotifier.TaskDialogResults Implements PrileTix.Contracts.INotifier.ShowTaskDialog
    Return Nothing
  End Function

  ''' <summary>
  ''' The worker and terminator passed here are never invoked. RunBackgroundWorker, by contrast,
  ''' hands them to a BackgroundTask.
  ''' </summary>
  Public Sub StartAutoProgress(sender As Contracts.IPlugin, worker As Contracts.IBackgroundTask.DoWork, terminator As Contracts.IBackgroundTask.Completed, arguments() As Object, Optional statusText As String = "", Optional showWaitCursor As Boolean = False, Optional cancelRequestMessage As String = "") Implements PrileTix.Contracts.INotifier.StartAutoProgress

  End Sub

  ''' <summary>
  ''' All four StartProgressGroup overloads, EndProgressGroup, StartProgress and SuccProgress are
  ''' empty. SuccProgress leaves its ByRef cancel flag as the caller set it, so a loop driven by it
  ''' never sees a cancel from here.
  ''' </summary>
  Public Sub StartProgressGroup(sender As Contracts.IPlugin, countOfProgressbarsInGroup As Integer) Implements PrileTix.Contracts.INotifier.StartProgressGroup

  End Sub

  Public Sub StartProgressGroup(sender As Contracts.IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer) Implements PrileTix.Contracts.INotifier.StartProgressGroup

  End Sub

  Public Sub StartProgressGroup(sender As Contracts.IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer, statusText As String) Implements PrileTix.Contracts.INotifier.StartProgressGroup

  End Sub

  Public Sub StartProgressGroup(sender As Contracts.IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer, statusText As String, ParamArray groupDistribution() As Integer) Implements PrileTix.Contracts.INotifier.StartProgressGroup

  End Sub

  Public Sub EndProgressGroup(sender As Contracts.IPlugin) Implements PrileTix.Contracts.INotifier.EndProgressGroup

  End Sub

  Public Sub StartProgress(sender As Contracts.IPlugin, maxValue As Integer, [step] As Integer, canCancelBy As Contracts.INotifier.CancelBy, statusText As String, showPercent As Boolean, showWaitCursor As Boolean, cancelRequestMessage As String) Implements PrileTix.Contracts.INotifier.StartProgress

  End Sub

  Public WriteOnly Property StatusText As String Implements PrileTix.Contracts.INotifier.StatusText
    Set

    End Set
  End Property

  Public WriteOnly Property StatusText2 As String Implements PrileTix.Contracts.INotifier.StatusText2
    Set

    End Set
  End Property

  Public Sub SuccProgress(sender As Contracts.IPlugin, ByRef cancel As Boolean) Implements PrileTix.Contracts.INotifier.SuccProgress

  End Sub


  ''' <summary>
  ''' Returns Nothing instead of a panel, as do CreateRibbonTab, CreateTabPage and ShowTabPage.
  ''' Passing those results on to AddRibbonGroup, SelectTabPage or CloseTabPage reaches empty bodies
  ''' either way.
  ''' </summary>
  Public Function AddNavBarPanel(sender As Contracts.IPlugin, caption As String, control As Control, Optional image As Image = Nothing, Optional smallImage As Image = Nothing) As Contracts.UIControl Implements PrileTix.Contracts.INotifier.AddNavBarPanel
    Return Nothing
  End Function

  Public Sub AddRibbonGroup(sender As Contracts.IPlugin, ribbonTab As Contracts.UIControl, ribbonGroup As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.AddRibbonGroup

  End Sub

  Public Sub AddRibbonTab(ribbonTab As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.AddRibbonTab


  End Sub

  Public Sub ClearRibbonTabs() Implements PrileTix.Contracts.INotifier.ClearRibbonTabs


  End Sub

  Public Sub CloseTabPage(tabPage As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.CloseTabPage


  End Sub

  ''' <summary>
  ''' Asks the factory for ObjNames.Core only while the cache is empty. If the factory returns
  ''' Nothing, the next read asks again.
  ''' </summary>
  Public ReadOnly Property Core As PrileTix.Contracts.ICore Implements PrileTix.Contracts.INotifier.Core
    Get
      If _core Is Nothing Then
        _core = _objFactory.Resolve(Of PrileTix.Contracts.ICore)(ObjNames.Core)
      End If

      Return _core
    End Get
  End Property

  Public Function CreateRibbonTab(sender As Contracts.IPlugin, caption As String) As Contracts.UIControl Implements PrileTix.Contracts.INotifier.CreateRibbonTab
    Return Nothing
  End Function

  ''' <summary>
  ''' Auto-property: the value set is stored and returned unchanged.
  ''' </summary>
  Public Property NavBarWidth As Integer Implements PrileTix.Contracts.INotifier.NavBarWidth

  Public Sub ResizeControls(sender As Contracts.IPlugin) Implements PrileTix.Contracts.INotifier.ResizeControls


  End Sub

  Public Property RibbonBarMinimized As Boolean Implements PrileTix.Contracts.INotifier.RibbonBarMinimized

  Public Sub SelectRibbonTab(ribbonTab As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.SelectRibbonTab


  End Sub

  Public Sub SelectNavbarPanel(navBarPanel As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.SelectNavbarPanel


  End Sub

  Public Sub ShowSettings(visible As Boolean) Implements PrileTix.Contracts.INotifier.ShowSettings


  End Sub

  Public Sub UpdateRegion(sender As Contracts.IPlugin, region As Contracts.IPlugin.UIRegion) Implements PrileTix.Contracts.INotifier.UpdateRegion


  End Sub

  Public Function CreateTabPage(sender As Contracts.IPlugin, name As String, caption As String, region As Contracts.IPlugin.UIRegion, control As Control, params() As Object) As Contracts.UIControl Implements PrileTix.Contracts.INotifier.CreateTabPage


    Return Nothing
  End Function

  Public Function ShowTabPage(sender As Contracts.IPlugin, tabPage As Contracts.UIControl, name As String, caption As String, region As Contracts.IPlugin.UIRegion, control As Control) As Contracts.UIControl Implements PrileTix.Contracts.INotifier.ShowTabPage


    Return Nothing
  End Function

  Public Sub SelectTabPage(tabPage As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.SelectTabPage


  End Sub

  Public Sub EnableAppMenuItem(item As Contracts.INotifier.AppMenuItem, enabled As Boolean) Implements PrileTix.Contracts.INotifier.EnableAppMenuItem


  End Sub

  Public Sub ShowAppMenuItem(item As Contracts.INotifier.AppMenuItem, visible As Boolean) Implements PrileTix.Contracts.INotifier.ShowAppMenuItem


  End Sub

  Public Sub ResetAppMenuItems() Implements PrileTix.Contracts.INotifier.ResetAppMenuItems


  End Sub

  Public Sub ClearRegion(region As Contracts.IPlugin.UIRegion) Implements PrileTix.Contracts.INotifier.ClearRegion


  End Sub

  Public Sub AddTabPage(tabPage As Contracts.UIControl) Implements PrileTix.Contracts.INotifier.AddTabPage


  End Sub

  ''' <summary>
  ''' Builds a working object from the delegates and arguments, passed straight into a new
  ''' BackgroundTask. Whether and when it runs is up to that class.
  ''' </summary>
  Public Function RunBackgroundWorker(worker As Contracts.IBackgroundTask.DoWork, terminator As Contracts.IBackgroundTask.Completed, ParamArray arguments() As Object) As Contracts.IBackgroundTask Implements PrileTix.Contracts.INotifier.RunBackgroundWorker
    Return New Contracts.BackgroundTask(worker, terminator, arguments)
  End Function

  Public Property HideNavBar As Boolean Implements PrileTix.Contracts.INotifier.HideNavBar

  ''' <summary>
  ''' ShowProtocols and ClearProtocols discard their input, so protocol output from plugins is not
  ''' displayed by this notifier.
  ''' </summary>
  Public Sub ShowProtocols(sender As Contracts.IPlugin, protocols As Contracts.IProtocols, hide As Boolean) Implements PrileTix.Contracts.INotifier.ShowProtocols


  End Sub

  Public Sub ClearProtocols(sender As Contracts.IPlugin) Implements PrileTix.Contracts.INotifier.ClearProtocols


  End Sub
End Class
