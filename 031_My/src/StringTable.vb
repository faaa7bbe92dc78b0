''' <summary>
''' Stand-in for the accessor of the hidden string table of this program, which is missing. It
''' decodes nothing: it returns the id's own digits as text (bs(-1326730826) gives "-1326730826").
''' </summary>
Friend Module StringTable
    Friend Function bs(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
