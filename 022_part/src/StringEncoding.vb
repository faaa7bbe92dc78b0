Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Module StringEncoding

    ''' <summary>
    ''' Encoding.Default is the machine's current code page, so the text must be decoded with
    ''' DecodeBase64 on a machine with the same default, and characters outside that code page do
    ''' not round-trip.
    ''' </summary>
    Public Function EncodeBase64(str As String) As String
        Try
            Return System.Convert.ToBase64String(System.Text.Encoding.[Default].GetBytes(str))
        Catch

            Throw
        End Try
    End Function

    Public Function DecodeBase64(str As String) As String
        Try
            Return System.Text.Encoding.[Default].GetString(System.Convert.FromBase64String(str))
        Catch

            Throw
        End Try
    End Function

    ''' <summary>
    ''' The object graph must be serializable for BinaryFormatter, and DeserializeFromBase64 turns
    ''' the string back into an object of the same type.
    ''' </summary>
    Public Function SerializeToBase64(obj As [Object]) As String
        Try
            Dim formatter As New BinaryFormatter()

            Using ms As New MemoryStream()
                formatter.Serialize(ms, obj)
                Return System.Convert.ToBase64String(ms.ToArray())
            End Using
        Catch
            Throw
        End Try
    End Function

    Public Function DeserializeFromBase64(str As String) As [Object]
        Try
            Using ms As New MemoryStream()
                Dim buffer() As Byte = System.Convert.FromBase64String(str)
                ms.Write(buffer, 0, buffer.Length)

                Dim formatter As New BinaryFormatter()
                ' Write leaves the stream positioned at its end, so without rewinding, Deserialize
                ' would find no data and fail.
                ms.Position = 0

                Return formatter.Deserialize(ms)
            End Using
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' UTF-16 uses two bytes per character, so any .NET string round-trips through
    ''' DecodeUnicodeBase64, unlike the code-page pair above.
    ''' </summary>
    Public Function EncodeUnicodeBase64(str As String) As String
        Return System.Convert.ToBase64String(System.Text.Encoding.Unicode.GetBytes(str))
    End Function

    Public Function DecodeUnicodeBase64(str As String) As String
        Return System.Text.Encoding.Unicode.GetString(System.Convert.FromBase64String(str))
    End Function

    ''' <summary>
    ''' Each character's Asc code is written as hex padded to at least two digits, e.g. "A" gives
    ''' Asc 65, then "41".
    ''' </summary>
    Public Function ToHexString(str As String) As String
        Try
            Dim index As Integer = 0
            Dim builder As New System.Text.StringBuilder(str.Length * 2)
            For index = 0 To str.Length - 1
                builder.Append(Hex(Asc(str.Substring(index, 1))).PadLeft(2, "0"c))
            Next
            Return builder.ToString()
        Catch
            Throw
        End Try
    End Function

    Public Function FromHexString(str As String) As String
        Try
            Dim index As Integer = 0
            Dim builder As New System.Text.StringBuilder(str.Length \ 2 + 1)
            ' Reads the input two characters at a time, so with an odd length the last character
            ' is ignored.
            For index = 0 To str.Length \ 2 - 1
                builder.Append(Chr(CInt("" & str.Substring(index * 2, 2))))
            Next
            Return builder.ToString()
        Catch
            Throw
        End Try
    End Function

End Module
