''' <summary>
''' Splits the text into lines and passes each line index, offset 0 and DemoText to ChangeLineText,
''' then returns Results.
''' </summary>
Public Class DemoTextFront
    Inherits DemoTextBase
    Implements IDemoText

    Public Function Make(ByVal text As String) As String Implements IDemoText.Make
        Dim lines = TextLinesFactory.TextLineObject(text)
        For i As Integer = 0 To lines.Count - 1
            lines.ChangeLineText(i, 0, DemoText)
        Next
        Return lines.Results
    End Function

End Class
