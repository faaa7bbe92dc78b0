' Acts as the INotifier bridge through which plugins drive the main window: tab pages, ribbon tabs
' and groups, nav bar panels, application menu items, status texts, dialogs, protocols and
' progress are all forwarded to the MainForm held in Owner, and most calls quietly do nothing or
' return Nothing while no owner is set. Progress runs in one of two modes: a single
' IProgressTrigger created by StartProgress, or an IProgressGroup that is active from
' StartProgressGroup until EndProgressGroup and reroutes StartProgress, SuccProgress and
' ClearProgress. Cancelling works through a KeyMessageFilter that is registered in the
' constructor. Its key handler is set by StartProgress and removed by ClearProgress, and
' SuccProgress reports the result. Option Compare Text makes every string comparison here
' case-insensitive, including the Select Case in DoAction and the page-name checks in
' UpdateRegion.
Option Compare Text

Imports log4net
Imports C1.Win.C1Command
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports ObjectFactory
Imports ObjectFactory.Contracts
Imports PrileTix.Contracts
Imports UIControls.Contracts
Imports System.Drawing

Public Class GUINotifier
  Implements INotifier

  ''' <summary>
  ''' Write-once owner window; while it is Nothing, most members below return early.
  ''' </summary>
  Private FOwner As MainForm = Nothing
  Private FFactory As IObjectFactory = Nothing
  ''' <summary>
  ''' Used to log a failed progress group resolution at debug level and unknown DoAction keys as
  ''' warnings.
  ''' </summary>
  Private FLogger As ILog = LogManager.GetLogger(GetType(GUINotifier))

  ''' <summary>
  ''' Registered with the application message loop at construction. Its key handler points to
  ''' HandelKeyEvent only between StartProgress and ClearProgress.
  ''' </summary>
  Private FMessageFilter As KeyMessageFilter = Nothing
  ''' <summary>
  ''' Lazily filled cache behind the Core property.
  ''' </summary>
  Private FCore As ICore = Nothing
  ''' <summary>
  ''' Bit flags that choose which input counts as a cancel request. StartProgress overwrites them
  ''' each time, and HandelKeyEvent tests each flag with And.
  ''' </summary>
  Private FCancelBy As INotifier.CancelBy = INotifier.CancelBy.F1TO12
  ''' <summary>
  ''' Latched cancel request: once True, it stays True until ClearProgress resets it. SuccProgress
  ''' hands it back to the caller.
  ''' </summary>
  Private FCancelPressed As Boolean = False
  ''' <summary>
  ''' Non-Nothing while a standalone progress is running. A second StartProgress is ignored until
  ''' ClearProgress drops it.
  ''' </summary>
  Private FProgressTrigger As IProgressTrigger = Nothing
  ''' <summary>
  ''' Non-Nothing between StartProgressGroup and EndProgressGroup. While set, the progress methods
  ''' use the group path instead of FProgressTrigger.
  ''' </summary>
  Private FProgressGroup As IProgressGroup = Nothing

  ''' <summary>
  ''' Stores the factory used for lazy resolution and installs the key filter at once, so keys are
  ''' observed before any progress starts.
  ''' </summary>
  Public Sub New(ByVal factory As IObjectFactory)
    MyBase.New()
    Try
      FFactory = factory

      FMessageFilter = New KeyMessageFilter
      System.Windows.Forms.Application.AddMessageFilter(FMessageFilter)
    Catch err As Exception
      Throw
    End Try
  End Sub

  Public Property Owner As MainForm
    Get
      Return FOwner
    End Get
    Set(ByVal value As MainForm)
      ' Only the first assignment sticks, so the owner cannot be replaced or cleared once it is
      ' set.
      If FOwner Is Nothing Then
        FOwner = value
      End If
    End Set
  End Property

  Public ReadOnly Property Core As ICore Implements INotifier.Core
    Get
      ' Resolved on first read. If the factory throws, nothing is cached and the next read tries
      ' again.
      If FCore Is Nothing Then
        FCore = FFactory.Resolve(Of ICore)(CoreKeys.Contracts_ICore)
      End If
      Return FCore
    End Get
  End Property

  Public Function CreateTabPage(sender As IPlugin, name As String, caption As String, region As IPlugin.UIRegion,
                                control As Control, params() As Object) As UIControl Implements INotifier.CreateTabPage
    Try
      ' The wrapper's Name is used for the docking page, and the page becomes the wrapper's
      ' Control.
      If FOwner Is Nothing Then Return Nothing

      Dim ui As New UIControl(name, caption)
      Dim pg As C1DockingTabPage = FOwner.CreateDockingPage(ui.Name, caption, control)
      ui.Control = pg
      Dim setupForm As Boolean = Core.Settings.All.LoadOrDefault(Of Boolean)(name & ty_ConfigManager.Show, False)

      ' MainRibbon pages go to the top docking tab, ContextRibbon pages to the right one and
      ' Window pages to the bottom one. Any other region leaves the page unattached but still
      ' tagged.
      Select Case region
        Case IPlugin.UIRegion.MainRibbon
          FOwner.GetTopTab().TabPages.Add(pg)
        Case IPlugin.UIRegion.ContextRibbon
          FOwner.GetRightTab().TabPages.Add(pg)
        Case IPlugin.UIRegion.Window
          FOwner.GetBottomTab().TabPages.Add(pg)
      End Select

      ' The region stored in Tag is read back by UpdateRegion to decide where a plugin page
      ' belongs.
      pg.Tag = region
      Return ui
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Works like CreateTabPage but reuses the caller's wrapper, replacing its Control with a freshly
  ''' created docking page.
  ''' </summary>
  Public Function ShowTabPage(sender As IPlugin, tabPage As UIControl, name As String, caption As String, region As IPlugin.UIRegion, control As Control) As UIControl Implements INotifier.ShowTabPage
    Try
      If FOwner Is Nothing Then Return Nothing

      Dim pg As C1DockingTabPage = FOwner.CreateDockingPage(tabPage.Name, caption, control)
      tabPage.Control = pg
      Dim setupForm As Boolean = Core.Settings.All.LoadOrDefault(Of Boolean)(name & ty_ConfigManager.Show, False)

      Select Case region
        Case IPlugin.UIRegion.MainRibbon
          FOwner.GetTopTab().TabPages.Add(pg)
        Case IPlugin.UIRegion.ContextRibbon
          FOwner.GetRightTab().TabPages.Add(pg)
        Case IPlugin.UIRegion.Window
          FOwner.GetBottomTab().TabPages.Add(pg)
      End Select

      pg.Tag = region
      Return tabPage
    Catch
      Throw
    End Try
  End Function

  Public Sub SelectTabPage(tabPage As UIControl) Implements INotifier.SelectTabPage
    Try
      If FOwner Is Nothing Then Return
      FOwner.SelectTabPage(tabPage)
    Catch
      Throw
    End Try
  End Sub

  Public Function AddNavBarPanel(sender As IPlugin, caption As String, control As Control, Optional image As Image = Nothing, Optional smallImage As Image = Nothing) As UIControl Implements INotifier.AddNavBarPanel
    Try
      If FOwner Is Nothing Then Return Nothing

      ' The wrapper is named from the plugin, e.g. a plugin named Import yields
      ' "NavBarPanel_Import". A Nothing sender throws here.
      Dim pnl = New UIControl("NavBarPanel_" & sender.Name, caption)
      pnl.Control = FOwner.AddNavBarPanel(sender, caption, control, image, smallImage)

      Return pnl
    Catch
      Throw
    End Try
  End Function

  Public Sub RemoveTabPage(sender As IPlugin, region As IPlugin.UIRegion, name As String) Implements INotifier.RemoveTabPage
    Try
      If FOwner Is Nothing Then Return
      FOwner.CloseTabPage(region, name)
    Catch
      Throw
    End Try
  End Sub

  Public WriteOnly Property ShowApplicationMenu() As Boolean Implements INotifier.ShowApplicationMenu
    Set(ByVal value As Boolean)
      Try
        If FOwner Is Nothing Then Return
        FOwner.ShowApplicationMenu(value)
      Catch
        Throw
      End Try
    End Set
  End Property

  Public Sub ShowRegion(sender As IPlugin, region As IPlugin.UIRegion, visible As Boolean, Optional showTabs As Boolean = True, Optional size As Integer = -1) Implements INotifier.ShowRegion
    Try
      If FOwner Is Nothing Then Return
      FOwner.ShowRegion(region, visible, showTabs, size)
    Catch
      Throw
    End Try
  End Sub

  Public Sub ShowRibbonTab(sender As IPlugin, ribbonTab As Control, visible As Boolean) Implements INotifier.ShowRibbonTab
  End Sub

  Public WriteOnly Property ShowShortCutBar As Boolean Implements INotifier.ShowShortCutBar
    Set(ByVal value As Boolean)
      Try
        If FOwner Is Nothing Then Return
        FOwner.ShowShortCutBar(value)
      Catch
        Throw
      End Try
    End Set
  End Property

  ''' <summary>
  ''' The background task runs through the owner, so without an owner the worker is not started at
  ''' all.
  ''' </summary>
  Public Sub StartAutoProgress(sender As IPlugin, worker As IBackgroundTask.DoWork, terminator As IBackgroundTask.Completed,
                               arguments() As Object, Optional statusText As String = "", Optional showWaitCursor As Boolean = False,
                               Optional cancelRequestMessage As String = "") Implements INotifier.StartAutoProgress
    Try
      If FOwner Is Nothing Then Return
      FOwner.RunBackgroundTask(sender, worker, terminator, arguments, statusText, showWaitCursor, cancelRequestMessage)
    Catch
      Throw
    End Try
  End Sub

  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer) Implements INotifier.StartProgressGroup
    ' Defaults: step 1, no shared status text and no distribution.
    StartProgressGroup(sender, countOfProgressbarsInGroup, 1, String.Empty)
  End Sub

  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer) Implements INotifier.StartProgressGroup
    StartProgressGroup(sender, countOfProgressbarsInGroup, progressStep, String.Empty)
  End Sub

  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer, statusText As String) Implements INotifier.StartProgressGroup
    ' Passes Nothing for the distribution so that SetGroupDistribution is skipped. Calling the
    ' ParamArray overload directly with no extra values passes an empty array instead.
    StartProgressGroup(sender, countOfProgressbarsInGroup, progressStep, statusText, Nothing)
  End Sub

  Public Sub StartProgressGroup(sender As IPlugin, countOfProgressbarsInGroup As Integer, progressStep As Integer, statusText As String,  ParamArray groupDistribution() As Integer) Implements INotifier.StartProgressGroup
    ' A resolution failure is only logged here; the calls after the Try still run against whatever
    ' FProgressGroup then holds.
    Try
      FProgressGroup = FFactory.Resolve(Of IProgressGroup)(ty_ConfigManager.Contracts_IProgressGroup)
    Catch e As Exception
      FLogger.Debug(e)
    End Try

    FProgressGroup.Init(countOfProgressbarsInGroup, progressStep, statusText)
    ' An empty status text lets each sub-progress show its own text. For example, "" gives True,
    ' while "Loading" gives False and keeps the group text.
    FProgressGroup.AllowIndividualStatusText=(statusText.Length = 0)
    If groupDistribution IsNot nothing Then FProgressGroup.SetGroupDistribution(groupDistribution)

    ' AddressOf binds each event to the OnNextProgress overload that matches that event's delegate
    ' signature. These handlers stay attached until EndProgressGroup removes them, so the two
    ' calls should be paired.
    AddHandler FProgressGroup.StartProgress, AddressOf OnNextProgress
    AddHandler FProgressGroup.SuccProgress, AddressOf OnNextProgress
    AddHandler FProgressGroup.ClearProgress, AddressOf ClearProgressGroup
  End Sub

  ''' <summary>
  ''' Detaching the handlers and dropping the group sends the next StartProgress back to the
  ''' standalone trigger path. It resets neither the owner's bar nor the key handler.
  ''' </summary>
  Sub EndProgressGroup(sender As IPlugin) Implements INotifier.EndProgressGroup
    If FProgressGroup IsNot Nothing Then
      RemoveHandler FProgressGroup.ClearProgress, AddressOf ClearProgressGroup
      RemoveHandler FProgressGroup.SuccProgress, AddressOf OnNextProgress
      RemoveHandler FProgressGroup.StartProgress, AddressOf OnNextProgress
    End If
    FProgressGroup = Nothing
  End Sub

  Public Sub StartProgress(sender As IPlugin, maxValue As Integer, [step] As Integer, canCancelBy As INotifier.CancelBy,
                           statusText As String, showPercent As Boolean, showWaitCursor As Boolean, cancelRequestMessage As String) _
                           Implements INotifier.StartProgress
    Try
      ' Standalone mode: the trigger counts from 0 to maxValue in steps of step, and its
      ' ProgressStep events move the owner's bar.
      If FProgressGroup Is Nothing Then
        If FProgressTrigger IsNot Nothing Then Return

        FProgressTrigger = FFactory.Resolve(Of IProgressTrigger)(ty_ConfigManager.Contracts_IProgressTrigger, 0, maxValue, [step])
        AddHandler FProgressTrigger.ProgressStep, AddressOf OnNextProgress
        FMessageFilter.SetKeyHandler(AddressOf HandelKeyEvent)
        FCancelBy = canCancelBy
        ' Without an owner, the trigger and key watching are still set up, but no bar is shown.
        If FOwner Is Nothing Then Return

        FOwner.BeginProgress(maxValue, [step], canCancelBy, statusText, showPercent, showWaitCursor, cancelRequestMessage)
      Else
        ' Group mode: only maxValue and statusText go to the next group. The step, percent,
        ' wait-cursor and cancel-message arguments are not used on this path.
        FProgressGroup.StartNextGroup(maxValue, statusText)
        FMessageFilter.SetKeyHandler(AddressOf HandelKeyEvent)
        FCancelBy = canCancelBy
      End If
    Catch
      Throw
    End Try
  End Sub

  Public Sub ClearProgress(sender As IPlugin) Implements INotifier.ClearProgress
    Try
      ' In group mode the bar reset is left to the group's ClearProgress event, which reaches
      ' ClearProgressGroup. Only the key handler and the cancel latch are reset here.
      If FProgressGroup Is Nothing Then
        If FOwner IsNot Nothing Then
          FOwner.ResetProgress()
        End If

        If FProgressTrigger IsNot Nothing Then
          ' Dropping the trigger is what allows the next StartProgress to create a new one.
          RemoveHandler FProgressTrigger.ProgressStep, AddressOf OnNextProgress
          FProgressTrigger = Nothing
        End If
      End If

      FMessageFilter.SetKeyHandler(Nothing)
      FCancelPressed = False
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Each enabled flag ORs its own test into the latch, so a key never clears an earlier cancel.
  ''' For example, with FCancelBy = ESC only, pressing Escape sets the latch and no other key
  ''' changes it. The F1TO12 flag enables the KeyboardState.IsNonMouseKey test and OTHER enables
  ''' KeyboardState.IsMouseButton.
  ''' </summary>
  Private Sub HandelKeyEvent(key As Keys)
    Try
      If FCancelBy And INotifier.CancelBy.ESC Then
        FCancelPressed = FCancelPressed Or key = Keys.Escape
      End If
      If FCancelBy And INotifier.CancelBy.F1TO12 Then
        FCancelPressed = FCancelPressed Or KeyboardState.IsNonMouseKey(key)
      End If
      If FCancelBy And INotifier.CancelBy.OTHER Then
        FCancelPressed = FCancelPressed Or KeyboardState.IsMouseButton(key)
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Moves the bar and shows the group's current status text. It reads FProgressGroup and FOwner
  ''' without checking either, and ignores the cancel value returned by the owner.
  ''' </summary>
  Private Sub OnNextProgress(value As Integer)
    Dim cancel As Boolean
    FOwner.UpdateProgressValue(value, cancel)
    FOwner.SetStatusText(FProgressGroup.CurrentGroupStatusText)
  End Sub

  ''' <summary>
  ''' Restarts the owner's bar with fixed settings: range 100, step 1, Esc cancel, percent and wait
  ''' cursor shown, and no text.
  ''' </summary>
  Private Sub OnNextProgress()
    FOwner.BeginProgress(100,1 , INotifier.CancelBy.ESC, String.Empty, True, True, String.Empty)
  End Sub

  Private Sub ClearProgressGroup()
    FOwner.ResetProgress()
  End Sub

  Public Sub SuccProgress(sender As IPlugin, ByRef cancel As Boolean) Implements INotifier.SuccProgress
    Try
      ' Advances whichever progress source is active. With neither a group nor a trigger present,
      ' only the cancel latch is reported.
      If FProgressGroup Is Nothing Then
        If FProgressTrigger IsNot Nothing Then
          FProgressTrigger.SuccProgress()
        End If
      Else
        FProgressGroup.ReportProgress()
      End If

      cancel = FCancelPressed

      ' Clearing on cancel resets the latch, so a cancel is reported once. For example, after
      ' Escape with ESC enabled, the next call returns True and stops the standalone progress, and
      ' later calls return False.
      If cancel Then
        ClearProgress(sender)
      End If
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the one-argument overload, this one checks for an owner and passes the owner's cancel
  ''' answer back to whoever raised the event.
  ''' </summary>
  Private Sub OnNextProgress(value As Integer, ByRef cancel As Boolean)
    If FOwner Is Nothing Then Return
    FOwner.UpdateProgressValue(value, cancel)
  End Sub

  Public WriteOnly Property StatusText As String Implements INotifier.StatusText
    Set(ByVal value As String)
      Try
        If FOwner Is Nothing Then Return
        FOwner.SetStatusText(value)
      Catch
        Throw
      End Try
    End Set
  End Property

  ''' <summary>
  ''' The second status text goes to the owner's progress text, not to its status text.
  ''' </summary>
  Public WriteOnly Property StatusText2 As String Implements INotifier.StatusText2
    Set(ByVal value As String)
      Try
        If FOwner Is Nothing Then Return
        FOwner.SetProgressText(value)
      Catch
        Throw
      End Try
    End Set
  End Property

  Public Function DoAction(sender As Object, actionKey As String, ParamArray params() As Object) As Object Implements INotifier.DoAction
    Try
      ' Lowercasing does not change matching here, because Option Compare Text already compares
      ' case-insensitively. A Nothing key throws.
      Dim method As String = actionKey.ToLower
      Select Case method
        Case My.ty_Actions.Close_Timeout_Dialog
          ApplicationHost.GetForms().GetTimeoutDialog().Visible = False

          Return Nothing

        Case My.ty_Actions.Enable_Ribbontab
          ' Uses FOwner without a Nothing check, unlike most members.
          FOwner.EnablePlugin(sender, params(0))
          Return Nothing

        Case My.ty_Actions.Open_File_Dialog
          ' The title is read before the Nothing check on params, so this action needs at least
          ' two parameters. A third, optional parameter is passed on as idx.
          Dim title As String = params(0)
          Dim dlg = New MessageDialog()
          Dim fltr = String.Empty
          Dim idx = Nothing
          If params IsNot Nothing Then
            fltr = params(1).ToString
            If params.Count > 2 Then
              idx = params(2)
            End If
          End If
          dlg.ShowMessage(FOwner, title, fltr, idx)
          ' The dialog's note is the action's result; every other action returns Nothing.
          Return dlg.GetNote()
        Case My.ty_Actions.ExportLog
          ' Whatever Core.EnableLogfile returns is shown as progress text.
          FOwner.SetProgressText(Me.Core.EnableLogfile)
          Return Nothing
        Case My.ty_Actions.CheckOptions
          If params IsNot Nothing AndAlso params.Count > 0 Then
            Dim checkDb As Boolean = true
            ' Boolean.TryParse sets its result to False when parsing fails, so the True default
            ' never survives a bad value. For example, "yes" gives False and "True" gives True.
            Boolean.TryParse( params(0), checkDb)
            FOwner.SetRibbonEnabled(checkDb)
          End If
          Return Nothing
        Case Else
          ' Unknown keys are only logged and yield Nothing.
          FLogger.Warn("TODO:doAction('" & actionKey & "')")
          Return Nothing
      End Select
    Catch
      Throw
    End Try
  End Function

  Public Function SelectedLanguage() As String Implements INotifier.SelectedLanguage
    Try
      ' Any failure, including failure to resolve Core, yields the fallback key instead of an
      ' exception.
      Return Core.SelectedLanguage
    Catch
      Return "g_no_selected_language"
    End Try
  End Function

  Public Function MsgText(Key As String, text As String, ParamArray params() As Object) As String Implements INotifier.MsgText
    Try
      ' Falls back to the raw key when Core cannot produce the text.
      Return Core.MsgText(Key, Text, params)
    Catch
      Return Key
    End Try
  End Function

  ''' <summary>
  ''' ShowTaskDialog
  ''' </summary>
  ''' <param name="title">title of dialogbox</param>
  ''' <param name="mainInstruction">main instruction</param>
  ''' <param name="content">common content</param>
  ''' <param name="expandedInformation">expanded info. aviable on expand button</param>
  ''' <param name="expandedControltext">caption of expand button</param>
  ''' <param name="footerText">common footer</param>
  ''' <param name="commonButtons">common buttons (Yes, no cancel, retry, close ...)</param>
  ''' <param name="commonIcon">icon from system</param>
  ''' <param name="footerIcon">footer icon</param>
  ''' <param name="checkBoxText">display checkbox</param>
  ''' <param name="radioButtons">display radiobuttons, lines as array</param>
  ''' <param name="customButtons">use customButtons, lines as array: title\r\ntitle</param>
  ''' <returns>the Result</returns>
  Public Function ShowTaskDialog(title As String, mainInstruction As String, content As String, Optional expandedInformation As String = "",
                                 Optional expandedControltext As String = "", Optional footerText As String = "",
                                 Optional commonButtons As INotifier.TaskDialogButtons = 0,
                                 Optional commonIcon As INotifier.TaskDialogIcons = 0, Optional footerIcon As INotifier.TaskDialogIcons = 0,
                                 Optional checkBoxText As String = "", Optional radioButtons As String = "",
                                 Optional customButtons As String = "") As INotifier.TaskDialogResults Implements INotifier.ShowTaskDialog
    Try
      ' Unlike MsgText, dialog failures propagate to the caller.
      Return NotificationDialogs.ShowTaskDialog(title, mainInstruction, content, expandedInformation, expandedControltext, footerText, commonButtons, commonIcon,
                                footerIcon, checkBoxText, radioButtons, customButtons)
    Catch
      Throw
    End Try
  End Function

  Public Function ShowMessageBox(message As String, mainInstruction As String, commonButtons As INotifier.TaskDialogButtons,
                                 commonIcon As INotifier.TaskDialogIcons) As INotifier.TaskDialogResult Implements INotifier.ShowMessageBox
    Try
      Return NotificationDialogs.ShowMessage(message, mainInstruction, commonButtons, commonIcon)
    Catch
      Throw
    End Try
  End Function

  Public Sub AddRibbonGroup(sender As IPlugin, ribbonTab As UIControl, ribbonGroup As UIControl) Implements INotifier.AddRibbonGroup
    Try
      If FOwner Is Nothing Then Return

      ' The tab is found by the wrapper's Name. If the lookup gives Nothing, the group is silently
      ' not added.
      Dim rtab As RibbonTab = FOwner.Ribbon.Tabs(ribbonTab.Name)

      If rtab IsNot Nothing Then
        ' The wrapper's Control must be a RibbonGroup, otherwise DirectCast throws. Its Name and
        ' Text are taken from the wrapper after the group is added.
        Dim index = rtab.Groups.Add(DirectCast(ribbonGroup.Control, RibbonGroup))
        rtab.Groups(index).Name = ribbonGroup.Name
        rtab.Groups(index).Text = ribbonGroup.Caption
      End If
    Catch
      Throw
    End Try
  End Sub

  Public Function CreateRibbonTab(sender As IPlugin, caption As String) As UIControl Implements INotifier.CreateRibbonTab
    Try
      If FOwner Is Nothing Then
        Return Nothing
      End If

      ' Named from the plugin, e.g. "RibbonTab_Import" for a plugin named Import.
      Dim rtab As New UIControl("RibbonTab_" & sender.Name, caption)
      rtab.Control = FOwner.CreateRibbonTab(sender, caption)
      Return rtab
    Catch
      Throw
    End Try
  End Function

  Public Sub AddRibbonTab(ribbonTab As UIControl) Implements INotifier.AddRibbonTab
    Try
      If FOwner Is Nothing Then Return
      FOwner.AddRibbonTab(ribbonTab)
    Catch
      Throw
    End Try
  End Sub

  Public Sub ClearRibbonTabs() Implements INotifier.ClearRibbonTabs
    Try
      If FOwner Is Nothing Then Return
      ' Clears every tab in the ribbon, not just the plugin tabs.
      FOwner.Ribbon.Tabs.Clear()
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Must be paired with EndUpdate; neither call guards against exceptions.
  ''' </summary>
  Public Sub BeginUpdate() Implements INotifier.BeginUpdate
    If FOwner Is Nothing Then Return
    FOwner.BeginUpdate()
  End Sub

  Public Sub EndUpdate() Implements INotifier.EndUpdate
    If FOwner Is Nothing Then Return
    FOwner.EndUpdate()
  End Sub

  Public Sub CloseTabPage(tabPage As UIControl) Implements INotifier.CloseTabPage
    Try
      ' A wrapper without a Control is ignored.
      If FOwner Is Nothing OrElse tabPage.Control Is Nothing Then Return

      ' The Control must be a C1DockingTabPage. A page with no parent casts to Nothing and is left
      ' open.
      Dim tp = DirectCast(tabPage.Control, C1DockingTabPage)
      Dim dt = DirectCast(tp.Parent, C1DockingTab)
      If dt IsNot Nothing Then
        dt.Close(tp)
      End If
    Catch
      Throw
    End Try
  End Sub

  Public Property NavBarWidth As Integer Implements INotifier.NavBarWidth
    Get
      ' Reads 0 while no owner is set.
      If FOwner Is Nothing Then Return 0
      Return FOwner.GetNavBarControl().Width
    End Get
    Set(value As Integer)
      If FOwner Is Nothing Then Return
      FOwner.GetNavBarControl().Width = value
    End Set
  End Property

  Public Sub ResizeControls(sender As IPlugin) Implements INotifier.ResizeControls
    Try
      If FOwner Is Nothing Then Return

    Catch
      Throw
    End Try
  End Sub

  Public Property RibbonBarMinimized As Boolean Implements INotifier.RibbonBarMinimized

  Public Sub SelectRibbonTab(ribbonTab As UIControl) Implements INotifier.SelectRibbonTab
    Try
      Dim parts = ribbonTab.Name.Split("_"c)
      Dim pName = parts(0)
      ' The cast runs before the owner check, so a Control that is not a RibbonTab throws even
      ' without an owner. Selection uses the ribbon tab's own Name, not the wrapper's.
      Dim objReturnValue = DirectCast(ribbonTab.Control, RibbonTab)
      If FOwner Is Nothing Then Return

      FOwner.Ribbon.Tabs(objReturnValue.Name).Selected = True
    Catch
      Throw
    End Try
  End Sub

  Public Sub SelectNavbarPanel(navBarPanel As UIControl) Implements INotifier.SelectNavbarPanel
    Try
      If FOwner Is Nothing Then Return

      For Each pnl As C1NavBarPanel In FOwner.GetNavBarControl().Panels
        ' Matches panels by reference. If nothing matches, the current selection stays as it is.
        If pnl Is DirectCast(navBarPanel.Control, C1NavBarPanel) Then
          FOwner.GetNavBarControl().SelectedButton = pnl.Button
          Exit For
        End If
      Next
    Catch
      Throw
    End Try
  End Sub

  Public Sub ShowSettings(visible As Boolean) Implements INotifier.ShowSettings
    Try
      If FOwner Is Nothing Then Return

    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds one docking region from the sender's pages. FOwner is not checked, and any region
  ''' other than the three listed exits without change.
  ''' </summary>
  Public Sub UpdateRegion(sender As IPlugin, region As IPlugin.UIRegion) Implements INotifier.UpdateRegion
    Try
      Dim dTab As C1DockingTab = Nothing

      Select Case region
        Case IPlugin.UIRegion.MainRibbon
          dTab = FOwner.GetTopTab()
        Case IPlugin.UIRegion.ContextRibbon
          dTab = FOwner.GetRightTab()
        Case IPlugin.UIRegion.Window
          dTab = FOwner.GetBottomTab()
      End Select

      If dTab Is Nothing Then Exit Sub

      If region = IPlugin.UIRegion.Window Then
        ' Iterating backwards keeps indices valid while pages are removed. In the bottom tab, the
        ' page named pgProtocol is kept.
        For i As Integer = dTab.TabPages.Count - 1 To 0 Step -1
          Dim tab As C1DockingTabPage = dTab.TabPages(i)
          If tab.Name = "pgProtocol" Then Continue For
          dTab.TabPages.Remove(tab)
        Next
      ElseIf region = IPlugin.UIRegion.MainRibbon Then
        ' In the top tab, the page named pgPlugins survives the rebuild.
        For i As Integer = dTab.TabPages.Count - 1 To 0 Step -1
          Dim tab As C1DockingTabPage = dTab.TabPages(i)
          If tab.Name = "pgPlugins" Then Continue For
          dTab.TabPages.Remove(tab)
        Next
      Else
        ' The right-hand context region is emptied completely.
        dTab.TabPages.Clear()
      End If

      ' Only the first of the sender's docking pages tagged with this region is re-added, because
      ' of Exit For. The type is recognised by name.
      For Each pair As KeyValuePair(Of String, UIControl) In sender.UIControls
        If pair.Value.Control IsNot Nothing Then
          If pair.Value.Control.GetType.Name = "C1DockingTabPage" Then
            Dim pageIsRegion As IPlugin.UIRegion = CInt(pair.Value.Control.Tag)

            If pageIsRegion = region Then
              dTab.TabPages.Add(pair.Value.Control)
              Exit For
            End If
          End If
        End If
      Next

      ' The region is shown only if it ended up with at least one page.
      ShowRegion(sender, region, dTab.TabPages.Count > 0)
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Schaltet ein Element im Applikationsmenü aus oder ein oder einebloc
  ''' </summary>
  ''' <param name="item">anzuzeigendes Element</param>
  ''' <param name="enabled">anzuzeigender oder versteckender Zustand</param>
  Public Sub EnableAppMenuItem(item As INotifier.AppMenuItem, enabled As Boolean) Implements INotifier.EnableAppMenuItem
    Try
      Dim ribbonApplicationMenu As RibbonApplicationMenu = FOwner.ApplicationMenu
      ' Each item maps to a fixed LeftPaneItems position (2, 3, 4, 6, 7, 8, 10, 12). Positions 0,
      ' 1, 5, 9 and 11 are never touched, and any other item value does nothing.
      Select Case item
        Case INotifier.AppMenuItem.Ribbonmimimize
          ribbonApplicationMenu.LeftPaneItems.Item(2).Enabled = enabled

        Case INotifier.AppMenuItem.SaveLayout
          ribbonApplicationMenu.LeftPaneItems.Item(3).Enabled = enabled

        Case INotifier.AppMenuItem.RestoreLayout
          ribbonApplicationMenu.LeftPaneItems.Item(4).Enabled = enabled

        Case INotifier.AppMenuItem.Navbar
          ribbonApplicationMenu.LeftPaneItems.Item(6).Enabled = enabled

        Case INotifier.AppMenuItem.ShowPath
          ribbonApplicationMenu.LeftPaneItems.Item(7).Enabled = enabled

        Case INotifier.AppMenuItem.CheckOptions
          ribbonApplicationMenu.LeftPaneItems.Item(8).Enabled = enabled

        Case INotifier.AppMenuItem.OptionEditor
          ribbonApplicationMenu.LeftPaneItems.Item(10).Enabled = enabled

        Case INotifier.AppMenuItem.AboutBox
          ribbonApplicationMenu.LeftPaneItems.Item(12).Enabled = enabled

      End Select
      ribbonApplicationMenu = Nothing
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Zeigt einen Punkt aus dem App Menü an oder versteckt Ihn
  ''' </summary>
  ''' <param name="item">anzuzeigendes oder versteckendes Element</param>
  ''' <param name="visible">darstellen oder verbergen</param>
  Public Sub ShowAppMenuItem(item As INotifier.AppMenuItem, visible As Boolean) Implements INotifier.ShowAppMenuItem
    Try
      Dim ribbonApplicationMenu As RibbonApplicationMenu = FOwner.ApplicationMenu
      ' Uses the same index mapping as EnableAppMenuItem, but toggles Visible instead of Enabled.
      Select Case item
        Case INotifier.AppMenuItem.Ribbonmimimize
          ribbonApplicationMenu.LeftPaneItems.Item(2).Visible = visible

        Case INotifier.AppMenuItem.SaveLayout
          ribbonApplicationMenu.LeftPaneItems.Item(3).Visible = visible

        Case INotifier.AppMenuItem.RestoreLayout
          ribbonApplicationMenu.LeftPaneItems.Item(4).Visible = visible

        Case INotifier.AppMenuItem.Navbar
          ribbonApplicationMenu.LeftPaneItems.Item(6).Visible = visible

        Case INotifier.AppMenuItem.ShowPath
          ribbonApplicationMenu.LeftPaneItems.Item(7).Visible = visible

        Case INotifier.AppMenuItem.CheckOptions
          ribbonApplicationMenu.LeftPaneItems.Item(8).Visible = visible

        Case INotifier.AppMenuItem.OptionEditor
          ribbonApplicationMenu.LeftPaneItems.Item(10).Visible = visible

        Case INotifier.AppMenuItem.AboutBox
          ribbonApplicationMenu.LeftPaneItems.Item(12).Visible = visible

      End Select

      ribbonApplicationMenu = Nothing
    Catch
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Setzen aller Items im Menü auf Ihre Ausgangswerte
  ''' </summary>
  Public Sub ResetAppMenuItems() Implements INotifier.ResetAppMenuItems
    Try
      ' Casts 0 through 7 to the enum; any value that matches none of the Case labels has no
      ' effect.
      For i As INotifier.AppMenuItem = 0 To 7
        EnableAppMenuItem(i,True)
        ShowAppMenuItem(i, True)
      Next

    Catch
      Throw
    End Try
  End Sub

  Public Sub ClearRegion(region As IPlugin.UIRegion) Implements INotifier.ClearRegion
    ' Unlike most members, this one and AddTabPage do not check for an owner.
    FOwner.ClearRegionPages(region)
  End Sub

  Public Sub AddTabPage(tabPage As UIControl) Implements INotifier.AddTabPage
    FOwner.AddTabPage(tabPage)
  End Sub

  Public Function RunBackgroundWorker(worker As IBackgroundTask.DoWork, terminator As IBackgroundTask.Completed,
                                   ParamArray arguments() As Object) As IBackgroundTask Implements INotifier.RunBackgroundWorker
    ' Only constructs the task. Unlike StartAutoProgress, it does not go through the owner or its
    ' progress display.
    Return New PrileTix.Contracts.BackgroundTask(worker, terminator, arguments)
  End Function

  ''' <summary>
  ''' Gets or sets if the NavBar is hidden
  ''' </summary>
  Public Property HideNavBar As Boolean Implements INotifier.HideNavBar
    Get
      ' Neither accessor checks for an owner.
      Return FOwner.HideNavBar
    End Get

    Set(value As Boolean)
      FOwner.HideNavBar = value
    End Set
  End Property

  Public Sub ShowProtocols(sender As IPlugin, protocols As IProtocols, hide As Boolean) Implements INotifier.ShowProtocols
    Try
      Dim msgCount = 0
      ' An empty collection leaves AutoHiding unchanged.
      If protocols.Count > 0 Then
        For Each keyValue As KeyValuePair(Of String, IProtocol) In protocols.Items
          Dim protocol = keyValue.Value

          ' Only protocols that implement INotifications and hold messages are shown. For example,
          ' protocols with 3 and 0 messages and hide False show one protocol, give msgCount 3 and
          ' turn AutoHiding off.
          If TypeOf protocol Is INotifications AndAlso protocol.Count(IProtocol.MsgRegion.msgr_Protocol) > 0 Then
            FOwner._optionsTree.ShowProtocol2(protocol)
            msgCount += protocol.Count(IProtocol.MsgRegion.msgr_Protocol)
          End If
        Next
        FOwner.GetBottomTab().AutoHiding = (hide Or msgCount = 0)
      End If
    Catch
      Throw
    End Try
  End Sub

  Public Sub ClearProtocols(sender As IPlugin) Implements INotifier.ClearProtocols
    Try
      ' Clears every protocol in the options tree, whichever plugin is passed as sender.
      FOwner._optionsTree.ClearAllProtocols()
    Catch
      Throw
    End Try
  End Sub
End Class
