Option Explicit On
''' <summary>
''' Holds the licence expiry, counter and limit, which are set once in the constructor. Nothing
''' checks them, so a counter above the limit is accepted.
''' </summary>
Public Class Binding

    Sub New(ByVal ExpirationDateTime As DateTime, ByVal Counter As Int32, ByVal Limiter As Int32)
        _ExpirationDateTime = ExpirationDateTime
        _Counter = Counter
        _Limiter = Limiter
    End Sub

    Private _ExpirationDateTime As DateTime
    Public ReadOnly Property ExpirationDateTime As DateTime
        Get
            Return _ExpirationDateTime
        End Get
    End Property

    Private _Counter As Int32
    Public ReadOnly Property Counter As Int32
        Get
            Return _Counter
        End Get
    End Property

    Private _Limiter As Int32
    Public ReadOnly Property Limiter As Int32
        Get
            Return _Limiter
        End Get
    End Property

End Class
