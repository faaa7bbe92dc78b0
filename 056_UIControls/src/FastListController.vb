' Drives a virtual FastTree.FastList from a list of IListNode items. The control holds no item
' data, so it raises "needed" events that carry a row index, and the handlers here answer them
' with text, colors and checkbox visibility read from the node at that index in DataSource.
' Assigning DataSource sets the control's row count to the list's Count, refreshes it, and
' subscribes to every node's PropertyChanged. Later node changes then reach
' PropertyChangedHandler, which dispatches on the property name and refreshes the control.
' Appearance settings such as ShowCheckBoxes, Font and the global colors are passed to the control
' when one is attached.
Imports System.Drawing
Imports System.Windows.Forms
Imports FastTree
Imports UIControls.Contracts

Public Class FastListController(Of T As IListNode)
	Implements IListViewController(Of T)

	#Region "Private Data"
	Private m_Node As IListNode = Nothing
	''' <summary>
	''' The virtual list control that is being answered; DelegateEvents attaches the Needed handlers
	''' to it, and most setters leave the control alone while it is Nothing.
	''' </summary>
	Private WithEvents m_SourceControl As FastTree.FastList = Nothing
	''' <summary>
	''' Rows map one-to-one to this list by index, so row i of the control shows item i.
	''' </summary>
	Private m_DataSource As IList(Of T) = Nothing

	''' <summary>
	''' Starts False, so the first PropertyChangedHandler call skips the per-property dispatch and
	''' only refreshes; that call then sets it True for all later calls.
	''' </summary>
	Private m_UseEvents As Boolean = False
	Private m_ShowCheckBoxes As Boolean = False
	Private m_ShowIcons As Boolean = False

	Private m_ImageList As ImageList = Nothing
	Private m_Font As Font = Nothing
	Private m_MultiSelect As Boolean = False

	''' <summary>
	''' Nothing means selected rows keep the node's own colors; a value overrides the node's color
	''' for selected rows only.
	''' </summary>
	Protected _SelectedForeColor As Color? = Nothing
	Protected _SelectedBackColor As Color? = Nothing
	#End Region 'Private Data

	#Region "Constructor"
	''' <summary>
	''' Stores the control before wiring its events, because DelegateEvents reads m_SourceControl
	''' and returns without subscribing when it is Nothing. The Try/Catch only rethrows, so
	''' exceptions reach the caller unchanged, as in every method here.
	''' </summary>
	Public Sub New(fastList As FastTree.FastList, imageList As ImageList)
		Try
			m_SourceControl = fastList
			m_ImageList = imageList
			m_UseEvents = False

			DelegateEvents()
		Catch
			Throw
		End Try
	End Sub 'New
	#End Region 'Constructor

	#Region "Private Methods"
	''' <summary>
	''' Subscribes the controller to the control's query and change events; after this the control
	''' calls back into the On... handlers whenever it needs row data. It is called once from the
	''' constructor, and calling it again would attach each handler a second time.
	''' </summary>
	Private Sub DelegateEvents()
		Try
			If m_SourceControl Is Nothing Then
				Return
			End If
			With m_SourceControl
				AddHandler .CanCheckItemNeeded, AddressOf OnCanCheckItemNeeded
				AddHandler .CanCollapseItemNeeded, AddressOf OnCanCollapseItemNeeded
				AddHandler .CanSelectItemNeeded, AddressOf OnCanSelectItemNeeded
				AddHandler .CanUncheckItemNeeded, AddressOf OnCanUncheckItemNeeded
				AddHandler .CanUnselectItemNeeded, AddressOf OnCanUnselectItemNeeded
				AddHandler .ItemBackColorNeeded, AddressOf OnItemBackColorNeeded
				AddHandler .ItemCheckBoxVisibleNeeded, AddressOf OnItemCheckBoxVisibleNeeded
				AddHandler .ItemCheckedStateChanged, AddressOf OnItemCheckedStateChanged
				AddHandler .ItemDrag, AddressOf OnItemDrag
				AddHandler .ItemExpandedNeeded, AddressOf OnItemExpandedNeeded
				AddHandler .ItemExpandedStateChanged, AddressOf OnItemExpandedStateChanged
				AddHandler .ItemForeColorNeeded, AddressOf OnItemForeColorNeeded
				AddHandler .ItemHeightNeeded, AddressOf OnItemHeightNeeded
				AddHandler .ItemIconNeeded, AddressOf OnItemIconNeeded
				AddHandler .ItemIndentNeeded, AddressOf OnItemIndentNeeded
				AddHandler .ItemSelectedStateChanged, AddressOf OnItemSelectedStateChanged
				AddHandler .ItemTextNeeded, AddressOf OnItemTextNeeded
			End With
		Catch
			Throw
		End Try
	End Sub 'DelegateEvents

	Private Sub OnCanCheckItemNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnCanCheckItemNeeded

	Private Sub OnCanCollapseItemNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnCanCollapseItemNeeded

	Private Sub OnCanExpandItemNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnCanExpandItemNeeded

	Private Sub OnCanSelectItemNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnCanSelectItemNeeded

	Private Sub OnCanUncheckItemNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnCanUncheckItemNeeded

	Private Sub OnCanUnselectItemNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnCanUnselectItemNeeded

	''' <summary>
	''' Answers the row's background: a selected row uses SelectedBackColor when one is set, and
	''' every other case uses the node's own BackColor. Assumes DataSource is set and e.ItemIndex
	''' lies within it.
	''' </summary>
	Private Sub OnItemBackColorNeeded(sender As Object, e As FastTree.ColorItemEventArgs)

		Try
			Dim n As IListNode = m_DataSource(e.ItemIndex)
			e.Result = m_DataSource(e.ItemIndex).BackColor
			If n.Selected Then
				If SelectedBackColor.HasValue Then
					e.Result = SelectedBackColor.Value
				Else
					e.Result = n.BackColor
				End If
			Else
				e.Result = n.BackColor
			End If
		Catch
			Throw
		End Try
	End Sub 'OnItemBackColorNeeded

	''' <summary>
	''' A checkbox shows only when the global ShowCheckBoxes switch is on and the node's Checked has
	''' a value. With ShowCheckBoxes on, Checked = False shows an empty box, while Checked = Nothing
	''' shows none.
	''' </summary>
	Private Sub OnItemCheckBoxVisibleNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try
			Dim n As IListNode = m_DataSource(e.ItemIndex)
			e.Result = (n.Checked.HasValue And m_ShowCheckBoxes)
		Catch
			Throw
		End Try
	End Sub 'OnItemCheckBoxVisibleNeeded

	Private Sub OnItemCheckedStateChanged(sender As Object, e As FastTree.ItemCheckedStateChangedEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemCheckedStateChanged

	Private Sub OnItemDrag(sender As Object, e As FastTree.ItemDragEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemDrag

	Private Sub OnItemExpandedStateChanged(sender As Object, e As FastTree.ItemExpandedStateChangedEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemExpandedStateChanged

	''' <summary>
	''' Picks the text color in this order: a selected row takes SelectedForeColor if set, else its
	''' own ForeColor. An unselected row that cannot be selected takes DisabledForeColor, and any
	''' other row takes its own ForeColor. Example: an unselected node with CanSelected False and
	''' ForeColor Red draws Gray.
	''' </summary>
	Private Sub OnItemForeColorNeeded(sender As Object, e As FastTree.ColorItemEventArgs)

		Try
			Dim n As IListNode = m_DataSource(e.ItemIndex)
			If n.Selected Then
				If SelectedForeColor.HasValue Then
					e.Result = _SelectedForeColor.Value
				Else
					e.Result = n.ForeColor
				End If
			Else
				If n.CanSelected Then
					e.Result = n.ForeColor
				Else
					e.Result = DisabledForeColor
				End If
			End If

		Catch
			Throw
		End Try
	End Sub 'OnItemForeColorNeeded

	Private Sub OnItemHeightNeeded(sender As Object, e As FastTree.IntItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemHeightNeeded

	Private Sub OnItemIconNeeded(sender As Object, e As FastTree.ImageItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemIconNeeded

	Private Sub OnItemIndentNeeded(sender As Object, e As FastTree.IntItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemIndentNeeded

	Private Sub OnItemSelectedStateChanged(sender As Object, e As FastTree.ItemSelectedStateChangedEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemSelectedStateChanged

	''' <summary>
	''' The row's text is the node's ToString result, not its Text property, so a node type needs a
	''' ToString that yields the display text.
	''' </summary>
	Private Sub OnItemTextNeeded(sender As Object, e As FastTree.StringItemEventArgs)

		Try
			Dim n As IListNode = m_DataSource(e.ItemIndex)
			e.Result = n.ToString
		Catch
			Throw
		End Try
	End Sub 'OnItemTextNeeded

	Private Sub OnItemExpandedNeeded(sender As Object, e As FastTree.BoolItemEventArgs)

		Try

		Catch
			Throw
		End Try
	End Sub 'OnItemExpandedNeeded

	''' <summary>
	''' Each node in DataSource calls this when one of its properties changes. The name selects a
	''' per-property step, and afterwards the control is refreshed whatever the name was, including
	''' names not listed.
	''' </summary>
	Public Sub PropertyChangedHandler(PropertyName As String, Node As IListNode) Implements IListViewController(Of T).PropertyChangedHandler

		Try
			If m_UseEvents Then
				'Selection Change can cause performance problems when changing properties via code if we don't turn off the events.

				Select Case PropertyName
					Case NameOf(Node.BackColor)
						NodeBackColorChanged(Node)
					Case NameOf(Node.ForeColor)
						NodeForeColorChanged(Node)
					Case NameOf(Node.Bold)
						NodeBoldChanged(Node)
					Case NameOf(Node.Checked)
						NodeCheckedChanged(Node)
					Case NameOf(Node.Text)
						NodeTextChanged(Node)
					Case NameOf(Node.Selected)
						NodeSelectedChanged(Node)
					Case NameOf(Node.CanCheck)
						NodeCanCheckChanged(Node)
					Case NameOf(Node.Highlighted)
						NodeHighlightedChanged(Node)
					Case NameOf(Node.Underline)
						NodeUnderlineChanged(Node)
					Case NameOf(Node.Expanded)
						NodeExpandedChanged(Node)
					Case NameOf(Node.DataSource)
						NodeDataSourceChanged(Node)
					Case NameOf(Node.ErrorText)
						NodeErrorTextChanged(Node)
					Case NameOf(Node.ErrorState)
						NodeErrorStateChanged(Node)
					Case NameOf(Node.DataItem)
						NodeDataItemChanged(Node)
					Case NameOf(Node.ToolTipText)
						NodeToolTipTextChanged(Node)
					Case NameOf(Node.ControlImage)
						NodeControlImageChanged(Node)
				End Select
			End If

			' Refresh repaints the control, which raises the Needed events again, so the rows
			' reread their nodes.
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.Refresh()
			End If
			m_UseEvents = True
		Catch
			Throw
		End Try
	End Sub 'PropertyChangedHandler

	Private Sub NodeBackColorChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeBackColorChanged

	Private Sub NodeForeColorChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeForeColorChanged

	Private Sub NodeBoldChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeBoldChanged

	Private Sub NodeCheckedChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeCheckedChanged

	Private Sub NodeTextChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeTextChanged

	Private Sub NodeSelectedChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeSelectedChanged

	Private Sub NodeCanCheckChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeCanCheckChanged

	Private Sub NodeHighlightedChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeHighlightedChanged

	Private Sub NodeErrorTextChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeErrorTextChanged

	Private Sub NodeErrorStateChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeErrorStateChanged

	Private Sub NodeExpandedChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeExpandedChanged

	Private Sub NodeUnderlineChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeUnderlineChanged

	Private Sub NodeDataSourceChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeDataSourceChanged

	Private Sub NodeDataItemChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeDataItemChanged

	Private Sub NodeToolTipTextChanged(Node As IListNode)

		Try

		Catch
			Throw
		End Try
	End Sub 'NodeToolTipTextChanged

	''' <summary>
	''' Invalidate only marks the control for repainting rather than forcing an immediate redraw.
	''' </summary>
	Private Sub NodeControlImageChanged(Node As IListNode)

		Try
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.Invalidate()
			End If
		Catch
			Throw
		End Try
	End Sub 'NodeControlImageChanged
	#End Region 'Private Methods

	#Region "Public Interface"
	''' <summary>
	''' Replacing the list moves the subscriptions: handlers are removed from every old node first,
	''' so old nodes stop driving refreshes, and then added to each new node. The control's
	''' ItemCount is set from Count only here, so items added to or removed from the same list later
	''' leave the row count unchanged until DataSource is assigned again.
	''' </summary>
	Public Property DataSource As IList(Of T) Implements IListViewController(Of T).DataSource
		Get
			Return m_DataSource
		End Get
		Set
			Dim n As IListNode

			'Remove handlers
			If m_DataSource IsNot Nothing Then
				For Each n In m_DataSource
					RemoveHandler n.PropertyChanged, AddressOf PropertyChangedHandler
				Next
			End If

			m_DataSource = Value

			'Add Handlers
			If m_DataSource IsNot Nothing Then
				For Each n In m_DataSource
					AddHandler n.PropertyChanged, AddressOf PropertyChangedHandler
				Next
			End If

			If m_SourceControl IsNot Nothing Then
				' Example: a Nothing list sets zero rows, and a list of 5 nodes sets rows 0 to 4,
				' each read back by index in the Needed handlers.
				m_SourceControl.ItemCount = If(m_DataSource Is Nothing, 0, m_DataSource.Count)
				m_SourceControl.Refresh()
			End If
		End Set
	End Property

	''' <summary>
	''' Returns an empty string instead of failing when no control is attached.
	''' </summary>
	Public ReadOnly Property Name As String Implements IListViewController(Of T).Name
		Get
			If m_SourceControl IsNot Nothing Then
				Return m_SourceControl.Name
			Else
				Return String.Empty
			End If
		End Get
	End Property

	''' <summary>
	''' The value is also kept here because OnItemCheckBoxVisibleNeeded reads the stored value for
	''' each row.
	''' </summary>
	Public Property ShowCheckBoxes As Boolean Implements IListViewController(Of T).ShowCheckBoxes
		Get
			Return m_ShowCheckBoxes
		End Get
		Set
			m_ShowCheckBoxes = Value
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.ShowCheckBoxes = Value
				m_SourceControl.Refresh()
			End If
		End Set
	End Property

	Public Property ShowIcons As Boolean Implements IListViewController(Of T).ShowIcons
		Get
			Return m_ShowIcons
		End Get
		Set
			m_ShowIcons = Value
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.ShowIcons = Value
				m_SourceControl.Refresh()
			End If
		End Set
	End Property

	''' <summary>
	''' Reads the control's row count, which equals DataSource.Count as of the last DataSource
	''' assignment rather than the list's current count.
	''' </summary>
	Public ReadOnly Property ItemCount() As Integer Implements IListViewController(Of T).ItemCount
		Get
			Return m_SourceControl.ItemCount
		End Get
	End Property

	''' <summary>
	''' Stored only; nothing in this class passes it to the control.
	''' </summary>
	Public Property ImageList As ImageList Implements IListViewController(Of T).ImageList
		Get
			Return m_ImageList
		End Get
		Set
			m_ImageList = Value
		End Set
	End Property

	''' <summary>
	''' Passed to the control without a Refresh call here.
	''' </summary>
	Public Property Font As Font Implements IListViewController(Of T).Font
		Get
			Return m_Font
		End Get
		Set
			m_Font = Value
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.Font = m_Font
			End If
		End Set
	End Property

	''' <summary>
	''' Stored only; nothing in this class passes it to the control.
	''' </summary>
	Public Property MultiSelect As Boolean Implements IListViewController(Of T).MultiSelect
		Get
			Return m_MultiSelect
		End Get
		Set
			m_MultiSelect = Value
		End Set
	End Property

	Public Property SelectedForeColor As Color? Implements IListViewController(Of T).SelectedForeColor
		Get
			Return _SelectedForeColor
		End Get
		Set
			_SelectedForeColor = Value
		End Set
	End Property

	Public Property SelectedBackColor As Color? Implements IListViewController(Of T).SelectedBackColor
		Get
			Return _SelectedBackColor
		End Get
		Set
			_SelectedBackColor = Value
		End Set
	End Property

	''' <summary>
	''' OnItemForeColorNeeded uses this for unselected rows whose node cannot be selected.
	''' </summary>
	Public Property DisabledForeColor As Color = Color.Gray Implements IListViewController(Of T).DisabledForeColor

	''' <summary>
	''' Setting pushes the color to the control and then onto every node, overwriting per-node
	''' colors. With no control attached, the setter changes nothing, not even the nodes. The getter
	''' reads the control's value, not a stored one.
	''' </summary>
	Public Property ForeColor As Color Implements IListViewController(Of T).ForeColor
		Get
			Return m_SourceControl.ForeColor
		End Get
		Set
			Dim Node As IListNode
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.ForeColor = Value
				If m_DataSource Is Nothing Then
					Return
				End If
				For Each Node In m_DataSource
					Node.ForeColor = Value
				Next
			End If
		End Set
	End Property

	''' <summary>
	''' Works like ForeColor: it sets the control's background, then each node's BackColor, which
	''' OnItemBackColorNeeded reads for unselected rows.
	''' </summary>
	Public Property BackColor As Color Implements IListViewController(Of T).BackColor
		Get
			Return m_SourceControl.BackColor
		End Get
		Set
			Dim Node As IListNode
			If m_SourceControl IsNot Nothing Then
				m_SourceControl.BackColor = Value
				If m_DataSource Is Nothing Then
					Return
				End If
				For Each Node In m_DataSource
					Node.BackColor = Value
				Next
			End If
		End Set
	End Property
	#End Region 'Public Interface
End Class 'FastListController
