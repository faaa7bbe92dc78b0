Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography

Imports ttActivator.Contracts

''' <summary>
''' Implements ICodec by turning a typed XmlElement into a cipher string and back. Encode puts a
''' type name, padded to 32 characters, in front of the XML, encrypts it with a Rijndael key derived
''' from the passphrase, writes it as Base64 and can then hex-encode it. Decode undoes these steps
''' in reverse order. Both sides must be built with the same SecurityKey, or decryption fails or
''' yields other bytes.
''' </summary>
Friend Class XmlCipherCodec
    Implements ICodec

    ''' <summary>
    ''' Set only by the constructor and used as the key-derivation input; when it is null or empty,
    ''' EncryptString returns an empty string without encrypting.
    ''' </summary>
    Private _passPhrase As String = String.Empty      'can be any string
    Private _saltValue As String = String.Empty        'can be any string
    Private _hashAlgorithm As String = "SHA1"             'can be "MD5"
    Private _passwordIterations As Integer = 2                  'can be any number
    Private _initVector As String = "@1B2c3D4e5F6g7H8" 'must be 16 bytes
    ''' <summary>
    ''' Given in bits and divided by 8 for PasswordDeriveBytes, so 256 asks for a 32-byte key.
    ''' </summary>
    Private _keySize As Integer = 256                  'can be 192 or 128
    Private _lookupTable(255) As Integer

    Public Sub New(ByVal SecurityKey As String)
        _passPhrase = SecurityKey
    End Sub

    ''' <summary>
    ''' Derives the key again on every call from the fields above, so text encrypted here decrypts
    ''' only with the same passphrase, salt, hash name, iteration count, key size and IV.
    ''' </summary>
    Private Function SlowEncrypt(ByVal plainText() As Byte) As Byte()
        Dim initVectorBytes As Byte()
        initVectorBytes = System.Text.Encoding.ASCII.GetBytes(_initVector)

        Dim saltValueBytes As Byte()
        saltValueBytes = System.Text.Encoding.ASCII.GetBytes(_saltValue)

        Dim password As PasswordDeriveBytes
        password = New PasswordDeriveBytes(_passPhrase, _
                                           saltValueBytes, _
                                           _hashAlgorithm, _
                                           _passwordIterations)

        Dim keyBytes() As Byte = password.GetBytes(_keySize \ 8)

        Dim symmetricKey As RijndaelManaged
        symmetricKey = New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC

        Dim encryptor As ICryptoTransform
        encryptor = symmetricKey.CreateEncryptor(keyBytes, _
                                                 initVectorBytes)

        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream()

        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream(memoryStream, _
                                        encryptor, _
                                        CryptoStreamMode.Write)

        cryptoStream.Write(plainText, 0, plainText.Length)

        ' Writes the padded last block; without it, the stream would lack the final block. For
        ' example, 20 plaintext bytes become 32 cipher bytes.
        cryptoStream.FlushFinalBlock()

        ' Taken after FlushFinalBlock, so the array holds every cipher block.
        Dim cipherTextBytes() As Byte = _
          memoryStream.ToArray()

        memoryStream.Close()
        cryptoStream.Close()

        Return cipherTextBytes
    End Function

    ''' <summary>
    ''' Mirrors SlowEncrypt with the same derived key and IV, reading the plaintext through a
    ''' decrypting stream.
    ''' </summary>
    Private Function SlowDecrypt(ByVal cipherTextBytes() As Byte) As Byte()
        Dim initVectorBytes As Byte()
        initVectorBytes = System.Text.Encoding.ASCII.GetBytes(_initVector)

        Dim saltValueBytes As Byte()
        saltValueBytes = System.Text.Encoding.ASCII.GetBytes(_saltValue)

        Dim password As PasswordDeriveBytes
        password = New PasswordDeriveBytes(_passPhrase, _
                                           saltValueBytes, _
                                           _hashAlgorithm, _
                                           _passwordIterations)

        Dim keyBytes() As Byte = password.GetBytes(_keySize \ 8)

        Dim symmetricKey As RijndaelManaged
        symmetricKey = New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC

        Dim decryptor As ICryptoTransform
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)

        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream(cipherTextBytes)

        Dim cryptoStream As CryptoStream
        cryptoStream = New CryptoStream(memoryStream, _
                                        decryptor, _
                                        CryptoStreamMode.Read)

        Dim plainText() As Byte
        ' The buffer is as long as the ciphertext, which with block padding is never shorter than
        ' the plaintext. Bytes past the real data stay zero: a 32-byte ciphertext of 20 characters
        ' leaves 12 trailing zeros.
        ReDim plainText(cipherTextBytes.Length - 1)

        ' The byte count returned by Read is not used. DecryptString finds the end of the text by
        ' scanning for the first zero byte.
        cryptoStream.Read(plainText, 0, plainText.Length)

        memoryStream.Close()
        cryptoStream.Close()

        Return plainText
    End Function

