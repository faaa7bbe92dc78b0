''' <summary>
''' Two values held together, as the stores list their keys (partition and identifier).
''' </summary>
Public Class Pair(Of T1, T2)

    Public Sub New(value1 As T1, value2 As T2)
        Me.Value1 = value1
        Me.Value2 = value2
    End Sub

    Public Property Value1 As T1
    Public Property Value2 As T2

End Class
