' Shows one or more protocols, each a log DataTable, as groups in a tree grid: every ShowProtocol
' call appends a bold node row for the protocol and then loads its message rows on a
' BackgroundWorker. PaintGrid builds row arrays on the worker thread and hands them to the UI
' thread through Invoke. WorkComplete then records the protocol's row range, writes the header,
' reapplies filters and starts the next queued show. The Protocols list of descriptors is the
' shared state. Selection handlers use it to map a grid row back to a message, and Clear uses its
' stored row ranges to remove a protocol. GridBusy keeps selection, filter and clear events quiet
' while rows are being added or removed.
Imports UIControls.Contracts.Extensions

''' <summary>
''' Wraps a grid created elsewhere and passed to the constructor; all visual state lives in that
''' grid, and this class keeps only the descriptors and maps that tie grid rows back to protocols.
''' </summary>
Public Class FlexGridProtocolView
    Implements Contracts.IProtocolView

    ''' <summary>
    ''' One menu is shared by every protocol; each ShowProtocol empties it and puts in a fresh group
    ''' item, so only the column list of the last shown protocol is offered.
    ''' </summary>
    Protected ContextMenuStrip As ContextMenuStrip = Nothing
    ''' <summary>
    ''' Descriptors in show order, each holding the protocol, its node row, its merged header range
    ''' and its data row range; ClearAll removes them from the end.
    ''' </summary>
    Protected Protocols As IList(Of ProtocolDescriptor) = New List(Of ProtocolDescriptor)()
    Protected WithEvents _FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid = Nothing

    ''' <summary>
    ''' Non-Nothing only while a load is running; ShowProtocol queues new calls while it is set, and
    ''' WorkComplete resets it.
    ''' </summary>
    Private dwGrid As System.ComponentModel.BackgroundWorker = Nothing
    ''' <summary>
    ''' Keyed by status caption text, the same text PaintGrid writes into the LevelMessage cells, so
    ''' the grid can draw the image for a cell from its text.
    ''' </summary>
    Private imageMap As IDictionary(Of String, System.Drawing.Image) = New Dictionary(Of String, System.Drawing.Image)()
    ''' <summary>
    ''' Maps each message level to its caption; filled by SetStatusInfo and read by PaintGrid and
    ''' ShowHeader.
    ''' </summary>
    Private statusMap As IDictionary(Of Contracts.IMessage.MessageLevel, String) = New Dictionary(Of Contracts.IMessage.MessageLevel, String)()
    ''' <summary>
    ''' False only inside SelectItem when the caller asks for silent selection; both selection
    ''' handlers check it before raising their events.
    ''' </summary>
    Private _GridSelectedItemEventEnable As Boolean = True
    Private GroupColumnMenuItem As ToolStripMenuItem = Nothing
    ''' <summary>
    ''' Starts True, so no selection or filter events are raised before the first load completes; it
    ''' is also set while rows are removed.
    ''' </summary>
    Private GridBusy As Boolean = True
    ''' <summary>
    ''' Deferred ShowProtocol calls that arrived during a load; WorkComplete runs one per finished
    ''' load, and that call may start the next load.
    ''' </summary>
    Private pendingShows As Queue(Of Action) = New Queue(Of Action)()


    ''' <summary>
    ''' Column name to ColumnInfo for each entry in the column submenu, so a click can update the
    ''' protocol's column settings too.
    ''' </summary>
    Private menuColumnInfos As System.Collections.Hashtable = New System.Collections.Hashtable()
    Private ProtocolIdField As Integer = -1

    Private StatusProtocol As Contracts.IProtocol = Nothing
    ''' <summary>
    ''' Set only during ClearAll so that removing each protocol does not raise AfterRemoveProtocol.
    ''' </summary>
    Private ClearingAll As Boolean = False

    ''' <summary>
    ''' Last filter text: taken from the grid at construction, then updated by user filtering and by
    ''' the FilterDefinition setter.
    ''' </summary>
    Private _FilterDefinition As String = String.Empty

    ''' <summary>
    ''' Prepares the grid once: hidden until a protocol is shown, column 0 used as the tree column,
    ''' row selection only, no editing, owner drawing, and a bold ProtocolRow style for protocol
    ''' node rows.
    ''' </summary>
    Public Sub New(ByVal flexGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Try
            _FlexGrid = flexGrid
            _FilterDefinition = _FlexGrid.FilterDefinition


            ContextMenuStrip = New ContextMenuStrip()

            With _FlexGrid
                .Visible = False
                .Cols.Fixed = 2
                .Cols.Count = 1
                .Rows.Count = 1
                .ExtendLastCol = True
                .Styles.Normal.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                .Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None
                .Tree.Column = 0
                .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Simple
                .Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid
                .Tree.LineColor = Color.Black
                .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Nodes
                .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
                .AllowFiltering = True
                .AllowEditing = False
                .Styles.Normal.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Fillet
                .Styles.Normal.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal
                .Styles.Frozen.BackColor = Color.Beige
                .DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
                Dim st As C1.Win.C1FlexGrid.CellStyle
                ' ShowProtocol assigns this style to every protocol's node row.
                st = .Styles.Add("ProtocolRow")
                st.BackColor = Color.LightSeaGreen
                st.ForeColor = Color.Black
                st.Font = New Font("Arial", 9, Drawing.FontStyle.Bold)
                AddHandler .BeforeRowColChange, AddressOf _FlexGrid_BeforeRowColChange
                AddHandler .AfterRowColChange, AddressOf _FlexGrid_AfterRowColChange
                ' Overload resolution binds this to the ListChangedEventArgs version of the
                ' handler, not the RangeEventArgs one.
                AddHandler .AfterDataRefresh, AddressOf _FlexGrid_BeforeRowColChange
                AddHandler .AfterDragColumn, AddressOf _flexGrid_AfterDragColumn

            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Appends a grid column for a data column. The name is lower-cased so that later lookups by
    ''' the lower-case Columns names find it. The caption comes from the ColumnInfo when set, else
    ''' from the data column. Visibility is always copied, while width and alignment are applied
    ''' only when they have values.
    ''' </summary>
    Private Function GridColumns_BeforeAddNewColumn(ByVal grid As C1.Win.C1FlexGrid.C1FlexGridBase, ByVal col As System.Data.DataColumn, ByVal colinfo As Contracts.ColumnInfo) As C1.Win.C1FlexGrid.Column
        Try
            Dim column As C1.Win.C1FlexGrid.Column = grid.Cols.Add()
            column.Name = col.ColumnName.ToLower()
            If colinfo.Caption IsNot Nothing Then
                column.Caption = colinfo.Caption
            Else
                column.Caption = col.Caption
            End If

            With colinfo
                column.Visible = colinfo.Visible
                If .Width.HasValue Then column.Width = .Width.Value
                If .TextAlign.HasValue Then column.TextAlign = .TextAlign.Value
            End With
            Return column
        Catch e As System.Exception
            Throw
        End Try
    End Function


    Private Sub _FlexGrid_BeforeRowColChange(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        Try

        Catch e1 As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Raises BeforeSelectedItemChanged for the row being left. The item_id and protocol_id cells
    ''' of that row lead to its protocol descriptor and then to the log message; for example, a row
    ''' with item_id 7 yields protocol.ItemById(Log, 7). Protocol node rows are skipped because they
    ''' carry no item. Any exception here is swallowed, so a bad row never blocks navigation.
    ''' </summary>
    Private Sub _FlexGrid_BeforeRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        Try
            If Not GridBusy Then
                If _FlexGrid.Rows(e.OldRange.TopRow).IsNode Then
                    Return
                Else
                    Dim itemId As Integer = CInt(_FlexGrid.GetData(e.OldRange.TopRow, _FlexGrid.Cols(Columns.item_id.Name).Index))
                    Dim protocolIdRaw As Object = _FlexGrid.GetData(e.OldRange.TopRow, _FlexGrid.Cols(Columns.protocol_id.Name).Index)
                    ' An empty protocol_id cell gives Guid.Empty, which normally finds no
                    ' descriptor, so no event is raised.
                    Dim protocolId As Guid = If(protocolIdRaw Is Nothing, Nothing, CType(protocolIdRaw, Guid))
                    Dim protocol As Contracts.IProtocol = FindProtocol(protocolId)
                    If protocol IsNot Nothing Then
                        Dim msg As Contracts.IMessage = protocol.ItemById(Contracts.IProtocol.MsgRegion.Log, itemId)
                        If _GridSelectedItemEventEnable Then
                            RaiseEvent BeforeSelectedItemChanged(protocol, msg)
                        End If
                    End If
                End If
            End If

        Catch
        End Try
    End Sub

    Event BeforeSelectedItemChanged(ByVal protocol As Contracts.IProtocol, ByVal item As Contracts.IMessage) Implements Contracts.IProtocolView.BeforeSelectedItemChanged


    ''' <summary>
    ''' Mirrors the Before handler for the row just entered, but exceptions here are rethrown to the
    ''' caller.
    ''' </summary>
    Private Sub _FlexGrid_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)

        Try
            If Not GridBusy Then
                Dim itemId As Integer = CInt(_FlexGrid.GetData(e.NewRange.TopRow, _FlexGrid.Cols(Columns.item_id.Name).Index))
                Dim protocolIdRaw As Object = _FlexGrid.GetData(e.NewRange.TopRow, _FlexGrid.Cols(Columns.protocol_id.Name).Index)
                Dim protocolId As Guid = If(protocolIdRaw Is Nothing, Nothing, CType(protocolIdRaw, Guid))
                Dim protocol As Contracts.IProtocol = FindProtocol(protocolId)

                If protocol IsNot Nothing Then
                    Dim msg As Contracts.IMessage = protocol.ItemById(Contracts.IProtocol.MsgRegion.Log, itemId)
                    If _GridSelectedItemEventEnable Then
                        RaiseEvent AfterSelectedItemChanged(protocol, msg)
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    Event AfterSelectedItemChanged(ByVal protocol As Contracts.IProtocol, ByVal item As Contracts.IMessage) Implements Contracts.IProtocolView.AfterSelectedItemChanged


    ''' <summary>
    ''' Selects the first grid row, in grid order, whose column 1 holds Id. Column 1 is item_id
    ''' because ShowProtocol adds that column first after the tree column. If two protocols both
    ''' contain the id, the row of the one shown earlier is selected. Returns False when no row
    ''' matches.
    ''' </summary>
    Public Function SelectItem(ByVal Id As Integer,
                               Optional ByVal disableSelectedItemEvents As Boolean = False) As Boolean _
        Implements Contracts.IProtocolView.SelectItem
        Try
            ' The selection events raised by Select below see this flag; Finally turns events back
            ' on even if Select throws.
            _GridSelectedItemEventEnable = Not disableSelectedItemEvents
            With _FlexGrid
                .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
                ' Compares the column 1 cell with the decimal text of Id, so id 42 matches a cell
                ' holding 42.
                Dim row = (From r As C1.Win.C1FlexGrid.Row In .Rows Where r(1) = CStr(Id)).FirstOrDefault()
                If row IsNot Nothing Then
                    .Select(row.Index, 1)
                    Return True
                Else
                    Return False
                End If

            End With

        Catch
            Throw
        Finally
            _GridSelectedItemEventEnable = True
        End Try
    End Function

    Public Event OnProgress(ByVal percents As Integer) Implements Contracts.IProtocolView.OnProgress

    Public Event AfterLoading(ByVal itemCount As Integer) Implements Contracts.IProtocolView.AfterLoading

    Public Event ColumnVisibleChanged(ByVal column As String, ByVal visible As Boolean) Implements Contracts.IProtocolView.ColumnVisibleChanged


    Public Event AfterDragColumn(ByVal ColumnInfo As String) Implements Contracts.IProtocolView.AfterDragColumn

    Public Event AfterRemoveProtocol(ByVal protocol As Contracts.IProtocol) Implements Contracts.IProtocolView.AfterRemoveProtocol

    Public Event FilterChanged(ByVal filter As String) Implements Contracts.IProtocolView.FilterChanged


    ''' <summary>
    ''' Signature of the row-adding PaintGrid overload, used to marshal it from the worker thread
    ''' onto the grid's UI thread.
    ''' </summary>
    Delegate Sub PaintGridCallback(ByVal grid As C1.Win.C1FlexGrid.C1FlexGridBase, ByVal items As List(Of Object()))

    Public Property FlexGrid() As C1.Win.C1FlexGrid.C1FlexGrid Implements Contracts.IProtocolView.FlexGrid
        Get
            Return _FlexGrid
        End Get
        Set(ByVal value As C1.Win.C1FlexGrid.C1FlexGrid)
            _FlexGrid = value
        End Set
    End Property

    Private Function GetColumnIndex(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal name As String) As Integer
        Return grid.Cols(name).Index
    End Function

    ''' <summary>
    ''' Filtering done while GridBusy is set (including the ApplyFilters call in WorkComplete) is
    ''' not reported; only later filtering updates the stored text and raises FilterChanged.
    ''' </summary>
    Private Sub _FlexGrid_AfterFilter(ByVal sender As Object, ByVal e As EventArgs) Handles _FlexGrid.AfterFilter
        If GridBusy Then Return 'if grid  filled in not filter event
        _FilterDefinition = _FlexGrid.FilterDefinition
        RaiseEvent FilterChanged(_FilterDefinition)

    End Sub

    Private Sub FlexGrid_SizeChanged(sender As Object, e As EventArgs) Handles _FlexGrid.ClientSizeChanged
        ResizeHeader()
    End Sub

    Private Sub ResizeHeader()
        Try
            With _FlexGrid
            End With
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Worker-thread half of loading. For each row whose Visible column is true, it builds an array
    ''' laid out like the grid: slot 0 for the tree column stays Nothing, and grid columns 1 to
    ''' table column count − 1 are read from the DataRow by the grid column name. For the
    ''' LevelMessage column, the level's status caption replaces the cell value when a caption
    ''' exists. The finished list is then added on the UI thread.
    ''' </summary>
    Private Sub PaintGrid(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal gridBase As C1.Win.C1FlexGrid.C1FlexGridBase, ByVal dt As DataTable)
        Try
            Dim dblPercentage As Double
            dblPercentage = 0
            Dim items As List(Of Object()) = New List(Of Object())()
            Dim i As Integer = 0
            For Each row As DataRow In dt.Rows
                If CBool(row(Columns.Visible.Name)) Then
                    Dim lenth As Integer = row.Table.Columns.Count
                    Dim level As Contracts.IMessage.MessageLevel = 0
                    ' When the Level text does not parse, level stays 0.
                    System.Enum.TryParse(Of Contracts.IMessage.MessageLevel)(CStr(row(Columns.Level.Name)), level)
                    Dim item(0 To lenth) As Object
                    item(0) = Nothing
                    For i1 As Integer = 1 To lenth - 1
                        Dim value As Object = row(grid.Cols(i1).Name)
                        Dim colIndex As Integer = GetColumnIndex(grid, grid.Cols(i1).Name)
                        If grid.Cols(i1).Name = Columns.LevelMessage.Name Then
                            ' statusMap is read with its indexer, so SetStatusInfo must have
                            ' registered every level that occurs in visible rows.
                            If String.IsNullOrEmpty(statusMap(level)) Then
                                item(colIndex) = value
                            Else
                                item(colIndex) = statusMap(level)
                            End If


                        Else
                            item(colIndex) = value
                        End If

                    Next
                    items.Add(item)
                End If
                ' The counter also counts rows hidden by the Visible column, so progress is
                ' measured over the whole table.
                i += 1
                ' Division here is floating-point; with 200 rows, i = 18 gives 9.0, and CInt + 1 =
                ' 10 is a multiple of 10, so 10 is reported.
                dblPercentage = (i / dt.Rows.Count) * 100

                If (CInt(dblPercentage) + 1) Mod 10 = 0 Then
                    ' Each report is raised to ProgressChanged and from there to OnProgress.
                    dwGrid.ReportProgress(CInt(dblPercentage) + 1)
                End If

            Next

            ' Runs on the worker thread, so rows and column settings are applied on the UI thread.
            If gridBase.InvokeRequired Then
                Dim callback As New PaintGridCallback(AddressOf PaintGrid)
                gridBase.Invoke(callback, New Object() {gridBase, items})
            Else
                PaintGrid(gridBase, items)
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread with the descriptor passed to RunWorkerAsync. It fills the grid
    ''' owning the node row from the protocol's log table and returns the protocol Id as the result,
    ''' which lets WorkComplete find the descriptor again.
    ''' </summary>
    Private Sub DoWork(ByVal Sender As Object,
                       ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim protocolDescriptor As ProtocolDescriptor = CType(e.Argument, ProtocolDescriptor)
            Dim grid = CType(protocolDescriptor.Root.Grid, C1.Win.C1FlexGrid.C1FlexGrid)
            PaintGrid(grid, protocolDescriptor.Root.Grid, protocolDescriptor.Protocol.Data(Contracts.IProtocol.MsgRegion.Log))
            e.Result = protocolDescriptor.Protocol.Id
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' UI-thread half of loading. AddItem appends each array as a new last row, so a protocol's
    ''' rows follow directly after the node row ShowProtocol has just added. The LevelMessage column
    ''' is then typed as text and given imageMap; with ImageAndText off, a cell whose caption has an
    ''' image shows only the image.
    ''' </summary>
    Private Sub PaintGrid(ByVal grid As C1.Win.C1FlexGrid.C1FlexGridBase, ByVal items As List(Of Object()))
        Try
            grid.BeginUpdate()
            For Each item As Object() In items
                Dim row As C1.Win.C1FlexGrid.Row = grid.AddItem(item)
                row.IsNode = False
            Next
            grid.EndUpdate()
            grid.Cols(Columns.LevelMessage.Name).DataType = GetType(String)
            grid.Cols(Columns.LevelMessage.Name).ImageMap = imageMap
            grid.Cols(Columns.LevelMessage.Name).ImageAndText = False
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProgressChanged(ByVal Sender As Object,
                                ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            RaiseEvent OnProgress(e.ProgressPercentage)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the worker finishes. It finds the loaded descriptor by the returned Id and stores
    ''' the cell range from the row after the node to the last grid row as its data rows. For
    ''' example, a node at row 5 with 100 added rows gives r1 = 6 and r2 = 105, and later removal
    ''' deletes 105 − 6 + 2 = 101 rows starting at row 5. It then writes the header, reapplies the
    ''' current filters and raises AfterLoading with the protocol's log count.
    ''' </summary>
    Private Sub WorkComplete(ByVal Sender As Object,
                             ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            Dim protocolDescriptor = (From p In Protocols Where p.Protocol.Id = CType(e.Result, Guid) Select p).FirstOrDefault()
            If protocolDescriptor IsNot Nothing Then

                Dim grid = CType(protocolDescriptor.Root.Grid, C1.Win.C1FlexGrid.C1FlexGrid)

                protocolDescriptor.Data = (grid.GetCellRange(protocolDescriptor.Root.Index + 1,
                                     1,
                                     grid.Rows.Count - 1,
                                     grid.Cols.Count))

                Dim count As Integer = protocolDescriptor.Protocol.Count(Contracts.IProtocol.MsgRegion.Log)
                ShowHeader(protocolDescriptor.Root, protocolDescriptor.Protocol)
                _FlexGrid.ApplyFilters()
                RaiseEvent AfterLoading(count)
            End If


        Catch
            Throw
        Finally
            ' The worker is cleared before the queued call runs, so that call starts its own load
            ' instead of queuing itself again; GridBusy is also cleared if the load failed.
            dwGrid = Nothing
            GridBusy = False
            If pendingShows.Count > 0 Then pendingShows.Dequeue().Invoke()

        End Try




    End Sub


    ''' <summary>
    ''' Returns the first descriptor with the given protocol Id, or Nothing when none matches or the
    ''' lookup fails.
    ''' </summary>
    Private Function FindProtocolDescriptor(ByVal Id As Guid) As ProtocolDescriptor
        Try
            Return (From p In Protocols Where p.Protocol.Id = Id Select p).FirstOrDefault()
        Catch
            Return Nothing
        End Try
    End Function

    Protected Function FindProtocol(ByVal id As Guid) As Contracts.IProtocol Implements Contracts.IProtocolView.FindProtocol
        Try
            Dim protocolDescriptor = FindProtocolDescriptor(id)
            If protocolDescriptor IsNot Nothing Then
                Return protocolDescriptor.Protocol
            Else
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds a protocol to the grid, or replaces it if it is already shown. The call is deferred
    ''' while another load runs. Otherwise it builds the node row and, for the first protocol only,
    ''' the columns. It then starts the background load and rebuilds the column menu. Most steps
    ''' after RunWorkerAsync run before any message rows exist, because the load completes later.
    ''' </summary>
    Public Overridable Sub ShowProtocol(ByVal protocol As Contracts.IProtocol,
                                        ByVal style As UIStyle,
                                        ByVal StyleParams As Object(),
                                        ByVal columnInfo As String,
                                        Optional ByVal showGroupColumn As Boolean = True) Implements Contracts.IProtocolView.ShowProtocol
        Try
            ' A protocol shown while another is loading waits until that load completes.
            If dwGrid IsNot Nothing Then
                pendingShows.Enqueue(Sub() ShowProtocol(protocol, style, StyleParams, columnInfo, showGroupColumn))
                Return
            End If
            Dim protocolDescriptor = FindProtocolDescriptor(protocol.Id)
            If protocolDescriptor IsNot Nothing Then
                ' The protocol is shown again, so its old header and rows are replaced.
                GridBusy = True
                Try
                    ' Removes the node row plus the data rows recorded by WorkComplete.
                    _FlexGrid.Rows.RemoveRange(protocolDescriptor.Root.Index, protocolDescriptor.Data.r2 - protocolDescriptor.Data.r1 + 2)
                Catch
                End Try
                GridBusy = False
                Protocols.Remove(protocolDescriptor)
            End If
            protocolDescriptor = New ProtocolDescriptor() With {.Protocol = protocol}


            ' обработка событий протокола
            RemoveHandler protocol.AfterProtocolClear, AddressOf ProtocolClear
            AddHandler protocol.AfterProtocolClear, AddressOf ProtocolClear
            StatusProtocol = protocol

            Me.GroupColumnMenuItem = New ToolStripMenuItem("Группа")
            Me.GroupColumnMenuItem.CheckOnClick = False

            Me.ContextMenuStrip.Items.Clear()
            Me.ContextMenuStrip.Items.Add(GroupColumnMenuItem)
            _FlexGrid.ContextMenuStrip = Me.ContextMenuStrip

            With _FlexGrid
                ApplyVisualStyle(style, StyleParams)
                .Visible = True
                .Tree.Show(1)
                ' The node row goes after every existing row, so each protocol's group sits below
                ' the groups already shown.
                Dim root = .Rows.Add()
                protocolDescriptor.Root = root
                root.IsNode = True
                root.Node.Level = 0
                root.Style = .Styles("ProtocolRow")

                Dim grid As C1.Win.C1FlexGrid.C1FlexGridBase = _FlexGrid
                Dim dtLog As DataTable = protocol.Data(Contracts.IProtocol.MsgRegion.Log)

                ' Columns are built only while the grid holds just the tree column, so protocols
                ' shown later reuse the first protocol's column layout and must share it.
                If .Cols.Count = 1 Then
                    ' The tree column is 20 pixels wide when the group column is wanted, or
                    ' collapsed to 0.
                    grid.Cols(0).Width = CInt(IIf(showGroupColumn, 20, 0))
                    grid.Cols(0).AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None
                    Dim data As System.Data.DataColumn = Nothing
                    Dim colInfo As Contracts.ColumnInfo

                    Dim column As C1.Win.C1FlexGrid.Column = Nothing

                    ' The four fixed columns are added in this order: item_id, protocol_id, Level,
                    ' TimeStamp. That order puts item_id at grid column 1, which SelectItem
                    ' depends on.
                    data = dtLog.Columns(Columns.item_id.Name)
                    colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                    column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                    column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None

                    data = dtLog.Columns(Columns.protocol_id.Name)
                    colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                    column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                    column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None

                    data = dtLog.Columns(Columns.Level.Name)
                    colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                    column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                    column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.ByValue


                    data = dtLog.Columns(Columns.TimeStamp.Name)
                    colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                    column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                    column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None

                    ' The other columns start from table index 5; prefixed columns can be filtered
                    ' by value, and the rest cannot be filtered.
                    For i As Integer = 5 To dtLog.Columns.Count - 1
                        data = dtLog.Columns(i)
                        Dim colname As String = data.ColumnName.ToLower()
                        If Left(colname, 3) = Columns.Col.Prefix Then
                            If Left(colname, 5) = Columns.Col.CommentPrefix Then
                                colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                                column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                                column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.ByValue
                            Else
                                colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                                column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                                column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.ByValue
                            End If

                        Else
                            colInfo = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, data.ColumnName)
                            column = GridColumns_BeforeAddNewColumn(grid, data, colInfo)
                            column.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None
                        End If


                    Next
                End If
                ' Merges the node row from column 2 to the fourth-from-last column, so the header
                ' text spans those cells; the index is kept in the descriptor.
                protocolDescriptor.MergeIndex = .MergedRanges.Add(.GetCellRange(root.Index, 2, root.Index, .Cols.Count - 3))
                _FlexGrid.Rows.Frozen = 1
                dwGrid = New System.ComponentModel.BackgroundWorker()
                dwGrid.WorkerReportsProgress = True

                AddHandler dwGrid.DoWork, AddressOf DoWork

                AddHandler dwGrid.RunWorkerCompleted, AddressOf WorkComplete

                AddHandler dwGrid.ProgressChanged, AddressOf ProgressChanged
                ' Set before the worker starts, so nothing raised during the load reaches
                ' selection, filter or clear handling.
                GridBusy = True
                ' Returns at once; DoWork, ProgressChanged and WorkComplete follow on the worker
                ' and UI threads.
                dwGrid.RunWorkerAsync(protocolDescriptor)

                .Tree.Show(0)
                root.Node.Expanded = True

                ' Fills the column submenu and menuColumnInfos from this protocol.
                Me.SetHeaderColumnInfo(protocol, columnInfo)
                RemoveHandler protocol.ColumnPropertyChanged, AddressOf SetColumnProperties
                AddHandler protocol.ColumnPropertyChanged, AddressOf SetColumnProperties
                ' The descriptor is added after the worker starts; when this runs on the UI
                ' thread, WorkComplete cannot run until this method returns, so it finds the
                ' descriptor.
                Protocols.Add(protocolDescriptor)
            End With
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gives the registered caption for a level, or the enum name when none is set or the lookup
    ''' fails.
    ''' </summary>
    Private Function StatusMapLevelText(ByVal level As Contracts.IMessage.MessageLevel) As String
        Try
            If statusMap.ContainsKey(level) Then
                Return statusMap(level)
            Else
                Return level.ToString()
            End If
        Catch
            Return level.ToString()
        End Try
    End Function

    ''' <summary>
    ''' Handles a protocol's own clear notification by taking its rows out of the grid; Clear
    ''' ignores it while a load runs.
    ''' </summary>
    Private Sub ProtocolClear(ByVal protocol As Contracts.IProtocol)
        Clear(protocol)
    End Sub

    ''' <summary>
    ''' Fills the node row after loading. PROTOCOL_NAME goes into the LevelMessage cell. The
    ''' protocol's Message caption has each level's enum name replaced by its status caption, so a
    ''' header holding ErrorLevel shows the ErrorLevel caption instead. The result goes into the
    ''' first visible column whose name contains the column prefix. Failures are swallowed.
    ''' </summary>
    Protected Overridable Sub ShowHeader(ByVal root As C1.Win.C1FlexGrid.Row, ByVal protocol As Contracts.IProtocol)
        Try
            _FlexGrid.Rows(root.Index).Item(Columns.LevelMessage.Name) = PROTOCOL_NAME
            Dim header As String = protocol.Caption(Contracts.IProtocol.MsgRegion.Message)
            header = header.Replace(Contracts.IMessage.MessageLevel.DebugLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.DebugLevel))
            header = header.Replace(Contracts.IMessage.MessageLevel.InfoLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.InfoLevel))
            header = header.Replace(Contracts.IMessage.MessageLevel.NoticeLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.NoticeLevel))
            header = header.Replace(Contracts.IMessage.MessageLevel.WarningLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.WarningLevel))
            header = header.Replace(Contracts.IMessage.MessageLevel.ErrorLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.ErrorLevel))
            header = header.Replace(Contracts.IMessage.MessageLevel.CriticalLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.CriticalLevel))
            header = header.Replace(Contracts.IMessage.MessageLevel.AlertLevel.ToString(), StatusMapLevelText(Contracts.IMessage.MessageLevel.AlertLevel))

            For Each column As C1.Win.C1FlexGrid.Column In _FlexGrid.Cols
                ' InStr returns 1 or more when the prefix occurs anywhere in the name, not only at
                ' its start.
                If InStr(column.Name, Columns.Col.Prefix) > 0 And column.Visible Then
                    _FlexGrid.Rows(root.Index).Item(column.Index) = header
                    Exit For
                End If
            Next
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Заполняем пункты меню - управления видимостью колонок
    ''' </summary>
    ''' <param name="protocol">Заполнить меню значениями этого протокола</param>
    ''' <param name="columnInfo">Состояние колонок</param>
    Private Sub SetHeaderColumnInfo(Optional ByVal protocol As Contracts.IProtocol = Nothing, Optional ByVal columnInfo As String = "")
        ' Rebuilds the column submenu from the protocol's log table. Id, protocol id, visibility
        ' and comment columns are left out, and so are columns without a caption. Each item starts
        ' checked if its grid column is visible.
        Try
            Me.GroupColumnMenuItem.DropDownItems.Clear()
            menuColumnInfos.Clear()


            If _FlexGrid IsNot Nothing AndAlso protocol IsNot Nothing Then

                Dim columnProperty As Contracts.ColumnInfo
                Dim dataTable As DataTable = protocol.Data(Contracts.IProtocol.MsgRegion.Log)
                For colIndex As Integer = 0 To dataTable.Columns.Count - 1
                    Dim column = dataTable.Columns(colIndex)
                    Dim colName = column.ColumnName.ToLower()
                    If colName = Columns.item_id.Name Then Continue For
                    If colName = Columns.protocol_id.Name Then Continue For
                    If colName = Columns.Visible.Name Then Continue For
                    If Left(column.ColumnName.ToLower(), 5) = Columns.Col.CommentPrefix Then Continue For
                    columnProperty = protocol.ColProperties(Contracts.IProtocol.MsgRegion.Log, column.ColumnName)
                    ' для осмысленных колонок
                    If String.IsNullOrEmpty(columnProperty.Caption) = False Then
                        Dim visible As Boolean = _FlexGrid.Cols(column.ColumnName).Visible
                        GroupColumnMenuItem.DropDownItems.Add(New ToolStripMenuItem(columnProperty.Caption, Nothing, AddressOf GroupColumnMenuItem_Click) With {
                            .Name = column.ColumnName,
                            .CheckOnClick = True,
                            .Checked = visible})
                        ' Hashtable.Add throws on a duplicate key, which the Clear at the start of
                        ' this method prevents across calls.
                        menuColumnInfos.Add(column.ColumnName, columnProperty)
                    End If
                Next
            End If
        Catch e As System.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' With CheckOnClick, Checked already holds the new state when Click fires. The grid column and
    ''' the stored ColumnInfo take that state, and ColumnVisibleChanged reports it by column name.
    ''' </summary>
    Private Sub GroupColumnMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Dim targetItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            _FlexGrid.Cols(targetItem.Name).Visible = targetItem.Checked
            If menuColumnInfos.ContainsKey(targetItem.Name) Then
                Dim columnProperty As Contracts.ColumnInfo = CType(menuColumnInfos.Item(targetItem.Name), Contracts.ColumnInfo)
                columnProperty.Visible = targetItem.Checked
            End If

            RaiseEvent ColumnVisibleChanged(targetItem.Name, targetItem.Checked)

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Событие перестановки заголовков колонок
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _flexGrid_AfterDragColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs)
        RaiseEvent AfterDragColumn(Me.ColumnInfo)
    End Sub

    ''' <summary>
    ''' Removes one protocol: its node and data rows, its descriptor and its two event
    ''' subscriptions. The grid is hidden once no protocol is left. The check sits before Try, so a
    ''' call made while a load runs does nothing and leaves GridBusy as it was.
    ''' </summary>
    Public Sub Clear(ByVal protocol As Contracts.IProtocol) Implements Contracts.IProtocolView.Clear
        If GridBusy Then Return
        Try
            Dim protocolDescriptor As ProtocolDescriptor = FindProtocolDescriptor(protocol.Id)
            If protocolDescriptor IsNot Nothing Then
                GridBusy = True
                With _FlexGrid
                    If protocolDescriptor IsNot Nothing Then
                        Try
                            .Rows.RemoveRange(protocolDescriptor.Root.Index, protocolDescriptor.Data.r2 - protocolDescriptor.Data.r1 + 2)
                        Catch
                        End Try
                        Protocols.Remove(protocolDescriptor)
                        RemoveHandler protocolDescriptor.Protocol.ColumnPropertyChanged, AddressOf SetColumnProperties
                        RemoveHandler protocolDescriptor.Protocol.AfterProtocolClear, AddressOf ProtocolClear
                        ' The grid is visible only while at least one protocol is left.
                        _FlexGrid.Visible = Protocols.Count > 0
                    End If
                End With
                ' AfterRemoveProtocol is raised only for single removals, not during ClearAll.
                If Not Me.ClearingAll Then RaiseEvent AfterRemoveProtocol(protocolDescriptor.Protocol)
            End If
        Catch
            Throw
        Finally
            GridBusy = False
        End Try
    End Sub


    ''' <summary>
    ''' Removes every protocol, last first, so the row indexes kept for earlier protocols are not
    ''' shifted by each removal. Each Clear resets GridBusy in Finally, which lets the next
    ''' iteration go ahead. Does nothing while a load runs.
    ''' </summary>
    Public Sub ClearAll() Implements Contracts.IProtocolView.ClearAll
        Try
            If GridBusy Then Return
            If Protocols.Count > 0 Then
                ClearingAll = True
                Do While Protocols.Count > 0
                    Clear(Protocols(Protocols.Count - 1).Protocol)
                Loop
            End If
        Catch
            Throw
        Finally
            ClearingAll = False
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first column whose name or caption equals id, ignoring case, or Nothing.
    ''' </summary>
    Private Function GridColumnIndex(ByVal id As String) As C1.Win.C1FlexGrid.Column
        If _FlexGrid IsNot Nothing Then
            For Each column As C1.Win.C1FlexGrid.Column In _FlexGrid.Cols
                If column.Name.ToLower() = id.ToLower() Or column.Caption.ToLower() = id.ToLower() Then
                    Return column
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the column at a position inside the grid's column range, or Nothing.
    ''' </summary>
    Private Function GridColumnIndex(ByVal id As Int32) As C1.Win.C1FlexGrid.Column
        If _FlexGrid IsNot Nothing AndAlso (id >= 0 And id < _FlexGrid.Cols.Count) Then
            Return _FlexGrid.Cols(id)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Registers a level's caption, which defaults to the enum name, and the image for that
    ''' caption. Two levels given the same caption share one image, and the later call's image wins.
    ''' Registration must happen before loading for PaintGrid to use it.
    ''' </summary>
    Sub SetStatusInfo(level As Contracts.IMessage.MessageLevel,
                      image As System.Drawing.Image,
                      Optional caption As String = "") Implements Contracts.IProtocolView.SetStatusInfo

        Try
            Dim cap As String = CStr(IIf(String.IsNullOrEmpty(caption), level.ToString(), caption))
            statusMap(level) = cap
            imageMap(cap) = image
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Applies one changed setting from a protocol's column properties to the matching grid column;
    ''' the property name is matched ignoring case, and null or unset values are ignored.
    ''' </summary>
    Private Sub SetColumnProperties(ByVal columnInfo As Contracts.ColumnInfo,
                                 ByVal propertyName As String)
        Try
            Dim col As C1.Win.C1FlexGrid.Column = _FlexGrid.Cols(columnInfo.Name)
            If col IsNot Nothing Then
                Select Case propertyName.ToLower()
                    Case Columns.Visible.Name
                        col.Visible = columnInfo.Visible
                    Case Columns.Caption.Name
                        If columnInfo.Caption IsNot Nothing Then col.Caption = columnInfo.Caption
                    Case Columns.Width.Name
                        If columnInfo.Width.HasValue Then col.Width = columnInfo.Width.Value
                    Case Columns.TextAlign.Name
                        If columnInfo.TextAlign.HasValue Then col.TextAlign = columnInfo.TextAlign.Value
                End Select
            End If
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Passes the setting straight to the grid, and is ignored when there is no grid.
    ''' </summary>
    WriteOnly Property Scrollbars() As Contracts.IProtocolView.VScrollBars Implements Contracts.IProtocolView.Scrollbars
        Set(value As Contracts.IProtocolView.VScrollBars)
            If Me._FlexGrid IsNot Nothing Then
                Me._FlexGrid.ScrollBars = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The grid's serialized column layout, or empty text when there is no grid; setting it
    ''' restores a saved layout.
    ''' </summary>
    Property ColumnInfo() As String Implements Contracts.IProtocolView.ColumnInfo
        Get
            If Me._FlexGrid IsNot Nothing Then
                Return Me._FlexGrid.ColumnInfo
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Me._FlexGrid IsNot Nothing Then
                Me._FlexGrid.ColumnInfo = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' изменение текста фильтра
    ''' присваивается текст фильтра и перестраиваются строки
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FilterDefinition() As String Implements Contracts.IProtocolView.FilterDefinition
        Get
            Return _FilterDefinition
        End Get
        Set(ByVal value As String)
            _FilterDefinition = value
            _FlexGrid.FilterDefinition = value
            _FlexGrid.ApplyFilters()
        End Set
    End Property


    ''' <summary>
    ''' Maps the UIStyle to a grid visual style; values not listed leave the current style. The
    ''' first parameter gives the back color, and LightGray is used when it is not a Color. An empty
    ''' or missing params array fails outside the inner handler and is rethrown.
    ''' </summary>
    Public Sub ApplyVisualStyle(style As UIStyle, ParamArray params() As Object) Implements Contracts.IProtocolView.ApplyVisualStyle

        Try
            With _FlexGrid

                Select Case style
                    Case UIStyle.NotUseStyle
                        .VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
                    Case UIStyle.MSOffice2007Blue
                        .VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
                    Case UIStyle.MSOffice2007Black
                        .VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Black
                    Case UIStyle.MSOffice2007Silver
                        .VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Silver
                End Select

                Dim styleColor As Color = System.Drawing.Color.LightGray
                Try
                    styleColor = CType(params(0), Drawing.Color)
                Catch ex As InvalidCastException
                End Try

                ' Every named style gets this color, including Frozen and ProtocolRow, so their
                ' back colors from the constructor are replaced.
                For Each cellStyle As C1.Win.C1FlexGrid.CellStyle In .Styles
                    cellStyle.BackColor = styleColor
                Next
                .Refresh()
            End With
        Catch e As System.Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' Возвращает текущее количество протоколов
    ''' </summary>    
    Public Function Count() As Integer Implements Contracts.IProtocolView.Count
        Return Protocols.Count
    End Function

End Class
