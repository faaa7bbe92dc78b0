Partial Friend NotInheritable Class CryptService

    Private Declare Ansi Function CryptAcquireContext Lib "advapi32.dll" Alias "CryptAcquireContextA" (ByRef phProv As Integer, ByVal pszContainer As String, ByVal pszProvider As String, ByVal dwProvType As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Ansi Function CryptCreateHash Lib "advapi32.dll" (ByVal hProv As Integer, ByVal Algid As Integer, ByVal hKey As Integer, ByVal dwFlags As Integer, ByRef phHash As Integer) As Integer
    Private Declare Ansi Function CryptHashData Lib "advapi32.dll" (ByVal hHash As Integer, ByVal pbData As String, ByVal dwDataLen As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Ansi Function CryptGetHashParam Lib "advapi32.dll" (ByVal hHash As Integer, ByVal dwParam As Integer, ByVal pbData As String, ByRef pdwDataLen As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Ansi Function CryptDeriveKey Lib "advapi32.dll" (ByVal hProv As Integer, ByVal Algid As Integer, ByVal hBaseData As Integer, ByVal dwFlags As Integer, ByRef phKey As Integer) As Integer
    Private Declare Ansi Function CryptDestroyKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Private Declare Ansi Function CryptDestroyHash Lib "advapi32.dll" (ByVal hHash As Integer) As Integer

End Class
