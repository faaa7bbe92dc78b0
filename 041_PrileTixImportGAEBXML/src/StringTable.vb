''' <summary>
''' Stand-in for the accessor of the hidden string table of this assembly, which is missing. It
''' decodes nothing: it returns the id's own digits as text (GetString(-1602950172) gives
''' "-1602950172").
''' </summary>
Friend NotInheritable Class StringTable
    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
