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

    ''' <summary>
    ''' Limiter values that the plug-ins tell apart (039 TextCompare.LoadLicense).
    ''' </summary>
    Public Enum enLimiter
        GAEB = 1
        VB = 2
    End Enum

    ''' <summary>
    ''' Reads a binding from the licence service's answer: expiry (invariant date), counter and
    ''' limiter, separated by "|". An answer of another form throws.
    ''' </summary>
    Sub New(ByVal data As String)
        Dim parts As String() = data.Split("|"c)
        If parts.Length <> 3 Then Throw New FormatException(data)
        _ExpirationDateTime = DateTime.Parse(parts(0), Globalization.CultureInfo.InvariantCulture)
        _Counter = Int32.Parse(parts(1), Globalization.CultureInfo.InvariantCulture)
        _Limiter = Int32.Parse(parts(2), Globalization.CultureInfo.InvariantCulture)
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
