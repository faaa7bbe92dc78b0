Public Class TextType
    Public Enum TextTypes
        ANSI
        RTF
        XHTML
    End Enum
    ''' <summary>
    ''' IAnwenderText using: Typ des Eingabetextes prüfen
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetTypeOfText(ByVal text As String) As TextTypes
        Dim Typ As TextTypes = TextTypes.ANSI
        ' The prefix check is case-sensitive, so leading whitespace means ANSI. XHTML is never
        ' returned.
        If text.StartsWith("{\rtf") Then
            Typ = TextTypes.RTF
        End If
        Return Typ
    End Function

End Class
