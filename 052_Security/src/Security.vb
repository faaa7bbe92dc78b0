
Partial Public Class Security
    Implements Contracts.ISecurity

#Region "IOperations"

#Region "Basics"

#Region "Bytes"
    ''' <summary>
    ''' GetBytes passes straight to its Impl function; a Catch that only does Throw rethrows the
    ''' same exception with its stack intact, so callers see the failure from the Impl code
    ''' unchanged.
    ''' </summary>
    Public Function GetBytes(source As String) As Byte() Implements Contracts.ISecurity.GetBytes
        Try
            Return GetBytesImpl(source)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies the string's UTF-16 code units into a byte array, two bytes per character in memory
    ''' order, with no encoding step; for example "AB" becomes 41 00 42 00 on a little-endian
    ''' machine. An empty string gives an empty array (upper bound -1), and a null source throws
    ''' before any copy.
    ''' </summary>
    Private Function GetBytesImpl(source As String) As Byte()
        Try
            Dim bytes(source.Length * 2 - 1) As Byte
            Buffer.BlockCopy(source.ToCharArray(), 0, bytes, 0, bytes.Length)
            Return bytes
        Catch
            Throw
        End Try
    End Function
    Public Function GetString(bytes() As Byte) As String Implements Contracts.ISecurity.GetString
        Try
            Return GetStringImpl(bytes)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reverses GetBytesImpl by copying the raw bytes back into a Char buffer of half their length,
    ''' so any array from GetBytes round-trips to the same string, including code units that are not
    ''' printable text. Hash digests and decrypted buffers also pass through here, which is why
    ''' those results can hold unprintable characters.
    ''' </summary>
    Private Function GetStringImpl(bytes() As Byte) As String
        Try
            Dim chars((bytes.Length / 2) - 1) As Char
            Buffer.BlockCopy(bytes, 0, chars, 0, bytes.Length)
            Return New String(chars)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Base64"
    Public Function ToBase64(data() As Byte) As String Implements Contracts.ISecurity.ToBase64
        Try
            Return ToBase64Impl(data)
        Catch
            Throw
        End Try
    End Function
    Private Function ToBase64Impl(data() As Byte) As String
        Try
            Return Convert.ToBase64String(data)
        Catch
            Throw
        End Try
    End Function
    Public Function ToBase64(data As String) As String Implements Contracts.ISecurity.ToBase64
        Try
            Return ToBase64Impl(data)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Encodes the UTF-16 bytes from GetBytes, not UTF-8, so "AB" becomes "QQBCAA==" rather than
    ''' "QUI=". FromBase64(Byte()) and the Level1 and question/answer code depend on this same byte
    ''' form when decoding.
    ''' </summary>
    Private Function ToBase64Impl(data As String) As String
        Try
            Return Convert.ToBase64String(GetBytes(data))
        Catch
            Throw
        End Try
    End Function
    Public Function FromBase64(data As String) As Byte() Implements Contracts.ISecurity.FromBase64
        Try
            Return FromBase64Impl(data)
        Catch
            Throw
        End Try
    End Function
    Private Function FromBase64Impl(data As String) As Byte()
        Try
            Return Convert.FromBase64String(data)
        Catch
            Throw
        End Try
    End Function
    Public Function FromBase64(data() As Byte) As String Implements Contracts.ISecurity.FromBase64
        Try
            Return FromBase64Impl(data)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Expects bytes that are themselves the GetBytes form of a Base64 string. It turns them back
    ''' into that Base64 text, decodes it, and reads the decoded bytes as UTF-16, so
    ''' FromBase64(GetBytes(ToBase64("AB"))) returns "AB". Text that is not valid Base64 makes
    ''' Convert.FromBase64String throw a FormatException.
    ''' </summary>
    Private Function FromBase64Impl(data() As Byte) As String
        Try
            Return GetString(FromBase64(GetString(data)))
        Catch
            Throw
        End Try
    End Function

#End Region

