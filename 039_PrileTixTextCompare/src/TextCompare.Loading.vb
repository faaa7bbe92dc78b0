' Connects a text-compare plugin to its host: it reacts to tab-page switches, passes visual styles
' to the nav bar, protocol view and active workspace, builds the options pages, and on shutdown
' asks for confirmation, clears workspaces and saves settings. Files are imported through
' BuildDocumentXml, converted to an XmlDocument, and recorded in both the plugin's _fileList and
' the compare unit's FileList. CreateLv gets an ILV from the compare service, forwards its
' progress events to the base class only while LoadPosList runs, and then splits the positions
' into trial and non-trial lists. DisplayLvs shows both sides in a workspace, and ShowResultCore
' writes the protocol and can show the statistics chart. Most public members are thin wrappers
' that call a private core method and rethrow any exception.
Imports PrileTix.TextCompare.Contracts
Imports System.IO
Imports System.Xml
Imports PrileTix.Contracts
Imports UIControls.Contracts
Imports PrileTix.Compare.Contracts
Imports UIControls.Contracts.Extensions

Partial Public Class TextCompare
    Inherits PluginBase
    Implements ITextCompare

#Region "Attributes"

#End Region

#Region "Eventhandling"
    ''' <summary>
    '''  Es wird eine neue WorkSpace aufgerufen bzw. auf die zuletzt aktive WorkSpace gewechselt
    ''' </summary>
    Private Sub HandlePluginChange(sender As IPlugin, tabPage As String)
        ' Handles a tab-page switch for this plugin. It either moves to the most recent workspace
        ' or tears down the current one, and then prepares the settings when the templates page
        ' opens.
        Try
            LogDebug("->")
            ' Only events raised by this plugin are handled; events from other plugins fall
            ' straight through to the closing log line.
            If sender Is Me Then
                Dim idx As Integer = GetStringLength(tabPage)

                ' The tab name must contain the plugin name followed by an underscore. Name is the
                ' first idx - 2 characters of tabPage, and Substring throws
                ' ArgumentOutOfRangeException if idx is below 2.
                If tabPage.Contains(sender.Name & "_") Then
                    Dim tp As UIControl
                    Dim Name As String = tabPage.Substring(0, idx - 2)
                    Select Case Name
                        Case "TabPageWorkSpace"

                            ' When workspaces exist, the last entry in the collection becomes
                            ' current; with three workspaces, ElementAt(2) is chosen. Its tab page
                            ' is looked up by the workspace name and is selected only if it is
                            ' found.
                            If GetWorkSpaces().Count > 0 Then
                                SetWorkSpace(GetWorkSpaces().ElementAt(GetWorkSpaces().Count - 1).Value)
                                tp = Me.UIControls(RetrieveWorkSpace().Name)
                                If tp IsNot Nothing Then
                                    SelectTabPage(tp)
                                End If
                            Else

                                ' With no workspaces left, the protocol view of the current
                                ' workspace is closed first, while that workspace is still set,
                                ' because the close call needs its protocol view name and
                                ' compare-unit settings.
                                If _protocolView IsNot Nothing AndAlso HasWorkSpace() AndAlso RetrieveWorkSpace().ProtocolView IsNot Nothing Then
                                    CloseProtocolView(sender.Name & "_" & RetrieveWorkSpace().ProtocolView.Name, RetrieveWorkSpace().CompareUnit.Settings)
                                End If

                                ' Once no workspace is open, CurrentSettings falls back to the
                                ' plugin's own _settings object.
                                Me.CurrentSettings = _settings

                                If HasWorkSpace() Then
                                    If RetrieveWorkSpace().CompareUnit IsNot Nothing Then
                                        ' Notifications and protocols are cleared only when the
                                        ' workspace has a compare unit.
                                        RetrieveWorkSpace().CompareUnit.Notifications.Clear()
                                        Me.ClearProtocols(Me)
                                    End If

                                    If RetrieveWorkSpace().FileList IsNot Nothing Then
                                        RetrieveWorkSpace().FileList.Clear()
                                    End If
                                    ' The workspace is cleared last, after its lists are emptied,
                                    ' so HasWorkSpace returns False from here on.
                                    SetWorkSpace(Nothing)
                                End If

                                ClearFileList()
                            End If
                        ' Any other tab name ends the handler early, which skips the templates
                        ' check and the closing log line.
                        Case Else
                            Exit Sub
                    End Select
                End If

                ' Before the templates page opens, the protocol is hidden and the grid's column
                ' layout kept in CurrentSettings; without a workspace nothing changes.
                If tabPage.Contains("TabPageTemplates") Then
                    If _protocolView IsNot Nothing AndAlso HasWorkSpace() AndAlso RetrieveWorkSpace().ProtocolView IsNot Nothing Then
                        If HasWorkSpace() Then
                            CurrentSettings.ColumnInfo = RetrieveWorkSpace().ProtocolView.View.ColumnInfo
                        End If
                        CurrentSettings.ShowProtocol = False
                    End If
                End If
            End If
            LogDebug("<-")
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace. Every wrapper in
            ' this class uses the same pattern.
            Throw
        End Try
    End Sub

    Public Overrides Sub ApplyLanguage(language As String)
        Try
            ApplyLanguageCore(language)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ApplyLanguageCore(language As String)
        Try

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub ApplyVisualStyle(style As UIStyle, ParamArray params() As Object)
        Try
            ApplyStyleToControls(style, params)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ApplyStyleToControls(style As UIStyle, params As Object())
        Try
            LogDebug("->")
            ' The style is stored before any control is updated, so later steps such as the
            ' statistics form border read the new value.
            _uiStyle = style

            ' params must hold at least two Color values, the back colour at index 0 and the fore
            ' colour at index 1. Fewer entries throw IndexOutOfRangeException, and other types
            ' make CType throw InvalidCastException.
            Me._backColor = CType(params(0), Color)
            Me._foreColor = CType(params(1), Color)

            If _navBar IsNot Nothing Then
                _navBar.BackColor = _backColor
                _navBar.ForeColor = _foreColor
            End If

            If _protocolView IsNot Nothing Then
                ' The whole params array is forwarded, so the protocol view and the workspace
                ' receive the same colours and extra arguments.
                _protocolView.ApplyVisualStyle(style, params)
            End If

            If HasWorkSpace() Then
                RetrieveWorkSpace().ApplyVisualStyle(style, params)

                ' The statistics form is restyled only while a workspace exists; otherwise it
                ' keeps its previous look.
                If Me._statisticsForm IsNot Nothing Then
                    _statisticsForm.BackColor = _backColor
                    _statisticsForm.FormBorderStyle = _uiStyle
                End If
            End If
            LogDebug("<-")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub SelectedNavbarPanelChanged(navBarPanel As UIControl)
        Try
            ' Only writes a warning to the log; no panel or workspace state is changed.
            Log.Warn($"Dieses Ereignis wird nicht mehr ausgelöst, Methode entfernen!")
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' cancel is passed ByRef so TerminateCore can stop the host's shutdown by setting it to True.
    ''' </summary>
    Public Overrides Sub Terminate(ByRef cancel As Boolean)
        Try
            TerminateCore(cancel)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shows an OK/Cancel task dialog with localised texts from MsgText and returns its Result. The
    ''' caller checks only for Cancel, so any other result lets shutdown continue.
    ''' </summary>
    Private Function AskConfirmation() As INotifier.TaskDialogResult
        Try
            Return ShowTaskDialog(MsgText(Description, "Warning"),
                                MsgText(Description, "Warning") & ": " & MsgText("Dialoge", "You will terminate the open protocol"),
                                String.Empty,
                                 String.Empty,
                                 String.Empty,
                                 String.Empty,
                                 INotifier.TaskDialogButtons.Ok Or INotifier.TaskDialogButtons.Cancel,
                                 INotifier.TaskDialogIcons.Information,
                                 INotifier.TaskDialogIcons.Security,
                                 MsgText("TaskDialog", "Do you want to continue?"),
                                 String.Empty,
                                 String.Empty).Result

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Bevor Template oder eine Ansicht aufgerufen wird, sollte geprüft werden ob ein Dokument geöffnet und ein Protokoll vorhanden ist
    ''' </summary>
    Private Sub TerminateCore(ByRef cancel As Boolean)
        Try
            ' The prompt appears only when at least one workspace exists and the current WorkSpace
            ' has a compare unit; otherwise shutdown goes ahead without asking.
            If GetWorkSpaces() IsNot Nothing AndAlso GetWorkSpaces().Count > 0 AndAlso GetWorkSpaces() IsNot Nothing AndAlso WorkSpace.CompareUnit IsNot Nothing Then

                Dim res As INotifier.TaskDialogResult = AskConfirmation()

                If res = INotifier.TaskDialogResult.Cancel Then
                    ' Cancelling returns before any cleanup, so workspaces, compare units, the
                    ' protocol view handler and the settings file all stay as they were.
                    cancel = True
                    Exit Sub
                End If
            End If

            GetWorkSpaces().Clear()

            If GetCompareUnits() IsNot Nothing Then GetCompareUnits().Clear()

            If _protocolView IsNot Nothing Then
                ' The grid's column layout is copied into _settings before the view handler is
                ' removed, so a later save keeps the last layout the user saw.
                If _settings IsNot Nothing Then _settings.ColumnInfo = _protocolView.View.ColumnInfo
                ' Removing the SelectMessagePosition handler stops the protocol view from calling
                ' back into the plugin after it has terminated.
                RemoveHandler _protocolView.View.AfterSelectedItemChanged, AddressOf SelectMessagePosition
            End If

            ClearDirectory(_baseDirectory)

            ' When SaveCurrentSettings is on, _settings is replaced by a clone of CurrentSettings
            ' named "Current", unless CurrentSettings already has that name. The object saved
            ' below is therefore the clone.
            If CurrentSettings IsNot Nothing AndAlso CurrentSettings.SaveCurrentSettings AndAlso Not String.Equals(CurrentSettings.Name, "Current") Then _settings = CurrentSettings.Clone("Current")

            If _settings IsNot Nothing Then
                ' The save is timed and the elapsed milliseconds are logged at debug level.
                Dim sw As New Stopwatch
                sw.Start()
                _settings.Save()
                sw.Stop()
                Log.Debug($"Settings saved: {sw.ElapsedMilliseconds.ToString}ms")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub SelectedLanguageChanged(language As String)
        Try
            ChangeLanguage(language)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A language change from the host goes through the overridable ApplyLanguage, so an override
    ''' in a derived class also receives it.
    ''' </summary>
    Private Sub ChangeLanguage(language As String)
        Try
            ApplyLanguage(language)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Function GetOptionLinks(pageIndex As Integer) As Dictionary(Of String, Control)
        Try
            Return CreateOptionLinks(pageIndex)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only page index 0 returns controls; any other index returns Nothing. The three pages are
    ''' keyed "Generals", "Templates" and "Ansicht 1", and each one receives CurrentSettings and
    ''' this plugin.
    ''' </summary>
    Private Function CreateOptionLinks(pageIndex As Integer) As Dictionary(Of String, Control)
        Try
            LogDebug("->")
            Select Case pageIndex
                Case 0

                    Dim a1 As New Dictionary(Of String, Control)()

                    Dim Stopwatch As New Stopwatch
                    Stopwatch.Start()

                    ' With a workspace open, the pages bind to that workspace's RgTextCompare;
                    ' otherwise they bind to the plugin's own _rgTextCompare. Edits therefore go
                    ' to the instance that is currently active.
                    If HasWorkSpace() Then
                        With a1
                            .Add("Generals", New Controls.ctrlGenerals(Me.CurrentSettings, Me, RetrieveWorkSpace().RgTextCompare))
                            .Add("Templates", New Controls.ctrlTemplates(CurrentSettings, RetrieveWorkSpace().RgTextCompare, Me, Factory))
                            .Add("Ansicht 1", New Controls.ctrlView1(CurrentSettings, Me, RetrieveWorkSpace().RgTextCompare))
                        End With
                    Else
                        With a1
                            .Add("Generals", New Controls.ctrlGenerals(CurrentSettings, Me, Me._rgTextCompare))
                            .Add("Templates", New Controls.ctrlTemplates(CurrentSettings, Me._rgTextCompare, Me, Factory))
                            .Add("Ansicht 1", New Controls.ctrlView1(CurrentSettings, Me, Me._rgTextCompare))
                        End With
                    End If


                    Stopwatch.Stop()
                    Log.Debug($"Load Option Pages: {Stopwatch.ElapsedMilliseconds.ToString}ms")

                    Return a1
            End Select
            Return Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Overrides Function GetOptionPages() As Dictionary(Of Integer, String)
        Try
            Return CreateOptionPages()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Declares a single options page, index 0, titled with the plugin name. This matches the only
    ''' index that CreateOptionLinks handles.
    ''' </summary>
    Private Function CreateOptionPages() As Dictionary(Of Integer, String)
        Try
            Dim o As New Dictionary(Of Integer, String)
            o.Add(0, Me.Name)
            Return o
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "IImport"
    Private Sub LoadMultipleFiles(compareUnit As ICompareUnit, xYPPFilePath As String())
        Try
            Dim sError As String = String.Empty

            ' A Nothing or empty path array returns at once, and nothing is loaded.
            If xYPPFilePath Is Nothing OrElse xYPPFilePath.Count = 0 Then
                Exit Sub
            End If

            Dim fileName As String = String.Empty
            Dim fileNameXml As String = String.Empty

            If xYPPFilePath.Count >= 2 Then
                fileName = Path.GetFileName(xYPPFilePath(0))
                fileNameXml = Path.GetFileName(xYPPFilePath(1))
            ElseIf xYPPFilePath.Count = 1 Then
                fileName = Path.GetFileName(xYPPFilePath(0))
            Else
                Log.Debug("xYPPFilePath.Count is not 1 or 2")
            End If

            ' Paths are imported in order. A missing file shows an error dialog and ends the whole
            ' import, so files already added stay in the lists and later paths are not read. For
            ' example, with three paths and the second missing, only the first is loaded.
            For Each fullFilePath As String In xYPPFilePath
                LogDebug("Import -> " & fullFilePath)
                If Not File.Exists(fullFilePath) Then
                    LogDebug("File is Nothing: " & fullFilePath)
                    sError = "The path: " & fullFilePath & " ist not on your hard drive."
                    ShowTaskDialog(MsgText(Name, Description),
                                                                String.Empty,
                                                                sError,
                                                                String.Empty,
                                                                String.Empty,
                                                                String.Empty,
                                                                INotifier.TaskDialogButtons.Ok,
                                                                INotifier.TaskDialogIcons.Error,
                                                                INotifier.TaskDialogIcons.None,
                                                                MsgText("TaskDialog Error", "An Error has occurred"),
                                                                String.Empty,
                                                                String.Empty)

                    Exit Sub

                End If
                Dim xMLDocument As New XDocument

                LogDebug("Import XML Data")
                ' BuildDocumentXml turns the file into an XDocument using the shared _importer and
                ' the given compare unit.
                xMLDocument = BuildDocumentXml(compareUnit, _importer, fullFilePath)
                LogDebug("Imported XML Data")

                ' A document that is Nothing or has no root only logs a warning; the loop then
                ' continues with the next path.
                If xMLDocument IsNot Nothing AndAlso xMLDocument.Root IsNot Nothing Then

                    LogDebug("Get XML Document")
                    Dim xmlDoc As XmlDocument = ToXmlDocument(xMLDocument)
                    LogDebug("Imported XML Document")

                    LogDebug("Write compareUnit File dto")
                    ' Two separate FileListItem objects are created, but both refer to the same
                    ' XmlDocument instance, so a change made to the document through one list is
                    ' visible through the other.
                    _fileList.Add(New Compare.Contracts.FileListItem() With {.Name = fullFilePath, .Doc = xmlDoc})
                    ' compareUnit may be Nothing; in that case the file is recorded only in the
                    ' plugin's _fileList.
                    If compareUnit IsNot Nothing Then
                        compareUnit.FileList.Add(New Compare.Contracts.FileListItem() With {.Name = fullFilePath, .Doc = xmlDoc})
                    End If
                    LogDebug("Wrote compareUnit File dto")
                Else
                    Log.Warn("Error in Import Data because of a wrong Extension like *.xyp")
                End If

                LogDebug("<- " & fullFilePath)
            Next


        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "View"
    Public Sub LoadFile(compareUnit As ICompareUnit, fileName As String) Implements ITextCompare.LoadFile
        Try
            LoadSingleFile(compareUnit, fileName)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub LoadSingleFile(compareUnit As ICompareUnit, fullFilePath As String)
        Try
            ' A Nothing or empty path returns silently, while a path to a missing file shows the
            ' error dialog below.
            If String.IsNullOrEmpty(fullFilePath) Then
                Log.Debug("filename is nothing or it is only a header")
                Exit Sub

            End If

            Dim xMLDocument As XDocument

            If Not File.Exists(fullFilePath) Then
                LogDebug("File is Nothing: " & fullFilePath)
                Dim sError As String = "The path: " & fullFilePath & " ist not on your hard drive."
                ShowTaskDialog(MsgText(Name, Description),
                               String.Empty,
                               sError,
                               String.Empty,
                               String.Empty,
                               String.Empty,
                               INotifier.TaskDialogButtons.Ok,
                               INotifier.TaskDialogIcons.Error,
                               INotifier.TaskDialogIcons.None,
                               MsgText("TaskDialog Error", "An Error has occurred"),
                               String.Empty,
                               String.Empty)

                Exit Sub

            Else
                Dim pathOnly As String = Path.GetFileName(fullFilePath)
                LogDebug("Import -> " & fullFilePath)
                xMLDocument = New XDocument
                LogDebug("Import XML Data")
                xMLDocument = BuildDocumentXml(compareUnit, _importer, fullFilePath)

                LogDebug("Imported XML Data")

                ' Follows the same rules as LoadMultipleFiles for one file: a rootless document
                ' only logs a warning, and a valid one goes into _fileList and, when present, the
                ' compare unit's FileList.
                If xMLDocument IsNot Nothing AndAlso xMLDocument.Root IsNot Nothing Then
                    LogDebug("Get XML Document")
                    Dim xmlDoc As XmlDocument = ToXmlDocument(xMLDocument)

                    LogDebug("Imported XML Document")
                    LogDebug("Write compareUnit File dto")
                    _fileList.Add(New Compare.Contracts.FileListItem() With {.Name = fullFilePath, .Doc = xmlDoc})

                    If compareUnit IsNot Nothing Then
                        compareUnit.FileList.Add(New Compare.Contracts.FileListItem() With {.Name = fullFilePath, .Doc = xmlDoc})
                    End If

                    LogDebug("Wrote compareUnit File dto")

                Else
                    Log.Warn("Error in Import Data because of a wrong Extension like *.xyp")
                End If

                LogDebug("Import <- " & fullFilePath)

            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ParamArray lets callers pass paths one by one or as an array. A call with no paths passes a
    ''' zero-length array, which LoadMultipleFiles ignores.
    ''' </summary>
    Public Sub LoadFiles(compareUnit As ICompareUnit, ParamArray fileNames() As String) Implements ITextCompare.LoadFiles
        Try
            LoadMultipleFiles(compareUnit, fileNames)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub


