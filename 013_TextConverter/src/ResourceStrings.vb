''' <summary>
''' Stand-in for this part's hidden string table: GetString returns the id's own digits as text,
''' unchanged (GetString(-199998746) gives "-199998746"); nothing is decoded.
''' </summary>
Friend Module ResourceStrings
    Friend Function GetString(id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
