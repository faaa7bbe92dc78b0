''' <summary>
''' The other half of Security: the separators and markers of its tokens, the names it hands to the
''' crypto API, and the number-base conversion.
''' </summary>
Partial Public Class Security

    ' Level1 text is "hash space data"; a question token is "id d_space payload".
    Private Const space As String = " "
    Private Const d_space As String = "|"
    ' An error token starts with E (four characters: the callers test "#ERR"), then the message, E_s
    ' and the Level1-encrypted detail.
    Private Const E As String = "#ERR"
    Private Const E_s As String = ":"
    Private Const dex As String = "Exception: "
    Private Const PROV_RSA_AES As String = "Microsoft Enhanced RSA and AES Cryptographic Provider"

    Private NotInheritable Class s
        Public Const SHA512 As String = "SHA512"
        Public Const skey As String = "Security"
    End Class

    Private NotInheritable Class QRD
        Public Shared Function ErrCod(code As Integer) As String
            Return "Error " & code
        End Function
    End Class

    Private Const Digits As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"

    Private Function AlphaToNumImpl(alphaNum As String, codeBase As Contracts.ISecurity.CodeBase) As Long
        Dim num As Long = 0
        For Each c As Char In alphaNum
            Dim digit As Integer = Digits.IndexOf(c)
            If digit < 0 OrElse digit >= codeBase Then Throw New ArgumentException(alphaNum, NameOf(alphaNum))
            num = num * codeBase + digit
        Next
        Return num
    End Function

    Private Function NumToAlphaImpl(num As Long, codeBase As Contracts.ISecurity.CodeBase) As String
        Dim text As String = String.Empty
        Do
            text = Digits(CInt(num Mod codeBase)) & text
            num \= codeBase
        Loop While num > 0
        Return text
    End Function

End Class
