''' <summary>
''' Make sets the randomizer's Seed to the input length. Then, for each line where InRange() is
''' true, it passes "NEUTEXT AB HIER" at offset 0 to ChangeLineText and returns Results.
''' </summary>
Public Class DemoTextRandom
    Inherits DemoTextBase
    Implements IDemoText

    Private _randomizer As IRandomizer

    Public Sub New(randomizer As IRandomizer)
        _randomizer = randomizer

    End Sub

    Public Function Make(ByVal text As String) As String Implements IDemoText.Make
        Dim lines = TextLinesFactory.TextLineObject(text)

        _randomizer.Seed = text.Length

        For i As Integer = 0 To lines.Count - 1
            If (_randomizer.InRange()) Then
                lines.ChangeLineText(i, 0, "NEUTEXT AB HIER")
            End If
        Next
        Return lines.Results
    End Function

End Class
