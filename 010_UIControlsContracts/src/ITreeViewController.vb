' Contract for a tree control over IListNode items, fed either through DataSource or by a root
' node passed to Show. Append, Remove, the expand and collapse calls and the selection calls
' change the tree. Selection and check changes are reported through events, and
' PropertyChangedHandler takes a property name together with the node it belongs to.
Imports System.Windows.Forms
Imports System.Drawing

Public Interface ITreeViewController

    Event NodeSelectionChanged(Node As IListNode, Selected As Boolean)
    ''' <summary>
    ''' Checked is a nullable Boolean, so the event can carry a third state besides checked and
    ''' unchecked.
    ''' </summary>
    Event NodeCheckStateChanged(Node As IListNode, Checked? As Boolean)

    Sub PropertyChangedHandler(PropertyName As String, Node As IListNode)

    Property DataSource As IList(Of IListNode)
    ReadOnly Property Name As String
    Property MaxDeep As Integer
    Property ShowCheckBoxes As Boolean
    Property ShowLines As Boolean
    Property ShowIcons As Boolean
    Property ShowRootNode As Boolean
    ReadOnly Property NodeCount As Integer
    Property ImageList As ImageList
    Property Font As Font
    Property MultiSelect As Boolean
    ''' <summary>
    ''' The selected colors are nullable and may be left unset, unlike DisabledForeColor, ForeColor
    ''' and BackColor.
    ''' </summary>
    Property SelectedForeColor As Color?
    Property SelectedBackColor As Color?
    Property DisabledForeColor As Color
    Property ForeColor As Color
    Property BackColor As Color
    ReadOnly Property RootNode As IListNode
    Sub Show(RootNode As IListNode)
    Function SelectedNodes() As IList
    Function CheckedNodes() As IList
    Sub SuspendLayout()
    Sub RefreshLayout()
    Sub Clear()
    Function Append(Parent As IListNode, Node As IListNode, Optional Order As Integer = 0) As IListNode
    Sub Remove(Node As IListNode)
    Sub ExpandAll(Optional MaxLevel As Integer = 0)
    Sub ExpandNode(Node As IListNode, Optional Recursive As Boolean = False)
    Sub CollapseNode(Node As IListNode)
    Sub SelectAll()
    Function SelectItem(itemIndex As Integer _
                        , Optional unselectOtherItems As Boolean = True _
                        , Optional disableNodeSelectionChanged As Boolean = False) As Boolean
    Sub UnselectAll()
End Interface
