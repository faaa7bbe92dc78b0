' Stand-in for the FastTree tree control (FastTree.FastTree): a virtual tree over any objects. Build
' takes the root; the children, text, colours, icon and visibility of each node come from the node
' events; expanding, checking and selecting keep their state here and raise the state events.
' Called members only.
Imports System.Drawing

Namespace FastTree

    Public Class FastTree
        Inherits FastListBase

        Private m_Root As Object
        Private ReadOnly m_Rows As New List(Of KeyValuePair(Of Object, Integer))
        Private ReadOnly m_Expanded As New HashSet(Of Object)
        Private ReadOnly m_Selected As New List(Of Object)
        Private ReadOnly m_Checked As New List(Of Object)

        Public Event NodeChildrenNeeded As EventHandler(Of NodeChildrenNeededEventArgs)
        Public Event NodeTextNeeded As EventHandler(Of StringNodeEventArgs)
        Public Event NodeIconNeeded As EventHandler(Of ImageNodeEventArgs)
        Public Event NodeBackColorNeeded As EventHandler(Of ColorNodeEventArgs)
        Public Event NodeForeColorNeeded As EventHandler(Of ColorNodeEventArgs)
        Public Event NodeHeightNeeded As EventHandler(Of IntNodeEventArgs)
        Public Event NodeIndentNeeded As EventHandler(Of IntNodeEventArgs)
        Public Event NodeVisibilityNeeded As EventHandler(Of BoolNodeEventArgs)
        Public Event NodeCheckBoxVisibleNeeded As EventHandler(Of BoolNodeEventArgs)
        Public Event CanSelectNodeNeeded As EventHandler(Of BoolNodeEventArgs)
        Public Event NodeCheckedStateChanged As EventHandler(Of NodeCheckedStateChangedEventArgs)
        Public Event NodeSelectedStateChanged As EventHandler(Of NodeSelectedStateChangedEventArgs)
        Public Event NodeExpandedStateChanged As EventHandler(Of NodeExpandedStateChangedEventArgs)
        Public Event NodeDrag As EventHandler(Of NodeDragEventArgs)

        Public Property ShowRootNode As Boolean = True

        ''' <summary>Shows the tree under root, with only the root expanded.</summary>
        Public Sub Build(root As Object)
            m_Root = root
            m_Expanded.Clear()
            m_Selected.Clear()
            m_Checked.Clear()
            If root IsNot Nothing Then m_Expanded.Add(root)
            RebuildRows()
        End Sub

        ''' <summary>Every node of the tree, depth first, expanded or not.</summary>
        Public ReadOnly Property Nodes As IEnumerable(Of Object)
            Get
                Dim result As New List(Of Object)
                If m_Root IsNot Nothing Then
                    If ShowRootNode Then result.Add(m_Root)
                    AddDescendants(m_Root, result)
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property SelectedNodes As IEnumerable(Of Object)
            Get
                Return m_Selected.ToList()
            End Get
        End Property

        Public ReadOnly Property CheckedNodes As IEnumerable(Of Object)
            Get
                Return m_Checked.ToList()
            End Get
        End Property

        Private Function Ask(handler As EventHandler(Of BoolNodeEventArgs), node As Object, [default] As Boolean) As Boolean
            Dim e As New BoolNodeEventArgs(node, [default])
            If handler IsNot Nothing Then handler(Me, e)
            Return e.Result
        End Function

        ''' <summary>The shown children of node, as NodeChildrenNeeded and NodeVisibilityNeeded give them.</summary>
        Private Function GetChildren(node As Object) As List(Of Object)
            Dim e As New NodeChildrenNeededEventArgs(node)
            RaiseEvent NodeChildrenNeeded(Me, e)
            Dim result As New List(Of Object)
            If e.Children IsNot Nothing Then
                For Each child As Object In e.Children
                    If Ask(NodeVisibilityNeededEvent, child, True) Then result.Add(child)
                Next
            End If
            Return result
        End Function

        Private Sub AddDescendants(node As Object, result As List(Of Object))
            For Each child As Object In GetChildren(node)
                result.Add(child)
                AddDescendants(child, result)
            Next
        End Sub

        Private Sub AddRows(node As Object, level As Integer)
            For Each child As Object In GetChildren(node)
                m_Rows.Add(New KeyValuePair(Of Object, Integer)(child, level))
                If m_Expanded.Contains(child) Then AddRows(child, level + 1)
            Next
        End Sub

        Private Sub RebuildRows()
            m_Rows.Clear()
            If m_Root IsNot Nothing Then
                If ShowRootNode Then
                    m_Rows.Add(New KeyValuePair(Of Object, Integer)(m_Root, 0))
                    If m_Expanded.Contains(m_Root) Then AddRows(m_Root, 1)
                Else
                    AddRows(m_Root, 0)
                End If
            End If
            RefreshLayout()
        End Sub

        Private Sub SetExpanded(node As Object, expanded As Boolean)
            If expanded = m_Expanded.Contains(node) Then Return
            If expanded Then m_Expanded.Add(node) Else m_Expanded.Remove(node)
            RaiseEvent NodeExpandedStateChanged(Me, New NodeExpandedStateChangedEventArgs(node, expanded))
        End Sub

        ''' <summary>Expands node and, down to levels below it, its descendants.</summary>
        Private Sub ExpandLevels(node As Object, levels As Integer)
            If levels <= 0 Then Return
            SetExpanded(node, True)
            For Each child As Object In GetChildren(node)
                ExpandLevels(child, levels - 1)
            Next
        End Sub

        Public Sub ExpandAll()
            If m_Root Is Nothing Then Return
            ExpandLevels(m_Root, Integer.MaxValue)
            RebuildRows()
        End Sub

        Public Sub ExpandNode(node As Object, Optional recursive As Boolean = False)
            ExpandLevels(node, If(recursive, Integer.MaxValue, 1))
            RebuildRows()
        End Sub

        Public Sub ExpandNode(node As Object, levels As Integer)
            ExpandLevels(node, levels)
            RebuildRows()
        End Sub

        Public Sub CollapseNode(node As Object)
            SetExpanded(node, False)
            RebuildRows()
        End Sub

        Public Sub CheckNode(node As Object)
            SetChecked(node, True)
        End Sub

        Public Sub UncheckNode(node As Object)
            SetChecked(node, False)
        End Sub

        Private Sub SetChecked(node As Object, checked As Boolean)
            If node Is Nothing OrElse checked = m_Checked.Contains(node) Then Return
            If checked Then m_Checked.Add(node) Else m_Checked.Remove(node)
            RaiseEvent NodeCheckedStateChanged(Me, New NodeCheckedStateChangedEventArgs(node, checked))
            Invalidate()
        End Sub

        ''' <summary>The row of node among the shown rows, or -1.</summary>
        Public Function GetItemIndexOfNode(node As Object) As Integer
            Return m_Rows.FindIndex(Function(r) Equals(r.Key, node))
        End Function

        ''' <summary>Selects the shown row itemIndex if CanSelectNodeNeeded allows it.</summary>
        Public Function SelectItem(itemIndex As Integer, Optional unselectOtherItems As Boolean = True) As Boolean
            If itemIndex < 0 OrElse itemIndex >= m_Rows.Count Then Return False
            Dim node As Object = m_Rows(itemIndex).Key
            If Not Ask(CanSelectNodeNeededEvent, node, True) Then Return False
            If unselectOtherItems Then
                For Each other As Object In m_Selected.ToArray()
                    If Not Equals(other, node) Then SetSelected(other, False)
                Next
            End If
            SetSelected(node, True)
            Invalidate()
            Return True
        End Function

        Public Sub SelectAll()
            For Each r In m_Rows
                If Ask(CanSelectNodeNeededEvent, r.Key, True) Then SetSelected(r.Key, True)
            Next
            Invalidate()
        End Sub

        Public Sub UnselectAll()
            For Each node As Object In m_Selected.ToArray()
                SetSelected(node, False)
            Next
            Invalidate()
        End Sub

        Private Sub SetSelected(node As Object, selected As Boolean)
            If selected = m_Selected.Contains(node) Then Return
            If selected Then m_Selected.Add(node) Else m_Selected.Remove(node)
            RaiseEvent NodeSelectedStateChanged(Me, New NodeSelectedStateChangedEventArgs(node, selected))
        End Sub

        Protected Overrides ReadOnly Property RowCount As Integer
            Get
                Return m_Rows.Count
            End Get
        End Property

        Protected Overrides Function RowText(index As Integer) As String
            Dim e As New StringNodeEventArgs(m_Rows(index).Key)
            RaiseEvent NodeTextNeeded(Me, e)
            Return If(e.Result, CStr(If(e.Node Is Nothing, String.Empty, e.Node.ToString())))
        End Function

        Protected Overrides Function RowColor(index As Integer, back As Boolean, [default] As Color) As Color
            Dim e As New ColorNodeEventArgs(m_Rows(index).Key, [default])
            If back Then RaiseEvent NodeBackColorNeeded(Me, e) Else RaiseEvent NodeForeColorNeeded(Me, e)
            Return If(e.Result.IsEmpty, [default], e.Result)
        End Function

        Protected Overrides Function RowIcon(index As Integer) As Image
            Dim e As New ImageNodeEventArgs(m_Rows(index).Key)
            RaiseEvent NodeIconNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowIndent(index As Integer) As Integer
            Dim e As New IntNodeEventArgs(m_Rows(index).Key, m_Rows(index).Value * ItemIndentDefault)
            RaiseEvent NodeIndentNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowHeight(index As Integer) As Integer
            Dim e As New IntNodeEventArgs(m_Rows(index).Key, ItemHeightDefault)
            RaiseEvent NodeHeightNeeded(Me, e)
            Return e.Result
        End Function

        Protected Overrides Function RowHasCheckBox(index As Integer) As Boolean
            Return Ask(NodeCheckBoxVisibleNeededEvent, m_Rows(index).Key, True)
        End Function

        Protected Overrides Function RowIsChecked(index As Integer) As Boolean
            Return m_Checked.Contains(m_Rows(index).Key)
        End Function

        Protected Overrides Function RowIsSelected(index As Integer) As Boolean
            Return m_Selected.Contains(m_Rows(index).Key)
        End Function

        Protected Overrides Function RowExpanded(index As Integer) As Boolean?
            Dim node As Object = m_Rows(index).Key
            If GetChildren(node).Count = 0 Then Return Nothing
            Return m_Expanded.Contains(node)
        End Function

        Protected Overrides Sub OnRowClick(index As Integer, onExpandBox As Boolean, onCheckBox As Boolean, control As Boolean)
            Dim node As Object = m_Rows(index).Key
            If onExpandBox AndAlso RowExpanded(index).HasValue Then
                If m_Expanded.Contains(node) Then CollapseNode(node) Else ExpandNode(node)
            ElseIf onCheckBox Then
                SetChecked(node, Not m_Checked.Contains(node))
            Else
                SelectItem(index, Not (MultiSelect AndAlso control))
            End If
        End Sub
    End Class

End Namespace
