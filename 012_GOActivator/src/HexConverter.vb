''' <summary>
''' Converts between text and a string of two hex digits per character: TextToHex writes each
''' character code as zero-padded hex, and HexToText reads the digit pairs back into characters. An
''' odd last digit is dropped, and if any pair fails to parse, HexToText returns its input
''' unchanged.
''' </summary>
Module HexConverter

    Public Function HexToText(ByVal Value As String) As String

        Dim i As Long, str As New System.Text.StringBuilder(Value.Length \ 2 + 1)

        Try
            For i = 0 To Value.Length \ 2 - 1
                str.Append(Chr(CInt("&H" & Value.Substring(i * 2, 2))))
            Next

            Return str.ToString

        Catch
            Return Value
        End Try

    End Function

    Public Function TextToHex(ByVal Value As String) As String

        Dim i As Long, str As New System.Text.StringBuilder(Value.Length * 2)

        For i = 0 To Value.Length - 1
            str.Append(Hex(Asc(Value.Substring(i, 1))).PadLeft(2, "0"c))
        Next

        Return str.ToString

    End Function

End Module
