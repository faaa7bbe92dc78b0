' Runs the text comparison, shows its result and manages the result protocol for the plugin.
' AutoCompare clears the icons on both lists and then hands them to one comparison routine, chosen
' by the template's synchronisation mode, which returns a Double. VisualizeResult passes the
' compared pairs to the workspace for display. The protocol is shown in a tab page whose region
' comes from settings, and it can be exported to HTML through an XSL stylesheet and then opened
' with the shell. Two property-changed handlers react to template and settings changes by
' resetting the compared flag, toggling ribbon buttons and forwarding the change to the current
' workspace.
#Region " Imports "

Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon

Imports log4net
Imports UC = UIControls
Imports UIControls.Contracts.Extensions
Imports PrileTix.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.TextCompare.Controls
Imports ChangeTracker.Contracts

Imports TextDiff
Imports ISettings = PrileTix.Compare.Contracts.ISettings

#End Region

Partial Public Class TextCompare
    Inherits PluginBase
    Implements ITextCompare

    ''' <summary>
    ''' Returns Nothing without resolving anything when the unit or its notification collection is
    ''' missing. Otherwise it resolves a notifications object from the service locator, passing the
    ''' plugin description, the caption and True as arguments. It records message and detail, joined
    ''' with no separator, as one info entry and registers the object under key in the unit's
    ''' collection, so a repeated key behaves as that collection's Add does.
    ''' </summary>
    Private Function CreateNotifications(caption As String, compareUnit As ICompareUnit, key As String, message As String, detail As String) As UC.Contracts.INotifications
        Try
            If compareUnit Is Nothing OrElse compareUnit.Notifications Is Nothing Then
                Return Nothing
            End If
            Dim notifications As UC.Contracts.INotifications
            notifications = ServiceLocator.ResolveWithLog(Of UC.Contracts.INotifications)(Log, StringDecoder.GetString(-41251605), New Object() {Description, caption, True})
            notifications.Info(message & detail, String.Empty)
            compareUnit.Notifications.Add(key, notifications)
            Return notifications
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ITextCompare entry point that returns whatever ExecuteCompare yields, which is 0 when
    ''' compareUnit is Nothing. The ByRef parameters are passed straight through, so the comparison
    ''' routines can replace the caller's list reference.
    ''' </summary>
    Public Function AutoCompare(ByRef compareUnit As ICompareUnit, ByRef comparedList As IList(Of IComparedPos), template As ITemplate) As Double Implements PrileTix.TextCompare.Contracts.ITextCompare.AutoCompare
        Try
            Dim result As Double = 0
            result = ExecuteCompare(compareUnit, comparedList, template)
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Icon keys on the not-trial nodes of both list views are cleared first, so icons from a
    ''' previous run do not stay on nodes the new comparison does not touch.
    ''' </summary>
    Private Function ExecuteCompare(ByRef compareUnit As ICompareUnit, ByRef comparedList As IList(Of IComparedPos), template As ITemplate) As Double
        Try
            Dim result As Double = 0
            If compareUnit IsNot Nothing Then
                ' Either NotTrialList may be Nothing; its loop is then skipped, and the Nothing
                ' list is still handed to RunSyncedCompare.
                If compareUnit.LVLeft.NotTrialList IsNot Nothing Then
                    For Each leftNode As UC.Contracts.IListNode In compareUnit.LVLeft.NotTrialList
                        leftNode.IconKey = String.Empty
                    Next
                End If
                If compareUnit.LVRight.NotTrialList IsNot Nothing Then
                    For Each rightNode As UC.Contracts.IListNode In compareUnit.LVRight.NotTrialList
                        rightNode.IconKey = String.Empty
                    Next
                End If
                ' In Demo license mode the unit's current template is reset to its defaults before
                ' any comparison runs.
                If Me.Settings.License = ISettings.enLicense.Demo Then
                    ResetTemplateDefaults(compareUnit.Settings.Templates.CurrentTemplate())
                End If
                result = RunSyncedCompare(comparedList, template, compareUnit.LVLeft.NotTrialList, compareUnit.LVRight.NotTrialList)
            End If
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ITextCompare wrapper around DeselectPositions.
    ''' </summary>
    Public Sub DeselectTrialList(trialList As IList(Of UC.Contracts.IListNode), lv As ILV) Implements PrileTix.TextCompare.Contracts.ITextCompare.DeselectTrialList
        Try
            DeselectPositions(trialList, lv)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Collects the Ids of the trialList nodes that pass IsTrialNode, then makes every node in
    ''' lv.PosList with one of those Ids unselectable and clears its icon. A Nothing trialList
    ''' returns at once, and when no node qualifies lv is never read; otherwise lv and its PosList
    ''' must be set.
    ''' </summary>
    Private Sub DeselectPositions(trialList As IList(Of UC.Contracts.IListNode), lv As ILV)
        Dim ids As IList(Of Integer)
        Try
            If trialList Is Nothing Then
                Return
            End If
            ids = trialList.Where(AddressOf IsTrialNode).Select(AddressOf GetNodeId).AsEnumerable().ToList()
            If ids IsNot Nothing AndAlso ids.Count > 0 Then
                For Each node As UC.Contracts.IListNode In lv.PosList
                    ' Contains is a linear search, so the work grows with the number of positions
                    ' times the number of trial Ids.
                    If ids.Contains(node.Id) Then
                        node.CanSelected = False
                        node.IconKey = String.Empty
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets the wait cursor, times the chosen comparison with a Stopwatch and returns its result.
    ''' It returns 0 when the current workspace lacks either list view or when the synchronisation
    ''' mode is unknown.
    ''' </summary>
    Private Function RunSyncedCompare(ByRef comparedList As IList(Of IComparedPos), ByRef template As ITemplate, ByRef leftList As IList(Of UC.Contracts.IListNode), ByRef rightList As IList(Of UC.Contracts.IListNode)) As Double
        Try
            LogDebug(StringDecoder.GetString(-41238617))
            Dim result As Double
            Dim stopwatch As New Stopwatch()
            stopwatch.Start()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            result = 0
            If HasWorkSpace() Then
                ' This check looks at the workspace's own compare unit, not at the lists passed
                ' in; without a workspace it is skipped entirely.
                If RetrieveWorkSpace().CompareUnit.LVLeft Is Nothing OrElse RetrieveWorkSpace().CompareUnit.LVRight Is Nothing Then
                    Return 0
                End If
            End If
            ' Each synchronisation mode selects exactly one routine; Auto, OrdinalNumber,
            ' ShortText and LongText receive the full lists.
            Select Case template.Sync
                Case ISettings.enSynchronize.Auto
                    result = RunComparison(comparedList, template, leftList, rightList)
                Case ISettings.enSynchronize.OrdinalNumber
                    result = ComputeConformity(comparedList, template, leftList, rightList)
                Case ISettings.enSynchronize.ShortText
                    result = CompareByShortText(comparedList, template, leftList, rightList)
                Case ISettings.enSynchronize.LongText
                    result = CompareLists(comparedList, template, leftList, rightList)
                Case ISettings.enSynchronize.Manual
                    ' Manual synchronization passes only the first node of each list, so it
                    ' runs only when both lists have at least one node.
                    If leftList IsNot Nothing AndAlso leftList.Count > 0 AndAlso rightList IsNot Nothing AndAlso rightList.Count > 0 Then
                        ' result is still 0 when it is passed as the last argument here.
                        result = SyncManualCompare(comparedList, template, leftList(0), rightList(0), result)
                    End If
                ' An unknown mode logs a warning and returns 0; it also skips the elapsed-time log
                ' below.
                Case Else
                    Log.Warn(StringDecoder.GetString(-41238599))
                    Return 0
            End Select
            stopwatch.Stop()
            ' Only the cases that reach the end of the Select are timed in the log; early Returns
            ' bypass this line.
            Log.Debug(StringDecoder.GetString(-41240482) & stopwatch.ElapsedMilliseconds.ToString() & StringDecoder.GetString(-41239103))
            Return result
        Catch ex As Exception
            Throw
        Finally
            ' Finally runs on every exit, including the early Returns and rethrown exceptions, so
            ' this closing debug entry is always written.
            LogDebug(StringDecoder.GetString(-41240453))
        End Try
    End Function

    ''' <summary>
    ''' GetTotalMemory(True) forces a full garbage collection before the controls are cleared. A
    ''' Nothing workspace gets only that collection; otherwise both tree views and the text diff
    ''' control are cleared with the True flag.
    ''' </summary>
    Private Sub ClearWorkSpace(ByRef workSpace As Contracts.IWorkSpace)
        Try
            GC.GetTotalMemory(True)
            Dim stopwatch As New Stopwatch()
            stopwatch.Start()
            If workSpace IsNot Nothing Then
                workSpace.ClearTreeViewControl(workSpace.TvLeft, True)
                workSpace.ClearTreeViewControl(workSpace.TvRight, True)
                workSpace.ClearTextDiffControl(True)
            End If
            stopwatch.Stop()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ITextCompare wrapper around ClearWorkSpace.
    ''' </summary>
    Public Sub ResetWorkSpaceControls(ByRef WS As Contracts.IWorkSpace) Implements PrileTix.TextCompare.Contracts.ITextCompare.ResetWorkSpaceControls
        Try
            ClearWorkSpace(WS)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes the notification stored under a fixed key from the current compare unit, then lets
    ''' the workspace visualise the pairs with the current settings. The Finally clears the plugin's
    ''' progress display whether the visualisation succeeds or throws.
    ''' </summary>
    Private Function ShowResult2(ByRef workSpace As Contracts.IWorkSpace, ByRef comparedList As IList(Of IComparedPos), ByRef lvLeft As ILV, ByRef lvRight As ILV) As Boolean
        Try
            Dim result As Boolean = False
            GetCompareUnit().Notifications.Remove(StringDecoder.GetString(-41249678))
            result = workSpace.VisualizeResult(comparedList, lvLeft, lvRight, CurrentSettings)
            Return result
        Catch ex As Exception
            Throw
        Finally
            ClearProgress(Me)
        End Try
    End Function

    ''' <summary>
    ''' ITextCompare wrapper; returns the workspace's visualisation result unchanged.
    ''' </summary>
    Public Function VisualizeResult(ByRef WS As Contracts.IWorkSpace, ByRef comparedList As IList(Of IComparedPos), ByRef lvLeft As ILV, ByRef lvRight As ILV) As Boolean Implements PrileTix.TextCompare.Contracts.ITextCompare.VisualizeResult
        Try
            Return ShowResult2(WS, comparedList, lvLeft, lvRight)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the nodes of posList that the Id filter accepts, sorted by Id. For the Left trigger
    ''' the filter is built from the left Ids of the compared pairs; for Right it is built from the
    ''' right Ids.
    ''' </summary>
    Friend Function GetPosWithoutPartner(posList As IList(Of UC.Contracts.IListNode), ByRef comparedList As IList(Of IComparedPos), trigger As ISettings.enTrigger) As IList(Of UC.Contracts.IListNode) Implements PrileTix.TextCompare.Contracts.ITextCompare.GetPosWithoutPartner
        Try
            Dim result As IList(Of UC.Contracts.IListNode) = New List(Of UC.Contracts.IListNode)()
            ' A Nothing or empty comparedList or posList yields the new empty list, not Nothing,
            ' so callers can always iterate the result.
            If comparedList IsNot Nothing AndAlso comparedList.Count > 0 AndAlso posList IsNot Nothing AndAlso posList.Count > 0 Then
                Select Case trigger
                    Case ISettings.enTrigger.Left
                        Dim excludedFilter As New ExcludedIdFilter()
                        excludedFilter.ExcludedIds = comparedList.Select(AddressOf GetLeftId).AsEnumerable().ToList()
                        result = posList.Where(AddressOf excludedFilter.IsNotExcluded).Select(AddressOf SelectListNode).OrderBy(AddressOf GetListNodeId).AsEnumerable().ToList()
                    Case ISettings.enTrigger.Right
                        Dim ignoredFilter As New IgnoredIdFilter()
                        ignoredFilter.IgnoredIds = comparedList.Select(AddressOf GetRightId).AsEnumerable().ToList()
                        result = posList.Where(AddressOf ignoredFilter.IsNotIgnored).Select(AddressOf SelectNode).OrderBy(AddressOf GetNodeIdValue).AsEnumerable().ToList()
                    ' Any trigger other than Left or Right logs a debug entry and returns the
                    ' empty list.
                    Case Else
                        Log.Debug(StringDecoder.GetString(-41240563))
                        Return result
                End Select
            End If
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Transforms the protocol XML with a stylesheet from the help directory and writes the HTML
    ''' into the base directory. It then copies one folder and replaces another from the plugin's
    ''' public document path into the base directory, and opens a file there through Process.Start,
    ''' which uses the shell association. A Nothing protocol does nothing.
    ''' </summary>
    Private Sub ExportProtocol(protocol As UC.Contracts.IProtocol)
        Try
            If protocol Is Nothing Then
                Return
            End If
            Dim html As String
            Dim xslPath As String = String.Empty
            xslPath = _helpDirectory.FullName & StringDecoder.GetString(-41240383)
            ' A missing stylesheet stops the export with an ArgumentException that names the path,
            ' before any file is written.
            If Not File.Exists(xslPath) Then
                Throw New ArgumentException(StringDecoder.GetString(-41240356) & xslPath & StringDecoder.GetString(-41240336))
            End If
            html = TransformXml(protocol.ToXml(), xslPath)
            ' Encoding.Default makes the written bytes depend on the runtime's default encoding,
            ' so characters it cannot represent do not survive.
            File.WriteAllBytes(_baseDirectory.FullName & StringDecoder.GetString(-41240437), Encoding.Default.GetBytes(html))
            CopyDirectory(New DirectoryInfo(Path.Combine(Core.Settings.PublicDocumentPath, Description, StringDecoder.GetString(-41249901))), New DirectoryInfo(Path.Combine(_baseDirectory.FullName, StringDecoder.GetString(-41249901))))
            ReplaceDirectory(New DirectoryInfo(Path.Combine(Core.Settings.PublicDocumentPath, Description, StringDecoder.GetString(-41240418))), New DirectoryInfo(Path.Combine(_baseDirectory.FullName, StringDecoder.GetString(-41240418))))
            ' Opening happens last, after the HTML and both folders are in place in the base
            ' directory.
            Process.Start(Path.Combine(_baseDirectory.FullName, StringDecoder.GetString(-41240406)))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the XML with XmlResolver set to Nothing, so no external resources are resolved while
    ''' it is parsed. The stylesheet is compiled with debugging enabled, the output goes to a memory
    ''' stream, and that stream is read back as a string.
    ''' </summary>
    Private Function TransformXml(xml As String, xslPath As String) As String
        Dim stream As MemoryStream
        Dim transform As XslCompiledTransform
        Dim document As XmlDocument
        Try
            stream = New MemoryStream()
            document = New XmlDocument()
            document.XmlResolver = Nothing
            document.LoadXml(xml)
            transform = New XslCompiledTransform(True)
            transform.Load(xslPath)
            transform.Transform(document, Nothing, stream)
            ' Rewinding is required: after Transform the position is at the end, and ReadToEnd
            ' would return an empty string.
            stream.Position = 0
            Dim result As String
            Dim reader As New StreamReader(stream)
            result = reader.ReadToEnd()
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Wrapper around DeleteDirectory; exceptions pass through unchanged.
    ''' </summary>
    Private Sub ClearDirectory(directory As DirectoryInfo)
        Try
            DeleteDirectory(directory)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maps Right and Bottom directly; every other region returns defaultRegion without logging.
    ''' </summary>
    Private Function MapRegionOrDefault(region As ISettings.enRegion, defaultRegion As IPlugin.UIRegion) As IPlugin.UIRegion
        Try
            Select Case region
                Case ISettings.enRegion.Right
                    Return IPlugin.UIRegion.Right
                Case ISettings.enRegion.Bottom
                    Return IPlugin.UIRegion.Bottom
                Case Else
                    Return defaultRegion
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Maps Right and Bottom the same way as MapRegionOrDefault, but any other region yields
    ''' UIRegion.None and a warning that includes the region's name. ShowProtocolView uses this
    ''' mapping for the protocol tab.
    ''' </summary>
    Private Function ToUiRegion(region As ISettings.enRegion) As IPlugin.UIRegion
        Try
            Dim result As IPlugin.UIRegion = IPlugin.UIRegion.None
            Select Case region
                Case ISettings.enRegion.Right
                    result = IPlugin.UIRegion.Right
                Case ISettings.enRegion.Bottom
                    result = IPlugin.UIRegion.Bottom
                Case Else
                    Log.Warn(region.ToString() & StringDecoder.GetString(-41240386))
            End Select
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When ShowProtocol is off, an existing view is cleared and closed under a name built from the
    ''' plugin name and the view name, and nothing else happens. Otherwise a view is made available,
    ''' shown in a tab page in the configured region, and asked to render the protocol.
    ''' </summary>
    Private Sub ShowProtocolView(view As Contracts.IProtocolView, protocol As UC.Contracts.IProtocol, reload As Boolean, visible As Boolean, settings As ISettings)
        Try
            If Not settings.ShowProtocol Then
                If view IsNot Nothing Then
                    view.View.ClearAll()
                    CloseProtocolView(Name & StringDecoder.GetString(-41239398) & view.Name, settings)
                End If
                Return
            End If
            ' A view is created only when none is passed in; its selection event is then
            ' wired to SelectMessagePosition, and the current workspace keeps it.
            If view Is Nothing Then
                view = New ProtocolView(Factory, settings.ColumnInfo)
                AddHandler view.View.AfterSelectedItemChanged, AddressOf SelectMessagePosition
                ' A ProtocolView the workspace already holds is not replaced; the newly created
                ' view is still used for the rest of this call.
                If HasWorkSpace() AndAlso RetrieveWorkSpace().ProtocolView Is Nothing Then RetrieveWorkSpace().ProtocolView = view
            End If
            Dim region As IPlugin.UIRegion
            Dim tabPage As UIControl = Nothing
            Dim key As String = StringDecoder.GetString(-41240232)
            region = ToUiRegion(settings.ProtocolRegion)
            ' A tab page already registered under the key is reused: its region is cleared first,
            ' and the tab is shown again with the view.
            If UIControls.ContainsKey(key) Then
                ClearRegion(region)
                tabPage = UIControls(key)
                ShowTabPage(Me, tabPage, tabPage.Name, tabPage.Caption, region, CType(view, System.Windows.Forms.Control))
            Else
                tabPage = New UIControl()
                tabPage = CreateTabPage(Me, key, MsgText(Name & StringDecoder.GetString(-41240199), StringDecoder.GetString(-41249678), New Object() {}), region, CType(view, System.Windows.Forms.Control), Nothing)
                ' The name returned by CreateTabPage is checked, so a page already registered
                ' under that name is not added twice.
                If Not UIControls.ContainsKey(tabPage.Name) Then
                    UIControls.Add(tabPage.Name, tabPage)
                End If
                ' The region is shown explicitly only for a newly created tab; the reuse path
                ' relies on ShowTabPage.
                ShowRegion(Me, region, True, True, 100)
            End If
            If tabPage IsNot Nothing Then
                SelectTabPage(tabPage)
            End If
            view.ShowProtocol(protocol, _uiStyle, New Object() {BackColor}, reload, settings.ColumnInfo, settings.ShowDiffItems)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the view's AfterSelectedItemChanged event and moves the workspace selection to the
    ''' position the chosen message points to. When both Ids are set the left one wins, and Ids of 0
    ''' or less select nothing. Nothing happens without a workspace or when the message is not
    ''' found.
    ''' </summary>
    Private Sub SelectMessagePosition(protocol As UC.Contracts.IProtocol, message As UC.Contracts.IMessage)
        Try
            Dim filter As New LeftPosFilter()
            LogDebug(StringDecoder.GetString(-41240306))
            If protocol Is Nothing OrElse message Is Nothing Then
                Return
            End If
            ' protocol must be the concrete Protocol type for this cast to succeed. The filter
            ' object carries the found message, so MatchesLeftPos can compare nodes against it.
            filter.Result = CType(protocol, Protocol).GetMessage(protocol, message.Id)
            If filter.Result IsNot Nothing AndAlso HasWorkSpace() Then
                If filter.Result.PosLeftId > 0 Then
                    ' In trial mode a left position whose node is marked Trial is not selected;
                    ' the handler returns without changing the selection.
                    If CurrentSettings.TrialMode Then
                        Dim node As UC.Contracts.IListNode = WorkSpace.CompareUnit.LVLeft.PosList.Where(AddressOf filter.MatchesLeftPos).Select(AddressOf SelectRawNode).FirstOrDefault()
                        If node IsNot Nothing AndAlso CType(node, ILVPos).Trial Then
                            Return
                        End If
                    End If
                    RetrieveWorkSpace().SelectedIdLeft = filter.Result.PosLeftId
                ElseIf filter.Result.PosRightId > 0 Then
                    RetrieveWorkSpace().SelectedIdRight = filter.Result.PosRightId
                End If
            End If
            LogDebug(StringDecoder.GetString(-41240272))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Exports the workspace's result protocol when there is one, which also opens the generated
    ''' page. It then enables the ribbon's protocol button whenever the ribbon group exists, even
    ''' when there was no protocol to export.
    ''' </summary>
    Private Sub UpdateProtocolButtons(workSpace As Contracts.IWorkSpace)
        Try
            If workSpace Is Nothing Then
                Return
            End If
            If workSpace.ResultProtocol IsNot Nothing Then
                ExportProtocol(workSpace.ResultProtocol)
            End If
            If _rgTextCompare IsNot Nothing Then
                _rgTextCompare.EnableButtons(_rgTextCompare.rBtnProtocol, True)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Printing consists of the export done by UpdateProtocolButtons; no printer call is made here.
    ''' </summary>
    Public Sub PrintProtocol(workSpace As Contracts.IWorkSpace) Implements PrileTix.TextCompare.Contracts.ITextCompare.PrintProtocol
        Try
            UpdateProtocolButtons(workSpace)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Scans the templates in index order and returns the first whose TemplateName equals
    ''' templateName. If none matches, it falls back to the current template, so a name that is not
    ''' found still yields a template. Nothing is returned only when settings or its Templates is
    ''' Nothing.
    ''' </summary>
    Private Function FindTemplate(templateName As String, settings As ISettings) As ITemplate
        Try
            If settings IsNot Nothing AndAlso settings.Templates IsNot Nothing Then
                For index As Integer = 0 To settings.Templates.Count - 1
                    Dim template As ITemplate = settings.Templates.ItemAt(index)
                    If template IsNot Nothing AndAlso template.TemplateName = templateName Then
                        Return template
                    End If
                Next
            End If
            If settings Is Nothing OrElse settings.Templates Is Nothing Then
                Return Nothing
            End If
            Return settings.Templates.CurrentTemplate()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ITextCompare wrapper around FindTemplate.
    ''' </summary>
    Public Function GetTemplate(templateName As String, settings As ISettings) As ITemplate Implements PrileTix.TextCompare.Contracts.ITextCompare.GetTemplate
        Try
            Return FindTemplate(templateName, settings)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' sender must be an ITemplate that also implements IChangeTracker, or the casts throw. The log
    ''' entry records hash codes of the owner and change tracker to identify the instance.
    ''' </summary>
    Private Sub OnTemplatePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Dim template As ITemplate = CType(sender, ITemplate)
            LogDebug(StringDecoder.GetString(-41240110) & template.Owner.GetHashCode().ToString() & StringDecoder.GetString(-41240070) & template.ChangeTracker.GetHashCode().ToString() & StringDecoder.GetString(-41240171) & template.TemplateName & StringDecoder.GetString(-41240155))
            If HasWorkSpace() Then
                ' A modified template in any mode but Manual marks the files as not compared.
                ' Accepting its changes then clears IsModified, so later events reset the flag
                ' only after another edit.
                If RetrieveWorkSpace().CompareUnit.FileList IsNot Nothing AndAlso RetrieveWorkSpace().RgTextCompare IsNot Nothing AndAlso template.IsModified() AndAlso template.Sync <> ISettings.enSynchronize.Manual Then
                    RetrieveWorkSpace().CompareUnit.Settings.FilesCompared = False
                    CType(template, IChangeTracker).AcceptChanges()
                End If
                ' An empty property name, which PropertyChanged uses to mean all properties, is
                ' not forwarded to ApplyTemplate.
                If Not String.IsNullOrEmpty(e.PropertyName) Then
                    RetrieveWorkSpace().ApplyTemplate(template, e.PropertyName)
                End If
            End If
            LogDebug(StringDecoder.GetString(-41240147))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the changed property name and then forwards every change to the workspace
    ''' through ApplySettings. Exceptions are logged as warnings instead of rethrown, so a failing
    ''' update does not reach the code that raised the event.
    ''' </summary>
    Private Sub OnSettingsPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Dim settings As ISettings
        Dim showStatistic As Boolean
        Try
            LogDebug(StringDecoder.GetString(-41239990))
            settings = CType(sender, ISettings)
            If settings Is Nothing Then
                Return
            End If
            Select Case e.PropertyName
                Case StringDecoder.GetString(-41248998)
                    LogDebug(StringDecoder.GetString(-41239957))
                    ' The protocol is shown with reload set only when a workspace with a file list
                    ' exists; when ShowProtocol is off, the workspace's view is cleared and closed
                    ' instead.
                    If settings.ShowProtocol Then
                        If HasWorkSpace() Then
                            If RetrieveWorkSpace().CompareUnit.FileList IsNot Nothing Then
                                ShowProtocolView(RetrieveWorkSpace().ProtocolView, RetrieveWorkSpace().ResultProtocol, True, settings.ShowProtocol, settings)
                            End If
                        End If
                    ElseIf HasWorkSpace() AndAlso RetrieveWorkSpace().ProtocolView IsNot Nothing Then
                        RetrieveWorkSpace().ProtocolView.View.ClearAll()
                        CloseProtocolView(Name & StringDecoder.GetString(-41239398) & RetrieveWorkSpace().ProtocolView.Name, settings)
                    End If
                    LogDebug(StringDecoder.GetString(-41240042))
                Case StringDecoder.GetString(-41249356)
                    LogDebug(StringDecoder.GetString(-41239867))
                    If HasWorkSpace() AndAlso RetrieveWorkSpace().CompareUnit.FileList IsNot Nothing AndAlso RetrieveWorkSpace().RgTextCompare IsNot Nothing Then
                        showStatistic = RetrieveWorkSpace().CompareUnit.Settings.ShowStatistic
                        ' Statistic button state: with ShowStatistic on and files compared it is
                        ' enabled; with ShowStatistic on but not compared it stays unchanged; with
                        ' ShowStatistic off it is always disabled.
                        If CurrentSettings.FilesCompared Then
                            RetrieveWorkSpace().RgTextCompare.EnableButtons(RetrieveWorkSpace().RgTextCompare.BtnStatistic, showStatistic)
                        End If
                        If Not showStatistic Then
                            RetrieveWorkSpace().RgTextCompare.EnableButtons(RetrieveWorkSpace().RgTextCompare.BtnStatistic, showStatistic)
                        End If
                    End If
                    LogDebug(StringDecoder.GetString(-41239821))
                Case StringDecoder.GetString(-41249278)
                    LogDebug(StringDecoder.GetString(-41239903))
                    If HasWorkSpace() AndAlso RetrieveWorkSpace().CompareUnit.FileList IsNot Nothing Then
                        ' The navigation lists of both sides are rebuilt from their position lists
                        ' using the NavDiffItems setting.
                        RetrieveWorkSpace().UpdateNavList(RetrieveWorkSpace().CompareUnit.LVLeft.PosList, settings.NavDiffItems, ISettings.enTrigger.Left)
                        RetrieveWorkSpace().UpdateNavList(RetrieveWorkSpace().CompareUnit.LVRight.PosList, settings.NavDiffItems, ISettings.enTrigger.Right)
                    End If
                    LogDebug(StringDecoder.GetString(-41239732))
                Case StringDecoder.GetString(-41250754)
                    LogDebug(StringDecoder.GetString(-41239685))
                    If HasWorkSpace() AndAlso RetrieveWorkSpace().CompareUnit.FileList IsNot Nothing AndAlso RetrieveWorkSpace().RgTextCompare IsNot Nothing Then
                        Dim filesCompared As Boolean = RetrieveWorkSpace().CompareUnit.Settings.FilesCompared
                        ' The Compare button is enabled exactly when the files have not been
                        ' compared yet.
                        RetrieveWorkSpace().RgTextCompare.EnableButtons(RetrieveWorkSpace().RgTextCompare.rBtnCompare, Not filesCompared)
                    End If
                    LogDebug(StringDecoder.GetString(-41239767))
                Case StringDecoder.GetString(-41248806)
                    LogDebug(StringDecoder.GetString(-41239593))
                    If HasWorkSpace() AndAlso RetrieveWorkSpace().CompareUnit IsNot Nothing Then
                        ' The column layout is applied to the plugin's _protocolView field, not to
                        ' the workspace's ProtocolView.
                        _protocolView.View.ColumnInfo = RetrieveWorkSpace().CompareUnit.Settings.ColumnInfo
                    End If
                    LogDebug(StringDecoder.GetString(-41239680))
            End Select
            ' ApplySettings runs after the specific handling above, for every property name,
            ' including names that matched no case.
            If HasWorkSpace() AndAlso RetrieveWorkSpace().FileList IsNot Nothing Then
                RetrieveWorkSpace().ApplySettings(settings, e.PropertyName)
            End If
            LogDebug(StringDecoder.GetString(-41239635))
        Catch ex As Exception
            Log.Warn(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies an XDocument into an XmlDocument by loading it from the XDocument's reader, so later
    ''' changes to one do not affect the other.
    ''' </summary>
    Private Function ToXmlDocument(document As XDocument) As XmlDocument
        Try
            Dim result As New XmlDocument()
            Dim reader As XmlReader = document.CreateReader()
            result.Load(reader)
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
