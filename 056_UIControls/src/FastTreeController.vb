' Connects a flat list of IListNode records to a FastTree control, which asks for everything it
' draws through callback events. The controller answers those callbacks from node properties:
' children are found by matching ParentId to Id, and text, colors, icons, check boxes, visibility
' and selectability are read from the node. Check and selection changes made in the tree are
' written back to the node and re-raised as the controller's own events. Node PropertyChanged
' notifications go back to the tree through PropertyChangedHandler, gated by mForwardNodeChanges
' so a write made here is not echoed back. Callbacks are bound in the constructor and rebound by
' Show, Clear unbinds them, and DataSource must be set before Show so that children can be found.
Imports UIControls.Contracts
Imports FastTree
''' <summary>
''' Класс реализует функционал управления элементом панели черепашки FastTree
''' </summary>
Public Class FastTreeController

    Implements ITreeViewController

    ''' <summary>
    ''' The node last passed to Show and handed to FastTree.Build. ExpandAll uses it as the start
    ''' point for limited expansion, and Clear resets it to Nothing.
    ''' </summary>
    Private mRootNode As IListNode = Nothing
    ''' <summary>
    ''' A flat list holding every node of the tree. Parent and child links exist only through
    ''' ParentId and Id, and the children callback rebuilds them on each request.
    ''' </summary>
    Private mDataSource As IList(Of IListNode) = Nothing
    ''' <summary>
    ''' The tree this controller drives. Most members check it for Nothing and then do nothing,
    ''' return Nothing or return -1.
    ''' </summary>
    Private WithEvents mTreeControl As FastTree.FastTree = Nothing
    ''' <summary>
    ''' Gates PropertyChangedHandler. It is False from construction until Show, and again after
    ''' Clear. The check and selection handlers turn it off briefly while they write into a node, so
    ''' that the node's own notification is not sent back into the tree.
    ''' </summary>
    Private mForwardNodeChanges As Boolean = False
    ''' <summary>
    ''' Raised after a selection made in the tree has been copied into the node's Selected property,
    ''' unless SelectItem asked for it to be suppressed.
    ''' </summary>
    Public Event NodeSelectionChanged As ITreeViewController.NodeSelectionChangedEventHandler Implements ITreeViewController.NodeSelectionChanged
    ''' <summary>
    ''' Raised after a check-box change in the tree has been copied into the node's Checked
    ''' property.
    ''' </summary>
    Public Event NodeCheckStateChanged As ITreeViewController.NodeCheckStateChangedEventHandler Implements ITreeViewController.NodeCheckStateChanged
    Private mImageList As ImageList = Nothing
    Private mFont As Font = Nothing
    ''' <summary>
    ''' An empty Nullable means there is no override, so selected nodes keep their own ForeColor.
    ''' When set, the fore color callback returns this for every selected node.
    ''' </summary>
    Protected _SelectedForeColor As System.Nullable(Of Color) = New System.Nullable(Of Color)
    ''' <summary>
    ''' Same rule as the selected fore color, used by the back color callback for selected nodes.
    ''' </summary>
    Protected _SelectedBackColor As System.Nullable(Of Color) = New System.Nullable(Of Color)
    Private mMaxDeep As Integer = 1
    ''' <summary>
    ''' Copied to the control only inside Show, so a change made after Show takes effect on the next
    ''' Show.
    ''' </summary>
    Private mMultiSelect As Boolean = False
    ''' <summary>
    ''' Read by the check-box visibility callback together with each node's Checked value.
    ''' </summary>
    Private mShowCheckBoxes As Boolean = False
    Private mShowLines As Boolean = True
    ''' <summary>
    ''' Like MultiSelect, this is handed to the control only when Show runs.
    ''' </summary>
    Private mShowRootNode As Boolean = True
    ''' <summary>
    ''' The fore color callback returns this for unselected nodes whose CanSelected is False.
    ''' </summary>
    Private mDisabledForeColor As Color = Color.Gray
    Private mShowIcons As Boolean = False
    ''' <summary>
    ''' Cleared only for the length of a SelectItem call that asks to suppress selection events. The
    ''' selected-state handler reads it before raising NodeSelectionChanged.
    ''' </summary>
    Private mEnableEvents As Boolean = True

    ''' <summary>
    ''' Функция устанавливает связь контроллера с графическим элементом
    ''' </summary>
    Public Sub New(fastTree As FastTree.FastTree, imageList As ImageList)
        Try
            mTreeControl = fastTree
            mImageList = imageList
            ' Node changes are not forwarded until Show has built a tree for them to reach.
            mForwardNodeChanges = False
            ' The callbacks are attached as soon as the controller exists, so the tree can already
            ' ask for text, colors and children before the first Show.
            bindEvents()
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Attaches one handler to each FastTree event the controller answers. Many share the
    ''' overloaded name OnTreeControlProc, and VB picks the overload whose argument type matches
    ''' each event's delegate. Calling this twice without unbindEvents in between would attach every
    ''' handler twice.
    ''' </summary>
    Private Sub bindEvents()
        Try
            If (Not Me.mTreeControl Is Nothing) Then
                With Me.mTreeControl
                    AddHandler .CausesValidationChanged, AddressOf OnTreeControlProc
                    AddHandler .NodeCheckBoxVisibleNeeded, AddressOf OnTreeControlProc
                    AddHandler .NodeCheckedStateChanged, AddressOf OnTreeControlProc
                    ' Three events pass BoolNodeEventArgs: selectability, check-box visibility and
                    ' node visibility. Each has its own handler, because the result means
                    ' something different in each case.
                    AddHandler .CanSelectNodeNeeded, AddressOf OnCanSelectNodeNeeded
                    AddHandler .NodeChildrenNeeded, AddressOf OnTreeControlProc
                    AddHandler .NodeIconNeeded, AddressOf OnTreeControlProc
                    AddHandler .NodeSelectedStateChanged, AddressOf OnTreeControlProc
                    AddHandler .NodeTextNeeded, AddressOf OnTreeControlProc
                    AddHandler .NodeBackColorNeeded, AddressOf OnTreeControlProc
                    AddHandler .NodeForeColorNeeded, AddressOf OnNodeForeColorNeeded
                    AddHandler .NodeDrag, AddressOf OnTreeControlProc
                    AddHandler .NodeExpandedStateChanged, AddressOf OnTreeControlProc
                    ' The height request goes to the IntNodeEventArgs overload, which leaves the
                    ' event arguments as they are.
                    AddHandler .NodeHeightNeeded, AddressOf OnTreeControlProc
                    AddHandler .NodeIndentNeeded, AddressOf OnNodeIndentNeeded
                    AddHandler .NodeVisibilityNeeded, AddressOf OnNodeVisibilityNeeded
                End With
            End If
        Catch
            Throw
        End Try
    End Sub

    Property DataSource As IList(Of IListNode) Implements ITreeViewController.DataSource
        Get
            Return Me.mDataSource
        End Get
        Set(value As IList(Of IListNode))
            Dim node As IListNode
            If Not Me.mDataSource Is Nothing Then
                For Each node In Me.mDataSource
                    ' RemoveHandler matches on the target object and method, so a new delegate
                    ' instance here still removes the one added when the list was assigned.
                    RemoveHandler node.PropertyChanged, New IListNode.PropertyChangedEventHandler(AddressOf Me.PropertyChangedHandler)
                Next
            End If
            Me.mDataSource = value

            If Not Me.mDataSource Is Nothing Then
                For Each node In Me.mDataSource
                    AddHandler node.PropertyChanged, New IListNode.PropertyChangedEventHandler(AddressOf Me.PropertyChangedHandler)
                Next
            End If
        End Set
    End Property

    ReadOnly Property RootNode As IListNode Implements ITreeViewController.RootNode
        Get
            Return Me.mRootNode
        End Get
    End Property

    Property ImageList As ImageList Implements ITreeViewController.ImageList
        Get
            Return Me.mImageList
        End Get
        Set(value As Windows.Forms.ImageList)
            Me.mImageList = value
        End Set
    End Property

    Property Font As Font Implements ITreeViewController.Font
        Get
            Return Me.mFont
        End Get
        Set(value As Font)
            Me.mFont = value
            ' The font is stored even when there is no tree, but it reaches a tree only if one is
            ' present when the property is set.
            If Not Me.mTreeControl Is Nothing Then Me.mTreeControl.Font = Me.mFont
        End Set
    End Property

    Property SelectedForeColor As System.Nullable(Of Color) Implements ITreeViewController.SelectedForeColor
        Get
            Return Me._SelectedForeColor
        End Get
        Set(value As System.Nullable(Of Color))
            Me._SelectedForeColor = value
        End Set
    End Property

    Property SelectedBackColor As System.Nullable(Of Color) Implements ITreeViewController.SelectedBackColor
        Get
            Return Me._SelectedBackColor
        End Get
        Set(value As System.Nullable(Of Color))
            Me._SelectedBackColor = value
        End Set
    End Property

    Property MaxDeep As Integer Implements ITreeViewController.MaxDeep
        Get
            Return Me.mMaxDeep
        End Get
        Set(value As Integer)
            Me.mMaxDeep = value
        End Set
    End Property

    Property MultiSelect As Boolean Implements ITreeViewController.MultiSelect
        Get
            Return Me.mMultiSelect
        End Get
        Set(value As Boolean)
            Me.mMultiSelect = value
        End Set
    End Property

    ReadOnly Property Name As String Implements ITreeViewController.Name
        Get
            ' Assigning to the property name sets the value the getter returns. An empty string
            ' stands for "no control".
            If Not Me.mTreeControl Is Nothing Then Name = Me.mTreeControl.Name Else Name = String.Empty
        End Get
    End Property

    ReadOnly Property NodeCount As Integer Implements ITreeViewController.NodeCount
        Get
            Return Me.mTreeControl.Nodes.Count()
        End Get
    End Property

    Property ShowCheckBoxes As Boolean Implements ITreeViewController.ShowCheckBoxes
        Get
            Return Me.mShowCheckBoxes
        End Get
        Set(value As Boolean)
            Me.mShowCheckBoxes = value
            ' The check-box visibility callback reads this field, so the tree is redrawn for the
            ' new value to show.
            If Not Me.mTreeControl Is Nothing Then Me.mTreeControl.Refresh()
        End Set
    End Property

    Property ShowLines As Boolean Implements ITreeViewController.ShowLines
        Get
            Return Me.mShowLines
        End Get
        Set(value As Boolean)
            Me.mShowLines = value
        End Set
    End Property

    Property ShowRootNode As Boolean Implements ITreeViewController.ShowRootNode
        Get
            Return Me.mShowRootNode
        End Get
        Set(value As Boolean)
            Me.mShowRootNode = value
        End Set
    End Property

    Property DisabledForeColor As Color Implements ITreeViewController.DisabledForeColor
        Get
            Return Me.mDisabledForeColor
        End Get
        Set(value As Color)
            Me.mDisabledForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the control directly, while the setter also writes the color into every
    ''' node in the data source. The fore color callback returns that color for unselected,
    ''' selectable nodes.
    ''' </summary>
    Property ForeColor As Color Implements ITreeViewController.ForeColor
        Get
            Return Me.mTreeControl.ForeColor
        End Get
        Set(value As Color)
            If Not Me.mTreeControl Is Nothing Then
                Me.mTreeControl.ForeColor = value
                If Not Me.mDataSource Is Nothing Then
                    ' node is an implicitly typed loop variable here, taken from the IList(Of
                    ' IListNode).
                    For Each node In Me.mDataSource
                        node.ForeColor = value
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors ForeColor. The back color callback returns each node's BackColor unless the node is
    ''' selected and SelectedBackColor is set.
    ''' </summary>
    Property BackColor As Color Implements ITreeViewController.BackColor
        Get
            Return Me.mTreeControl.BackColor
        End Get
        Set(value As Color)
            If Not Me.mTreeControl Is Nothing Then
                Me.mTreeControl.BackColor = value
                If Not Me.mDataSource Is Nothing Then
                    For Each node In Me.mDataSource
                        node.BackColor = value
                    Next
                End If
            End If
        End Set
    End Property

    Property ShowIcons As Boolean Implements ITreeViewController.ShowIcons
        Get
            Return Me.mShowIcons
        End Get
        Set(value As Boolean)
            Me.mShowIcons = value
            If Not Me.mTreeControl Is Nothing Then
                ' The icon callback also checks mShowIcons, so icons disappear when this is False
                ' even if the control still reserves space for them.
                Me.mTreeControl.ShowIcons = value
                Me.mTreeControl.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applies the stored display settings to the control, records the root node, rebinds the
    ''' callbacks, turns on forwarding of node changes and builds the tree from the root. Children
    ''' are then supplied through the NodeChildrenNeeded callback from DataSource.
    ''' </summary>
    Sub Show(RootNode As IListNode) Implements ITreeViewController.Show
        Try
            With Me.mTreeControl
                'Настраиваем визуальные характеристики компонента
                'Отступ узла без иконки
                .ItemIndentDefault = 8
                'Мультивыбор
                .MultiSelect = Me.mMultiSelect
                'Видимость корневого узла
                .ShowRootNode = Me.mShowRootNode
                'Устанавливаем отображение узлов в виде иконок
                .ShowIcons = Me.mShowIcons
                'мы добавляем специальные иконки
                .ShowIcons = True
                'добавляем чекбоксы
                .ShowCheckBoxes = True
                'Строим дерево из заданного массива
                Me.mRootNode = RootNode

                ' Tree callbacks removed by Clear are attached again. Removing first keeps them
                ' from being attached twice.
                unbindEvents()
                bindEvents()
                ' Forwarding is turned on before Build, so node changes from that point on reach
                ' the new tree.
                mForwardNodeChanges = True
                .Build(Me.mRootNode)
            End With
        Catch
            Throw
        End Try
    End Sub

    Sub Clear() Implements ITreeViewController.Clear
        Try
            ' Uses a non-short-circuit Or, so both references are tested. When either one is
            ' Nothing, the tree is not emptied and the callbacks stay bound.
            If Me.mTreeControl Is Nothing Or Me.mDataSource Is Nothing Then Exit Sub
            'Пустое дерево и снятие ссылок на корневой узел и на коллекцию
            Me.mTreeControl.Build(Nothing)
            Me.mRootNode = Nothing
            ' Goes through the DataSource setter, so every node of the old list is detached from
            ' PropertyChangedHandler.
            Me.DataSource = Nothing
            ' After this the controller no longer answers tree callbacks until the next Show.
            unbindEvents()
            mForwardNodeChanges = False
        Catch
            Throw
        End Try
    End Sub

    Function Append(Parent As IListNode, Node As IListNode, Optional Order As Integer = 0) As IListNode Implements ITreeViewController.Append
        Try
            Throw New NotImplementedException("Метод не реализован")
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a new List copied from the control's checked nodes, so later check changes in the
    ''' tree do not alter a list already returned. Returns Nothing when there is no control.
    ''' </summary>
    Function CheckedNodes() As IList Implements ITreeViewController.CheckedNodes
        Try
            If Me.mTreeControl Is Nothing Then Return Nothing
            Return Me.mTreeControl.CheckedNodes.AsEnumerable().ToList()
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Meant to follow SuspendLayout. It resumes layout on the control and then forces a redraw.
    ''' </summary>
    Sub RefreshLayout() Implements ITreeViewController.RefreshLayout
        If Me.mTreeControl Is Nothing Then Exit Sub
        Me.mTreeControl.ResumeLayout()
        Me.mTreeControl.Refresh()
    End Sub

    Sub Remove(Node As IListNode) Implements ITreeViewController.Remove
        Try
            Throw New NotImplementedException("Метод не реализован")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Like CheckedNodes, this returns a copy of the control's selected nodes, or Nothing when
    ''' there is no control.
    ''' </summary>
    Function SelectedNodes() As IList Implements ITreeViewController.SelectedNodes
        Try
            If Me.mTreeControl Is Nothing Then Return Nothing
            Return Me.mTreeControl.SelectedNodes.AsEnumerable().ToList()
        Catch
            Throw
        End Try
    End Function

    Sub SuspendLayout() Implements ITreeViewController.SuspendLayout
        Try
            If Me.mTreeControl Is Nothing Then Exit Sub
            Me.mTreeControl.SuspendLayout()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A MaxLevel of 0 expands the whole tree. Any other value expands from the root node and
    ''' passes one more than MaxLevel to the control; for example, MaxLevel 2 passes 3.
    ''' </summary>
    Sub ExpandAll(Optional MaxLevel As Integer = 0) Implements ITreeViewController.ExpandAll
        If Me.mTreeControl Is Nothing Then Exit Sub
        If MaxLevel = 0 Then
            Me.mTreeControl.ExpandAll()
        Else
            Me.mTreeControl.ExpandNode(Me.mRootNode, MaxLevel + 1)
        End If
    End Sub

    ''' <summary>
    ''' Expands only when a node with the same Id is found among the control's nodes by
    ''' getNodeIndex. A node that is not in the tree is ignored. A Nothing node throws a
    ''' NullReferenceException when its Id is read.
    ''' </summary>
    Sub ExpandNode(Node As IListNode, Optional Recursive As Boolean = False) Implements ITreeViewController.ExpandNode
        Try
            If Me.mTreeControl Is Nothing Then Exit Sub
            Dim itemIndex As Integer = getNodeIndex(Node.Id)
            If Not Me.mTreeControl Is Nothing AndAlso itemIndex >= 0 Then
                Me.mTreeControl.ExpandNode(Node, Recursive)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as ExpandNode: the collapse is sent to the control only when a node with the
    ''' same Id is found.
    ''' </summary>
    Sub CollapseNode(Node As IListNode) Implements ITreeViewController.CollapseNode
        Try
            If Me.mTreeControl Is Nothing Then Exit Sub
            Dim itemIndex As Integer
            itemIndex = getNodeIndex(Node.Id)
            If itemIndex >= 0 Then Me.mTreeControl.CollapseNode(Node)
        Catch
            Throw
        End Try
    End Sub

    Sub SelectAll() Implements ITreeViewController.SelectAll
        If Me.mTreeControl Is Nothing Then Exit Sub
        Me.mTreeControl.SelectAll()
    End Sub

    Sub UnselectAll() Implements ITreeViewController.UnselectAll
        If Me.mTreeControl Is Nothing Then Exit Sub
        Me.mTreeControl.UnselectAll()
    End Sub

    ''' <summary>
    ''' Selects by item position through the control and returns the control's result. When
    ''' disableNodeSelectionChanged is True, mEnableEvents is False during the call, so the
    ''' selected-state handler updates the node but does not raise NodeSelectionChanged. The flag is
    ''' then set back to True.
    ''' </summary>
    Function SelectItem(itemIndex As Integer, Optional unselectOtherItems As Boolean = True, Optional disableNodeSelectionChanged As Boolean = False) As Boolean Implements ITreeViewController.SelectItem
        If Me.mTreeControl Is Nothing Then Return False
        mEnableEvents = Not disableNodeSelectionChanged
        Dim stepResult As Boolean = Me.mTreeControl.SelectItem(itemIndex, unselectOtherItems)
        mEnableEvents = True
        Return stepResult
    End Function

#Region "Обработчики событий FastTree"

    ''' <summary>
    ''' Handles CausesValidationChanged and does nothing. It exists so that event has a bound
    ''' handler.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As EventArgs)

        'Do Nothing
    End Sub

    ''' <summary>
    ''' Check-box visibility. The box shows only when the node's Checked has a value and check boxes
    ''' are enabled. For example, Checked = Nothing hides the box even with ShowCheckBoxes True, and
    ''' Checked = False with ShowCheckBoxes True shows an unticked box.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.BoolNodeEventArgs)
        Try
            Dim curNode = DirectCast(e.Node, IListNode)
            e.Result = (curNode.Checked.HasValue And Me.mShowCheckBoxes)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies the new check state from the tree into the node with forwarding off. If the node
    ''' raises PropertyChanged while Checked is being set, PropertyChangedHandler ignores it instead
    ''' of checking the tree node again. Listeners then receive the node and its new state.
    ''' </summary>
    Private Sub OnTreeControlProc(sender As Object, e As NodeCheckedStateChangedEventArgs)

        Try
            Dim curNode = DirectCast(e.Node, IListNode)
            'Меняем состояние чекбокса у узла
            Me.mForwardNodeChanges = False
            curNode.Checked = e.Checked
            RaiseEvent NodeCheckStateChanged(curNode, e.Checked)
            Me.mForwardNodeChanges = True
        Catch
            Throw
        Finally
            ' Runs even when the assignment or a listener throws, so forwarding is not left off
            ' after an exception.
            Me.mForwardNodeChanges = True
        End Try
    End Sub

    Private Sub OnCanSelectNodeNeeded(ByVal sender As Object, ByVal e As FastTree.BoolNodeEventArgs)
        Try
            Dim curNode = DirectCast(e.Node, IListNode)
            ' The node decides whether the tree may select it. The fore color callback also uses
            ' this value to gray out nodes that cannot be selected.
            e.Result = curNode.CanSelected
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a node's children on request by scanning the whole data source for nodes whose
    ''' ParentId equals this node's Id. For example, with Ids 1, 2 and 3 whose ParentIds are 0, 1
    ''' and 1, a request for node 1 returns nodes 2 and 3, in list order. Each request is a full
    ''' pass over the list.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.NodeChildrenNeededEventArgs)
        Dim currentNode As IListNode
        Try
            currentNode = DirectCast(e.Node, IListNode)
            If Not currentNode Is Nothing AndAlso Not Me.mDataSource Is Nothing Then
                e.Children = (From node In mDataSource
                              Select node
                              Where node.ParentId = currentNode.Id).AsEnumerable().ToList()
            Else
                ' No current node or no data source gives Nothing instead of an empty list.
                e.Children = Nothing
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Picks a node icon from the image list. A selected node uses SelectedIconKey if that key
    ''' exists. Otherwise IconKey is used if it exists, and if neither key is present no image is
    ''' returned. Without an image list, or with ShowIcons off, no icon is given.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As ImageNodeEventArgs)
        Try
            Dim curNode = DirectCast(e.Node, IListNode)
            ' Uses non-short-circuit And, so mShowIcons is read even when the image list is
            ' Nothing. The result is the same either way.
            If Not Me.mImageList Is Nothing And Me.mShowIcons Then
                If curNode.Selected AndAlso Me.mImageList.Images.ContainsKey(curNode.SelectedIconKey) Then
                    e.Result = mImageList.Images(curNode.SelectedIconKey)
                ElseIf Me.mImageList.Images.ContainsKey(curNode.IconKey) Then
                    e.Result = mImageList.Images(curNode.IconKey)
                Else
                    e.Result = Nothing
                End If
            Else
                e.Result = Nothing
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Copies the selection state from the tree into the node with forwarding off, so the node's
    ''' own notification does not select the item in the tree again. NodeSelectionChanged is raised
    ''' unless a SelectItem call has suppressed it. This handler has no Finally, so an exception
    ''' here leaves forwarding off until the next notification.
    ''' </summary>
    Private Sub OnTreeControlProc(sender As Object, e As NodeSelectedStateChangedEventArgs)
        Dim curNode As IListNode = CType(e.Node, IListNode)
        Me.mForwardNodeChanges = False
        curNode.Selected = e.Selected
        If Me.mEnableEvents Then RaiseEvent NodeSelectionChanged(CType(e.Node, IListNode), e.Selected)
        Me.mForwardNodeChanges = True
    End Sub


    ''' <summary>
    ''' The label is the node's Caption when it is not empty, and its Text otherwise.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.StringNodeEventArgs)
        Dim currentNode As IListNode

        Try
            currentNode = DirectCast(e.Node, IListNode)
            If Not String.IsNullOrEmpty(currentNode.Caption) Then
                e.Result = currentNode.Caption
            Else
                e.Result = currentNode.Text
            End If

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Back color: a selected node gets SelectedBackColor when that is set. Every other case gets
    ''' the node's own BackColor.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.ColorNodeEventArgs)
        Dim currentNode As IListNode

        Try
            currentNode = DirectCast(e.Node, IListNode)
            If currentNode.Selected Then
                If Me.SelectedBackColor.HasValue Then
                    e.Result = Me.SelectedBackColor.Value
                Else
                    e.Result = currentNode.BackColor
                End If
            Else
                e.Result = currentNode.BackColor
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fore color comes in three cases. A selected node gets SelectedForeColor if set, otherwise
    ''' its own color. An unselected selectable node gets its own color. An unselected node with
    ''' CanSelected False gets DisabledForeColor, Gray by default.
    ''' </summary>
    Private Sub OnNodeForeColorNeeded(ByVal sender As Object, ByVal e As FastTree.ColorNodeEventArgs)
        Dim currentNode As IListNode

        Try
            currentNode = DirectCast(e.Node, IListNode)
            If currentNode.Selected Then
                If Me.SelectedForeColor.HasValue Then
                    e.Result = Me.SelectedForeColor.Value
                Else
                    e.Result = currentNode.ForeColor
                End If
            Else
                If currentNode.CanSelected Then
                    e.Result = currentNode.ForeColor
                Else
                    e.Result = Me.DisabledForeColor
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Drag events are received but have no effect on nodes or data.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.NodeDragEventArgs)

        'Do Nothing
    End Sub

    ''' <summary>
    ''' Expand and collapse changes are not written to the nodes.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.NodeExpandedStateChangedEventArgs)

        'Do nothing
    End Sub

    ''' <summary>
    ''' Shared by the height request, which leaves the arguments unchanged.
    ''' </summary>
    Private Sub OnTreeControlProc(ByVal sender As Object, ByVal e As FastTree.IntNodeEventArgs)

        'Do Nothing
    End Sub

    ''' <summary>
    ''' Indent requests leave the arguments unchanged, so the ItemIndentDefault set in Show is not
    ''' adjusted per node.
    ''' </summary>
    Private Sub OnNodeIndentNeeded(ByVal sender As Object, ByVal e As FastTree.IntNodeEventArgs)

        'Do Nothing
    End Sub

    Private Sub OnNodeVisibilityNeeded(ByVal sender As Object, ByVal e As FastTree.BoolNodeEventArgs)
        Dim currentNode As IListNode

        Try
            currentNode = DirectCast(e.Node, IListNode)
            ' Visibility comes straight from the node's Visible property.
            e.Result = currentNode.Visible

        Catch
            Throw
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Обработчик изменения свойств узла
    ''' </summary>
    ''' <param name="PropertyName">Строковая константа названия свойства</param>
    ''' <param name="Node">Даные изменившегося узла</param>
    ''' <remarks>Все методы обработки изменения отдельных свойств
    ''' должны принимать на вход только объект-узел и не возвращать результатов.
    ''' Cвязывание событий изменения свойств узла и его представления 
    ''' будет происходить через этот фабричный метод</remarks>
    Public Sub PropertyChangedHandler(PropertyName As String, Node As IListNode) Implements ITreeViewController.PropertyChangedHandler
        ' Dispatches on the property name only while forwarding is on. Several cases reach helpers
        ' with empty bodies. ChildImageKey is sent to the BackColor helper, and Visible to the
        ' helper that invalidates the tree. An empty property name selects the node's item in the
        ' tree.
        Try
            If Me.mForwardNodeChanges Then
                Select Case PropertyName
                    Case "BackColor"
                        'Задаём новое свойство цвет фона 
                        ProcessProcBackColor_UnBoundProperty(Node)
                    Case "CanRemove"
                        'Задаём новое свойство CanRemove
                        ProcessProcCanRemove_UnBoundProperty(Node)
                    Case "CanSelected"
                        'Задаём новое свойство CanSelected
                        ProcessProcCanSelected_UnBoundProperty(Node)
                    Case "Caption"
                        'Задаем подпись узла
                        ProcessProcCaption_UnBoundProperty(Node)
                    Case "ChildImageKey"
                        'Задаем иконку дочерних узлов
                        ProcessProcBackColor_UnBoundProperty(Node)
                    Case "Checked"
                        'Задаём состояние узла
                        ProcessProcChecked_UnBoundProperty(Node)
                    Case "Data"
                        'Задаём связываемые даные узла
                        ProcessProcData_UnBoundProperty(Node)
                    Case "ForeColor"
                        'Задаём новое свойство цвет шрифта
                        ProcessProcForeColor_UnBoundProperty(Node)
                    ' An empty property name is the only case that moves the tree's selection to
                    ' the node.
                    Case ""
                        ProcessSelectedNodeChanged(Node)
                    Case "Text"
                        'Задаем новое свойство Text
                        ProcessProcText_UnBoundProperty(Node)
                    Case "TextFore"
                        'Задаем новое свойство текста узла
                        ProcessProcTextFore_UnBoundProperty(Node)
                    Case "Header"
                        'Задаем новое свойство "HasCheckBox"
                        ProcessProcHeader_UnBoundProperty(Node)
                    Case "IsLeaf"
                        'Задаём новое свойство IsLeaf
                        ProcessProcIsLeaf_UnBoundProperty(Node)
                    Case "TextOn"
                        'Задаем новые даные иконки узла
                        ProcessProcTextOn_UnBoundProperty(Node)
                    Case "Tooltip"
                        'Задаем новые даные иконки узла
                        ProcessProcTooltip_UnBoundProperty(Node)
                    Case "Visible"
                        'Задаем видимость узла
                        ProcessProcTextChanged(Node)
                End Select
            End If
            ' This runs after every notification, including ones ignored because mForwardNodeChanges was False.
            ' So one suppressed change turns forwarding back on for the next one.
            Me.mForwardNodeChanges = True
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcBackColor_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcCanRemove_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcCanSelected_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcCaption_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcChildImageKey_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors a node's Checked value onto the tree. True checks the matching tree node, and False
    ''' or Nothing unchecks it. The tree node is found by Id through getFastTreeNode and may be
    ''' Nothing when no node matches.
    ''' </summary>
    Private Sub ProcessProcChecked_UnBoundProperty(Node As IListNode)
        Try
            If Not Me.mTreeControl Is Nothing Then

                Dim fastnode As Object = getFastTreeNode(Node)
                If Not Me.mTreeControl Is Nothing Then
                    'Отмечаем/снимаем узел на реальном дереве
                    If Node.Checked.HasValue Then
                        ' Checked is a nullable Boolean. HasValue has already been tested, so this
                        ' reads its True or False value.
                        If Node.Checked Then
                            Me.mTreeControl.CheckNode(fastnode)
                        Else
                            Me.mTreeControl.UncheckNode(fastnode)
                        End If
                    Else
                        Me.mTreeControl.UncheckNode(fastnode)
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcData_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcForeColor_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcHeader_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcIsLeaf_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcText_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the node's item position in the tree and selects it. Other selections are cleared
    ''' unless the control is in multi-select mode. This reaches the tree's selected-state handler,
    ''' which writes Selected back to the node with forwarding off.
    ''' </summary>
    Private Sub ProcessSelectedNodeChanged(Node As IListNode)
        Try
            If Not Me.mTreeControl Is Nothing Then
                Dim itemIndex As Integer = Me.mTreeControl.GetItemIndexOfNode(Node)
                Me.mTreeControl.SelectItem(itemIndex, Not Me.mTreeControl.MultiSelect)
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcTextFore_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcTextOn_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub


    Private Sub ProcessProcTooltip_UnBoundProperty(Node As IListNode)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub ProcessProcTextChanged(Node As IListNode)
        Try
            ' Invalidate only marks the control for repainting. Nodes are not rebuilt.
            If Not Me.mTreeControl Is Nothing Then Me.mTreeControl.Invalidate()
        Catch
            Throw
        End Try
    End Sub