#End Region

#Region "Shell"
    Public Sub CloseForm(form As Form) Implements PrileTix.TextCompare.Contracts.ITextCompare.CloseForm
        Try
            DisposeForm(form)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub DisposeForm(form As Form)
        Try
            ' A Nothing form is ignored. Close also disposes a form that was shown modelessly.
            If form IsNot Nothing Then
                form.Close()
                form = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Progress"
    Private Sub StartProgressHandler(sender As Object, maxValue As Integer)
        Try
            ' The sender raised by the ILV is not used; progress is always reported under this
            ' plugin. The empty Catch swallows progress failures, so they do not interrupt
            ' loading.
            MyBase.StartProgress(Me, maxValue, 5, INotifier.CancelBy.Button, String.Empty, True, True, String.Empty)
        Catch
        End Try
    End Sub

    Private Sub SuccProgressHandler(sender As Object, ByRef isCancel As Boolean)
        Try
            ' isCancel is passed ByRef so the base class can report a user cancel back to the ILV
            ' that raised the event.
            MyBase.SuccProgress(Me, isCancel)
        Catch
        End Try
    End Sub

    Private Sub ClearProgressHandler()
        Try
            MyBase.ClearProgress(Me)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' AddressOf creates equal delegates each time, so DetachLvEvents removes exactly these
    ''' handlers. If lv is Nothing, the exception is swallowed and no handler is attached.
    ''' </summary>
    Private Sub AttachLvEvents(lv As Compare.Contracts.ILV)
        Try
            AddHandler lv.StartProgress, AddressOf StartProgressHandler

            AddHandler lv.SuccProgress, AddressOf SuccProgressHandler

            AddHandler lv.ClearProgress, AddressOf ClearProgressHandler
        Catch
        End Try
    End Sub


    Private Sub DetachLvEvents(lv As Compare.Contracts.ILV)
        Try
            RemoveHandler lv.StartProgress, AddressOf StartProgressHandler

            RemoveHandler lv.SuccProgress, AddressOf SuccProgressHandler

            RemoveHandler lv.ClearProgress, AddressOf ClearProgressHandler
        Catch
        End Try
    End Sub
