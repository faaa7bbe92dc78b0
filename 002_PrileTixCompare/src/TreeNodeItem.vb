''' <summary>
''' A class to define properties for tree diplay of compared codes.
'''  </summary>
Public Class TreeNodeItem
    Implements PrileTix.Compare.Contracts.ITreeNodeItem


#Region "Private fields"
    ''' <summary>
    ''' Until set, BackgroundColor is Color.Empty and NodeFont is Nothing.
    ''' </summary>
    Private evBackgroundColor As Drawing.Color
    ''' <summary>
    ''' A new item starts with icon index -1, level 0, parent id 0 and order 0, and keeps these
    ''' values until the caller sets them.
    ''' </summary>
    Private evNodeIcon As Integer = -1
    Private evLevel As Integer = 0
    Private evParentId As Integer = 0
    Private evParentOrder As Integer = 0
    Private evIsSelected As Boolean = False
    ''' <summary>
    ''' The font is held by reference; this class neither copies nor disposes it, so the caller
    ''' keeps ownership of the Font object.
    ''' </summary>
    Private evNodeFont As Drawing.Font
    ''' <summary>
    ''' NodeLabel starts as an empty string rather than Nothing, so it reads as "" until the caller
    ''' assigns another value.
    ''' </summary>
    Private evNodeLabel As String = String.Empty
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Gets or sets the back ground color of a ui tree node.
    ''' </summary>
    Public Property BackgroundColor As System.Drawing.Color Implements PrileTix.Compare.Contracts.ITreeNodeItem.BackgroundColor
        Get
            Return evBackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            evBackgroundColor = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the icon index of a ui tree node.
    ''' </summary>
    Public Property NodeIcon As Integer Implements PrileTix.Compare.Contracts.ITreeNodeItem.NodeIcon
        Get
            Return evNodeIcon
        End Get
        Set(value As Integer)
            evNodeIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the level of node in ui tree.
    ''' </summary>
    Public Property Level As Integer Implements PrileTix.Compare.Contracts.ITreeNodeItem.Level
        Get
            Return evLevel
        End Get
        Set(value As Integer)
            evLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the parent ID of a node.
    ''' </summary>
    Public Property ParentId As Integer Implements PrileTix.Compare.Contracts.ITreeNodeItem.ParentId
        Get
            Return evParentId
        End Get
        Set(value As Integer)
            evParentId = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the order of child node.
    ''' </summary>
    Public Property ParentOrder As Integer Implements PrileTix.Compare.Contracts.ITreeNodeItem.ParentOrder
        Get
            Return evParentOrder
        End Get
        Set(value As Integer)
            evParentOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value that indicates if a node is selected.
    ''' </summary>
    ''' <value>
    ''' True if the node is the active node; otherwise False .
    ''' </value>
    ''' <returns>
    '''  Returns True if the node is the active node; otherwise False.
    ''' </returns>
    Public Property IsSelected As Boolean Implements PrileTix.Compare.Contracts.ITreeNodeItem.IsSelected
        Get
            Return evIsSelected
        End Get
        Set(value As Boolean)
            evIsSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets font used for node label display.
    ''' </summary>
    Public Property NodeFont As System.Drawing.Font Implements PrileTix.Compare.Contracts.ITreeNodeItem.NodeFont
        Get
            Return evNodeFont
        End Get
        Set(value As System.Drawing.Font)
            evNodeFont = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the label of a ui tree node.
    ''' </summary>
    Public Property NodeLabel As String Implements PrileTix.Compare.Contracts.ITreeNodeItem.NodeLabel
        Get
            Return evNodeLabel
        End Get
        Set(value As String)
            evNodeLabel = value
        End Set
    End Property
#End Region

End Class
