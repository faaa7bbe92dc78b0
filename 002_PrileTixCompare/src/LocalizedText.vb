''' <summary>
''' Stand-in for the accessor of the hidden string table of this assembly, which is missing. It
''' decodes nothing: it returns the id's own digits as text (GetString(-1702703457) gives
''' "-1702703457").
''' </summary>
Friend NotInheritable Class LocalizedText
    Public Shared Function GetString(ByVal Id As Integer) As String
        Return Id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