#End Region

#Region "Compare LValues"
    Private Function CreateLv(file As Compare.Contracts.FileListItem, settings As Compare.Contracts.ISettings) As ILV
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim lvLeft As ILV
            Dim sw As Stopwatch = Stopwatch.StartNew

            ' The compare service builds the ILV from the file, the settings, and the shared
            ' _leftValues and _rightValues.
            lvLeft = _compareService.GetObject(Of ILV)(Factory, file, settings, _leftValues, _rightValues)


            ' Handlers are attached only around LoadPosList, so the host sees progress during
            ' position loading only. Removing them afterwards stops handlers from piling up when
            ' files are loaded repeatedly.
            AttachLvEvents(lvLeft)
            lvLeft.LoadPosList()
            DetachLvEvents(lvLeft)

            sw.Stop()
            Log.DebugFormat("Import LV Left and Right: {0}ms", sw.ElapsedMilliseconds.ToString)

            If lvLeft IsNot Nothing Then
                If lvLeft.PosList.Count > 0 Then
                    ' PosList is split on the trial flag. NotTrialList gets every node that is not a
                    ' trial position, and TrialList the trial positions, both in their original order.
                    ' Example: five positions, two of them "TA", give a NotTrialList of 3 and a
                    ' TrialList of 2. With an empty PosList both lists are left as they were.
                    lvLeft.NotTrialList = SelectNonTrialNodes(lvLeft.PosList)
                    lvLeft.TrialList = SelectTrialNodes(lvLeft.PosList)
                End If

                ' The root node shows only the file name, for example "docs\a.txt" shows "a.txt".
                ' It cannot be selected, so a click on it does not count as a position.
                lvLeft.RootNode().Text = Path.GetFileName(file.Name)
                lvLeft.RootNode().CanSelected = False

                Return lvLeft
            Else
                Log.Warn($"Load LV is Nothing: {Path.GetFileName(file.Name)} LV is not loaded!")
                Return Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function LoadLV(file As Compare.Contracts.FileListItem, settings As Compare.Contracts.ISettings) As ILV Implements PrileTix.TextCompare.Contracts.ITextCompare.LoadLV
        Try
            Return CreateLv(file, settings)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the nodes that are not trial positions. Every node must be an ILVPos; any other
    ''' node type makes DirectCast throw an InvalidCastException.
    ''' </summary>
    Private Function SelectNonTrialNodes(source As IList(Of IListNode)) As IList(Of IListNode)
        Try
            Dim Query As IList(Of IListNode) =
                (From n In source Where Not DirectCast(n, ILVPos).Trial
                                               Select n).
                                                        AsEnumerable.ToList

            Return Query
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the trial positions; the same cast rule as in SelectNonTrialNodes applies.
    ''' </summary>
    Private Function SelectTrialNodes(source As IList(Of IListNode)) As IList(Of IListNode)
        Try

            Dim Query As IList(Of IListNode) =
                (From n In source Where DirectCast(n, ILVPos).Trial
                                               Select n).
                                                        AsEnumerable.ToList

            Return Query
        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Sub DisplayLvs(ByRef settings As Compare.Contracts.ISettings, ByRef ws As PrileTix.TextCompare.Contracts.IWorkSpace, ByRef LVLeft As ILV, ByRef LVRight As ILV)
        Try

            ' In trial mode with Normal synchronisation, the trial lists of the current compare
            ' unit are passed to DeselectTrialList against the new left and right LVs before they
            ' are shown. Other synchronisation modes show the LVs unchanged.
            If settings.TrialMode Then

                If GetCompareUnit() IsNot Nothing AndAlso settings.Templates.CurrentTemplate().Sync = Compare.Contracts.ISettings.enSynchronize.Normal Then

                    If GetCompareUnit().LVLeft.TrialList IsNot Nothing Then
                        DeselectTrialList(GetCompareUnit().LVLeft.TrialList, LVLeft)
                    End If

                    If GetCompareUnit().LVRight.TrialList IsNot Nothing Then
                        DeselectTrialList(GetCompareUnit().LVRight.TrialList, LVRight)
                    End If
                End If

            End If

            ' Both sides are always shown, left first and then right, whatever the trial mode.
            ws.ShowLV(LVLeft, Compare.Contracts.ISettings.enDirection.Left)
            ws.ShowLV(LVRight, Compare.Contracts.ISettings.enDirection.Right)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub ShowLV(ByRef settings As Compare.Contracts.ISettings, ByRef ws As PrileTix.TextCompare.Contracts.IWorkSpace, ByRef lvLeft As ILV, ByRef lvRight As ILV) Implements PrileTix.TextCompare.Contracts.ITextCompare.ShowLV
        Try
            DisplayLvs(settings, ws, lvLeft, lvRight)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function ShowResult(ByRef ws As PrileTix.TextCompare.Contracts.IWorkSpace, ByRef lvLeft As ILV, ByRef lvRight As ILV, ByRef comparedList As IList(Of IComparedPos)) As Boolean Implements PrileTix.TextCompare.Contracts.ITextCompare.ShowResult
        Try
            Return ShowResultCore(ws, lvLeft, lvRight, comparedList)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when synchronisation is not Normal and either statistics are off or
    ''' ShowChartResult succeeds. Normal synchronisation returns False even though results are
    ''' shown, and a missing workspace or compare unit returns False without showing anything.
    ''' </summary>
    Private Function ShowResultCore(ByRef ws As PrileTix.TextCompare.Contracts.IWorkSpace, ByRef lvLeft As ILV, ByRef lvRight As ILV, ByRef comparedList As IList(Of IComparedPos)) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim result As Boolean = False
            If ws IsNot Nothing Then
                If ws.CompareUnit IsNot Nothing Then
                    If ws.RgTextCompare IsNot Nothing Then
                        ' The protocol button is enabled as soon as a compare unit has results to
                        ' show.
                        ws.RgTextCompare.EnableButtons(ws.RgTextCompare.rBtnProtocol, True)
                    End If

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' The protocol is written and shown only when the workspace has a
                    ' ResultProtocol; ShowResultProtocol decides how it is shown.
                    If ws.ResultProtocol IsNot Nothing Then
                        Me.WriteProtocol(ws.ResultProtocol, comparedList, ws.CompareUnit.LVLeft, ws.CompareUnit.LVRight, ws.CompareUnit.Settings)
                        ShowProtocolView(ws.ProtocolView, ws.ResultProtocol, False, ws.ShowResultProtocol, ws.CompareUnit.Settings)
                    End If

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    If ws.CompareUnit.Settings.Templates.CurrentTemplate().Sync <> Compare.Contracts.ISettings.enSynchronize.Normal Then
                        If ws.RgTextCompare IsNot Nothing Then
                            ' The statistics button is enabled only in synchronisation modes other
                            ' than Normal.
                            ws.RgTextCompare.EnableButtons(ws.RgTextCompare.BtnStatistic, True)
                        End If

                        If ws.CompareUnit.Settings.ShowStatistic Then
                            ' Progress is cleared before the chart opens, so the progress display
                            ' does not stay on top of it.
                            ClearProgress(Me)
                            result = ShowChartResult(_statisticsForm)
                        Else
                            result = True
                        End If
                    End If

                    ' The compare results are shown on every path that has a compare unit,
                    ' whatever the value of result.
                    ShowCompareResults(ws.CompareUnit)
                    Return result
                End If
                Return False
            End If
            Return False
        Catch ex As Exception
            Throw
        Finally
            ' Runs on every exit, including the early False returns and exceptions, so progress is
            ' always cleared and the wait cursor set earlier is always reset.
            ClearProgress(Me)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Function