#End Region

#Region "AlphaNum"
#Region "AlphaNum to Number"
    Public Function AlphaToNum(alphaNum As String, codeBase As Contracts.ISecurity.CodeBase) As Long Implements Contracts.ISecurity.AlphaToNum
        Try
            Return AlphaToNumImpl(alphaNum, codeBase)
        Catch
            Throw
        End Try
    End Function

#End Region
#Region "Number to AlphaNum"
    Public Function NumToAlpha(num As Long, codeBase As Contracts.ISecurity.CodeBase) As String Implements Contracts.ISecurity.NumToAlpha
        Try
            Return NumToAlphaImpl(num, codeBase)
        Catch
            Throw
        End Try
    End Function

#End Region
#End Region


#Region "Hashing"
#Region "SHA 256"
    Public Function GetHash(data() As Byte) As Byte() Implements Contracts.ISecurity.GetHash
        Try
            Return GetHashImpl(data)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the 32-byte SHA-256 digest of the input. Using disposes the hashing object after
    ''' each call, so no state carries between calls.
    ''' </summary>
    Private Function GetHashImpl(data() As Byte) As Byte()
        Try
            Using sha25 As New System.Security.Cryptography.SHA256Cng
                Return sha25.ComputeHash(data)
            End Using
        Catch
            Throw
        End Try

    End Function
    Public Function GetHash(data As String) As String Implements Contracts.ISecurity.GetHash
        Return GetHashImpl(data)
    End Function
    ''' <summary>
    ''' Hashes the UTF-16 bytes of the string and turns the 32-byte digest back into a 16-character
    ''' string through GetString, so the result is a fixed-length string of arbitrary code units,
    ''' not hex. EncryptLevel1, _DecryptLevel1 and GetCryptKey all rely on this form, and changing
    ''' it would break tokens already made.
    ''' </summary>
    Private Function GetHashImpl(data As String) As String
        Return GetString(GetHash(GetBytes(data)))
    End Function
