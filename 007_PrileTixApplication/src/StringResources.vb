' Stand-in for the hidden string table that this part reads; the table itself is not in the repo.
' It decodes nothing: GetString returns the id's own digits as text (GetString(1793912030) gives
' "1793912030").
Friend Module StringResources

    Friend Function GetString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
