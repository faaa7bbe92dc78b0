Namespace Contracts

    ''' <summary>
    ''' The cryptographic services of <see cref="Global.Security.Security" />, as the program and its workers use them.
    ''' </summary>
    Public Interface ISecurity

        ''' <summary>
        ''' Number base of AlphaToNum and NumToAlpha (digits 0-9, A-Z, a-z).
        ''' </summary>
        Enum CodeBase
            Binary = 2
            Octal = 8
            [Decimal] = 10
            Hex = 16
            Alpha36 = 36
            Alpha62 = 62
        End Enum

        Function GetBytes(source As String) As Byte()
        Function GetString(bytes() As Byte) As String
        Function ToBase64(data() As Byte) As String
        Function ToBase64(data As String) As String
        Function FromBase64(data As String) As Byte()
        Function FromBase64(data() As Byte) As String
        Function AlphaToNum(alphaNum As String, codeBase As CodeBase) As Long
        Function NumToAlpha(num As Long, codeBase As CodeBase) As String
        Function GetHash(data() As Byte) As Byte()
        Function GetHash(data As String) As String
        Function GetIntHash(data As String) As Integer
        Function SignData(data() As Byte, privateKey As String) As Byte()
        Function VerifyData(data() As Byte, signature() As Byte, publicKey As String) As Boolean
        Function GetPrivateKey() As String
        Function GetPublicKey() As String
        Function Encrypt(data() As Byte, publicKey As String) As Byte()
        Function Decrypt(data() As Byte, privateKey As String) As Byte()
        Function GetCryptKey() As String
        Function EncryptData(data() As Byte, key As String) As Byte()
        Function DecryptData(data() As Byte, key As String) As Byte()
        Function EncryptLevel1(Data As String, Key As String) As String
        Function DecryptLevel1(Data As String, Key As String) As String
        Function CryptERR(Msg As String, CryptMsg As String, Key As String) As String
        Function EncryptString(source As String) As String
        Function DecryptString(source As String) As String
        Function Bytes2Hex(bytes() As Byte) As String
        Function Hex2Bytes(source As String) As Byte()
        Function StringToSecureString(value As String) As System.Security.SecureString
        Function SecureStringToString(value As System.Security.SecureString) As String
        Function WriteQuestion(ObjID As System.Guid, Key As String, ByRef Salt As System.Guid, Question As String, Data As String) As String
        Function GetQuestionID(ByRef Token As String) As Guid
        Function ReadQuestion(ObjID As System.Guid, Key As String, ByRef Salt As System.Guid, ByRef Question As String, Token As String) As String
        Function WriteAnswer(ObjID As System.Guid, Key As String, Salt As System.Guid, Answer As String, Data As String) As String
        Function ReadAnswer(ObjID As System.Guid, Key As String, Salt As System.Guid, ByRef Answer As String, Token As String) As String

    End Interface

    ''' <summary>
    ''' Impersonation of another account; declared by the client-service launcher, which calls no member.
    ''' </summary>
    Public Interface IImpersonation
    End Interface

End Namespace
