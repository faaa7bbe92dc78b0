''' <summary>
''' Returns an RTF line editor for text starting with {\rtf and a CrLf plain-text line editor
''' otherwise, as TextType decides.
''' </summary>
Public Class TextLinesFactory
    Public Shared Function TextLineObject(ByVal Text As String) As ITextLines
        Select Case TextType.GetTypeOfText(Text)
            Case TextType.TextTypes.ANSI
                Return New TextLinesANSI(Text)
            Case TextType.TextTypes.RTF
                Return New TextLinesRTF(Text)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function
End Class
