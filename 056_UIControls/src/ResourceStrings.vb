''' <summary>
''' Stand-in for this part's hidden string table: eh returns the id's own digits as text, unchanged
''' (eh(421614985) gives "421614985"); nothing is decoded.
''' </summary>
Friend Module ResourceStrings
    Friend Function eh(id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
