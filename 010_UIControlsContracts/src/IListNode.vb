' Describes a list node's id, parent, level, order, text, colors, icons, check, selection and
' visibility state, and its attached data. PropertyChanged passes the property name and the node,
' the same parameters as IListViewController.PropertyChangedHandler, so a controller's handler can
' be attached to each node.
Imports System.ComponentModel

Public Interface IListNode
    Event PropertyChanged(PropertyName As String, Node As IListNode)
    ReadOnly Property Id() As Integer
    Property ParentId() As Integer
    Property Level() As Integer
    Property Order() As Integer
    Property Text() As String
    Property Caption() As String
    Property ForeColor() As Color
    Property BackColor() As Color
    Property IconKey() As String
    Property SelectedIconKey() As String
    ''' <summary>
    ''' Checked is Nullable(Of Boolean), so besides True and False it can hold no value.
    ''' </summary>
    Property [Checked]() As Nullable(Of Boolean)
    Property CanSelected() As Boolean
    Property Selected() As Boolean
    Property Enabled() As Boolean
    Property HasChildNodes() As Boolean
    Property Visible() As Boolean
    Property CanCheck() As Boolean
    Property Bold() As Boolean
    Property Underline() As Boolean
    Property Highlighted() As Boolean
    Property Expanded() As Boolean
    Property ErrorState() As Boolean
    Property ErrorText() As String
    Property ToolTipText() As String
    Property ControlImage() As Image
    Property DataSource() As Object
    Property DataItem() As Object
    Sub CopyTo(target As IListNode)
End Interface
