' Provides a WinForms options page for text comparison. It shows the settings object passed in
' (font, colors, protocol, statistic and navigation flags) and a grid of tree node settings, where
' entries are selected, given priorities and assigned format, separator and alignment. The
' constructor opens an edit session on the settings' change tracker and fills the plain controls.
' The Load handler then binds the controls, takes a snapshot of the tree node list and fills the
' grid, and the grid's DataSourceChanged handler builds the columns. Grid edit events find the
' matching tree node setting by NodeLabel, write the change back and renumber priorities. The host
' drives the page through IActionHandler: save accepts the tracked changes, stores them and
' applies them to the IRgTextCompare object, while cancel rolls them back and rebuilds the tree
' node list from the snapshot.
Imports PrileTix.Contracts
Imports System.IO
Imports PrileTix.Compare.Contracts
Imports log4net
Imports ChangeTracker.Contracts
Imports PrileTix.TextCompare.Contracts
Imports WinForms.Binding
Imports UIControls.Contracts.Extensions

Public Class ctrlView1
    Implements IActionHandler

    Private _log As ILog = LogManager.GetLogger(GetType(ctrlView1))
    ''' <summary>
    ''' Holds the settings passed to the constructor. The object must also implement
    ''' INotifyPropertyChanged and IChangeTracker, because the constructor casts it to both and save
    ''' and cancel go through the tracker.
    ''' </summary>
    Private kf As PrileTix.Compare.Contracts.ISettings = Nothing
    ''' <summary>
    ''' Supplies every localized text and the UI style. The constructor also casts it to INotifier.
    ''' </summary>
    Private _plugin As IPlugin = Nothing
    ''' <summary>
    ''' _bindings.DataSource stays Nothing until the Load handler has run. IsModified and saving both
    ''' depend on it being set.
    ''' </summary>
    Private _bindings As Bindings = New Bindings
    ''' <summary>
    ''' Set by cancel and cleared by save. While it is True, IsModified reports False even when the
    ''' settings report a change.
    ''' </summary>
    Private _cancelledSinceSave As Boolean = False
    ''' <summary>
    ''' Highest Order among the tree node settings, recomputed by GetOrderNumber. A newly
    ''' selected entry gets _maxOrder + 1.
    ''' </summary>
    Private _maxOrder As Integer = 0
    Private kk As Integer = 0
    Private kl As Boolean = False
    Private _core As ICore = Nothing
    Private _assemblyName As String = String.Empty
    ''' <summary>
    ''' Clones of the tree node settings, taken in the Load path. Cancel rebuilds the list by
    ''' cloning this snapshot again, so the snapshot still holds the loaded state after repeated
    ''' cancels.
    ''' </summary>
    Private _treeNodeSnapshot As IList(Of ITreeNodeSetting) = Nothing
    ''' <summary>
    ''' Optional receiver of the saved settings through ApplyCurrentSettings.
    ''' </summary>
    Private _ribbonGroups As IRgTextCompare = Nothing
    Private kq As Integer = 0
    ''' <summary>
    ''' _pendingShowProtocol and _pendingShowDiffItems buffer ShowProtocol and ShowDiffItems; they reach the settings only on
    ''' cmdSave.
    ''' </summary>
    Private _pendingShowProtocol As Boolean = False
    Private _pendingShowDiffItems As Boolean = False

    Public Event OnCommand As IActionHandler.OnCommandEventHandler Implements IActionHandler.OnCommand

    Public Sub New(ByVal settings As PrileTix.Compare.Contracts.ISettings, ByVal plugin As IPlugin, ByVal rgTextCompare As IRgTextCompare)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Try

            kf = settings
            ' Both casts fail if the settings object lacks the interface. The subscribed handler
            ' takes no action.
            AddHandler CType(kf, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Settings_PropertyChanged
            ' Opens the change-tracking session that AcceptChanges in SaveControlTraks and
            ' RollbackChanges in CancelControlTraks later act on.
            CType(kf, IChangeTracker).BeginEdit()

            _plugin = plugin
            ' plugin must implement INotifier. If plugin is Nothing, reading Core here throws a
            ' NullReferenceException.
            _core = CType(plugin, INotifier).Core

            _assemblyName = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

            _ribbonGroups = rgTextCompare

            ' The region combo is filled and its selection set before the check boxes. It is then
            ' disabled here, and the Load handler disables it again.
            fillcontrols(ProtocolRegionComboBox, kf)
            ' Assigning Checked raises CheckedChanged only when it differs from the designer's
            ' False. _pendingShowProtocol and _pendingShowDiffItems therefore pick up True values here, keep False otherwise, and
            ' match the settings either way.
            ProtocolCheckBox.Checked = kf.ShowProtocol
            ProtocolRegionComboBox.Enabled = False

            DiffItemsCheckBox.Checked = kf.ShowDiffItems
            StatisticCheckBox.Checked = kf.ShowStatistic
            NavDiffCheckBox.Checked = kf.NavDiffItems

            ' Sets only behaviour flags on the grid. Its columns and data come later, from
            ' FillGridProperties in the Load path.
            InitializeGrid(DiffGrid)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Registers NavDiffCheckBox with _bindings under the NavDiffItems property, and does nothing
    ''' while the settings are Nothing. kf_PropertyChanged calls it before it assigns
    ''' _bindings.DataSource.
    ''' </summary>
    Private Sub initialize_bindings()

        Try

            If (Not kf Is Nothing) Then
                With _bindings
                    .AddCheckBox(NavDiffCheckBox, "NavDiffItems", kf.NavDiffItems)
                End With
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Adds one localized entry for each enRegion value 0 and 1, with the member name as fallback
    ''' text. It then selects the entry whose index equals ProtocolRegion, so a value above 1 makes
    ''' SelectedIndex throw.
    ''' </summary>
    Private Sub fillcontrols(ByVal cmb As ComboBox, ByVal settings As PrileTix.Compare.Contracts.ISettings)

        Try

            For item As PrileTix.Compare.Contracts.ISettings.enRegion = 0 To 1
                cmb.Items.Add(MsgText(DiffGrid, item.ToString, item.ToString))
            Next

            cmb.SelectedIndex = settings.ProtocolRegion

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Load handler and the main setup step after construction. It disables the region combo,
    ''' applies the license rule to the grid and then runs kf_PropertyChanged, which fills the
    ''' controls and sets _bindings.DataSource.
    ''' </summary>
    Private Sub ControlPropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ProtocolRegionComboBox.Enabled = False
            SetLicenseTraks(kf.License)
            kf_PropertyChanged(sender, e)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Only Read and Write enable the grid. Full, and any other license value, leave it disabled.
    ''' </summary>
    Private Sub SetLicenseTraks(ByVal licence As PrileTix.Compare.Contracts.ISettings.enLicense)

        Try

            Dim enable As Boolean = False

            Select Case licence
                Case PrileTix.Compare.Contracts.ISettings.enLicense.Full
                    enable = False
                Case PrileTix.Compare.Contracts.ISettings.enLicense.Read, PrileTix.Compare.Contracts.ISettings.enLicense.Write
                    enable = True
                Case Else
                    enable = False
            End Select

            DiffGrid.Enabled = enable
        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Pushes the settings into the page in a fixed order: bindings, then font and color displays
    ''' and check boxes, then _bindings.DataSource, then the grid, then the cancel snapshot, and
    ''' last the localized control texts.
    ''' </summary>
    Private Sub kf_PropertyChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            initialize_bindings()

            ' Shows the family name followed by the size rounded to a whole number, so a 9.75 pt
            ' font shows its family name and 10.
            FontNameBox.Text = kf.Font.FontFamily.Name & " " & CInt(kf.Font.Size)
            FontColorBox.BackColor = kf.FontColor
            SelNodeForeColorBox.BackColor = kf.SelNodeForeColor
            SelNodeBackColorBox.BackColor = kf.SelNodeBackColor
            NavDiffCheckBox.Checked = kf.NavDiffItems
            ProtocolCheckBox.Checked = kf.ShowProtocol
            StatisticCheckBox.Checked = kf.ShowStatistic

            _bindings.DataSource = kf

            ' FillGridProperties assigns the grid's DataSource, and the grid's DataSourceChanged
            ' handler then builds the columns.
            FillGridProperties(DiffGrid)
            Dim oz As Integer = kf.OZFormatLength

            ' The snapshot records the list as it stood when the Load handler ran. Cancel restores
            ' exactly this state.
            _treeNodeSnapshot = New List(Of ITreeNodeSetting)
            For Each item As ITreeNodeSetting In kf.TreeNodeSettings
                item = item.Clone
                _treeNodeSnapshot.Add(item)
            Next

            ' Translates the control texts, using each control's current Text as the fallback, so
            ' a control without a translation keeps the value set above.
            ControlPanel()

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Raises OnCommand once for each ActionFlags value, then once for cmdSave and once for
    ''' cmdCancel. Every call passes the method name as its first argument, so it binds to the
    ''' public DoCommand(String, ...) overload and only raises the event; the flag and state go in
    ''' params.
    ''' </summary>
    Private Sub DoControlCommand()

        Dim flags As Array = [Enum].GetValues(GetType(IActionHandler.ActionFlags))
        Dim oldState As Boolean = False
        Dim commandName As String = NameOf(DoControlCommand)

        Try

            If flags IsNot Nothing Then
                For Each item As String In flags
                    DoCommand(commandName, item, oldState)
                Next
            End If

            DoCommand(NameOf(DoControlCommand), IActionHandler.ActionFlags.cmdSave, True)
            DoCommand(NameOf(DoControlCommand), IActionHandler.ActionFlags.cmdCancel, True)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' All MsgText overloads go through _plugin. With _plugin Nothing, or on any logged error, the passed
    ''' text comes back (an empty string for this overload), so callers never get an exception
    ''' from a lookup.
    ''' </summary>
    Private Function MsgText(ByVal ctrl As Windows.Forms.Control, ByVal ParamArray params() As Object) As String

        Dim text As String = String.Empty

        Try

            If (Not _plugin Is Nothing) Then
                text = _plugin.MsgText(Me.Name, ctrl, String.Empty, String.Empty, params)
            End If

        Catch exp As Exception

            _log.Error(exp.Message, exp)

        End Try

        Return text

    End Function

    ''' <summary>
    ''' Same lookup with a fallback text supplied by the caller, which is also the result when no
    ''' plugin is set.
    ''' </summary>
    Private Function MsgText(ByVal ctrl As Windows.Forms.Control, ByVal text As String, ByVal ParamArray params() As Object) As String

        Try

            If (Not _plugin Is Nothing) Then
                text = _plugin.MsgText(Me.Name, ctrl, text, String.Empty, params)
            End If

        Catch exp As Exception

            _log.Error(exp.Message, exp)

        End Try

        Return text

    End Function

    ''' <summary>
    ''' Adds a hint that is passed on to the plugin's lookup.
    ''' </summary>
    Private Function MsgText(ByVal ctrl As Windows.Forms.Control, ByVal text As String, ByVal hint As String, ByVal ParamArray params() As Object) As String

        Try

            If (Not _plugin Is Nothing) Then
                text = _plugin.MsgText(Me.Name, ctrl, text, hint, params)
            End If

        Catch exp As Exception

            _log.Error(exp.Message, exp)

        End Try

        Return text

    End Function

    ''' <summary>
    ''' Keys the lookup by a name string instead of a control. ControlPanel and the grid code call
    ''' it with control names or with keys built from the grid name and a column key.
    ''' </summary>
    Private Function MsgText(ByVal ctrlName As String, ByVal text As String, ByVal ParamArray params() As Object) As String

        Try

            If (Not _plugin Is Nothing) Then
                text = _plugin.MsgText(Me.Name, ctrlName, text, params)
            End If

            Return text

        Catch exp As Exception

            _log.Error(exp.Message, exp)

        End Try

        Return text

    End Function

    ''' <summary>
    ''' Localizes up to three levels of nested controls: each visible control with non-empty Text
    ''' gets MsgText(its Name, its Text). A hidden control skips its whole subtree, and controls
    ''' deeper than the third level keep their text.
    ''' </summary>
    Private Sub ControlPanel()

        Try

            For Each ctrl As Windows.Forms.Control In Controls

                If ctrl.Visible Then

                    If Not String.IsNullOrEmpty(ctrl.Text) Then
                        ctrl.Text = MsgText(ctrl.Name, ctrl.Text)
                    End If

                    For Each ctrl2 As Windows.Forms.Control In ctrl.Controls

                        If ctrl2.Visible Then

                            If Not String.IsNullOrEmpty(ctrl2.Text) Then
                                ctrl2.Text = MsgText(ctrl2.Name, ctrl2.Text)
                            End If

                            For Each ctrl3 As Windows.Forms.Control In ctrl2.Controls

                                If ctrl3.Visible Then

                                    If Not String.IsNullOrEmpty(ctrl3.Text) Then
                                        ctrl3.Text = MsgText(ctrl3.Name, ctrl3.Text)
                                    End If

                                End If

                            Next

                        End If

                    Next

                End If

            Next

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub Settings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)

        Try
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Unlike most handlers here, errors are logged and not rethrown. _plugin must implement
    ''' ITextCompare.
    ''' </summary>
    Private Sub ControlStyle(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged

        Try

            ' Metro style turns the three panels light gray. Any other style gives them the
            ' default control back color.
            Dim style As UIStyle = (CType(_plugin, ITextCompare)).Style

            If style = UIStyle.Metro Then
                OptionsPanel.BackColor = Color.LightGray
                ColorPanel.BackColor = Color.LightGray
                TitlePanel.BackColor = Color.LightGray
            Else
                OptionsPanel.BackColor = Control.DefaultBackColor
                ColorPanel.BackColor = Control.DefaultBackColor
                TitlePanel.BackColor = Control.DefaultBackColor
            End If

            'Gridfarben
            With DiffGrid
                ' The grid styles and the buttons below take the control's own BackColor, which
                ' has just changed when this handler runs.
                .Styles("Caption").BackColor = Me.BackColor
                .Styles("CaptionFooter").BackColor = Me.BackColor
                .Styles("HighlightRow").BackColor = Me.BackColor
                .Styles("EvenRow").BackColor = Me.BackColor
                .Refresh()
            End With

            FontColorButton.BackColor = Me.BackColor
            FontNameBox.BackColor = Me.BackColor
            StatisticCheckBox.BackColor = Me.BackColor
            FontButton.BackColor = Me.BackColor
            SelNodeForeColorButton.BackColor = Me.BackColor
            SelNodeBackColorButton.BackColor = Me.BackColor

            ' The two swatches show the chosen selection colors, not the control's BackColor, so
            ' they are set again from the settings.
            SelNodeForeColorBox.BackColor = kf.SelNodeForeColor
            SelNodeBackColorBox.BackColor = kf.SelNodeBackColor

        Catch exp As Exception

            _log.Error(exp.Message, exp)

        End Try

    End Sub

    Private Sub OnThemeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ForeColorChanged

        Try
        Catch exp As Exception
            _log.Error(exp.Message, exp)
        End Try

    End Sub

    ''' <summary>
    ''' Sets grid behaviour only. Its one call is in the constructor.
    ''' </summary>
    Private Sub InitializeGrid(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Try

            With grid
                .AlternatingRows = True             'Zeilen abwechselnd farbig
                .AllowColSelect = False             'Spalten selektieren?
                .AllowAddNew = False                'Datenzeilen hinzufügen
                .AllowFilter = True                 'Filtern von Daten

                .AllowDrag = True                   'Spalten per Drag & Drop verschieben
                .AllowDrop = True                   'Spalten per Drag & Drop verschieben
                .AllowRowSelect = False             'Zeilen selektieren
                .AllowDelete = True                 'Datenzeile löschen
                .AllowArrows = True                 'Pfeiltasten verwenden

                .AllowSort = True                   'Datenzeilen sortieren

                .AllowUpdate = True                 'Daten bearbeiten
                .ExtendRightColumn = True           'Die letzte Datenspalte wird in der Breite ausgedehnt, wenn die letzte Spalte sichtbar ist
                .MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None 'Zeilen mehrfach selektieren

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Binds the grid to a new list of the tree node settings sorted by -1 * (CInt(Not IsSelected)
    ''' * 100) + Order. In VB, CInt(True) is -1, so a selected entry's key is its Order and an
    ''' unselected entry's key is 100 + Order. Selected orders 2 and 1 plus an unselected 0
    ''' therefore sort as 1, 2, then 100.
    ''' </summary>
    Private Sub FillGridProperties(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Try

            With grid
                .DataSource = kf.TreeNodeSettings.OrderBy(Function(x) -1 * (CInt(Not x.IsSelected) * 100) + x.Order).Select(Function(x) x).ToList
                ' Runs after the DataSource assignment because it finds the alignment column by
                ' its caption, which the DataSourceChanged handler sets.
                InitializeGrid2(grid)
                ReadonlyColumns(grid)
            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets widths and visibility on split 0, by name and by display index. The indexes refer to
    ''' the layout that Grid_DataSourceChanged produces, so reordering columns there changes which
    ''' column each index hits.
    ''' </summary>
    Private Sub AutoSizeColumns(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Try

            With grid

                'Die Display Columns erben von der Klasse CollectionBase.
                'CollectionBase bietet eine typsichere Schnittstelle, um Elemente
                'hinzuzufügen, so dass jeder Collection, die von CollectionBase erbt,
                'nur Elemente des bestimmten Datentyps hinzugefügt werden können
                ' (hier C1DisplayColumn).
                For Each clm1 As C1.Win.C1TrueDBGrid.C1DisplayColumn In .Splits(0).DisplayColumns
                    clm1.Width = 60
                Next

                ' These helper columns stay in the data so their cells can still be read
                ' (NodeLabel links each row to its setting), but they are not shown.
                .Splits(0).DisplayColumns("FormatType").Visible = False
                .Splits(0).DisplayColumns("NodeLabel").Visible = False
                .Splits(0).DisplayColumns("NodeFormat").Visible = False
                .Splits(0).DisplayColumns("NodeName").Visible = False

                .Splits(0).DisplayColumns(2).AutoSize()
                ' A 500-pixel-wide grid, for example, gives this column a minimum width of 200
                ' pixels.
                .Splits(0).DisplayColumns(2).MinWidth = .Width / 2.5 'Wichtig damit in der Breite immer die Spalten drin sind.
                .Splits(0).DisplayColumns(2).Locked = True

                .Splits(0).DisplayColumns(6).AutoSize()
                .Splits(0).DisplayColumns(9).AutoSize()

                For Each clm1 As C1.Win.C1TrueDBGrid.C1DisplayColumn In .Splits(0).DisplayColumns

                    ' With FetchStyle on every column, Grid_FetchCellStyle runs for each cell and
                    ' sets the background and the locking of columns 2 and 9.
                    clm1.FetchStyle = True

                Next

                .Splits(0).DisplayColumns(8).AutoSize()

                .Splits(0).DisplayColumns(0).Width = 12
                .Splits(0).DisplayColumns(0).AllowSizing = False

                .Splits(0).DisplayColumns(1).AllowSizing = True
                .Splits(0).DisplayColumns(1).Width = 15

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Column 2 is made gray and locked here and again per cell in Grid_FetchCellStyle. Column 8
    ''' gets black text.
    ''' </summary>
    Private Sub ReadonlyColumns(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Try

            With grid

                With .Splits(0).DisplayColumns(2) 'Name Spalte nur lesen
                    .Style.ForeColor = Color.Gray
                    .Locked = True
                End With

                With .Splits(0).DisplayColumns(8)
                    .Style.ForeColor = Color.Black
                End With

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Inserts an unbound data column at index and moves its display column in split 0 to the same
    ''' position. The display column is found by caption, so captions must be unique within the
    ''' grid. Rebind(True) keeps the column layout built so far.
    ''' </summary>
    Private Sub InsertColumn(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal caption As String, ByVal index As Integer, ByVal width As Integer, ByVal align As C1.Win.C1TrueDBGrid.AlignHorzEnum)

        Try

            Dim col As New C1.Win.C1TrueDBGrid.C1DataColumn
            Dim disCol As C1.Win.C1TrueDBGrid.C1DisplayColumn = Nothing

            With grid
                .Columns.Insert(index, col)
                col.Caption = caption

                disCol = .Splits(0).DisplayColumns(caption)
                .Splits(0).DisplayColumns.RemoveAt(.Splits(0).DisplayColumns.IndexOf(disCol))
                .Splits(0).DisplayColumns.Insert(index, disCol)

                .Splits(0).DisplayColumns(caption).Style.HorizontalAlignment = align
                .Splits(0).DisplayColumns(caption).HeadingStyle.HorizontalAlignment = align
                .Splits(0).DisplayColumns(caption).FetchStyle = True

                disCol.Visible = True
                disCol.Locked = False
                disCol.Width = width

                .Rebind(True)

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub Grid_AfterUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles DiffGrid.AfterUpdate
        Try

        Catch exp As Exception

            _log.Debug(exp)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Supplies the values of the unbound columns. The format column is recognized by its localized
    ''' caption, so the key used here must match the one Grid_DataSourceChanged uses to set that
    ''' caption.
    ''' </summary>
    Private Sub Grid_UnboundColumnFetch(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.UnboundColumnFetchEventArgs) Handles DiffGrid.UnboundColumnFetch

        Try

            Dim clm As String = e.Column.Caption

            If clm = MsgText(String.Concat(DiffGrid.Name, "txbFormat"), "txbFormat") Then

                ' The hidden NodeLabel column ties the grid row to its tree node setting.
                Dim t As String = DiffGrid.Columns("NodeLabel").CellText(e.Row)
                Dim nst As ITreeNodeSetting = (From x In kf.TreeNodeSettings _
                                               Where x.NodeLabel = t _
                                               Select x).FirstOrDefault

                Dim txt As String = nst.NodeFormat

                ' A format containing a dot is shown as digit counts, so "#0.00" appears as "2,2"
                ' through ConvertFormat. Any other format is shown unchanged.
                If txt.Contains(".") Then
                    e.Value = ConvertFormat(txt)
                Else
                    e.Value = txt
                End If

            ElseIf clm = MsgText(String.Concat(DiffGrid.Name, ".clmName"), "clmName") Then

                Dim txt As String = DiffGrid.Columns("NodeLabel").CellText(e.Row)
                ' The name column shows the label translated, with the label itself as both key
                ' and fallback.
                e.Value = MsgText(txt, txt)

            End If

        Catch exp As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Writes an edited format cell back to the matching tree node setting. It returns early when
    ''' the grid reports no pending change.
    ''' </summary>
    Private Sub Grid_UnboundColumnUpdated(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.UnboundColumnFetchEventArgs) Handles DiffGrid.UnboundColumnUpdated

        Try
            Dim t As String

            If Not DiffGrid.DataChanged Then
                Exit Sub
            End If

            t = DiffGrid.Columns("NodeLabel").CellText(DiffGrid.Row)
            Dim nst As ITreeNodeSetting = (From x In kf.TreeNodeSettings _
                                           Where x.NodeLabel = t _
                                           Select x).FirstOrDefault

            Dim str As String
            Dim clm As String = e.Column.Caption

            If clm = MsgText(String.Concat(DiffGrid.Name, "txbFormat"), "txbFormat") Then

                str = CType(DiffGrid.Columns(MsgText(String.Concat(DiffGrid.Name, "txbFormat"), "txbFormat")).Value, String)

                ' Double formats are stored as a pattern, so an entry of "2,3" is saved as
                ' "#0.000". Other types keep the text as typed.
                If nst.FormatType.Name = GetType(Double).Name Then
                    nst.NodeFormat = ReverseFormatConvert(str)
                Else
                    nst.NodeFormat = str
                End If

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Converts a dotted pattern into the number of characters on each side of the dot: "#0.00"
    ''' gives "2,2" and "0.000" gives "1,3". Only the first two parts of the split are read.
    ''' </summary>
    Private Function ConvertFormat(ByVal format As String) As String
        Try
            Dim newFormat As String()

            newFormat = format.Split(CChar("."))

            Dim leftCount As Integer = newFormat(0).Count
            Dim rightCount As Integer = newFormat(1).Count

            format = leftCount.ToString & "," & rightCount.ToString

            Return format
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Expects two whole numbers separated by "." or ",", with "." checked first. Example:
    ''' "2,2" gives one "#", then "0", then ".", then two "0": "#0.00". A left count of 0 or 1 adds no "#".
    ''' </summary>
    Private Function ReverseFormatConvert(ByVal format As String) As String

        Dim sb As System.Text.StringBuilder
        Dim newFormat As String()

        Try

            sb = New System.Text.StringBuilder
            newFormat = Nothing

            ' The dot is checked first, so "2.3" and "2,3" produce the same pattern.
            If format.Contains(".") Then
                newFormat = format.Split(CChar("."))
            ElseIf format.Contains(",") Then
                newFormat = format.Split(CChar(","))
            End If

            For i As Integer = 1 To CInt(newFormat(0)) - 1
                sb = sb.Append("#"c)
            Next

            sb = sb.Append("0")
            sb = sb.Append(".")

            ' A right count of 0 leaves a trailing dot, so "1,0" gives "0.".
            For i As Integer = 0 To CInt(newFormat(1)) - 1
                sb = sb.Append("0"c)
            Next

            format = sb.ToString

            Return format

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sets Order to 0 for each unselected entry and leaves selected ones untouched. Callers run it
    ''' before recomputing _maxOrder, so only selected entries count.
    ''' </summary>
    Private Sub ClearPriority()

        Try

            For Each nst As ITreeNodeSetting In kf.TreeNodeSettings

                If (Not nst.IsSelected) Then
                    nst.Order = 0
                End If

            Next

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Example: with _maxOrder = 3, a newly selected entry with Order 0 gets 4, while an entry that
    ''' already has an Order keeps it. Deselecting zeroes Order and lowers _maxOrder by one.
    ''' </summary>
    Private Sub SetTreeNodeSortNumber(ByVal nst As ITreeNodeSetting)

        Try
            If nst.IsSelected Then
                If nst.Order = 0 Then
                    nst.Order = _maxOrder + 1
                End If
            Else
                nst.Order = 0
                _maxOrder -= 1
            End If

        Catch exp As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Renumbers selected entries 1..n in their current sort order, closing gaps; unselected
    ''' entries get 0. Example: selected 2, 5, 7 plus one unselected become 1, 2, 3 and 0, with
    ''' _maxOrder = 3. LINQ ordering is stable, so equal Orders keep list order. nstItems is ByVal, so
    ''' the caller must assign the returned list.
    ''' </summary>
    Private Function ArrangeOrder(ByVal nstItems As IList(Of ITreeNodeSetting)) As IList(Of ITreeNodeSetting)

        Dim nstList As List(Of ITreeNodeSetting)

        Try

            'Ordnen nach erst order
            nstList = (From x In nstItems _
                      Order By -1 * (CInt(Not x.IsSelected) * 100) + x.Order _
                      Select x).ToList

            ' Zeroing every Order first means GetOrderNumber inside the loop sees only the entries
            ' already renumbered.
            For Each nst As ITreeNodeSetting In nstList
                nst.Order = 0
            Next

            For Each nst As ITreeNodeSetting In nstList

                _maxOrder = GetOrderNumber(nstList)

                If nst.IsSelected Then
                    nst.Order = _maxOrder + 1
                Else
                    nst.Order = 0
                End If

            Next

            _maxOrder = GetOrderNumber(nstList)
            ' Sorts again by the new numbers, so the returned list follows the order the grid
            ' shows.
            nstList = (From x In nstList Order By -1 * (CInt(Not x.IsSelected) * 100) + x.Order Select x).ToList

            nstItems = nstList

            Return nstItems

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Makes the alignment column a combo with three value items. With Translate on, the stored
    ''' left, center or right value is displayed as its localized text. The list is cleared first so
    ''' that repeated calls do not add the items twice. The column is found by the localized caption
    ''' that InitializeGridColumns sets.
    ''' </summary>
    Private Sub InitializeGrid2(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Dim cvs As C1.Win.C1TrueDBGrid.ValueItemCollection
        Dim vl As C1.Win.C1TrueDBGrid.ValueItem

        Try
            cvs = New C1.Win.C1TrueDBGrid.ValueItemCollection

            cvs.Add(New C1.Win.C1TrueDBGrid.ValueItem("left", MsgText("clmAlignment.left", "left (Left)")))
            cvs.Add(New C1.Win.C1TrueDBGrid.ValueItem("center", MsgText("clmAlignment.center", "center (Center)")))
            cvs.Add(New C1.Win.C1TrueDBGrid.ValueItem("right", MsgText("clmAlignment.right", "right (Right)")))

            With grid

                .Columns(MsgText(Path.Combine(.Name, "clmAlignment"), "clmAlignment")).ValueItems.Values.Clear()
                .Columns(MsgText(Path.Combine(.Name, "clmAlignment"), "clmAlignment")).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
                .Columns(MsgText(Path.Combine(.Name, "clmAlignment"), "clmAlignment")).ValueItems.Translate = True

                For Each vl In cvs
                    .Columns(MsgText(Path.Combine(.Name, "clmAlignment"), "clmAlignment")).ValueItems.Values.Add(vl)
                Next

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Moves Order and then IsSelected to the front of split 0, so IsSelected ends up first and
    ''' Order second. The columns are removed at fixed positions 5 and 2 but looked up by name for
    ''' reinsertion, so the starting layout must have them at those positions.
    ''' </summary>
    Private Sub ResizeColumns(ByRef grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal blnShowChecksNumber As Boolean)

        Dim clm As C1.Win.C1TrueDBGrid.C1DisplayColumn 'Nr. Spalte
        Dim clm2 As C1.Win.C1TrueDBGrid.C1DisplayColumn

        Try

            If blnShowChecksNumber Then

                With grid

                    clm = .Splits(0).DisplayColumns("Order")

                    If Not clm Is Nothing Then
                        .Splits(0).DisplayColumns.RemoveAt(5)
                        .Splits(0).DisplayColumns.Insert(0, clm)
                    End If

                    clm2 = .Splits(0).DisplayColumns("IsSelected")

                    If Not clm2 Is Nothing Then
                        .Splits(0).DisplayColumns.RemoveAt(2)
                        .Splits(0).DisplayColumns.Insert(0, clm2)
                    End If

                End With

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the editor text to black, because Grid_FetchCellStyle paints some cells gray.
    ''' </summary>
    Private Sub Grid_BeforeColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColEditEventArgs) Handles DiffGrid.BeforeColEdit

        Try
            Dim clm As C1.Win.C1TrueDBGrid.C1DataColumn = DiffGrid.Columns(e.ColIndex)
            Dim content As String = DiffGrid.Item(DiffGrid.Row, DiffGrid.Col).ToString

            _log.Debug("BeforeColEdit (" & content & ")")

            e.Column.EditorStyle.ForeColor = Color.Black

        Catch exp As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Runs for every cell because FetchStyle is on. Column 2 is always gray and locked. In column
    ''' 9, a value equal to OZFormatLength is gray and locked, and any other value is black and
    ''' editable. Val reads the leading number, so "3 x" counts as 3 and non-numeric text counts as
    ''' 0.
    ''' </summary>
    Private Sub Grid_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles DiffGrid.FetchCellStyle

        Try

            Dim value As Integer

            Select Case e.Col

                Case 2
                    e.CellStyle.ForeColor = Color.Gray
                    e.CellStyle.Locked = True

                Case 9 'Selektor Feld

                    value = Val(DiffGrid.Item(e.Row, e.Col))

                    If value = kf.OZFormatLength Then
                        e.CellStyle.ForeColor = Color.Gray
                        e.CellStyle.Locked = True
                    Else
                        e.CellStyle.ForeColor = Color.Black
                        e.CellStyle.Locked = False
                    End If

            End Select

            ' Every cell's background follows the control's BackColor.
            e.CellStyle.BackColor = Me.BackColor

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Returns the largest Order in the list, or 0 for an empty list or when no Order is positive.
    ''' For example, orders 0, 3 and 1 give 3.
    ''' </summary>
    Private Function GetOrderNumber(ByVal nstList As IList(Of ITreeNodeSetting)) As Integer

        Dim number As Integer

        Try
            number = 0

            For Each nst As ITreeNodeSetting In nstList
                If (nst.Order > number) Then
                    number = nst.Order
                End If
            Next

        Catch ex As Exception
            Throw

        End Try

        Return number

    End Function

    ''' <summary>
    ''' Rebuilds the column layout whenever the grid gets a data source that is not Nothing. The
    ''' order of steps matters: Order and IsSelected move first, the index column goes in at 2,
    ''' captions and the alignment combo are set, then the format column is added at the end and the
    ''' columns are sized. Last, unselected priorities are zeroed and _maxOrder is recomputed.
    ''' </summary>
    Private Sub Grid_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DiffGrid.DataSourceChanged

        Dim dcCount As Integer
        Dim grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

        Try

            grid = DiffGrid

            If Not grid.DataSource Is Nothing Then

                ResizeColumns(DiffGrid, True)

                InsertColumn(DiffGrid, "clmIndex", 2, 90, C1.Win.C1TrueDBGrid.AlignHorzEnum.Near)

                InitializeGridColumns(DiffGrid)

                InitializeGrid2(DiffGrid)
                dcCount = grid.Splits(0).DisplayColumns.Count

                InsertColumn(DiffGrid, "txbFormat", dcCount, 30, C1.Win.C1TrueDBGrid.AlignHorzEnum.Far)
                ' This caption is the localized key that Grid_UnboundColumnFetch and
                ' Grid_UnboundColumnUpdated compare column captions against.
                grid.Columns(9).Caption = MsgText(String.Concat(grid.Name, "txbFormat"), "txbFormat")

                If Not grid.Splits(0).DisplayColumns("NodeLabel") Is Nothing Then
                    grid.Splits(0).DisplayColumns("NodeLabel").Visible = False
                End If

                AutoSizeColumns(DiffGrid)

                ClearPriority()

                If Not kf Is Nothing Then
                    _maxOrder = GetOrderNumber(kf.TreeNodeSettings)
                End If

            End If

            grid = Nothing

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Columns 1 and 6 get fixed captions, and Grid_AfterColUpdate and Grid_AfterColEdit find those
    ''' columns by these same strings, so changing a caption here requires the same change there.
    ''' </summary>
    Private Sub InitializeGridColumns(ByRef grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        Try

            With grid

                .Columns(1).Caption = "Priorität"
                ' Path.Combine with a single argument returns it unchanged, so this key is the
                ' grid name followed by ".clmName".
                .Columns(2).Caption = MsgText(Path.Combine(.Name & ".clmName"), "clmName")
                .Columns(5).Caption = MsgText(Path.Combine(.Name, "clmDirection"), "Richtung")
                .Columns(6).Caption = "Trennzeichen"
                ' This key, the grid name and "clmAlignment" joined by the path separator, must
                ' match the key used in InitializeGrid2 and Grid_AfterColEdit, which find the
                ' column by the resulting caption.
                .Columns(8).Caption = MsgText(Path.Combine(.Name, "clmAlignment"), "clmAlignment")

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' After a column is committed, only the NodeFormat column writes back, to the setting matched
    ''' by NodeLabel. The priority and separator columns are handled in Grid_AfterColEdit.
    ''' </summary>
    Private Sub Grid_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles DiffGrid.AfterColUpdate

        Try
            Dim grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = DiffGrid
            Dim clm As String
            Dim t As String

            If Not grid.DataChanged Then
                Exit Sub
            End If

            t = grid.Columns("NodeLabel").CellText(DiffGrid.Row)
            Dim nst As ITreeNodeSetting = (From x In kf.TreeNodeSettings _
                                           Where x.NodeLabel = t _
                                           Select x).FirstOrDefault

            clm = e.Column.DataColumn.Caption

            Select Case clm

                Case "Priorität"

                    'Do Nothing

                Case "Trennzeichen"

                    'Do Nothing

                Case "NodeFormat"

                    nst.NodeFormat = CType(grid.Columns("NodeFormat").Value, String)

            End Select

            grid = Nothing

        Catch exp As Exception

            _log.Debug(exp)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Shifts any other selected entry already at position down by one, cascading while below
    ''' _maxOrder. Example: A=1, B=2, C=3, _maxOrder=3, and C is set to 1. A moves to 2 and B moves to 3; no
    ''' other entry holds 3, so it stops at C1, A2, B3. At or past _maxOrder only the colliding entry
    ''' moves, and _maxOrder becomes position + 1.
    ''' </summary>
    Private Sub AddPriority(ByVal position As Integer, ByVal text As String)

        Try

            ' Only another selected entry with the same Order counts as a collision. The entry
            ' being edited is excluded by its label.
            Dim fnst As ITreeNodeSetting = (From x In kf.TreeNodeSettings _
                                           Where x.IsSelected AndAlso x.NodeLabel <> text AndAlso x.Order = position _
                                           Select x).FirstOrDefault

            ' Without a collision nothing moves and _maxOrder keeps its value.
            If Not fnst Is Nothing Then

                Select Case position
                    Case Is < _maxOrder

                        If Not fnst Is Nothing Then
                            fnst.Order += 1
                        End If

                        text = fnst.NodeLabel

                        If Not text Is Nothing Then
                            AddPriority(fnst.Order, text)
                        End If

                    Case Is >= _maxOrder

                        If Not fnst Is Nothing Then
                            fnst.Order += 1
                            _maxOrder = position + 1
                        Else
                            _maxOrder = position
                        End If

                    Case Else

                        _log.Warn("Fehler add Prority")

                End Select

            End If

        Catch exp As Exception

            Throw

        End Try

    End Sub

    Private Sub Grid_ColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles DiffGrid.ColEdit

        Try

            Select Case e.ColIndex

                Case 1

                Case 5

                Case 6

                Case 2

                Case 3

                Case 4

                Case 7

                Case 8

                Case 9

                Case Else

            End Select

        Catch exp As Exception

            Throw

        End Try

    End Sub

#Region "C1 TrueDBGrid"

    ''' <summary>
    ''' Main write-back after a cell edit. It finds the tree node setting by the row's NodeLabel and
    ''' applies the change according to the column index; column 9 is left to
    ''' Grid_UnboundColumnUpdated. DataChanged is reset at the end, so grid_Enter does not rebind
    ''' because of this edit.
    ''' </summary>
    Private Sub Grid_AfterColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles DiffGrid.AfterColEdit

        Try

            With DiffGrid

                If Not .DataChanged Then
                    Exit Sub
                End If

                If Not kf Is Nothing Then

                    Dim t As String = .Columns("NodeLabel").CellText(DiffGrid.Row)
                    Dim nst As ITreeNodeSetting = (From x In kf.TreeNodeSettings _
                                                   Where x.NodeLabel = t _
                                                   Select x).FirstOrDefault

                    If Not nst Is Nothing Then

                        Select Case e.ColIndex
                            Case 9
                                Exit Select
                            Case 0

                                ' Order matters: unselected entries are zeroed, _maxOrder recomputed,
                                ' the toggled entry numbered, then all renumbered.
                                ClearPriority()

                                _maxOrder = GetOrderNumber(kf.TreeNodeSettings)

                                SetTreeNodeSortNumber(nst)

                                kf.TreeNodeSettings = ArrangeOrder(kf.TreeNodeSettings)

                                ' Rebinding to a sorted copy moves the toggled row to its new
                                ' place and runs the column rebuild in Grid_DataSourceChanged
                                ' again.
                                .DataSource = kf.TreeNodeSettings.OrderBy(Function(x) -1 * (CInt(Not x.IsSelected) * 100) + x.Order).Select(Function(x) x).ToList

                            ' Entering a priority selects the entry. A positive value pushes
                            ' colliding entries down through AddPriority and then renumbers 1..n:
                            ' with A=1 and B=2, typing 1 for B gives B=1 and A=2. A value of zero
                            ' or below deselects the entry.
                            Case 1

                                If Not nst.IsSelected Then
                                    nst.IsSelected = True
                                End If

                                If nst.Order > 0 Then

                                    AddPriority(nst.Order, t)
                                    kf.TreeNodeSettings = ArrangeOrder(kf.TreeNodeSettings)

                                    ' MoveNext commits the row. If an editor is still active
                                    ' afterwards, the grid is not rebound now.
                                    .MoveNext()

                                    If .EditActive Then
                                        Exit Select
                                    End If

                                    .DataSource = kf.TreeNodeSettings

                                Else
                                    nst.IsSelected = False
                                End If

                            Case 4

                                nst.NodeFormat = CType(.Columns("NodeFormat").Value, String)

                            Case 6

                                ' Read through the fixed caption set in InitializeGridColumns.
                                nst.Separator = .Columns("Trennzeichen").CellText(DiffGrid.Row) 'Trennzeichen

                            Case 8

                                nst.NodeAlignment = .Columns(MsgText(Path.Combine(.Name, "clmAlignment"), "clmAlignment")).CellText(DiffGrid.Row)

                        End Select

                    End If

                End If

                .DataChanged = False

            End With

        Catch ex As Exception

            _log.Debug(ex)
            Throw

        End Try

    End Sub

#End Region

#Region "Button"

    ''' <summary>
    ''' The dialog is preset with family and size only, so styles such as bold are not carried over.
    ''' The chosen font then replaces the setting as a whole.
    ''' </summary>
    Private Sub FontButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FontButton.Click

        Try

            Dim fld As New FontDialog
            fld.Font = New Font(kf.Font.FontFamily.Name, kf.Font.Size)

            If fld.ShowDialog = Windows.Forms.DialogResult.OK Then
                kf.Font = fld.Font
                FontNameBox.Text = kf.Font.FontFamily.Name & " " & CInt(kf.Font.Size)
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub FontColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FontColorButton.Click

        Try

            Dim clrd As New ColorDialog
            clrd.Color = kf.FontColor

            ' Cancelling the dialog leaves both the setting and the swatch unchanged.
            If clrd.ShowDialog = Windows.Forms.DialogResult.OK Then
                kf.FontColor = clrd.Color
                FontColorBox.BackColor = kf.FontColor
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub SelNodeForeColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelNodeForeColorButton.Click

        Try

            Dim clrd As New ColorDialog
            clrd.Color = kf.SelNodeForeColor

            If clrd.ShowDialog = Windows.Forms.DialogResult.OK Then
                kf.SelNodeForeColor = clrd.Color
                SelNodeForeColorBox.BackColor = kf.SelNodeForeColor
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub SelNodeBackColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelNodeBackColorButton.Click

        Try

            Dim clrd As New ColorDialog
            clrd.Color = kf.SelNodeBackColor

            If clrd.ShowDialog = Windows.Forms.DialogResult.OK Then
                kf.SelNodeBackColor = clrd.Color
                SelNodeBackColorBox.BackColor = kf.SelNodeBackColor
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

#End Region

#Region "Textbox"

    ''' <summary>
    ''' The three panels stretch to the control's width on every resize.
    ''' </summary>
    Private Sub ctrlView1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            OptionsPanel.Width = Me.Width
            ColorPanel.Width = Me.Width
            TitlePanel.Width = Me.Width

        Catch exp As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the swatch opens the same dialog as its button.
    ''' </summary>
    Private Sub FontColorBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FontColorBox.Click

        FontColorButton_Click(Me, Nothing)

    End Sub

    Private Sub SelNodeForeColorBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelNodeForeColorBox.Click

        SelNodeForeColorButton_Click(Me, Nothing)

    End Sub

    Private Sub SelNodeBackColorBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelNodeBackColorBox.Click

        SelNodeBackColorButton_Click(Me, Nothing)

    End Sub

#End Region

#Region "OfficeProvider Controls"

    ''' <summary>
    ''' Cancels every collapse, so the grid stays expanded.
    ''' </summary>
    Private Sub grid_BeforeCollapse(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BandEventArgs) Handles DiffGrid.Collapse
        Try
            e.Cancel = True
        Catch exp As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' When the grid gets focus while edits are pending and no editor is open, it is rebound to the
    ''' settings list so it shows their current state.
    ''' </summary>
    Private Sub grid_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiffGrid.Enter
        Try
            With DiffGrid

                If Not .EditActive Then
                    If .DataChanged Then
                        .DataSource = kf.TreeNodeSettings
                    End If
                End If

            End With

        Catch exp As Exception
            Throw
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Host entry point. It forwards to the private ActionFlags overload of DoCommand.
    ''' </summary>
    Public Function DoAction(ByVal action As IActionHandler.ActionFlags, ByVal ParamArray params() As Object) As Object Implements PrileTix.Contracts.IActionHandler.DoAction
        Try
            Return DoCommand(action, params)
        Catch exp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' cmdSave first copies the buffered protocol and diff-item flags into the settings, then
    ''' clears the cancel marker and saves. cmdCancel rolls back. Any other flag is only logged. The
    ''' result is always Nothing.
    ''' </summary>
    Private Function DoCommand(ByVal action As IActionHandler.ActionFlags, ByVal ParamArray params() As Object) As Object

        Try

            Select Case action

                Case IActionHandler.ActionFlags.cmdSave
                    kf.ShowProtocol = _pendingShowProtocol
                    kf.ShowDiffItems = _pendingShowDiffItems
                    _cancelledSinceSave = False
                    SaveControlTraks()

                Case IActionHandler.ActionFlags.cmdCancel
                    CancelControlTraks()
                Case Else
                    _log.Warn("Keine Option gefunden")
            End Select

            Return Nothing

        Catch exp As Exception

            Throw

        End Try

    End Function

    Public Function GetButtonState() As IActionHandler.ActionFlags Implements IActionHandler.GetButtonState
        ' Save and cancel are both offered at all times.
        Return IActionHandler.ActionFlags.cmdSave Or IActionHandler.ActionFlags.cmdCancel
    End Function

    Public Function IsModified() As Boolean Implements IActionHandler.IsModified
        Try
            Return IsModifiedIntern()
        Catch exp As Exception
            Throw
        End Try
    End Function

    Private Function IsModifiedIntern() As Boolean
        ' True only after Load has set the binding source, the settings report a change, and no
        ' cancel has happened since the last save.
        Return (Not _bindings.DataSource Is Nothing) AndAlso (kf.IsModified And (Not _cancelledSinceSave))
    End Function

    ''' <summary>
    ''' AcceptChanges runs before Save, so the tracker's accepted state matches what gets stored.
    ''' Nothing happens until the Load path has set _bindings.DataSource.
    ''' </summary>
    Private Sub SaveControlTraks()

        Try

            If (Not _bindings.DataSource Is Nothing) Then

                CType(kf, IChangeTracker).AcceptChanges()
                kf.Save()

                ' _ribbonGroups is optional; without it the settings are saved but not applied.
                If (Not _ribbonGroups Is Nothing) Then
                    _ribbonGroups.ApplyCurrentSettings(kf)
                End If

            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Sets the cancel marker first, so IsModified reports False even if a later step throws.
    ''' Tracked properties are rolled back, while the tree node list is rebuilt separately from the
    ''' snapshot, and the result is saved at once.
    ''' </summary>
    Private Sub CancelControlTraks()

        Try

            _cancelledSinceSave = True

            If (Not kf Is Nothing) Then
                _log.Debug("Cancel(): IsChanged: " & CType(kf, IChangeTracker).IsChanged.ToString)

                If (CType(kf, IChangeTracker).IsChanged) Then
                    CType(kf, IChangeTracker).RollbackChanges()
                End If

                kf.TreeNodeSettings = fillList(kf.TreeNodeSettings)
                kf.Save()
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Empties the passed list in place, then returns a new list of clones of _treeNodeSnapshot, or
    ''' an empty list when there is no snapshot. A Nothing argument is returned as is.
    ''' </summary>
    Private Function fillList(ByVal nstList As IList(Of ITreeNodeSetting)) As IList(Of ITreeNodeSetting)

        Dim nst As ITreeNodeSetting

        Try

            If (Not nstList Is Nothing) Then
                nstList.Clear()

                nstList = New List(Of ITreeNodeSetting)

                If (Not _treeNodeSnapshot Is Nothing) Then

                    For Each nneu As ITreeNodeSetting In _treeNodeSnapshot
                        nst = nneu.Clone
                        nstList.Add(nst)
                    Next

                End If

            End If

            Return nstList

        Catch ex As Exception

            Throw

        End Try

    End Function

    Private Sub ProtocolCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProtocolCheckBox.CheckedChanged

        Try

            _pendingShowProtocol = ProtocolCheckBox.Checked

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub StatisticCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatisticCheckBox.CheckedChanged

        Try

            ' The statistic flag goes straight into the settings instead of being buffered until
            ' save.
            kf.ShowStatistic = StatisticCheckBox.Checked

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Private Sub DiffItemsCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiffItemsCheckBox.CheckedChanged

        Try

            _pendingShowDiffItems = DiffItemsCheckBox.Checked

        Catch ex As Exception

            Throw

        End Try

    End Sub

#Region "IActionHandler"

    ''' <summary>
    ''' Only raises OnCommand with the given name and parameters and returns Nothing. It runs
    ''' neither save nor cancel.
    ''' </summary>
    Public Function DoCommand(ByVal command As String, ByVal ParamArray params() As Object) As Object Implements IActionHandler.DoCommand
        RaiseEvent OnCommand(command, params)
        Return Nothing
    End Function

    Public Sub Initialize() Implements IActionHandler.Initialize

    End Sub

    Public Sub Selected() Implements IActionHandler.Selected

    End Sub

    Public Sub UnSelected() Implements IActionHandler.UnSelected

    End Sub

#End Region

End Class
