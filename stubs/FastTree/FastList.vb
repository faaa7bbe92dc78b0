' Stand-in for the FastTree virtual list controls (FastTree.FastListBase and FastTree.FastList): a
' scrollable control that draws ItemCount rows, asking its events for each row's text, colours,
' icon, indent and check box, and raises the selection, check and expand events on click.
' Called members only.
Imports System.Drawing
Imports System.Windows.Forms

Namespace FastTree

    ''' <summary>Draws rows by index; the derived control answers what each row shows.</summary>
    Public MustInherit Class FastListBase
        Inherits UserControl

        Protected Const BoxSize As Integer = 12

        Public Sub New()
            DoubleBuffered = True
            AutoScroll = True
            BackColor = SystemColors.Window
        End Sub

        Public Property ShowCheckBoxes As Boolean
        Public Property ShowIcons As Boolean
        Public Property ShowExpandBoxes As Boolean = True
        Public Property MultiSelect As Boolean
        Public Property IsEditMode As Boolean
        Public Property ItemIndentDefault As Integer = 16
        Public Property ItemHeightDefault As Integer = 17
        Public Property ImageCheckBoxOn As Image
        Public Property ImageCheckBoxOff As Image
        Public Property ImageCollapse As Image
        Public Property ImageExpand As Image
        Public Property ImageEmptyExpand As Image
        Public Property ImageDefaultIcon As Image

        Protected MustOverride ReadOnly Property RowCount As Integer
        Protected MustOverride Function RowText(index As Integer) As String
        Protected MustOverride Function RowColor(index As Integer, back As Boolean, [default] As Color) As Color
        Protected MustOverride Function RowIcon(index As Integer) As Image
        Protected MustOverride Function RowIndent(index As Integer) As Integer
        Protected MustOverride Function RowHeight(index As Integer) As Integer
        Protected MustOverride Function RowHasCheckBox(index As Integer) As Boolean
        Protected MustOverride Function RowIsChecked(index As Integer) As Boolean
        Protected MustOverride Function RowIsSelected(index As Integer) As Boolean
        ''' <summary>Nothing when the row has no expand box, else whether it is expanded.</summary>
        Protected MustOverride Function RowExpanded(index As Integer) As Boolean?
        Protected MustOverride Sub OnRowClick(index As Integer, onExpandBox As Boolean, onCheckBox As Boolean, control As Boolean)

        ''' <summary>Recomputes the scroll size after rows were added, removed or resized.</summary>
        Public Sub RefreshLayout()
            Dim h As Integer = 0
            For i As Integer = 0 To RowCount - 1
                h += RowHeight(i)
            Next
            AutoScrollMinSize = New Size(0, h)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim y As Integer = AutoScrollPosition.Y
            For i As Integer = 0 To RowCount - 1
                Dim h As Integer = RowHeight(i)
                If y + h >= 0 AndAlso y <= ClientSize.Height Then PaintRow(e.Graphics, i, y, h)
                y += h
            Next
        End Sub

        Private Sub PaintRow(g As Graphics, index As Integer, y As Integer, h As Integer)
            Dim x As Integer = RowIndent(index)
            Dim back As Color = RowColor(index, True, If(RowIsSelected(index), SystemColors.Highlight, BackColor))
            Dim fore As Color = RowColor(index, False, If(RowIsSelected(index), SystemColors.HighlightText, ForeColor))
            Using b As New SolidBrush(back)
                g.FillRectangle(b, 0, y, ClientSize.Width, h)
            End Using
            Dim expanded As Boolean? = RowExpanded(index)
            If ShowExpandBoxes Then
                If expanded.HasValue Then
                    Dim box As New Rectangle(x, y + (h - BoxSize) \ 2, BoxSize - 2, BoxSize - 2)
                    g.DrawRectangle(Pens.Gray, box)
                    g.DrawLine(Pens.Black, box.Left + 2, box.Top + box.Height \ 2, box.Right - 2, box.Top + box.Height \ 2)
                    If Not expanded.Value Then g.DrawLine(Pens.Black, box.Left + box.Width \ 2, box.Top + 2, box.Left + box.Width \ 2, box.Bottom - 2)
                End If
                x += BoxSize
            End If
            If ShowCheckBoxes AndAlso RowHasCheckBox(index) Then
                ControlPaint.DrawCheckBox(g, x, y + (h - BoxSize) \ 2, BoxSize, BoxSize, If(RowIsChecked(index), ButtonState.Checked, ButtonState.Normal))
                x += BoxSize + 2
            End If
            If ShowIcons Then
                Dim icon As Image = If(RowIcon(index), ImageDefaultIcon)
                If icon IsNot Nothing Then g.DrawImage(icon, x, y, Math.Min(icon.Width, h), Math.Min(icon.Height, h))
                x += h
            End If
            TextRenderer.DrawText(g, RowText(index), Font, New Rectangle(x, y, Math.Max(ClientSize.Width - x, 0), h), fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Dim y As Integer = AutoScrollPosition.Y
            For i As Integer = 0 To RowCount - 1
                Dim h As Integer = RowHeight(i)
                If e.Y >= y AndAlso e.Y < y + h Then
                    Dim x As Integer = RowIndent(i)
                    Dim onExpand As Boolean = ShowExpandBoxes AndAlso e.X >= x AndAlso e.X < x + BoxSize
                    If ShowExpandBoxes Then x += BoxSize
                    Dim onCheck As Boolean = ShowCheckBoxes AndAlso RowHasCheckBox(i) AndAlso e.X >= x AndAlso e.X < x + BoxSize
                    OnRowClick(i, onExpand, onCheck, (ModifierKeys And Keys.Control) = Keys.Control)
                    Return
                End If
                y += h
            Next
        End Sub
    End Class

    ''' <summary>A flat virtual list of ItemCount rows, each described through the item events.</summary>
    Public Class FastList
        Inherits FastListBase

        Private m_ItemCount As Integer
        Private ReadOnly m_Selected As New HashSet(Of Integer)
        Private ReadOnly m_Checked As New HashSet(Of Integer)
        Private ReadOnly m_Expanded As New HashSet(Of Integer)

        Public Event CanCheckItemNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event CanUncheckItemNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event CanSelectItemNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event CanUnselectItemNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event CanCollapseItemNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event ItemCheckBoxVisibleNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event ItemExpandedNeeded As EventHandler(Of BoolItemEventArgs)
        Public Event ItemBackColorNeeded As EventHandler(Of ColorItemEventArgs)
        Public Event ItemForeColorNeeded As EventHandler(Of ColorItemEventArgs)
        Public Event ItemHeightNeeded As EventHandler(Of IntItemEventArgs)
        Public Event ItemIndentNeeded As EventHandler(Of IntItemEventArgs)
        Public Event ItemIconNeeded As EventHandler(Of ImageItemEventArgs)
        Public Event ItemTextNeeded As EventHandler(Of StringItemEventArgs)
        Public Event ItemCheckedStateChanged As EventHandler(Of ItemCheckedStateChangedEventArgs)
        Public Event ItemSelectedStateChanged As EventHandler(Of ItemSelectedStateChangedEventArgs)
        Public Event ItemExpandedStateChanged As EventHandler(Of ItemExpandedStateChangedEventArgs)
        Public Event ItemDrag As EventHandler(Of ItemDragEventArgs)

        Public Property ItemCount As Integer
            Get
                Return m_ItemCount
            End Get
            Set(value As Integer)
                m_ItemCount = value
                m_Selected.RemoveWhere(Function(i) i >= value)
                m_Checked.RemoveWhere(Function(i) i >= value)
                RefreshLayout()
            End Set
        End Property

        Protected Overrides ReadOnly Property RowCount As Integer
            Get
                Return m_ItemCount
            End Get
        End Property

        Private Function Ask(handler As EventHandler(Of BoolItemEventArgs), index As Integer, [default] As Boolean) As Boolean
            Dim e As New BoolItemEventArgs(index, [default])
            If handler IsNot Nothing Then handler(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowText(index As Integer) As String
            Dim e As New StringItemEventArgs(index)
            RaiseEvent ItemTextNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowColor(index As Integer, back As Boolean, [default] As Color) As Color
            Dim e As New ColorItemEventArgs(index, [default])
            If back Then RaiseEvent ItemBackColorNeeded(Me, e) Else RaiseEvent ItemForeColorNeeded(Me, e)
            Return If(e.Result.IsEmpty, [default], e.Result)
        End Function

        Protected Overrides Function RowIcon(index As Integer) As Image
            Dim e As New ImageItemEventArgs(index)
            RaiseEvent ItemIconNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowIndent(index As Integer) As Integer
            Dim e As New IntItemEventArgs(index, 0)
            RaiseEvent ItemIndentNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowHeight(index As Integer) As Integer
            Dim e As New IntItemEventArgs(index, ItemHeightDefault)
            RaiseEvent ItemHeightNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowHasCheckBox(index As Integer) As Boolean
            Return Ask(ItemCheckBoxVisibleNeededEvent, index, True)
        End Function

        Protected Overrides Function RowIsChecked(index As Integer) As Boolean
            Return m_Checked.Contains(index)
        End Function

        Protected Overrides Function RowIsSelected(index As Integer) As Boolean
            Return m_Selected.Contains(index)
        End Function

        Protected Overrides Function RowExpanded(index As Integer) As Boolean?
            If Not Ask(ItemExpandedNeededEvent, index, False) Then Return Nothing
            Return m_Expanded.Contains(index)
        End Function

        Protected Overrides Sub OnRowClick(index As Integer, onExpandBox As Boolean, onCheckBox As Boolean, control As Boolean)
            If onExpandBox AndAlso RowExpanded(index).HasValue Then
                Dim expand As Boolean = Not m_Expanded.Contains(index)
                If Not expand AndAlso Not Ask(CanCollapseItemNeededEvent, index, True) Then Return
                If expand Then m_Expanded.Add(index) Else m_Expanded.Remove(index)
                RaiseEvent ItemExpandedStateChanged(Me, New ItemExpandedStateChangedEventArgs(index, expand))
            ElseIf onCheckBox Then
                Dim check As Boolean = Not m_Checked.Contains(index)
                If Not Ask(If(check, CanCheckItemNeededEvent, CanUncheckItemNeededEvent), index, True) Then Return
                If check Then m_Checked.Add(index) Else m_Checked.Remove(index)
                RaiseEvent ItemCheckedStateChanged(Me, New ItemCheckedStateChangedEventArgs(index, check))
            Else
                If Not (MultiSelect AndAlso control) Then
                    For Each i As Integer In m_Selected.ToArray()
                        If i <> index AndAlso Ask(CanUnselectItemNeededEvent, i, True) Then
                            m_Selected.Remove(i)
                            RaiseEvent ItemSelectedStateChanged(Me, New ItemSelectedStateChangedEventArgs(i, False))
                        End If
                    Next
                End If
                If Not m_Selected.Contains(index) AndAlso Ask(CanSelectItemNeededEvent, index, True) Then
                    m_Selected.Add(index)
                    RaiseEvent ItemSelectedStateChanged(Me, New ItemSelectedStateChangedEventArgs(index, True))
                End If
            End If
            Invalidate()
        End Sub
    End Class

End Namespace
