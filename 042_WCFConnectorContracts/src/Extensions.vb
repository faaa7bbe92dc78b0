' String extensions that round-trip text through Base64, using the platform default encoding for
' the bytes.
Imports System.Text

Public Module Extensions

    <Runtime.CompilerServices.Extension()>
    Public Function FromBase64(target As String) As String
        ' Input that is not valid Base64 throws FormatException.
        Return Encoding.Default.GetString(Convert.FromBase64String(target))
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToBase64(target As String) As String
        Return Convert.ToBase64String(Encoding.Default.GetBytes(target))
    End Function

End Module
