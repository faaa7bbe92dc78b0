''' <summary>
''' Stand-in for the accessor of the hidden string table of this assembly, which is missing. It
''' decodes nothing: it returns the id's own digits as text (GetString(-41247523) gives
''' "-41247523").
''' </summary>
Friend NotInheritable Class StringDecoder
    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
