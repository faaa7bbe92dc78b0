Imports PrileTix.Compare.Contracts

''' <summary>
''' Marks a span of text by start position and length, both 0 by default. The values are stored
''' exactly as given, with no range checks.
''' </summary>
Public Class DiffItem : Implements IDiffItem

#Region "Declarations"

    Private _Pos As Integer = 0
    Private _Length As Integer = 0

#End Region

#Region "Constructors..."
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets both values at once; the parameterless constructor leaves the span at 0, 0.
    ''' </summary>
    Public Sub New(pos As Integer, length As Integer)
        _Pos = pos
        _Length = length
    End Sub

#End Region

#Region "Properties"

    Public Property Pos() As Integer Implements IDiffItem.Pos
        Get
            Return _Pos

        End Get
        Set(value As Integer)
            _Pos = value

        End Set
    End Property

    Public Property Length() As Integer Implements IDiffItem.Length
        Get
            Return _Length

        End Get
        Set(value As Integer)
            _Length = value

        End Set
    End Property

#End Region

End Class
