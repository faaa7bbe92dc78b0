''' <summary>
''' Contract for a controller that shows an IList(Of T) with optional check boxes, icons and
''' multi-selection; PropertyChangedHandler matches IListNode.PropertyChanged, so node changes can
''' reach it.
''' </summary>
Public Interface IListViewController(Of T)
    ReadOnly Property Name() As String
    Property DataSource() As IList(Of T)
    Property ShowCheckBoxes() As Boolean
    Property ShowIcons() As Boolean
    ReadOnly Property ItemCount() As Integer
    Property ImageList() As ImageList
    Property Font() As Font
    Property MultiSelect() As Boolean
    Property SelectedForeColor() As Nullable(Of Color)
    Property SelectedBackColor() As Nullable(Of Color)
    Property DisabledForeColor() As Color
    Overloads Property ForeColor() As Color
    Overloads Property BackColor() As Color
    Sub PropertyChangedHandler(ByVal PropertyName As String, ByVal Node As UIControls.Contracts.IListNode)
End Interface