#Region "ICodec"

    Private Function BuildXml(ByVal element As XmlElement) As String
        Dim result As String
        Try
            result = element.OwnerDocument.OuterXml
        Catch
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Loads the whole string as a document and returns a deep copy of its root element. Malformed
    ''' XML raises the parser's exception, which is rethrown to the caller.
    ''' </summary>
    Private Function ParseXml(ByVal data As String) As XmlElement
        Dim XmlTemp As New XmlDocument
        Dim result As XmlElement
        Try
            XmlTemp.LoadXml(data)
            result = CType(XmlTemp.DocumentElement.CloneNode(True), XmlElement)
        Catch
            Throw
        End Try
        Return result
    End Function

    Public Function Decode(ByVal xData As String, ByVal Format As IActivator.ETransferFormat, ByRef RetDataType As IActivator.EObjectType) As XmlElement Implements ICodec.Decode
        Return Decode(xData, Format, RetDataType, Guid.NewGuid.ToString)
    End Function

    Private Function Decode(ByVal xData As String, ByVal Format As IActivator.ETransferFormat, ByRef RetDataType As IActivator.EObjectType, ByVal idoperazione As String) As XmlElement
        Dim result As XmlElement

        Try

            ' Only HexLines input is turned back from hex; any other format is taken to be the
            ' Base64 cipher text itself.
            Select Case Format

                Case IActivator.ETransferFormat.HexLines
                    xData = HexToText(xData)

            End Select

            xData = DecryptString(xData)

            ' The first 32 characters are the type header, and TrimEnd removes its padding:
            ' "Session" plus 25 spaces gives "Session". Decrypted text shorter than 32 characters
            ' makes Substring throw.
            RetDataType = ParseType(xData.Substring(0, 32).TrimEnd())

            ' With an unknown header, the XML after it is not parsed and the result is Nothing.
            If (RetDataType <> IActivator.EObjectType.Unknown) Then
                result = ParseXml(xData.Substring(32))
            Else
                result = Nothing
            End If

        Catch
            Throw
        End Try

        Return result
    End Function

    Public Function Encode(ByVal xType As IActivator.EObjectType, ByVal xData As XmlElement, ByVal Format As IActivator.ETransferFormat) As String Implements ICodec.Encode
        Return Encode(xType, xData, Format, Guid.NewGuid.ToString)
    End Function

    Private Function Encode(ByVal xType As IActivator.EObjectType, ByVal xData As XmlElement, ByVal Format As IActivator.ETransferFormat, ByVal idoperazione As String) As String
        Dim result As String

        Try
            ' The type name is padded to exactly 32 characters so Decode can split at a fixed
            ' offset. A type with no mapping is written as "Null", which ParseType reads back as
            ' Unknown.
            Dim strCodedData As String = EncryptString(GetStringFromType(xType).PadRight(32) & xData.OuterXml)

            Select Case Format
                Case IActivator.ETransferFormat.HexLines
                    result = TextToHex(strCodedData)

                Case IActivator.ETransferFormat.B64
                    result = String.Empty

                Case IActivator.ETransferFormat.Text
                    result = String.Empty

                ' Any format not listed returns the Base64 cipher text as is, which Decode accepts
                ' without a hex step.
                Case Else
                    result = strCodedData
            End Select
        Catch
            Throw
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Decodes Base64, decrypts, and cuts the bytes at the first zero. It then decodes them with
    ''' Encoding.Default, the same encoding EncryptString uses, so the two agree on one machine's
    ''' code page.
    ''' </summary>
    Public Function DecryptString(ByVal cipherText As String) As String Implements ICodec.DecryptString
        Dim result As String = String.Empty
        Try
            Dim plainText() As Byte = Me.SlowDecrypt(Convert.FromBase64String(cipherText))
            Dim i As Int32 = 0
            For i = 0 To plainText.Length - 1
                If plainText(i) = 0 Then Exit For
            Next
            ' i is the index of the first zero byte, or the array length if there is none, so it
            ' gives exactly the number of text bytes.
            result = System.Text.Encoding.Default.GetString(plainText, 0, i)
        Catch
            Throw
        End Try
        Return result
    End Function

    Public Function EncryptString(ByVal plainText As String) As String Implements ICodec.EncryptString
        Dim result As String
        Try
            result = String.Empty
            If String.IsNullOrEmpty(_passPhrase) Then Return result
            Dim plainTextBytes() As Byte = System.Text.Encoding.Default.GetBytes(plainText)

            result = Convert.ToBase64String(Me.SlowEncrypt(plainTextBytes))
        Catch
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Matches the trimmed header case-sensitively; any other text gives Unknown. Select Case takes
    ''' the first matching case, so "Action" gives Action and "Message" gives Message.
    ''' </summary>
    Private Function ParseType(ByVal ts As String) As IActivator.EObjectType
        Select Case ts
            Case "Installation" : Return IActivator.EObjectType.INSTALLATION
            Case "Product" : Return IActivator.EObjectType.PRODUCT
            Case "Session" : Return IActivator.EObjectType.Session
            Case "Action" : Return IActivator.EObjectType.Action
            Case "Function" : Return IActivator.EObjectType.Function
            Case "Action" : Return IActivator.EObjectType.Process
            Case "Request" : Return IActivator.EObjectType.Request
            Case "Response" : Return IActivator.EObjectType.Response
            Case "Menu" : Return IActivator.EObjectType.Menu
            Case "Message" : Return IActivator.EObjectType.Message
            Case "Message" : Return IActivator.EObjectType.Reply
            Case "Context" : Return IActivator.EObjectType.Context
            Case Else : Return IActivator.EObjectType.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Gives the header text that ParseType reads. Process is written as "Action" and Reply as
    ''' "Message", so after a round trip they decode as Action and Message.
    ''' </summary>
    Private Function GetStringFromType(ByVal xType As IActivator.EObjectType) As String
        Select Case xType
            Case IActivator.EObjectType.INSTALLATION : Return "Installation"
            Case IActivator.EObjectType.PRODUCT : Return "Product"
            Case IActivator.EObjectType.Session : Return "Session"
            Case IActivator.EObjectType.Context : Return "Context"
            Case IActivator.EObjectType.Action : Return "Action"
            Case IActivator.EObjectType.Function : Return "Function"
            Case IActivator.EObjectType.Process : Return "Action"
            Case IActivator.EObjectType.Request : Return "Request"
            Case IActivator.EObjectType.Response : Return "Response"
            Case IActivator.EObjectType.Menu : Return "Menu"
            Case IActivator.EObjectType.Message : Return "Message"
            Case IActivator.EObjectType.Reply : Return "Message"
            Case Else
                Return "Null"
        End Select
    End Function

#End Region

End Class