#End Region
#Region "Integer Hashing"
    Public Function GetIntHash(data As String) As Integer Implements Contracts.ISecurity.GetIntHash
        Try
            Return GetIntHashImpl(data)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Mixes character codes, a running sum and position into an Integer. For "AB": A is 65 (odd),
    ''' so sum is 65 and h4 = 65*1+65 = 130. B is 66 (even), so sum is 131, temp = 66*2+131 = 263,
    ''' and h4 += 263*2+263 = 789, giving 919. An empty string returns 0. Asc uses the current code
    ''' page, so non-ASCII characters can hash differently between systems. With Visual Basic's
    ''' default overflow checking, long inputs can throw an OverflowException, which is rethrown.
    ''' </summary>
    Private Function GetIntHashImpl(data As String) As Integer
        Dim temp, C, h4, sum As Integer
        Try
            For C = 0 To data.Length - 1
                temp = Asc(data.Substring(C, 1))
                sum += temp
                If temp Mod 2 = 0 Then temp = temp * 2 + sum
                h4 += temp * (C + 1) + temp
            Next
            Return h4
        Catch
            Throw
        End Try
    End Function
#End Region
#End Region

#Region "Signing"

    Public Function SignData(data() As Byte, privateKey As String) As Byte() Implements Contracts.ISecurity.SignData
        Try
            Return SignDataImpl(data, privateKey)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads a full key pair from its XML form and signs with RSA over the hash whose name is
    ''' mapped from s.SHA512. VerifySignatureImpl maps the same name; if the two differ, valid
    ''' signatures fail to verify. The XML must hold the private parameters, as produced by
    ''' GetPrivateKey.
    ''' </summary>
    Private Function SignDataImpl(data() As Byte, privateKey As String) As Byte()
        Try
            Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
                rsa.FromXmlString(privateKey)
                Return rsa.SignData(data, System.Security.Cryptography.CryptoConfig.MapNameToOID(s.SHA512))
            End Using
        Catch
            Throw

        End Try
    End Function

    Public Function VerifyData(data() As Byte, signature() As Byte, publicKey As String) As Boolean Implements Contracts.ISecurity.VerifyData
        Try
            Return VerifySignatureImpl(data, signature, publicKey)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds an RSA object from the public-key XML and checks the signature against data using the
    ''' same hash name as SignDataImpl. A mismatch returns False, while malformed key XML throws and
    ''' is rethrown.
    ''' </summary>
    Private Function VerifySignatureImpl(data() As Byte, signature() As Byte, publicKey As String) As Boolean
        Try
            Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
                rsa.FromXmlString(publicKey)
                Dim sha As New System.Security.Cryptography.SHA512Managed
                sha.ComputeHash(signature)
                Return rsa.VerifyData(data, System.Security.Cryptography.CryptoConfig.MapNameToOID(s.SHA512), signature)
            End Using
        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Opens the RSA key pair kept in the machine key store under the container named by s.skey,
    ''' using provider type 1 and the provider name in PROV_RSA_AES. Because a named container
    ''' persists its key, GetPrivateKey and GetPublicKey read halves of the same pair on every call,
    ''' and a new pair is generated only when the container holds none.
    ''' </summary>
    Private Function CreateRSA() As System.Security.Cryptography.RSACryptoServiceProvider
        Try
            Dim rsa As System.Security.Cryptography.RSA = New System.Security.Cryptography.RSACryptoServiceProvider
            rsa.Dispose()
            Dim csp As New System.Security.Cryptography.CspParameters(1)
            csp.KeyContainerName = s.skey
            csp.Flags = System.Security.Cryptography.CspProviderFlags.UseMachineKeyStore
            csp.ProviderName = PROV_RSA_AES
            Return New System.Security.Cryptography.RSACryptoServiceProvider(csp)
        Catch
            Throw
        End Try
    End Function

    Public Function GetPrivateKey() As String Implements Contracts.ISecurity.GetPrivateKey
        Try
            Return GetPrivateKeyImpl()

        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' ToXmlString(True) includes the private parameters; this is the form SignData and Decrypt
    ''' take as their key argument.
    ''' </summary>
    Private Function GetPrivateKeyImpl() As String
        Try
            Using rsa As System.Security.Cryptography.RSACryptoServiceProvider = CreateRSA()
                Return rsa.ToXmlString(True)
            End Using
        Catch
            Throw
        End Try
    End Function

    Public Function GetPublicKey() As String Implements Contracts.ISecurity.GetPublicKey
        Try
            Return GetPublicKeyImpl()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ToXmlString(False) emits only the modulus and exponent, the form VerifyData and Encrypt
    ''' take.
    ''' </summary>
    Private Function GetPublicKeyImpl() As String
        Try
            Using rsa As System.Security.Cryptography.RSACryptoServiceProvider = CreateRSA()
                Return rsa.ToXmlString(False)
            End Using
        Catch
            Throw
        End Try
    End Function
    Public Function Encrypt(data() As Byte, publicKey As String) As Byte() Implements Contracts.ISecurity.Encrypt
        Try
            Return EncryptImpl(data, publicKey)

        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Passing fOAEP as False selects PKCS#1 v1.5 padding, so data can be at most the key size in
    ''' bytes minus 11, for example 117 bytes for a 1024-bit key; larger input throws a
    ''' CryptographicException. DecryptImpl must use the same padding choice.
    ''' </summary>
    Private Function EncryptImpl(data() As Byte, publicKey As String) As Byte()
        Try
            Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
                rsa.FromXmlString(publicKey)
                Return rsa.Encrypt(data, False)
            End Using
        Catch
            Throw
        End Try
    End Function

    Public Function Decrypt(data() As Byte, privateKey As String) As Byte() Implements Contracts.ISecurity.Decrypt
        Try
            Return DecryptImpl(data, privateKey)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Needs the private-key XML. Ciphertext made with a different public key or another padding
    ''' mode throws a CryptographicException rather than returning bytes.
    ''' </summary>
    Private Function DecryptImpl(data() As Byte, privateKey As String) As Byte()
        Try
            Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
                rsa.FromXmlString(privateKey)
                Return rsa.Decrypt(data, False)
            End Using
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Key Generation"
    ''' <summary>
    ''' Derives fixed-length key material from text. SHA-1 of the UTF-16 bytes gives 20 bytes, and
    ''' ReDim Preserve then cuts or zero-pads them to ByteCount. At the default TripleDES sizes, the
    ''' key is 24 bytes (20 digest bytes plus 4 zeros) and the IV is 8 bytes (the first 8 digest
    ''' bytes).
    ''' </summary>
    Private Function CreateKey(ByVal Data As String, ByVal ByteCount As Integer) As Byte()
        Using sh1 As New System.Security.Cryptography.SHA1CryptoServiceProvider
            Dim keyNoSalt() As Byte = System.Text.Encoding.Unicode.GetBytes(Data)
            Dim hash() As Byte = sh1.ComputeHash(keyNoSalt)
            ReDim Preserve hash(ByteCount - 1)
            Return hash
        End Using
    End Function
    Public Function GetCryptKey() As String Implements Contracts.ISecurity.GetCryptKey
        Try
            Return GetCryptKeyImpl()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hashes a fresh GUID's text into the 16-character string form of GetHash. The result serves
    ''' as the Key string for EncryptData, the Level1 functions and the token functions, which turn
    ''' it into the actual TripleDES key through CreateKey.
    ''' </summary>
    Private Function GetCryptKeyImpl() As String
        Try
            Return GetHash(System.Guid.NewGuid.ToString)
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Encryption/Decryption"
    Public Function EncryptData(data() As Byte, key As String) As Byte() Implements Contracts.ISecurity.EncryptData
        Try
            Return EncryptDataImpl(data, key)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Uses TripleDES in its default CBC mode with PKCS7 padding. Key and IV both come from
    ''' CreateKey, and since the IV does not depend on key or data, DecryptDataImpl reproduces it
    ''' exactly. Padding is always added, so output is the input length rounded up past the next
    ''' multiple of 8: 10 bytes give 16, and 16 bytes give 24. FlushFinalBlock must run before
    ''' ToArray, or the last block is missing.
    ''' </summary>
    Private Function EncryptDataImpl(data() As Byte, key As String) As Byte()
        Try
            Using DES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
                DES.Key = CreateKey(key, DES.KeySize \ 8)
                DES.IV = CreateKey("", DES.BlockSize \ 8)
                Using transform As System.Security.Cryptography.ICryptoTransform = DES.CreateEncryptor(), ms As New System.IO.MemoryStream(), encStream As New System.Security.Cryptography.CryptoStream(ms, transform, System.Security.Cryptography.CryptoStreamMode.Write)
                    encStream.Write(data, 0, data.Length)
                    encStream.FlushFinalBlock()
                    Return ms.ToArray()
                End Using
            End Using
        Catch
            Throw
        End Try

    End Function

    Public Function DecryptData(data() As Byte, key As String) As Byte() Implements Contracts.ISecurity.DecryptData
        Try
            Return DecryptDataImpl(data, key)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the decryptor through a write-mode CryptoStream into memory. FlushFinalBlock checks and
    ''' strips the padding, so a wrong key or damaged data usually throws a CryptographicException
    ''' here instead of returning garbage. Input whose length is not a multiple of 8 also throws.
    ''' </summary>
    Private Function DecryptDataImpl(data() As Byte, key As String) As Byte()
        Try
            Using DES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
                DES.Key = CreateKey(key, DES.KeySize \ 8)
                DES.IV = CreateKey(String.Empty, DES.BlockSize \ 8)
                Using transform As System.Security.Cryptography.ICryptoTransform = DES.CreateDecryptor(), ms As New System.IO.MemoryStream(), encStream As New System.Security.Cryptography.CryptoStream(ms, transform, System.Security.Cryptography.CryptoStreamMode.Write)
                    encStream.Write(data, 0, data.Length)
                    encStream.FlushFinalBlock()
                    Return ms.ToArray()
                End Using
            End Using
        Catch
            Throw
        End Try
    End Function


    Public Function EncryptLevel1(Data As String, Key As String) As String Implements Contracts.ISecurity.EncryptLevel1
        Return EncryptLevel1Impl(Data, Key)
    End Function
    ''' <summary>
    ''' Builds the plaintext as Base64 of GetHash(Data), then the value of space, then Data. It
    ''' encrypts the UTF-16 bytes of that text with Key and Base64-encodes the ciphertext. The
    ''' prefix is 44 characters (a 16-character hash, 32 bytes, 44 Base64 characters), and Base64
    ''' holds no space character, so the split at the first space in _DecryptLevel1 falls after it.
    ''' Any failure returns Nothing instead of throwing.
    ''' </summary>
    Private Function EncryptLevel1Impl(Data As String, Key As String) As String
        Try
            Dim h As String = ToBase64(GetHash(Data))
            Return ToBase64(EncryptData(GetBytes(h & space & Data), Key))
        Catch
            Return Nothing
        End Try
    End Function
    Public Function DecryptLevel1(Data As String, Key As String) As String Implements Contracts.ISecurity.DecryptLevel1
        Return _DecryptLevel1(Data, Key)
    End Function
    ''' <summary>
    ''' Decrypts, then splits at the first space into hash and message. It recomputes the message's
    ''' hash and returns the message only if the hashes match, so a wrong key or an altered token
    ''' gives Nothing. Spaces inside the message survive because Split stops at two parts. Text with
    ''' no space leaves a single element, and the index then throws; the Catch also turns that into
    ''' Nothing.
    ''' </summary>
    Public Function _DecryptLevel1(Data As String, Key As String) As String
        Try
            Dim deData() As String = GetString(DecryptData(FromBase64(Data), Key)).Split({" "c}, 2)
            If ToBase64(GetHash(deData(1))) = deData(0) Then
                Return deData(1)
            Else
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try
    End Function