#Region "Помощники развязки дерева и коллекции"

    ''' <summary>
    ''' Looks up the tree node whose Id matches, casting each tree node to IListNode. It returns the
    ''' first match, or Nothing when there is no control, no match or any exception. Callers must
    ''' cope with a Nothing result.
    ''' </summary>
    Private Function getFastTreeNode(_Node As IListNode) As Object
        Try
            If Not Me.mTreeControl Is Nothing Then
                Return (From node In Me.mTreeControl.Nodes
                        Where DirectCast(node, IListNode).Id = _Node.Id).FirstOrDefault()
            Else
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Получить индекс узла по id
    ''' </summary>
    ''' <param name="id">Id искомого узла</param>
    ''' <returns>Индекс в дереве</returns>
    ''' <remarks>Возвращает номер узла в дереве или -1 если такого узла нет</remarks>
    Private Function getNodeIndex(id As Integer) As Integer
        Try
            If Me.mTreeControl Is Nothing Then
                Return -1
            End If
            Dim index As Integer = 0
            For Each treenode In Me.mTreeControl.Nodes
                Dim cur As IListNode = DirectCast(treenode, IListNode)
                If cur.Id = id Then Return index
                index += 1
            Next
            Return -1
        Catch
            Throw
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Удаление связки событий между деревом и его данными
    ''' </summary>
    Private Sub unbindEvents()
        Try
            If Not Me.mTreeControl Is Nothing Then
                With Me.mTreeControl
                    ' RemoveHandler with an overloaded name resolves to the same overload
                    ' AddHandler picked, so each removal matches the handler that was added.
                    RemoveHandler .CausesValidationChanged, AddressOf OnTreeControlProc
                    RemoveHandler .NodeCheckBoxVisibleNeeded, AddressOf OnTreeControlProc
                    RemoveHandler .NodeCheckedStateChanged, AddressOf OnTreeControlProc
                    RemoveHandler .CanSelectNodeNeeded, AddressOf OnCanSelectNodeNeeded
                    RemoveHandler .NodeChildrenNeeded, AddressOf OnTreeControlProc
                    RemoveHandler .NodeIconNeeded, AddressOf OnTreeControlProc
                    RemoveHandler .NodeSelectedStateChanged, AddressOf OnTreeControlProc
                    RemoveHandler .NodeTextNeeded, AddressOf OnTreeControlProc
                    RemoveHandler .NodeBackColorNeeded, AddressOf OnTreeControlProc
                    RemoveHandler .NodeForeColorNeeded, AddressOf OnNodeForeColorNeeded
                    RemoveHandler .NodeDrag, AddressOf OnTreeControlProc
                    RemoveHandler .NodeExpandedStateChanged, AddressOf OnTreeControlProc
                    RemoveHandler .NodeHeightNeeded, AddressOf OnTreeControlProc
                    RemoveHandler .NodeIndentNeeded, AddressOf OnNodeIndentNeeded
                    RemoveHandler .NodeVisibilityNeeded, AddressOf OnNodeVisibilityNeeded
                End With
            End If
        Catch
            Throw
        End Try
    End Sub

End Class
