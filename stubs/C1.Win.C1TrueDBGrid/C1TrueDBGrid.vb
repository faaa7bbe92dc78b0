' Stand-in for the ComponentOne True DBGrid (C1.Win.C1TrueDBGrid.C1TrueDBGrid): a panel holding a
' DataGridView in virtual mode over the data source's rows (or an internal table in unbound mode),
' raising the grid's edit, update, delete and fetch events. Called members only.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Class C1TrueDBGrid
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly m_View As New DataGridView() With {.Dock = DockStyle.Fill, .VirtualMode = True, .AutoGenerateColumns = False,
                                                              .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersWidth = 24}
        Private m_DataSource As Object
        Private m_DataMember As String = String.Empty
        Private m_List As IList
        Private m_Props As PropertyDescriptorCollection
        Private m_Row As Integer
        Private m_Col As Integer
        Private m_Syncing As Boolean

        Public Event DataSourceChanged As EventHandler
        Public Event BeforeColEdit As EventHandler(Of BeforeColEditEventArgs)
        Public Event ColEdit As EventHandler(Of ColEventArgs)
        Public Event AfterColUpdate As EventHandler(Of ColEventArgs)
        Public Event AfterColEdit As EventHandler(Of ColEventArgs)
        Public Event AfterUpdate As EventHandler
        Public Event AfterInsert As EventHandler
        Public Event BeforeDelete As EventHandler(Of CancelEventArgs)
        Public Event AfterDelete As EventHandler
        Public Event FetchCellStyle As EventHandler(Of FetchCellStyleEventArgs)
        Public Event UnboundColumnFetch As EventHandler(Of UnboundColumnFetchEventArgs)
        Public Event UnboundColumnUpdated As EventHandler(Of UnboundColumnFetchEventArgs)
        Public Event Collapse As EventHandler(Of BandEventArgs)

        Public Sub New()
            Columns = New C1DataColumnCollection(Me)
            Splits.Add(New GridSplit())
            m_View.BindingContext = New BindingContext()
            Controls.Add(m_View)
            AddHandler m_View.CellValueNeeded, AddressOf View_CellValueNeeded
            AddHandler m_View.CellValuePushed, AddressOf View_CellValuePushed
            AddHandler m_View.CellBeginEdit, AddressOf View_CellBeginEdit
            AddHandler m_View.CellEndEdit, Sub(s, e) RaiseEvent AfterColEdit(Me, New ColEventArgs(e.ColumnIndex, DisplayColumn(e.ColumnIndex)))
            AddHandler m_View.CurrentCellDirtyStateChanged, AddressOf View_DirtyStateChanged
            AddHandler m_View.CurrentCellChanged, AddressOf View_CurrentCellChanged
            AddHandler m_View.CellFormatting, AddressOf View_CellFormatting
            AddHandler m_View.UserDeletingRow, AddressOf View_UserDeletingRow
            AddHandler m_View.UserDeletedRow, Sub() RaiseEvent AfterDelete(Me, EventArgs.Empty)
            AddHandler m_View.NewRowNeeded, Sub() AddNewRow()
            AddHandler m_View.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler m_View.GotFocus, Sub(s, e) OnGotFocus(e)
        End Sub

        Public ReadOnly Property Columns As C1DataColumnCollection
        Public ReadOnly Property Splits As New SplitCollection
        Public ReadOnly Property Styles As New GridStyleCollection
        Public ReadOnly Property Images As New List(Of Image)
        Public ReadOnly Property PrintInfo As New PrintInfo
        Public ReadOnly Property PreviewInfo As New PreviewInfo
        Public Property PropBag As String
        Public Property VisualStyle As VisualStyle
        Public Property DataView As DataViewEnum
        Public Property MultiSelect As MultiSelectEnum
        Public Property AlternatingRows As Boolean
        Public Property ExpandColor As Color
        Public Property LinesPerRow As Integer = 1
        Public Property FilterBar As Boolean
        Public Property AllowDrag As Boolean
        Public Property AllowSort As Boolean
        Public Property AllowFilter As Boolean
        Public Property AllowArrows As Boolean = True
        Public Property AllowColSelect As Boolean
        Public Property AllowRowSelect As Boolean
        Public Property ExtendRightColumn As Boolean
        Public Property UseColumnStyles As Boolean
        Public Property DataChanged As Boolean

        Public ReadOnly Property Style As Style
            Get
                Return Styles("Normal")
            End Get
        End Property

        Public ReadOnly Property HeadingStyle As Style
            Get
                Return Styles("Heading")
            End Get
        End Property

        Public Property AllowAddNew As Boolean
            Get
                Return m_View.AllowUserToAddRows
            End Get
            Set(value As Boolean)
                m_View.AllowUserToAddRows = value
            End Set
        End Property

        Public Property AllowDelete As Boolean
            Get
                Return m_View.AllowUserToDeleteRows
            End Get
            Set(value As Boolean)
                m_View.AllowUserToDeleteRows = value
            End Set
        End Property

        Public Property AllowUpdate As Boolean
            Get
                Return Not m_View.ReadOnly
            End Get
            Set(value As Boolean)
                m_View.ReadOnly = Not value
            End Set
        End Property

        Public Property DataMember As String
            Get
                Return m_DataMember
            End Get
            Set(value As String)
                m_DataMember = If(value, String.Empty)
                Rebind(False)
            End Set
        End Property

        ''' <summary>Setting a source builds one column per field of its rows.</summary>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(value As Object)
                m_DataSource = value
                Rebind(False)
                RaiseEvent DataSourceChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub SetDataBinding(dataSource As Object, dataMember As String, holdFields As Boolean)
            m_DataSource = dataSource
            m_DataMember = If(dataMember, String.Empty)
            Rebind(holdFields)
            RaiseEvent DataSourceChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub SetDataBinding(dataSource As Object, dataMember As String)
            SetDataBinding(dataSource, dataMember, False)
        End Sub

        ''' <summary>
        ''' Unbound mode: the rows live in an internal table with one text column per data column
        ''' (filled by AddRow and by the user).
        ''' </summary>
        Public Sub SetDataBinding()
            Dim t As New DataTable()
            For Each c As C1DataColumn In Columns
                If String.IsNullOrEmpty(c.DataField) Then c.DataField = c.Caption
                t.Columns.Add(c.DataField, If(c.DataType, GetType(String)))
            Next
            SetDataBinding(t, String.Empty, True)
        End Sub

        ''' <summary>Adds a row to an unbound grid; the values are separated by semicolons.</summary>
        Public Sub AddRow(values As String)
            Dim t = TryCast(m_DataSource, DataTable)
            If t Is Nothing Then Throw New InvalidOperationException("AddRow needs an unbound grid (SetDataBinding()).")
            Dim parts = values.Split(";"c)
            Dim r = t.NewRow()
            For i = 0 To Math.Min(parts.Length, t.Columns.Count) - 1
                r(i) = parts(i)
            Next
            t.Rows.Add(r)
            RefreshRows()
        End Sub

        ''' <summary>Reads the rows again; without holdFields the columns are rebuilt from the source's fields.</summary>
        Public Sub Rebind(holdFields As Boolean)
            m_List = If(m_DataSource Is Nothing, Nothing, ListBindingHelper.GetList(m_DataSource, m_DataMember))
            If m_List IsNot Nothing AndAlso Not TypeOf m_List Is IList Then m_List = New ArrayList(CType(CObj(m_List), ICollection))
            m_Props = Nothing
            If TypeOf m_List Is ITypedList Then
                m_Props = CType(m_List, ITypedList).GetItemProperties(Nothing)
            ElseIf m_List IsNot Nothing AndAlso m_List.Count > 0 Then
                m_Props = TypeDescriptor.GetProperties(m_List(0))
            End If
            If Not holdFields AndAlso m_Props IsNot Nothing Then
                Columns.Clear()
                For Each p As PropertyDescriptor In m_Props
                    Columns.Add(New C1DataColumn(p.Name, p.PropertyType) With {.DataField = p.Name})
                Next
            End If
            LayoutChanged()
        End Sub

        Public Sub Rebind()
            Rebind(False)
        End Sub

        Public ReadOnly Property RowCount As Integer
            Get
                Return If(m_List Is Nothing, 0, m_List.Count)
            End Get
        End Property

        Public Property Row As Integer
            Get
                Return m_Row
            End Get
            Set(value As Integer)
                m_Row = value
                SyncCurrentCell()
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return m_Col
            End Get
            Set(value As Integer)
                m_Col = value
                SyncCurrentCell()
            End Set
        End Property

        Public ReadOnly Property EditActive As Boolean
            Get
                Return m_View.IsCurrentCellInEditMode
            End Get
        End Property

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Return GetCellValue(row, col)
            End Get
            Set(value As Object)
                SetCellValue(row, col, value)
            End Set
        End Property

        Default Public Property Item(row As Integer, colName As String) As Object
            Get
                Return GetCellValue(row, Columns.IndexOf(Columns(colName)))
            End Get
            Set(value As Object)
                SetCellValue(row, Columns.IndexOf(Columns(colName)), value)
            End Set
        End Property

        Public Sub MoveFirst()
            Row = 0
        End Sub

        Public Sub MoveLast()
            Row = RowCount - 1
        End Sub

        Public Sub MoveNext()
            Row = m_Row + 1
        End Sub

        ''' <summary>Commits the current edit; DataChanged is cleared and AfterUpdate raised.</summary>
        Public Sub UpdateData()
            m_View.EndEdit()
            If DataChanged Then
                DataChanged = False
                RaiseEvent AfterUpdate(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>Writes the columns' captions, widths and visibility, one per line.</summary>
        Public Sub SaveLayout(stream As Stream)
            Dim w As New StreamWriter(stream)
            For Each dc In Splits(0).DisplayColumns
                w.WriteLine(String.Join(vbTab, dc.Name, dc.Width.ToString(), dc.Visible.ToString()))
            Next
            w.Flush()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Friend Function GetCellValue(row As Integer, col As Integer) As Object
            If m_List Is Nothing OrElse row < 0 OrElse row >= m_List.Count Then Throw New ArgumentOutOfRangeException(NameOf(row))
            Dim c = Columns(col)
            Dim p = FindProperty(c)
            If p IsNot Nothing Then Return p.GetValue(m_List(row))
            Dim e As New UnboundColumnFetchEventArgs(row, col, c, Nothing)
            RaiseEvent UnboundColumnFetch(Me, e)
            Return e.Value
        End Function

        Friend Sub SetCellValue(row As Integer, col As Integer, value As Object)
            Dim c = Columns(col)
            Dim p = FindProperty(c)
            If p IsNot Nothing Then
                Dim v = value
                If v IsNot Nothing AndAlso v IsNot DBNull.Value AndAlso Not p.PropertyType.IsInstanceOfType(v) AndAlso p.PropertyType IsNot GetType(Object) Then
                    v = Convert.ChangeType(v, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType))
                End If
                p.SetValue(m_List(row), v)
            Else
                RaiseEvent UnboundColumnUpdated(Me, New UnboundColumnFetchEventArgs(row, col, c, value))
            End If
            m_View.InvalidateRow(Math.Min(row, m_View.RowCount - 1))
        End Sub

        Private Function FindProperty(c As C1DataColumn) As PropertyDescriptor
            If m_Props Is Nothing OrElse String.IsNullOrEmpty(c.DataField) Then Return Nothing
            Return m_Props.Find(c.DataField, False)
        End Function

        Private Function DisplayColumn(viewIndex As Integer) As C1DisplayColumn
            If viewIndex < 0 OrElse viewIndex >= m_View.Columns.Count Then Return Nothing
            Return CType(m_View.Columns(viewIndex).Tag, C1DisplayColumn)
        End Function

        Private Function DataIndex(viewIndex As Integer) As Integer
            Dim dc = DisplayColumn(viewIndex)
            Return If(dc Is Nothing, -1, Columns.IndexOf(dc.DataColumn))
        End Function

        ''' <summary>Shows the split's display columns in their order, then the rows.</summary>
        Friend Sub LayoutChanged()
            If Splits.Count = 0 Then Return
            m_Syncing = True
            Try
                m_View.Columns.Clear()
                For Each dc In Splits(0).DisplayColumns
                    m_View.Columns.Add(New DataGridViewTextBoxColumn() With {.HeaderText = dc.Name, .Name = dc.Name, .Width = Math.Max(dc.Width, 5),
                                       .Visible = dc.Visible, .ReadOnly = dc.Locked, .Tag = dc})
                Next
            Finally
                m_Syncing = False
            End Try
            RefreshRows()
        End Sub

        Private Sub RefreshRows()
            m_Syncing = True
            Try
                m_View.RowCount = If(m_View.Columns.Count = 0, 0, RowCount + If(m_View.AllowUserToAddRows, 1, 0))
            Finally
                m_Syncing = False
            End Try
            m_View.Invalidate()
        End Sub

        Private Sub SyncCurrentCell()
            If m_Syncing Then Return
            Dim vc = -1
            For i = 0 To m_View.Columns.Count - 1
                If DataIndex(i) = m_Col AndAlso m_View.Columns(i).Visible Then vc = i
            Next
            If vc < 0 OrElse m_Row < 0 OrElse m_Row >= m_View.RowCount Then Return
            m_Syncing = True
            Try
                m_View.CurrentCell = m_View(vc, m_Row)
            Catch ex As InvalidOperationException
            Finally
                m_Syncing = False
            End Try
        End Sub

        Private Sub View_CurrentCellChanged(sender As Object, e As EventArgs)
            If m_Syncing OrElse m_View.CurrentCell Is Nothing Then Return
            m_Row = m_View.CurrentCell.RowIndex
            m_Col = DataIndex(m_View.CurrentCell.ColumnIndex)
        End Sub

        Private Sub View_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
            If e.RowIndex >= RowCount Then Return
            Dim dc = DisplayColumn(e.ColumnIndex)
            e.Value = dc.DataColumn.CellText(e.RowIndex)
        End Sub

        Private Sub View_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
            If e.RowIndex >= RowCount Then AddNewRow()
            SetCellValue(e.RowIndex, DataIndex(e.ColumnIndex), e.Value)
            DataChanged = True
            RaiseEvent AfterColUpdate(Me, New ColEventArgs(DataIndex(e.ColumnIndex), DisplayColumn(e.ColumnIndex)))
        End Sub

        Private Sub View_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            If e.RowIndex < RowCount AndAlso FetchStyleFor(e.RowIndex, e.ColumnIndex).Locked Then
                e.Cancel = True
                Return
            End If
            Dim a As New BeforeColEditEventArgs(DataIndex(e.ColumnIndex), DisplayColumn(e.ColumnIndex))
            RaiseEvent BeforeColEdit(Me, a)
            e.Cancel = a.Cancel
        End Sub

        Private Sub View_DirtyStateChanged(sender As Object, e As EventArgs)
            If Not m_View.IsCurrentCellDirty Then Return
            Dim ci = m_View.CurrentCell.ColumnIndex
            RaiseEvent ColEdit(Me, New ColEventArgs(DataIndex(ci), DisplayColumn(ci)))
        End Sub

        Private Sub View_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If DisplayColumn(e.ColumnIndex) Is Nothing OrElse e.RowIndex >= RowCount Then Return
            Dim s = FetchStyleFor(e.RowIndex, e.ColumnIndex)
            If Not s.BackColor.IsEmpty Then e.CellStyle.BackColor = s.BackColor
            If Not s.ForeColor.IsEmpty Then e.CellStyle.ForeColor = s.ForeColor
            If s.Font IsNot Nothing Then e.CellStyle.Font = s.Font
        End Sub

        ''' <summary>The column's style for a cell, changed by FetchCellStyle where the column fetches styles.</summary>
        Private Function FetchStyleFor(row As Integer, viewCol As Integer) As Style
            Dim dc = DisplayColumn(viewCol)
            Dim s As New Style() With {.BackColor = dc.Style.BackColor, .ForeColor = dc.Style.ForeColor, .Font = dc.Style.Font, .Locked = dc.Locked OrElse dc.Style.Locked}
            If dc.FetchStyle Then RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(row, DataIndex(viewCol), dc, s))
            Return s
        End Function

        Private Sub View_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs)
            Dim a As New CancelEventArgs()
            RaiseEvent BeforeDelete(Me, a)
            e.Cancel = a.Cancel
            If Not e.Cancel AndAlso e.Row.Index < RowCount Then m_List.RemoveAt(e.Row.Index)
        End Sub

        Private Sub AddNewRow()
            Dim bl = TryCast(m_List, IBindingList)
            If bl Is Nothing OrElse Not bl.AllowNew Then Return
            Dim item = bl.AddNew()
            Dim ed = TryCast(item, IEditableObject)
            If ed IsNot Nothing Then ed.EndEdit()
            RaiseEvent AfterInsert(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
