''' <summary>
''' Stand-in for the accessor of the hidden string table of this assembly, which is missing. It
''' decodes nothing: it returns the id's own digits as text (bt(1275467518) gives "1275467518").
''' </summary>
Friend Module StringTable
    Friend Function bt(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
