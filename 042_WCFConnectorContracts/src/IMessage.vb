''' <summary>
''' A message is an integer type code plus a string payload, both read-only. Message and Request
''' implement it with identical private fields that their constructors set once, and neither
''' constructor checks its arguments.
''' </summary>
Public Interface IMessage
    ReadOnly Property type As Integer
    ReadOnly Property data As String
End Interface

<Serializable()> Public Class Message
    Implements IMessage

    Private _type As Integer = 0
    ''' <summary>
    ''' The constructor is this class's sole one and always overwrites these defaults, so a Nothing
    ''' argument is stored as Nothing, not String.Empty.
    ''' </summary>
    Private _data As String = String.Empty

    Sub New(type As Integer, data As String)
        _type = type
        _data = data
    End Sub

    Public ReadOnly Property data As String Implements IMessage.data
        Get
            Return _data
        End Get
    End Property

    Public ReadOnly Property type As Integer Implements IMessage.type
        Get
            Return _type
        End Get
    End Property

End Class

<Serializable()> Public Class Request
    Implements IMessage

    Private _type As Integer = 0
    ''' <summary>
    ''' As in Message, the constructor replaces these initial values with its arguments as given.
    ''' </summary>
    Private _data As String = String.Empty

    Sub New(type As Integer, data As String)
        _type = type
        _data = data
    End Sub

    Public ReadOnly Property data As String Implements IMessage.data
        Get
            Return _data
        End Get
    End Property

    Public ReadOnly Property type As Integer Implements IMessage.type
        Get
            Return _type
        End Get
    End Property

End Class
