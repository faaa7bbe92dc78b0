''' <summary>
''' Stand-in for the accessor of the hidden string table of this assembly, which is missing. It
''' decodes nothing: it returns the id's own digits as text (Decode(-2040205996) and
''' ex(-2040207570) give "-2040205996" and "-2040207570").
''' </summary>
Friend NotInheritable Class StringDecoder
    Public Shared Function Decode(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ex(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
