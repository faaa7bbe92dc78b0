''' <summary>
''' A list or tree node that raises PropertyChanged with the property's name whenever a property is
''' set to a new value.
''' </summary>
Public Class ListNodeBase
    Implements IListNode

    Public Event PropertyChanged As IListNode.PropertyChangedEventHandler Implements IListNode.PropertyChanged

    Protected _Id As Integer
    Protected _ParentId As Integer
    Private _Level, _Order As Integer
    Private _Text, _Caption, _IconKey, _SelectedIconKey, _ErrorText, _ToolTipText As String
    Private _ForeColor As Color = Color.Black
    Private _BackColor As Color = Color.White
    Private _Checked As Boolean?
    Private _CanSelected As Boolean = True
    Private _Enabled As Boolean = True
    Private _Visible As Boolean = True
    Private _Selected, _HasChildNodes, _CanCheck, _Bold, _Underline, _Highlighted, _Expanded, _ErrorState As Boolean
    Private _ControlImage As Image
    Private _DataSource, _DataItem As Object

    ''' <summary>
    ''' Stores value and raises PropertyChanged when it differs from the stored one.
    ''' </summary>
    Protected Sub SetValue(Of T)(ByRef field As T, value As T, propertyName As String)
        If Equals(field, value) Then Return
        field = value
        RaiseEvent PropertyChanged(propertyName, Me)
    End Sub

    Public ReadOnly Property Id As Integer Implements IListNode.Id
        Get
            Return _Id
        End Get
    End Property

    Public Property ParentId As Integer Implements IListNode.ParentId
        Get
            Return _ParentId
        End Get
        Set(value As Integer)
            SetValue(_ParentId, value, NameOf(ParentId))
        End Set
    End Property

    Public Property Level As Integer Implements IListNode.Level
        Get
            Return _Level
        End Get
        Set(value As Integer)
            SetValue(_Level, value, NameOf(Level))
        End Set
    End Property

    Public Property Order As Integer Implements IListNode.Order
        Get
            Return _Order
        End Get
        Set(value As Integer)
            SetValue(_Order, value, NameOf(Order))
        End Set
    End Property

    Public Property Text As String Implements IListNode.Text
        Get
            Return _Text
        End Get
        Set(value As String)
            SetValue(_Text, value, NameOf(Text))
        End Set
    End Property

    Public Property Caption As String Implements IListNode.Caption
        Get
            Return _Caption
        End Get
        Set(value As String)
            SetValue(_Caption, value, NameOf(Caption))
        End Set
    End Property

    Public Property ForeColor As Color Implements IListNode.ForeColor
        Get
            Return _ForeColor
        End Get
        Set(value As Color)
            SetValue(_ForeColor, value, NameOf(ForeColor))
        End Set
    End Property

    Public Property BackColor As Color Implements IListNode.BackColor
        Get
            Return _BackColor
        End Get
        Set(value As Color)
            SetValue(_BackColor, value, NameOf(BackColor))
        End Set
    End Property

    Public Property IconKey As String Implements IListNode.IconKey
        Get
            Return _IconKey
        End Get
        Set(value As String)
            SetValue(_IconKey, value, NameOf(IconKey))
        End Set
    End Property

    Public Property SelectedIconKey As String Implements IListNode.SelectedIconKey
        Get
            Return _SelectedIconKey
        End Get
        Set(value As String)
            SetValue(_SelectedIconKey, value, NameOf(SelectedIconKey))
        End Set
    End Property

    Public Property Checked As Boolean? Implements IListNode.Checked
        Get
            Return _Checked
        End Get
        Set(value As Boolean?)
            SetValue(_Checked, value, NameOf(Checked))
        End Set
    End Property

    Public Property CanSelected As Boolean Implements IListNode.CanSelected
        Get
            Return _CanSelected
        End Get
        Set(value As Boolean)
            SetValue(_CanSelected, value, NameOf(CanSelected))
        End Set
    End Property

    Public Property Selected As Boolean Implements IListNode.Selected
        Get
            Return _Selected
        End Get
        Set(value As Boolean)
            SetValue(_Selected, value, NameOf(Selected))
        End Set
    End Property

    Public Property Enabled As Boolean Implements IListNode.Enabled
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            SetValue(_Enabled, value, NameOf(Enabled))
        End Set
    End Property

    Public Property HasChildNodes As Boolean Implements IListNode.HasChildNodes
        Get
            Return _HasChildNodes
        End Get
        Set(value As Boolean)
            SetValue(_HasChildNodes, value, NameOf(HasChildNodes))
        End Set
    End Property

    Public Property Visible As Boolean Implements IListNode.Visible
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            SetValue(_Visible, value, NameOf(Visible))
        End Set
    End Property

    Public Property CanCheck As Boolean Implements IListNode.CanCheck
        Get
            Return _CanCheck
        End Get
        Set(value As Boolean)
            SetValue(_CanCheck, value, NameOf(CanCheck))
        End Set
    End Property

    Public Property Bold As Boolean Implements IListNode.Bold
        Get
            Return _Bold
        End Get
        Set(value As Boolean)
            SetValue(_Bold, value, NameOf(Bold))
        End Set
    End Property

    Public Property Underline As Boolean Implements IListNode.Underline
        Get
            Return _Underline
        End Get
        Set(value As Boolean)
            SetValue(_Underline, value, NameOf(Underline))
        End Set
    End Property

    Public Property Highlighted As Boolean Implements IListNode.Highlighted
        Get
            Return _Highlighted
        End Get
        Set(value As Boolean)
            SetValue(_Highlighted, value, NameOf(Highlighted))
        End Set
    End Property

    Public Property Expanded As Boolean Implements IListNode.Expanded
        Get
            Return _Expanded
        End Get
        Set(value As Boolean)
            SetValue(_Expanded, value, NameOf(Expanded))
        End Set
    End Property

    Public Property ErrorState As Boolean Implements IListNode.ErrorState
        Get
            Return _ErrorState
        End Get
        Set(value As Boolean)
            SetValue(_ErrorState, value, NameOf(ErrorState))
        End Set
    End Property

    Public Property ErrorText As String Implements IListNode.ErrorText
        Get
            Return _ErrorText
        End Get
        Set(value As String)
            SetValue(_ErrorText, value, NameOf(ErrorText))
        End Set
    End Property

    Public Property ToolTipText As String Implements IListNode.ToolTipText
        Get
            Return _ToolTipText
        End Get
        Set(value As String)
            SetValue(_ToolTipText, value, NameOf(ToolTipText))
        End Set
    End Property

    Public Property ControlImage As Image Implements IListNode.ControlImage
        Get
            Return _ControlImage
        End Get
        Set(value As Image)
            SetValue(_ControlImage, value, NameOf(ControlImage))
        End Set
    End Property

    Public Property DataSource As Object Implements IListNode.DataSource
        Get
            Return _DataSource
        End Get
        Set(value As Object)
            SetValue(_DataSource, value, NameOf(DataSource))
        End Set
    End Property

    Public Property DataItem As Object Implements IListNode.DataItem
        Get
            Return _DataItem
        End Get
        Set(value As Object)
            SetValue(_DataItem, value, NameOf(DataItem))
        End Set
    End Property

    ''' <summary>
    ''' Copies every settable property except the id onto target.
    ''' </summary>
    Public Overridable Sub CopyTo(target As IListNode) Implements IListNode.CopyTo
        With target
            .ParentId = ParentId : .Level = Level : .Order = Order : .Text = Text : .Caption = Caption
            .ForeColor = ForeColor : .BackColor = BackColor : .IconKey = IconKey : .SelectedIconKey = SelectedIconKey
            .Checked = Checked : .CanSelected = CanSelected : .Selected = Selected : .Enabled = Enabled
            .HasChildNodes = HasChildNodes : .Visible = Visible : .CanCheck = CanCheck : .Bold = Bold
            .Underline = Underline : .Highlighted = Highlighted : .Expanded = Expanded : .ErrorState = ErrorState
            .ErrorText = ErrorText : .ToolTipText = ToolTipText : .ControlImage = ControlImage
            .DataSource = DataSource : .DataItem = DataItem
        End With
    End Sub
End Class