#End Region


#Region "Error Handling"
    Public Function CryptERR(Msg As String, CryptMsg As String, Key As String) As String Implements Contracts.ISecurity.CryptERR
        Return CryptERRImpl(Msg, CryptMsg, Key)
    End Function
    ''' <summary>
    ''' Joins E, the plain message, E_s and the EncryptLevel1 form of CryptMsg, so the detail can be
    ''' read back only with the same Key through DecryptLevel1. If encryption fails, EncryptLevel1
    ''' yields Nothing, which &amp; treats as empty, so the string ends right after E_s.
    ''' </summary>
    Private Function CryptERRImpl(Msg As String, CryptMsg As String, Key As String) As String
        Return E & Msg & E_s & EncryptLevel1(CryptMsg, Key)
    End Function
#End Region

#Region "Misc"

#Region "TestCrypto"
    Public Function EncryptString(source As String) As String Implements Contracts.ISecurity.EncryptString
        Try
            Return EncryptStringImpl(source)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Shifts each character by 80 minus its index, so "AA" becomes the characters with codes 145
    ''' and 144.
    ''' </summary>
    Private Function EncryptStringImpl(source As String) As String
        Dim temp As String = String.Empty
        For c As Integer = 0 To source.Length - 1
            temp += ChrW((AscW(source(c)) + 80) - c)
        Next
        Return temp
    End Function
    Public Function DecryptString(source As String) As String Implements Contracts.ISecurity.DecryptString
        Try
            Return DecryptStringImpl(source)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Applies the opposite shift: code 145 at index 0 gives 145-80+0 = 65, and code 144 at index 1
    ''' gives 144-80+1 = 65, restoring "AA".
    ''' </summary>
    Private Function DecryptStringImpl(source As String) As String
        Dim temp As String = String.Empty
        For c As Integer = 0 To source.Length - 1
            temp += ChrW((AscW(source(c)) - 80) + c)
        Next
        Return temp
    End Function
#End Region

    Public Function Bytes2Hex(bytes() As Byte) As String Implements Contracts.ISecurity.Bytes2Hex
        Try
            Return Bytes2HexImpl(bytes)
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Hex returns uppercase digits without leading zeros, so each byte is left-padded to two
    ''' characters: 10 becomes "0A" and 255 becomes "FF". The output is always twice the input
    ''' length, which the pairwise reading in Hex2Bytes relies on.
    ''' </summary>
    Private Function Bytes2HexImpl(bytes() As Byte) As String
        Dim sb As New System.Text.StringBuilder
        For Each b In bytes
            sb.Append(Hex(b).PadLeft(2, "0"c))
        Next
        Return sb.ToString
    End Function
    Public Function Hex2Bytes(source As String) As Byte() Implements Contracts.ISecurity.Hex2Bytes
        Try
            Return Hex2BytesImpl(source)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the text two characters at a time and parses each pair as a hex literal through
    ''' CInt("&amp;H.."), so "0AFF" gives {10, 255}; upper- and lower-case digits both parse. A pair
    ''' that is not hex throws an InvalidCastException, which the public function rethrows.
    ''' </summary>
    Private Function Hex2BytesImpl(source As String) As Byte()
        Dim temp(source.Length / 2 - 1) As Byte
        For c As Integer = 0 To source.Length \ 2 - 1
            Dim t As String = source.Substring(c * 2, 2)
            temp(c) = CInt("&H" & source.Substring(c * 2, 2))
        Next
        Return temp
    End Function
    Public Function StringToSecureString(value As String) As System.Security.SecureString Implements Contracts.ISecurity.StringToSecureString
        Try
            Return StringToSecureStringImpl(value)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the characters one at a time into a new SecureString, then makes it read-only, so
    ''' later AppendChar or Clear calls on the result throw. An empty string gives an empty
    ''' read-only SecureString.
    ''' </summary>
    Private Function StringToSecureStringImpl(value As String) As System.Security.SecureString
        Try
            Dim secs As New System.Security.SecureString
            For c As Integer = 0 To value.Length - 1
                secs.AppendChar(CChar(value.Substring(c, 1)))
            Next
            secs.MakeReadOnly()
            Return secs
        Catch
            Throw
        End Try
    End Function
    Public Function SecureStringToString(value As System.Security.SecureString) As String Implements Contracts.ISecurity.SecureStringToString
        Try
            Return SecureStringToStringImpl(value)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the protected contents into an unmanaged UTF-16 buffer and reads a managed string
    ''' from it. Finally zeroes and frees that buffer, so the unmanaged copy does not outlive the
    ''' call even when reading throws. The returned String is ordinary managed memory.
    ''' </summary>
    Private Function SecureStringToStringImpl(value As System.Security.SecureString) As String
        Dim ptr As IntPtr = IntPtr.Zero

        Try
            ptr = System.Runtime.InteropServices.Marshal.SecureStringToGlobalAllocUnicode(value)
            Return System.Runtime.InteropServices.Marshal.PtrToStringUni(ptr)
        Finally
            System.Runtime.InteropServices.Marshal.ZeroFreeGlobalAllocUnicode(ptr)
        End Try
    End Function
#End Region

#End Region

#Region "LV1_CRYPTO"
    Public Function WriteQuestion(ObjID As System.Guid, Key As String, ByRef Salt As System.Guid, Question As String, Data As String) As String Implements Contracts.ISecurity.WriteQuestion
        Return WriteQuestionImpl(ObjID, Key, Salt, Question, Data)
    End Function
    ''' <summary>
    ''' Creates a fresh Salt GUID, hands it back through ByRef, and joins salt, object ID and Base64
    ''' forms of Question and Data with "|". Neither GUID text nor Base64 contains "|", so the four
    ''' fields split back cleanly. That record is encrypted with Key; the clear-text object ID and
    ''' d_space are put in front before a final ToBase64, so GetQuestionID can read the ID without
    ''' the key. On failure, Salt becomes Guid.Empty and Nothing is returned.
    ''' </summary>
    Private Function WriteQuestionImpl(ObjID As System.Guid, Key As String, ByRef Salt As System.Guid, Question As String, Data As String) As String
        Try
            Salt = Guid.NewGuid
            Dim ss As New System.Text.StringBuilder
            ss.Append(Salt.ToString)
            ss.Append("|"c)
            ss.Append(ObjID.ToString)
            ss.Append("|"c)
            ss.Append(ToBase64(Question))
            ss.Append("|"c)
            ss.Append(ToBase64(Data))
            Return ToBase64(ObjID.ToString & d_space & ToBase64(EncryptData(GetBytes(ss.ToString), Key)))
        Catch
            Salt = Nothing
            Return Nothing
        End Try
    End Function
    Public Function GetQuestionID(ByRef Token As String) As Guid Implements Contracts.ISecurity.GetQuestionID
        Return GetQuestionIDImpl(Token)
    End Function
    ''' <summary>
    ''' Decodes the outer Base64 (UTF-16 bytes) and splits at the first "|". If the part before it
    ''' parses as a GUID, that GUID is returned and the ByRef Token is replaced by the text after
    ''' it. Blank tokens, a missing "|", an unparsable ID or any exception return Guid.Empty and
    ''' leave Token unchanged.
    ''' </summary>
    Private Function GetQuestionIDImpl(ByRef Token As String) As Guid
        Try
            If Not String.IsNullOrWhiteSpace(Token) Then
                Dim dData() As String = GetString(FromBase64(Token)).Split({"|"c}, 2)
                If dData.Length > 1 Then
                    Dim rID As Guid = Nothing
                    If Guid.TryParse(dData(0), rID) Then
                        Token = dData(1)
                        Return rID
                    End If
                End If
            End If
            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function
    Public Function ReadQuestion(ObjID As System.Guid, Key As String, ByRef Salt As System.Guid, ByRef Question As String, Token As String) As String Implements Contracts.ISecurity.ReadQuestion
        Return ReadQuestionImpl(ObjID, Key, Salt, Question, Token)
    End Function
    ''' <summary>
    ''' Decrypts with Key and splits into at most four "|" fields: salt, object ID, Base64 question
    ''' and Base64 data. Salt and Question are filled and the data returned only when the object ID
    ''' equals ObjID. Otherwise (a mismatch, fewer than four fields, a blank token, or an exception
    ''' such as bad GUID text or a wrong key) Question gets a CryptERR string tagged with Emsg, Salt
    ''' is cleared and Nothing is returned. Question is set in both cases, so callers must test the
    ''' return value.
    ''' </summary>
    Private Function ReadQuestionImpl(ObjID As System.Guid, Key As String, ByRef Salt As System.Guid, ByRef Question As String, Token As String) As String
        Dim Emsg As String = "QRD-103"
        Try

            If Not String.IsNullOrWhiteSpace(Token) Then
                Dim m() As String = GetString(DecryptData(FromBase64(Token), Key)).Split({"|"c}, 4)

                If m.Length > 3 Then
                    Dim objcheck As Guid = New Guid(m(1))
                    Dim s_id As Guid = New Guid(m(0))
                    If objcheck = ObjID Then
                        Salt = s_id
                        Question = GetString(FromBase64(m(2)))
                        Return GetString(FromBase64(m(3)))
                    Else
                        Question = CryptERR(Emsg, QRD.ErrCod(704), Key)
                        Salt = Nothing
                        Return Nothing
                    End If
                Else
                    Question = CryptERR(Emsg, QRD.ErrCod(704), Key)
                    Salt = Nothing
                    Return Nothing
                End If
            Else
                Question = CryptERR(Emsg, QRD.ErrCod(510), Key)
                Salt = Nothing
                Return Nothing
            End If
        Catch ex As Exception
            Question = CryptERR(Emsg, dex & ex.Message, Key)
            Salt = Nothing
            Return Nothing
        End Try
    End Function
    Public Function WriteAnswer(ObjID As System.Guid, Key As String, Salt As System.Guid, Answer As String, Data As String) As String Implements Contracts.ISecurity.WriteAnswer
        Return WriteAnswerImpl(ObjID, Key, Salt, Answer, Data)
    End Function
    ''' <summary>
    ''' Builds a five-field record (a fresh GUID, the question's Salt, the object ID, and Base64
    ''' forms of Answer and Data), encrypts it with Key and Base64-encodes it. Unlike WriteQuestion,
    ''' it adds no clear-text ID prefix, so the result goes straight to ReadAnswer. Passing the Salt
    ''' obtained from ReadQuestion ties the answer to that question.
    ''' </summary>
    Private Function WriteAnswerImpl(ObjID As System.Guid, Key As String, Salt As System.Guid, Answer As String, Data As String) As String
        Try
            Dim ss As New System.Text.StringBuilder
            ss.Append(Guid.NewGuid.ToString)
            ss.Append("|"c)
            ss.Append(Salt.ToString)
            ss.Append("|"c)
            ss.Append(ObjID.ToString)
            ss.Append("|"c)
            ss.Append(ToBase64(Answer))
            ss.Append("|"c)
            ss.Append(ToBase64(Data))
            Return ToBase64(EncryptData(GetBytes(ss.ToString), Key))
        Catch
            Salt = Nothing
            Return Nothing
        End Try
    End Function
    Public Function ReadAnswer(ObjID As System.Guid, Key As String, Salt As System.Guid, ByRef Answer As String, Token As String) As String Implements Contracts.ISecurity.ReadAnswer
        Return ReadAnswerImpl(ObjID, Key, Salt, Answer, Token)
    End Function
    ''' <summary>
    ''' Accepts an answer only when field 2 equals ObjID and field 1 equals the Salt the caller got
    ''' with the question; field 0, the random GUID from WriteAnswer, is never checked. Failures put
    ''' a CryptERR string into Answer and return Nothing, and Salt is passed ByVal, so it is not
    ''' cleared for the caller.
    ''' </summary>
    Private Function ReadAnswerImpl(ObjID As System.Guid, Key As String, Salt As System.Guid, ByRef Answer As String, Token As String) As String
        Dim Emsg As String = "ARD-104"
        Try
            If Not String.IsNullOrWhiteSpace(Token) Then


                ' Compares the first four characters with E; on a match, the token is handed back
                ' unchanged in Answer without being decrypted. A token shorter than four
                ' characters throws here and ends in the Catch.
                If Token.Substring(0, 4) <> E Then
                    Dim m() As String = GetString(DecryptData(FromBase64(Token), Key)).Split({"|"c}, 5)
                    If m.Length > 4 Then
                        Dim QID As Guid = New Guid(m(1))
                        Dim a_s_id As Guid = New Guid(m(2))
                        If a_s_id = ObjID And QID = Salt Then
                            Answer = GetString(FromBase64(m(3)))
                            Return GetString(FromBase64(m(4)))
                        Else
                            Answer = CryptERR(Emsg, QRD.ErrCod(705), Key)
                            Return Nothing
                        End If
                    Else
                        Answer = CryptERR(Emsg, QRD.ErrCod(705), Key)
                        Return Nothing
                    End If
                Else
                    Answer = Token
                    Return Nothing
                End If

            Else
                Answer = CryptERR(Emsg, QRD.ErrCod(510), Key)
                Return Nothing
            End If
        Catch ex As Exception
            Answer = CryptERR(Emsg, dex & ex.Message, Key)
            Return Nothing
        End Try

    End Function
#End Region
End Class
