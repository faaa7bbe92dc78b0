''' <summary>
''' Pairs an object array with a string, set by the constructor and exposed through read-only
''' properties and public fields.
''' </summary>
Public Class CriticalFunctionResponse
    Public _Obj As Object()
    Public _Data As String
    Public Sub New(ByVal Obj() As Object, ByVal Data As String)
        _Obj = Obj
        _Data = Data
    End Sub
    Public ReadOnly Property Obj As Object()
        Get
            Return _Obj
        End Get
    End Property
    Public ReadOnly Property Data As String
        Get
            Return _Data
        End Get
    End Property
End Class