#End Region

#Region "Write Compare.Contracts.IProtocol"

    Private Sub WriteProtocolCore(ByRef protocol As UIControls.Contracts.IProtocol, comparedList As IList(Of IComparedPos), lvLeft As ILV, lvRight As ILV, settings As Compare.Contracts.ISettings)
        Try
            If protocol IsNot Nothing Then
                ' protocol must be the concrete Protocol class; any other IProtocol implementation
                ' makes DirectCast throw InvalidCastException. A Nothing protocol is skipped
                ' without error.
                DirectCast(protocol, Protocol).WriteResults(comparedList, lvLeft, lvRight, True)

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub WriteProtocol(ByRef protocol As UIControls.Contracts.IProtocol, comparedList As IList(Of IComparedPos), lvLeft As ILV, lvRight As ILV, settings As Compare.Contracts.ISettings) Implements PrileTix.TextCompare.Contracts.ITextCompare.WriteProtocol
        Try
            WriteProtocolCore(protocol, comparedList, lvLeft, lvRight, settings)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Passes all arguments to CreateNotifications and returns the notifications object it builds.
    ''' </summary>
    Public Function WriteNotifications(name As String, compareUnit As ICompareUnit, [type] As String, hintMessage As String, InfoMessage As String) As UIControls.Contracts.INotifications Implements PrileTix.TextCompare.Contracts.ITextCompare.WriteNotifications
        Try
            Return CreateNotifications(name, compareUnit, [type], hintMessage, InfoMessage)
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region


End Class
