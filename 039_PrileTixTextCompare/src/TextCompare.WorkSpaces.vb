' Runs the text-comparison workspaces of the plugin: it builds a workspace control and tab page
' for each new comparison, loads the two selected files, compares them and shows the result. It
' also answers the host's file-open, ribbon-tab, tab-page and tab-closing events, and has save and
' project hooks that only log or throw. Workspaces sit in a dictionary keyed by tab page name, and
' compare units sit in a second dictionary keyed by their own names. Both are tied to one
' "current" workspace that is set with SetWorkSpace and read with RetrieveWorkSpace, and that
' CurrentSettings follows. A workspace has to be registered as a tab before its files are loaded,
' compared and visualized, because every later step reads the current workspace back.
Imports System.IO
Imports System.Windows.Forms
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.TextCompare.Controls
Imports ObjectFactory.Contracts
Imports UIControls.Contracts
Imports UIControls.Contracts.Extensions
Imports IProtocol = PrileTix.TextCompare.Contracts.IProtocol
Imports ISettings = PrileTix.Compare.Contracts.ISettings

Partial Public Class TextCompare
    Inherits PluginBase

#Region "private Members"

#End Region

#Region "private Methods"

    ''' <summary>
    ''' Does nothing but log when IsNew is False. Otherwise it creates and registers the workspace,
    ''' then runs load, compare, visualize and navigation update in that order, each step reading
    ''' the current workspace. FileList must already hold at least two entries, since indices 0 and
    ''' 1 are read unguarded.
    ''' </summary>
    Private Sub StartComparison(ByVal IsNew As Boolean, ByVal UC As ICompareUnit)

        Try

            If IsNew = True Then

                ' The wait cursor is set only here; this method never restores it.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim NewWorkSpace As ctrlWorkSpace

                ' The first guess is Name plus count + 1, e.g. two open workspaces give Name_Workspace_3 (the form the tab lookups read);
                ' the overload below replaces it from the last existing key when any exist.
                Dim NewWorkSpaceName As String = String.Concat(Me.Name, "_Workspace_", (GetWorkSpaces().Count + 1).ToString)
                NewWorkSpaceName = GenerateUniqueUnitKey(NewWorkSpaceName, GetWorkSpaces())

                ' The number at the end of the unique name becomes the caption suffix, so the
                ' caption matches the key even when the uniqueness loop skipped numbers.
                Dim WorksCount As Integer = ParseTrailingIndex(NewWorkSpaceName)
                NewWorkSpace = New ctrlWorkSpace(Me.Factory, CType(Me, IPlugin), _rgTextCompare, UC, _protocolView)
                NewWorkSpace.Name = NewWorkSpaceName
                ' The new control must be current before the next line, because RetrieveWorkSpace
                ' is the object the selection handler is attached to.
                SetWorkSpace(CType(NewWorkSpace, Contracts.IWorkSpace))

                AddHandler RetrieveWorkSpace().ResultSelectionChanged, AddressOf ResultSelectionChanged

                ' MsgText supplies a localized caption prefix, falling back to "Title", so the tab
                ' caption reads, for example, "Title3".
                Dim TabPagePrefix As String = MsgText("Message", "Title")
                Dim WorkSpace As Contracts.IWorkSpace = RetrieveWorkSpace()
                Dim WorkSpaces As IDictionary(Of String, Contracts.IWorkSpace) = GetWorkSpaces()
                ' Adding the tab also stores the workspace in the dictionary under its Name and
                ' sets its 1-based Index from the new dictionary count.
                AddWorkSpaceTabPage(TabPagePrefix, WorkSpace, WorkSpaces, WorksCount, IPlugin.UIRegion.TextCompareRight)
                CreateDefaultReplacements(_leftValues)
                SetWorkSpace(WorkSpace)

                ' The right-hand region has to be visible before the list views are filled into
                ' it.
                ShowRegion(CType(Me, IPlugin), IPlugin.UIRegion.TextCompareRight, True, True, -1)
                If HasWorkSpace() Then
                    CurrentSettings = UC.Settings
                    ' BeginEdit is called on the current template before loading starts; this
                    ' method makes no matching end call.
                    UC.Settings.Templates.CurrentTemplate.BeginEdit()
                    RetrieveWorkSpace().ClearTextDiffControl(True)
                    Dim Destinct As String = "File loaded"
                    ' Gives 2 plus 2, 6 or 8 steps depending on the sync mode, or 0 if reading the
                    ' template fails; with 0, neither the progress group nor its end is started.
                    Dim TotalSteps As Integer = GetProgressBarCount(CurrentSettings)
                    If TotalSteps > 0 Then
                        StartProgressGroup(CType(Me, IPlugin), TotalSteps, 1, Destinct)
                    End If

                    ' Both sides are loaded with the same settings object, so any filtering or
                    ' replacement rules apply to left and right alike.
                    UC.LVLeft = LoadLV(FileList(0), UC.Settings)
                    UC.LVRight = LoadLV(FileList(1), UC.Settings)

                    'apply visual style
                    RetrieveWorkSpace().ApplyVisualStyle(_uiStyle, _backColor, _foreColor)
                    ' The workspace is read into a local, passed to ShowLV and stored back with
                    ' SetWorkSpace, so afterwards the current workspace is whatever the local
                    ' holds; the same pattern is used around VisualizeResult and ShowResult.
                    WorkSpace = RetrieveWorkSpace()
                    ShowLV(UC.Settings, WorkSpace, UC.LVLeft, UC.LVRight)
                    SetWorkSpace(WorkSpace)
                    Dim ComparedList As IList(Of IComparedPos) = New List(Of IComparedPos)
                    ' AutoCompare fills the empty list passed to it, and the filled list is kept
                    ' on the compare unit for later pair lookups when tabs switch.
                    AutoCompare(UC, ComparedList, UC.Settings.Templates.CurrentTemplate)
                    UC.ComparedList = ComparedList

                    ' In settings-GUI mode the view-settings ribbon group is enabled and the mode
                    ' combo is hidden.
                    If UC.Settings.Modus = ISettings.enMode.SettingGUI Then
                        RetrieveWorkSpace().RgTextCompare.EnableRibbonGroup(RetrieveWorkSpace().RgTextCompare.rgViewSetting, True)
                        RetrieveWorkSpace().RgTextCompare.CmbModeView.Visible = False
                    End If
                    RetrieveWorkSpace().RgTextCompare.MakeRGControlsEnabled(UC.Settings.Templates.CurrentTemplate)
                    WorkSpace = RetrieveWorkSpace()
                    Dim rtn As Boolean = VisualizeResult(WorkSpace, ComparedList, UC.LVLeft, UC.LVRight)
                    SetWorkSpace(WorkSpace)
                    ' A failed visualization does not stop the method; it only queues a
                    ' notification under the caption of the tab just added, and navigation and
                    ' results are still updated.
                    If Not rtn Then
                        _messagesResult = CreateNotifications(_lastTabPageName, UC, "Oops!", "Visualization of Result fails", "Check your Compare SETTING")
                    End If

                    ' Left and right navigation lists are built separately, each from its own
                    ' side's position list and tagged with its own trigger.
                    RetrieveWorkSpace().UpdateNavList(UC.LVLeft.PosList, UC.Settings.NavDiffItems, ISettings.enTrigger.AutoCompare)
                    RetrieveWorkSpace().UpdateNavList(UC.LVRight.PosList, UC.Settings.NavDiffItems, ISettings.enTrigger.AutoCompareRight)
                    ' This flag is set before the progress group closes and before ShowResult
                    ' runs, so anything reading it during ShowResult already sees the files as
                    ' compared.
                    RetrieveWorkSpace().CompareUnit.Settings.FilesCompared = True
                    If TotalSteps > 0 Then
                        EndProgressGroup(CType(Me, IPlugin))
                    End If
                    WorkSpace = RetrieveWorkSpace()
                    ShowResult(WorkSpace, UC.LVLeft, UC.LVRight, ComparedList)
                    SetWorkSpace(WorkSpace)
                End If
            Else
                'no PLugin-Action
                Log.Warn("No plugin action available")
            End If
        Catch
            ' A bare Throw rethrows the original exception with its stack trace; every Try block
            ' in this class follows this pattern.
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Builds a compare-unit key of the form "Workspace_N" that is not already in use. A Nothing
    ''' dictionary gives an empty string, and an empty dictionary returns the given name unchanged.
    ''' </summary>
    Private Function GenerateUniqueUnitKey(ByVal NewWorkSpaceName As String, ByVal CompareUnits As IDictionary(Of String, ICompareUnit)) As String
        Try
            If CompareUnits Is Nothing Then
                Return String.Empty
            End If


            If CompareUnits.Count > 0 Then
                ' The keys are sorted as strings, so the "last" key is the greatest in text order,
                ' not in numeric order.
                Dim SortedCU = From Key In CompareUnits Order By Key.Key Ascending
                CompareUnits = SortedCU.ToDictionary(Function(elem) elem.Key, Function(elem) elem.Value)

                ' The second underscore segment of the last key must be an integer. For example, a
                ' last key of "Workspace_2" gives "Workspace_3"; if that name is taken, the loop
                ' tries "Workspace_4" and so on.
                Dim lastKey As String = CompareUnits.ElementAtOrDefault(CompareUnits.Count - 1).Key
                Dim keyParts As String() = lastKey.Split("_"c)
                If Not keyParts Is Nothing AndAlso keyParts.Count > 0 Then
                    Dim LastIndex As Integer
                    ' A key with no second segment, or a non-numeric one, throws here, and the
                    ' exception propagates to the caller.
                    LastIndex = CInt(keyParts(1))
                    NewWorkSpaceName = "Workspace_" + (LastIndex + 1).ToString

                    While CompareUnits.ContainsKey(NewWorkSpaceName)
                        LastIndex += 1
                        NewWorkSpaceName = "Workspace_" + (LastIndex + 1).ToString
                    End While
                End If

            End If

            Return NewWorkSpaceName
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This is the workspace version of the key generator. Its keys carry the plugin Name as a
    ''' prefix ("Name_Workspace_N") and match the tab page names used by the lookups below.
    ''' </summary>
    Private Function GenerateUniqueUnitKey(ByVal NewWorkSpaceName As String, ByVal WorkSpaces As IDictionary(Of String, Contracts.IWorkSpace)) As String
        Try
            ' A new Guid per call tags the begin and end log entries so that the two can be paired
            ' in the debug log.
            Dim CallId As Guid = Guid.NewGuid()
            LogDebug(String.Concat("Begin: GenerateUniqueUnitKey ", NewWorkSpaceName, " Id: ", CallId.ToString))
            If WorkSpaces Is Nothing Then
                Return String.Empty
            End If

            ' With an empty dictionary, the name built by the caller (count + 1) is returned
            ' unchanged.
            If WorkSpaces.Count > 0 Then
                Dim SortedWS = From Key In WorkSpaces Order By Key.Key Ascending
                WorkSpaces = SortedWS.ToDictionary(Function(elem) elem.Key, Function(elem) elem.Value)

                Dim lastKey As String = WorkSpaces.ElementAtOrDefault(WorkSpaces.Count - 1).Key
                Dim keyParts As String() = lastKey.Split("_"c)
                If Not keyParts Is Nothing AndAlso keyParts.Count > 0 Then
                    Dim LastIndex As Integer
                    ' The third underscore segment of the last sorted key must be an integer; a
                    ' key with fewer segments or a non-numeric third one makes this throw, and the
                    ' exception propagates. Example: last key "X_Workspace_2" yields Name + "_Workspace_3".
                    LastIndex = CInt(keyParts(2))
                    NewWorkSpaceName = String.Concat(Name, "_Workspace_", (LastIndex + 1).ToString)

                    ' The loop moves past every occupied index. For example, if keys _3 and _4
                    ' both exist after _2, the result is _5.
                    While WorkSpaces.ContainsKey(NewWorkSpaceName)
                        LastIndex += 1
                        NewWorkSpaceName = String.Concat(Name, "_Workspace_", (LastIndex + 1).ToString)
                    End While
                End If
            End If

            LogDebug(String.Concat("End: GenerateUniqueUnitKey ", NewWorkSpaceName, " Id: ", CallId.ToString))
            Return NewWorkSpaceName
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the number at the end of a workspace name
    ''' </summary>
    ''' <returns>value of datatype Integer</returns>
    ''' <remarks></remarks>
    Private Function ParseTrailingIndex(ByVal NewWorkSpaceName As String) As Integer
        ' Returns the integer after the last underscore. For example, "X_Workspace_3" gives 3,
        ' whatever underscores the plugin name itself contains.
        Try
            Dim WorksCount As Integer
            Dim strArray() As String
            WorksCount = 0
            strArray = NewWorkSpaceName.Split(CChar("_"))
            If Not strArray Is Nothing AndAlso strArray.Count > 0 Then
                ' A non-numeric or empty last segment makes CInt throw, which falls through to the
                ' Catch.
                WorksCount = CInt(strArray(strArray.Count - 1))
            End If
            Return WorksCount
        Catch
            ' Any parse failure, including a Nothing name, gives 1, so callers always get a usable
            ' caption index.
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' This public interface member only forwards to GetProgressSteps, so the host and
    ''' StartComparison see the same step count.
    ''' </summary>
    Public Function GetProgressBarCount(ByVal settings As ISettings) As Integer Implements PrileTix.TextCompare.Contracts.ITextCompare.GetProgressBarCount
        Try
            Dim ProcessCount As Integer

            ProcessCount = GetProgressSteps(settings)

            Return ProcessCount
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' caculates the max of proccesedd steps of the relevant mode
    ''' </summary>
    ''' <param name="settings">tell me the Compare-Mode</param>
    ''' <returns>value of datatype Integer</returns>
    ''' <remarks></remarks>
    Private Function GetProgressSteps(ByVal settings As ISettings) As Integer
        ' Every mode starts from 2 base steps. ByContent gives 8, ByIdent gives 10, None gives 4,
        ' and any other sync value is counted like ByContent.
        Try
            Dim ProcessCount As Integer = 2
            Select Case settings.Templates.CurrentTemplate.Sync
                Case ISettings.enSynchronize.ByContent
                    ProcessCount += 6
                Case ISettings.enSynchronize.ByIdent
                    ProcessCount += 8
                Case ISettings.enSynchronize.None
                    ProcessCount += 2
                Case Else
                    ProcessCount += 6
            End Select
            Return ProcessCount
        Catch
            ' Any failure, such as Nothing settings or no current template, gives 0, which callers
            ' take as "no progress group".
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Creates the host tab page for a workspace. The workspace Name is the page key and Message
    ''' plus WSCount is the visible caption.
    ''' </summary>
    Private Sub AddWorkSpaceTabPage(ByVal Message As String, ByRef ws As Contracts.IWorkSpace, ByRef CuList As IDictionary(Of String, Contracts.IWorkSpace), ByVal WSCount As Integer, ByVal region As IPlugin.UIRegion)

        Try

            Dim owr As UIControl

            owr = CreateTabPage(CType(Me, IPlugin),
                                CType(ws, PrileTix.Compare.Contracts.IWorkSpace).Name,
                                Message + WSCount.ToString,
                                region,
                                ws,
                                Nothing)

            If Not owr Is Nothing Then
                ' A tab whose name is already registered is not added a second time. In that case
                ' _lastTabPageName, the dictionary, Index and UIControls stay unchanged, and the
                ' page is not selected.
                If Not CuList.ContainsKey(owr.Name) Then
                    _lastTabPageName = Message + WSCount.ToString
                    CuList.Add(owr.Name, ws)
                    ' Index is taken after the Add, so the first workspace gets 1.
                    CType(ws, PrileTix.Compare.Contracts.IWorkSpace).Index = CuList.Count
                    Me.UIControls.Add(owr.Name, owr)
                    SelectTabPage(owr)
                End If

            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shows the OpenFileDialog with the given title
    ''' </summary>
    ''' <param name="dlg">hand of the dialog instance</param>
    ''' <param name="title">tilte of the opening Dialog</param>
    ''' <returns>value of datatype <see cref="System.Windows.Forms.DialogResult">DialogResult</see></returns>
    ''' <remarks></remarks>
    Private Function ShowOpenFileDialog(ByVal dlg As OpenFileDialog, ByVal title As String, ByVal Multiselect As Boolean) As System.Windows.Forms.DialogResult

        ' Filter index and start folder come from CurrentSettings, which must be set before the
        ' dialog can be shown.
        Try
            Dim retDialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None

            dlg.Title = title
            dlg.Multiselect = Multiselect
            dlg.FilterIndex = CurrentSettings.FilterIndex
            ' Set the initial directory
            dlg.InitialDirectory = CurrentSettings.WorkDirectory
            ' Restore directory to previous directory on Cancel
            dlg.RestoreDirectory = True

            ' The filter string is read from configuration; if the key is missing, the filter is
            ' empty.
            dlg.Filter = Config.GetValue("FileDialogContext", "IsOpen", String.Empty)
            retDialogResult = dlg.ShowDialog()

            Return retDialogResult
        Catch
            Throw
        End Try

    End Function

    Public Overloads Overrides Sub WillFileOpen(ByVal dlg As OpenFileDialog, ByRef cancel As Boolean)

        Try

            HandleFileOpenDialog(dlg, cancel)
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' A statistics form left open is closed first. After OK, the chosen folder is remembered in
    ''' both the plugin settings and the current settings, and only one or two files are accepted.
    ''' </summary>
    Private Sub HandleFileOpenDialog(ByVal dlg As OpenFileDialog, ByRef cancel As Boolean)
        Try

            Dim retDialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None

            'close Statistic-formular
            If Not _statisticsForm Is Nothing Then _statisticsForm.Close()

            ' Multiselect is turned on so that both comparison files can be picked in one dialog.
            retDialogResult = ShowOpenFileDialog(dlg, "Text comparison", True)

            ' Cancel or any result other than OK leaves settings and file lists unchanged.
            If retDialogResult = System.Windows.Forms.DialogResult.OK Then

                '*******************************************************************************
                'managing the theoretically cases of select files 
                ' ************************************************************************************
                _settings.WorkDirectory = Path.GetDirectoryName(dlg.FileName)
                CurrentSettings.WorkDirectory = Path.GetDirectoryName(dlg.FileName)

                ' Missing files are only logged here; they are still passed to FilesSelected.
                Select Case dlg.FileNames.Count
                    Case 1
                        If Not File.Exists(dlg.FileName) Then
                            Log.Warn("File: " + dlg.FileName + " not found !")
                        End If
                    ' With two files the previous file list is cleared so that the new pair
                    ' replaces it before FilesSelected is called.
                    Case 2
                        For Each filename As String In dlg.FileNames
                            If Not File.Exists(filename) Then
                                Log.Warn("File: " + filename + " not found !")
                            End If
                        Next

                        ClearFileList()

                    ' Any other count, such as three or more files, shows a warning and clears the
                    ' entries and the file list.
                    Case Else
                        'muss be an error
                        ShowMessageBox("File error", "File selection error", PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Warning)
                        If _entries IsNot Nothing Then
                            _entries.Clear()
                        End If
                        ClearFileList()

                        ' Leaving early skips FilesSelected, so an invalid selection never starts
                        ' a comparison.
                        Exit Sub
                End Select

                '**********************************************************************************************
                FilesSelected(CType(Me, IPlugin), dlg.FileNames)
            End If

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates a compare unit from the given settings and protocol, makes it current, and stores it
    ''' under its name in the compare-unit dictionary.
    ''' </summary>
    Private Function CreateCompareUnit(ByVal CU As ICompareUnit, ByVal S As ISettings, ByVal P As IProtocol) As ICompareUnit

        Try
            ' The first guess is "Workspace_" plus count + 1. For example, with two units it is
            ' "Workspace_3", and the overload may replace it from the last existing key.
            Dim NewCUName As String = String.Concat("Workspace_", (GetCompareUnits().Count + 1).ToString)
            NewCUName = GenerateUniqueUnitKey(NewCUName, GetCompareUnits())

            SetCompareUnit(New CompareUnit(Factory, NewCUName, S, P))

            If Not GetCompareUnit() Is Nothing Then
                ' If the key is already present, the unit is still made current and returned but
                ' is not added to the dictionary.
                If Not GetCompareUnits().ContainsKey(NewCUName) Then
                    GetCompareUnits().Add(GetCompareUnit().Name, GetCompareUnit())

                End If
            End If

            Return GetCompareUnit()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' File saving is not available in this plugin.
    ''' </summary>
    ''' <param name="Dlg">hand of the dialog instance</param>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub WillFileSave(ByVal Dlg As System.Windows.Forms.SaveFileDialog, ByRef cancel As Boolean)

        ' Saving through the host menu only writes a warning and leaves cancel untouched.
        Try
            Log.Warn("Saving is done via the control panel")

        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' File saving is not available in this plugin.
    ''' </summary>
    ''' <param name="Dlg">hand of the dialog instance</param>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub WillFileSaveAs(ByVal Dlg As System.Windows.Forms.SaveFileDialog, ByRef cancel As Boolean)

        Try
            ' Save-as fails with an exception that the Catch passes on to the host.
            Throw New NotImplementedException("Save as is done via the control panel")
        Catch
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' executes the loading of a project  from a GAEB Project File - not in this Plugin.
    ''' </summary>
    ''' <returns>Nothing</returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function WillProjectOpen(ByRef cancel As Boolean) As PrileTix.Contracts.IProject

        '=================================================================================
        ' nothing to do here
        '=================================================================================

        Log.Warn("Project loading is not available")
        ' No project is returned, so the host gets Nothing from this plugin.
        Return Nothing
    End Function

    ''' <summary>
    ''' saves a GAEB Project File to database or harddrive - not in this plugin.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Sub WillProjectSave(ByVal project As PrileTix.Contracts.IProject, ByRef cancel As Boolean)

        '======================================================================
        ' no Project Save
        Log.Warn("Project saving is not available")
    End Sub

    Public Overloads Overrides Sub WillProjectSaveAs(ByVal project As PrileTix.Contracts.IProject, ByRef cancel As Boolean)

        '=================================================================================
        ' no Project Save
        Log.Warn("Project save as is not available")

    End Sub

    ''' <summary>
    ''' Forwards the ribbon-tab change to ResetRibbonTabState, which acts only once the plugin is
    ''' initialized.
    ''' </summary>
    Public Overloads Overrides Sub SelectedRibbonTabChanged(ByVal ribbonTab As PrileTix.Contracts.UIControl)
        Try
            ResetRibbonTabState(ribbonTab)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' clears the plugin regions and closes the statistics form.
    ''' </summary>
    ''' <param name="ribbonTab">hand of relevant TabPage</param>
    ''' <remarks></remarks>
    Private Sub ResetRibbonTabState(ByVal ribbonTab As PrileTix.Contracts.UIControl)

        Try

            ' Until initialization, a ribbon switch leaves the regions and the statistics form
            ' untouched.
            If _IsInit Then
                ClearRegion(IPlugin.UIRegion.TextCompareRight)
                ' The protocol region is taken from the current settings, so it is the region of
                ' whichever workspace was last activated.
                ClearRegion(ToUiRegion(CurrentSettings.ProtocolRegion))
                CloseForm(_statisticsForm)
            End If
        Catch
            Throw
        End Try

    End Sub

    Public Overloads Overrides Sub SelectedTabPageChanged(ByVal tabPage As PrileTix.Contracts.UIControl)

        Try

            If _IsInit Then
                ActivateTabPage(tabPage)
            End If
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Makes the selected tab's workspace current and brings the ribbon, the selection state, the
    ''' protocol view and the results in line with that workspace's compare unit.
    ''' </summary>
    Private Sub ActivateTabPage(ByVal tabPage As PrileTix.Contracts.UIControl)
        Try
            LogDebug("Begin: SelectedTabPageChanged")

            Dim pageName As String
            Dim arr() As String
            pageName = tabPage.Name
            arr = pageName.Split(CChar("_"))

            ' Only tabs whose first underscore segment equals the plugin Name are handled. A
            ' plugin Name that itself contains "_" never matches.
            If arr(0) = Name Then
                ' The second segment decides the action: "Workspace" activates the tab, "Protocol"
                ' does nothing, and anything else exits without the end log entry.
                Select Case arr(1)
                    Case "Workspace"
                        If GetWorkSpaces().Count > 0 Then

                            ' The lookup uses the full tab name as the key. A workspace tab not in
                            ' the dictionary makes the indexer throw.
                            SetWorkSpace(GetWorkSpaces()(tabPage.Name))
                            If HasWorkSpace() Then
                                'change style
                                RetrieveWorkSpace().ApplyVisualStyle(_uiStyle, _backColor, _foreColor)
                                If Not RetrieveWorkSpace().CompareUnit Is Nothing Then
                                    'update settings of plugin with current CU settings
                                    CurrentSettings = RetrieveWorkSpace().CompareUnit.Settings
                                    ' The column layout is taken from the workspace's protocol
                                    ' view, so the settings carry the columns that view currently
                                    ' shows.
                                    CurrentSettings.ColumnInfo = RetrieveWorkSpace().ProtocolView.View.ColumnInfo
                                    Dim t As ITemplate = RetrieveWorkSpace().CompareUnit.Settings.Templates.CurrentTemplate

                                    If Not RetrieveWorkSpace().RgTextCompare Is Nothing Then
                                        RetrieveWorkSpace().RgTextCompare.ApplyCurrentSettings(RetrieveWorkSpace().CompareUnit.Settings)
                                        RetrieveWorkSpace().RgTextCompare.ApplyCurrentTemplate(t)
                                        RetrieveWorkSpace().RgTextCompare.MakeRGControlsEnabled(t)

                                        ' A selected left position with no left-to-right partner
                                        ' in the compared list is marked as unpaired. A right
                                        ' selection is checked only when nothing is selected on
                                        ' the left, and it is marked unpaired without a pair
                                        ' lookup.
                                        If Not RetrieveWorkSpace().SelectedPosLeft Is Nothing Then
                                            'check for paired node
                                            Dim vPairedPos As IComparedPos = GetComparedPos(RetrieveWorkSpace().CompareUnit.ComparedList, RetrieveWorkSpace().SelectedPosLeft.Id, ISettings.enDirection.LeftToRight)
                                            If vPairedPos Is Nothing Then
                                                RetrieveWorkSpace().PartnerPosNotAvailable(RetrieveWorkSpace().CompareUnit.LVLeft, RetrieveWorkSpace().SelectedPosLeft, ILV.enTextView.LV_Left, RetrieveWorkSpace().LVLeft.LVTextType)
                                            End If
                                        Else
                                            If Not RetrieveWorkSpace().SelectedPosRight Is Nothing Then
                                                RetrieveWorkSpace().PartnerPosNotAvailable(RetrieveWorkSpace().CompareUnit.LVRight, RetrieveWorkSpace().SelectedPosRight, ILV.enTextView.LV_Right, RetrieveWorkSpace().LVRight.LVTextType)
                                            End If
                                        End If

                                        ' The detailed text diff is redrawn only when both sides
                                        ' have a selected position, using the current template's
                                        ' compare method.
                                        If Not RetrieveWorkSpace().SelectedPosLeft Is Nothing AndAlso Not RetrieveWorkSpace().SelectedPosRight Is Nothing Then
                                            RetrieveWorkSpace().ShowResultInTextDiffControl(True, RetrieveWorkSpace().SelectedPosLeft.Id, RetrieveWorkSpace().SelectedPosRight.Id, RetrieveWorkSpace().CompareUnit.Settings.Templates.CurrentTemplate.CompareMethod)
                                        End If
                                    End If
                                End If

                                ' The protocol view is refreshed only when the workspace holds a
                                ' result protocol.
                                If Not RetrieveWorkSpace().ResultProtocol Is Nothing Then
                                    ShowProtocolView(RetrieveWorkSpace().ProtocolView, RetrieveWorkSpace().ResultProtocol, False, RetrieveWorkSpace().ShowResultProtocol, RetrieveWorkSpace().CompareUnit.Settings)
                                End If

                                ShowCompareResults(RetrieveWorkSpace().CompareUnit)

                                CloseForm(_statisticsForm)
                            End If
                        End If
                    ' Protocol tabs are accepted but cause no change and still reach the end log
                    ' entry.
                    Case "Protocol"
                    Case Else
                        Exit Sub
                End Select
            End If

            LogDebug("End: SelectedTabPageChanged")
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the length of the name; a Nothing name throws, and the exception is passed on.
    ''' </summary>
    Private Function GetStringLength(ByVal name As String) As Integer
        Try
            Dim length As Integer = name.Length
            Return length
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Forwards the host's closing event; setting cancel in the handler keeps the tab open.
    ''' </summary>
    Public Overloads Overrides Sub TabPageClosing(ByVal sender As IPlugin, ByVal tabPageName As String, ByRef cancel As Boolean)
        Try
            HandleTabPageClosing(sender, tabPageName, cancel)
        Catch
            Throw
        End Try
    End Sub

    Private Sub HandleTabPageClosing(ByVal sender As IPlugin, ByVal tabPageName As String, ByRef cancel As Boolean)
        Try
            LogDebug("Begin: TabPageClosing")

            ' Only this plugin's own workspace tabs are handled; tabs from other plugins pass
            ' through untouched.
            If sender Is Me AndAlso tabPageName.Contains(sender.Name + "_Workspace") Then
                If Not _statisticsForm Is Nothing Then _statisticsForm.Close()

                '------------------------------------------------------------------------
                ' Close WorkSpace
                ' with connected TextDiffView and ProtocolListView
                '------------------------------------------------------------------------

                If GetWorkSpaces().ContainsKey(tabPageName) Then
                    ' The user is asked before anything is torn down, so answering No leaves the
                    ' workspace, its compare unit and the tab fully intact.
                    Dim DialogResult = ConfirmWorkSpaceClose(tabPageName)
                    If DialogResult = PrileTix.Contracts.INotifier.TaskDialogResult.No Then
                        ' Setting cancel tells the host to keep the page open.
                        cancel = True
                        Exit Sub
                    End If
                    Dim WS As PrileTix.Compare.Contracts.IWorkSpace = GetWorkSpaces()(tabPageName)

                    If Not WS Is Nothing Then
                        ' The workspace is terminated before its compare unit and before either is
                        ' removed from its dictionary.
                        WS.Terminate()

                        ' The compare unit is found through the workspace's unit name. If no unit
                        ' has that name, the indexer throws and nothing more is removed.
                        Dim CU As ICompareUnit = GetCompareUnits()(DirectCast(WS, Contracts.IWorkSpace).CompareUnit.Name)
                        If Not CU Is Nothing Then
                            CU.Terminate()
                        End If

                        'remove CU with same CU as WS
                        If GetCompareUnits().ContainsKey(CU.Name) Then
                            ' Removing the unit and the workspace by their own keys keeps both
                            ' dictionaries and UIControls in step, so the same tab cannot be
                            ' closed twice.
                            GetCompareUnits().Remove(CU.Name)
                        End If

                        'remove Plugin WS
                        If GetWorkSpaces().ContainsKey(tabPageName) Then
                            GetWorkSpaces().Remove(tabPageName)
                        End If
                        If Me.UIControls.ContainsKey(tabPageName) Then
                            Me.UIControls.Remove(tabPageName)
                        End If

                    End If

                End If

                ' Once the last workspace is gone, the compare, protocol and statistics buttons
                ' and both settings groups are disabled and progress is cleared.
                If GetWorkSpaces().Count = 0 Then
                    'disable Editor Ribbon GroupBoxes of Plugin
                    _rgTextCompare.EnableButtons(_rgTextCompare.rBtnCompare, False)
                    _rgTextCompare.EnableButtons(_rgTextCompare.rBtnProtocol, False)                         'rbProtocol Button
                    _rgTextCompare.EnableButtons(_rgTextCompare.BtnStatistic, False)
                    _rgTextCompare.EnableRibbonGroup(_rgTextCompare.rgSettings, False)
                    _rgTextCompare.EnableRibbonGroup(_rgTextCompare.rgViewSetting, False)  'rgViewSetting Group
                    ClearProgress(CType(Me, IPlugin))
                    ' The file list is cleared through the current workspace reference, so the
                    ' next file selection starts empty.
                    RetrieveWorkSpace().FileList.Clear()
                End If

            End If
            LogDebug("End TabPageClosing")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Asks the user with a Yes/No task dialog whether to close the workspace and returns the
    ''' button chosen.
    ''' </summary>
    Private Function ConfirmWorkSpaceClose(ByVal TabPageName As String) As PrileTix.Contracts.INotifier.TaskDialogResult
        Try
            Dim ArrName() As String
            Dim PureName As String = String.Empty

            ArrName = TabPageName.Split("_"c)
            ' For example, "X_Workspace_3" gives the display name "3". A tab whose first segment
            ' is not the plugin Name leaves the display name empty.
            If Not ArrName Is Nothing AndAlso ArrName.Count > 0 Then
                If ArrName(0) = Name Then
                    PureName = ArrName(ArrName.Count - 1)
                End If
            End If

            ' The localized text must keep a {0} placeholder for the display name.
            Dim msg As String = String.Format(MsgText("CloseWorkSpaceMsg", "Do you want to close the workspace {0}?"), PureName)
            ' The result is assigned to the function name and then returned on the next line.
            ConfirmWorkSpaceClose = ShowTaskDialog(MsgText(Description, "Text comparison"), _
                        "" + _
                        msg + _
                        " " + _
                        MsgText("Questiontext", "Unsaved results will be lost."), _
                                        String.Empty, String.Empty, String.Empty, String.Empty, PrileTix.Contracts.INotifier.TaskDialogButtons.YesNo, _
                                        PrileTix.Contracts.INotifier.TaskDialogIcons.Information, PrileTix.Contracts.INotifier.TaskDialogIcons.Shield, _
                                        MsgText("ExpandedMessage", "The workspace and its comparison results will be closed."), _
                                        String.Empty, String.Empty).Result

            Return ConfirmWorkSpaceClose

        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' After a tab closes, control passes to HandlePluginChange with the sender and tab name.
    ''' </summary>
    Public Overloads Overrides Sub TabPageClosed(ByVal sender As IPlugin, ByVal tabPageName As String)
        Try
            HandlePluginChange(sender, tabPageName)
        Catch
            Throw
        End Try

    End Sub
#End Region

End Class
