Imports PrileTix.Compare.Contracts

'''<summary>
'''Defines basic properties to display compared data in a treeview.
'''</summary>
<System.Serializable()>
Public Class TreeNodeSetting
    Implements ITreeNodeSetting

#Region "Private members"
    ''' <summary>
    ''' By default fields are separated by a tab, strings are empty rather than Nothing, Alignment
    ''' is the enumeration member with value 0 and FormatType is Nothing.
    ''' </summary>
    Private _NodeFormat As String = String.Empty
    Private _Order As Integer = 0
    Private _Separator As String = vbTab
    Private _NodeLabel As String = String.Empty
    Private _IsSelected As Boolean = False
    Private _Alignment As Contracts.ITreeNodeSetting.enAlignment = 0
    Private _FormatType As Type
    Private _NodeAlignment As String = String.Empty
#End Region

#Region "Public methods"

    ''' <summary>
    ''' Gets or sets the format for the specifed field set.
    ''' </summary>
    Public Property NodeFormat As String Implements Contracts.ITreeNodeSetting.NodeFormat
        Get
            Return _NodeFormat
        End Get
        Set(value As String)
            _NodeFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets an integer value that indicates the order of field set.
    ''' </summary>
    Public Property Order As Integer Implements Contracts.ITreeNodeSetting.Order
        Get
            Return _Order
        End Get
        Set(value As Integer)
            _Order = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the separator between fields.
    ''' </summary>
    Public Property Separator As String Implements Contracts.ITreeNodeSetting.Separator
        Get
            Return _Separator
        End Get
        Set(value As String)
            _Separator = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets label to display for the node.
    ''' </summary>
    Public Property NodeLabel As String Implements Contracts.ITreeNodeSetting.NodeLabel
        Get
            Return _NodeLabel
        End Get
        Set(value As String)
            _NodeLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if a node is selected.
    ''' </summary>
    Public Property IsSelected As Boolean Implements Contracts.ITreeNodeSetting.IsSelected
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the alignement of the fields on the nodes label.
    ''' </summary>
    Public Property Alignment As Contracts.ITreeNodeSetting.enAlignment Implements Contracts.ITreeNodeSetting.Alignment
        Get
            Return _Alignment
        End Get
        Set(value As Contracts.ITreeNodeSetting.enAlignment)
            _Alignment = value
        End Set
    End Property


    Public Property FormatType As Type Implements Contracts.ITreeNodeSetting.FormatType
        Get

            Return _FormatType
        End Get
        Set(value As Type)
            _FormatType = value
        End Set
    End Property

    Public Property NodeAlignment As String Implements Contracts.ITreeNodeSetting.NodeAlignment
        Get
            Return _NodeAlignment
        End Get
        Set(value As String)
            _NodeAlignment = value
        End Set
    End Property
#End Region

#Region "Public Methods"


    ''' <summary>
    '''  Creates a new object that is a copy of the current instance.
    ''' </summary>
    ''' <returns>A new object that is a copy of this instance.</returns>
    Public Function Clone() As ITreeNodeSetting Implements Contracts.ITreeNodeSetting.Clone
        Try
            ' The copy starts from the defaults of a new instance, and CopyTo then overwrites them
            ' with every matching public property of this one.
            Dim lvObj As ITreeNodeSetting = New TreeNodeSetting
            CopyTo(lvObj)
            Return lvObj
        Catch
            Throw
        End Try
    End Function


#End Region

#Region "Private methods"
    ''' <summary>
    ''' Copies the property values from this instance to the target.
    ''' </summary>
    ''' <param name="target">The object that receives the property values.</param>
    Private Sub CopyTo(ByVal target As ITreeNodeSetting)
        Try
            ' Get source properties
            Dim lvProperties As Reflection.PropertyInfo() = Me.GetType().GetProperties()
            ' A property that the target lacks by name or cannot write is skipped without raising
            ' an error.
            For Each lvProperty As Reflection.PropertyInfo In lvProperties
                ' If I can read
                If lvProperty.CanRead Then
                    ' If I can write
                    Dim lvTargetProperty As Reflection.PropertyInfo = target.GetType().GetProperty(lvProperty.Name)
                    If Not lvTargetProperty Is Nothing AndAlso lvTargetProperty.CanWrite AndAlso lvTargetProperty.CanWrite Then
                        ' Values are assigned as they are, so FormatType refers to the same Type
                        ' object in both instances. Strings cannot change, so sharing them has no
                        ' effect.
                        lvTargetProperty.SetValue(target, lvProperty.GetValue(Me, Nothing), Nothing)
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
#End Region



End Class
