''' <summary>
''' Decides Percent-percent chances: InRange draws a number from 1 to 100 from a Random created from
''' Seed on the first call, so Seed must be set before that call.
''' </summary>
Public Class Randomizer
    Implements IRandomizer

    Private _Radomizer As System.Random = Nothing
    Public Sub New()
    End Sub
    Public Property Percent As Integer Implements IRandomizer.Percent
    Public Property Seed As Integer Implements IRandomizer.Seed
    Public Function InRange() As Boolean Implements IRandomizer.InRange
        If _Radomizer Is Nothing Then
            _Radomizer = New System.Random(Seed)
        End If
        Return (_Radomizer.Next(1, 101) <= Percent)
    End Function
End Class
