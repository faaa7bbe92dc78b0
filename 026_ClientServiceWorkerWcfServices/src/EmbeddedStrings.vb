''' <summary>
''' Stand-in for this part's hidden string table: LookupString returns the id's own digits as text,
''' unchanged (LookupString(-399863841) gives "-399863841"); nothing is decoded.
''' </summary>
Friend Module EmbeddedStrings
    Friend Function LookupString(id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
