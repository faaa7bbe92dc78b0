' Stand-in for the ComponentOne grid control (C1.Win.C1FlexGrid.C1FlexGrid and C1FlexGridBase):
' a plain control that keeps rows and columns, draws the visible cells (outline nodes, images from
' a column's ImageMap), selects a row on click and raises the row-change and filter events.
' Called members only.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Public Class C1FlexGridBase
        Inherits Control
        Implements ISupportInitialize

        Private m_Row As Integer = -1
        Private m_Col As Integer = -1
        Private m_UpdateCount As Integer

        Public Event BeforeRowColChange As RangeEventHandler
        Public Event AfterRowColChange As RangeEventHandler
        Public Event AfterDataRefresh As ListChangedEventHandler
        Public Event AfterDragColumn As DragRowColEventHandler
        Public Event AfterFilter As EventHandler

        Public Sub New()
            Rows = New RowCollection(Me)
            Cols = New ColumnCollection(Me)
            Tree = New GridTree(Me)
            DoubleBuffered = True
            SetStyle(ControlStyles.Selectable, True)
        End Sub

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Styles As New CellStyleCollection
        Public ReadOnly Property Tree As GridTree
        Public ReadOnly Property MergedRanges As New CellRangeCollection

        Public Property ColumnInfo As String = String.Empty
        Public Property FilterDefinition As String = String.Empty
        Public Property ScrollBars As ScrollBars = ScrollBars.Both
        Public Property VisualStyle As VisualStyle = VisualStyle.Custom
        Public Property ExtendLastCol As Boolean
        Public Property AllowMerging As AllowMergingEnum
        Public Property SelectionMode As SelectionModeEnum
        Public Property AllowFiltering As Boolean
        Public Property AllowEditing As Boolean = True
        Public Property DrawMode As DrawModeEnum

        ''' <summary>The current row; setting it raises BeforeRowColChange and AfterRowColChange.</summary>
        Public Property Row As Integer
            Get
                Return m_Row
            End Get
            Set(value As Integer)
                [Select](value, m_Col)
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return m_Col
            End Get
            Set(value As Integer)
                [Select](m_Row, value)
            End Set
        End Property

        Public Function GetData(row As Integer, col As Integer) As Object
            Return Rows(row)(col)
        End Function

        Public Function GetCellRange(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As CellRange
            Return New CellRange With {.r1 = r1, .c1 = c1, .r2 = r2, .c2 = c2}
        End Function

        ''' <summary>Makes (row, col) the current cell, raising the change events around it.</summary>
        Public Sub [Select](row As Integer, col As Integer)
            If row = m_Row AndAlso col = m_Col Then Return
            Dim oldRange As CellRange = GetCellRange(m_Row, m_Col, m_Row, m_Col)
            Dim newRange As CellRange = GetCellRange(row, col, row, col)
            RaiseEvent BeforeRowColChange(Me, New RangeEventArgs(oldRange, newRange))
            m_Row = row
            m_Col = col
            Invalidate()
            RaiseEvent AfterRowColChange(Me, New RangeEventArgs(oldRange, newRange))
        End Sub

        ''' <summary>Adds a row holding items(i) in column i.</summary>
        Public Function AddItem(items As Object()) As Row
            Dim r As Row = Rows.Add()
            For i As Integer = 0 To Math.Min(items.Length, Cols.Count) - 1
                r(i) = items(i)
            Next
            Return r
        End Function

        ''' <summary>Hides every data row that a column filter rejects, then raises AfterFilter.</summary>
        Public Sub ApplyFilters()
            For Each r As Row In Rows
                If r.Index < Rows.Fixed OrElse r.IsNode Then Continue For
                Dim shown As Boolean = True
                For Each c As Column In Cols
                    If c.Filter IsNot Nothing AndAlso Not c.Filter.Apply(r(c.Index)) Then shown = False
                Next
                r.Visible = shown
            Next
            Invalidate()
            RaiseEvent AfterFilter(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginUpdate()
            m_UpdateCount += 1
        End Sub

        Public Sub EndUpdate()
            If m_UpdateCount > 0 Then m_UpdateCount -= 1
            Invalidate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>False when an outline node above the row is collapsed or a filter hides it.</summary>
        Private Function IsShown(index As Integer) As Boolean
            Dim r As Row = Rows(index)
            If Not r.Visible Then Return False
            Dim level As Integer = If(r.IsNode, r.Node.Level, Integer.MaxValue)
            For i As Integer = index - 1 To Rows.Fixed Step -1
                Dim p As Row = Rows(i)
                If p.IsNode AndAlso p.Node.Level < level Then
                    If Not p.Node.Expanded Then Return False
                    level = p.Node.Level
                End If
            Next
            Return True
        End Function

        Private Function ColumnWidth(c As Column, x As Integer) As Integer
            If ExtendLastCol AndAlso c.Index = Cols.Count - 1 Then Return Math.Max(ClientSize.Width - x, 0)
            Return If(c.Width < 0, 80, c.Width)
        End Function

        Private Function ShownRows() As List(Of Integer)
            Dim result As New List(Of Integer)
            For i As Integer = 0 To Rows.Count - 1
                If IsShown(i) Then result.Add(i)
            Next
            Return result
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If m_UpdateCount > 0 Then Return
            Dim h As Integer = Rows.DefaultSize
            Dim y As Integer = 0
            For Each i As Integer In ShownRows()
                Dim r As Row = Rows(i)
                Dim style As CellStyle = If(i < Rows.Fixed, Styles.Fixed, If(r.Style, Styles.Normal))
                Dim back As Color = If(i = m_Row, SystemColors.Highlight, style.BackColor)
                Dim fore As Color = If(i = m_Row, SystemColors.HighlightText, style.ForeColor)
                Dim x As Integer = 0
                For Each c As Column In Cols
                    If Not c.Visible Then Continue For
                    Dim w As Integer = ColumnWidth(c, x)
                    Dim cell As New Rectangle(x, y, w, h)
                    Using b As New SolidBrush(back)
                        e.Graphics.FillRectangle(b, cell)
                    End Using
                    Dim value As Object = If(i < Rows.Fixed, CObj(c.Caption), r(c.Index))
                    Dim img As Image = Nothing
                    If c.ImageMap IsNot Nothing AndAlso value IsNot Nothing AndAlso c.ImageMap.Contains(value) Then img = TryCast(c.ImageMap(value), Image)
                    If img IsNot Nothing Then
                        e.Graphics.DrawImage(img, x + 1, y + 1, Math.Min(img.Width, h - 2), Math.Min(img.Height, h - 2))
                    End If
                    If value IsNot Nothing AndAlso (img Is Nothing OrElse c.ImageAndText) Then
                        TextRenderer.DrawText(e.Graphics, value.ToString(), If(style.Font, Font), cell, fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                    End If
                    x += w
                Next
                y += h
                If y > ClientSize.Height Then Exit For
            Next
        End Sub

        ''' <summary>A click selects the row under the mouse.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim shown As List(Of Integer) = ShownRows()
            Dim k As Integer = e.Y \ Math.Max(Rows.DefaultSize, 1)
            If k >= Rows.Fixed AndAlso k < shown.Count Then [Select](shown(k), Math.Max(m_Col, Cols.Fixed))
        End Sub
    End Class

    <ToolboxItem(True)>
    Public Class C1FlexGrid
        Inherits C1FlexGridBase
    End Class

End Namespace
