Imports System.Text
Imports System.Xml.Linq
Imports System.IO
Imports System.Security
Imports ProductBuilder.Contracts
Imports Security
Imports Security.Contracts

Public Class Client
    Implements IClient, ILoadable
#Region "variables"
    ''' <summary>
    ''' These fields hold the client file's contents. Load fills them from the root element's
    ''' attributes and children, and Save writes them back. _Plugins and _Machine stay Nothing until
    ''' Load has run, so every member that walks them depends on a prior load.
    ''' </summary>
    Protected Friend _Guid As Guid
    Protected Friend _PrivateKey As String
    Protected Friend _ProducerKey As String
    Protected Friend _ProducerUri As String
    Protected Friend _DateTime As DateTime
    Protected Friend _Plugins As IList
    Protected Friend _Machine As Machine

    ''' <summary>
    ''' Shared cryptography helper used by IsAuth, Answer and the Sym/Asym wrapper functions for
    ''' Base64, string/byte conversion and encryption.
    ''' </summary>
    Dim sec As ISecurity = New Security.Security

    ''' <summary>
    ''' Set by Init from the first constructor parameter; Init rejects a blank or non-string value.
    ''' </summary>
    Dim HDDKey As String = ""
    ''' <summary>
    ''' Attached to the LicenseExceptions whose failures are not tied to the product's own
    ''' ProducerUri.
    ''' </summary>
    Dim HomeURI As Uri = New Uri("http://www.producer.example")
    ''' <summary>
    ''' Supplied at construction and used only by FuncLoad(String) to fill in key values after a
    ''' load.
    ''' </summary>
    Dim _Worker As ILicenseWorker
    Dim _Product As Product = Nothing
#End Region
#Region "constructors"
    Public Sub New()
        MyBase.New()
        _Guid = Guid.Empty
        _PrivateKey = ""
        _ProducerUri = ""
        _ProducerKey = ""
        _DateTime = Nothing
    End Sub

    ''' <summary>
    ''' Init reports every outcome as a returned LicenseException instead of throwing. This
    ''' constructor throws that exception only when its Target is set.
    ''' </summary>
    Friend Sub New(ByRef Product As IProduct, ByRef Worker As ILicenseWorker, ParamArray Params() As Object)
        Me.New
        Dim e = Init(Product, Worker, Params)
        If e.Target Then Throw e
    End Sub
#End Region
#Region "private functions"
    ''' <summary>
    ''' Stores the product and worker, then requires Params(0) to be a non-blank string. For
    ''' example, an empty Params gives code 3 "empty Key", and Params = {42} also gives code 3,
    ''' because TryCast yields Nothing for a non-string. Key errors carry the product's ProducerUri;
    ''' unexpected failures give code 2 with HomeURI.
    ''' </summary>
    Private Function Init(ByRef Product As IProduct, ByRef Worker As ILicenseWorker, ParamArray Params() As Object) As LicenseException
        Try
            Try
                _Product = Product
            Catch ex As Exception
                Return New LicenseException("Could not initialise ClientObject with given ProductObject.", 2, HomeURI)
            End Try
            _Worker = Worker

            If Params.Length > 0 Then
                HDDKey = TryCast(Params(0), String)
                If String.IsNullOrWhiteSpace(HDDKey) Then Return New LicenseException("Could not initialise ClientObject with given Key.", 3, _Product.ProducerUri)
            Else
                Return New LicenseException("Could not initialise ClientObject with empty Key.", 3, _Product.ProducerUri)
            End If

            ' A LicenseException built without arguments is the success result that the
            ' constructor does not throw.
            Return New LicenseException
        Catch ex As Exception
            Return New LicenseException("Could not initialise ClientObject.", 2, HomeURI)
        End Try
    End Function
    ''' <summary>
    ''' A binding counts as active when its expiration lies after the current time (read through
    ''' Time) and its counter is not zero. A negative counter such as -1 therefore still counts as
    ''' active.
    ''' </summary>
    Private Function IsActive(ByVal Binding As Binding) As Boolean
        Return Binding.Expirationdatetime > Time And Binding.Counter <> 0
    End Function
    ''' <summary>
    ''' Public face of _Key: reading serializes all machine keys to an XML string, and writing
    ''' applies values from such a string.
    ''' </summary>
    Public Property Keys() As String Implements IClient.Keys
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property
    ''' <summary>
    ''' The getter gathers key.Save(True) for every key in every group of _Machine under a Root
    ''' element and prefixes an XML declaration. It returns Nothing on any failure, for example when
    ''' _Machine has not been loaded yet.
    ''' </summary>
    Private Property _Key() As String
        Get
            Try
                Dim Root As XElement = New XElement(XName.Get("Root", ""))
                ' The empty text content keeps Root from serializing as a self-closing element
                ' when there are no keys.
                Root.Add("")

                Dim returnvalue As XElement = Root

                For Each Group As KeyGroup In _Machine._KeyGroups
                    For Each key As Key In Group._Keys
                        returnvalue.Add(key.Save(True))
                    Next
                Next

                Dim KeyBuilder As New StringBuilder("<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine)
                KeyBuilder.Append(returnvalue.ToString())
                Return KeyBuilder.ToString()

            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(value As String)
            Try
                ' Existing keys are indexed as "<Group>.<Name>", so group 1 and name Seats give
                ' "1.Seats". Two loaded keys with the same pair make Dictionary.Add throw, and the
                ' setter rethrows that.
                Dim Keydic As New Dictionary(Of String, Key)
                For Each Group As KeyGroup In _Machine._KeyGroups
                    For Each key As Key In Group._Keys
                        Keydic.Add(key.Group.ToString() & "." & key.Name, key)
                    Next
                Next

                Dim toedit As Key

                ' Every Key descendant must carry group, name and value attributes. A missing
                ' attribute raises a null reference on .Value, which is rethrown.
                Dim Root As XElement = XElement.Parse(value)
                Dim elements = From el In Root.Descendants(XName.Get("Key", ""))

                For Each el In elements
                    toedit = New Key
                    Dim keystring As String = el.Attribute("group").Value & "." & el.Attribute("name").Value
                    ' Only keys that already exist are updated. XML entries with no matching group
                    ' and name are ignored, and no new keys are created.
                    If Keydic.TryGetValue(keystring, toedit) Then
                        toedit._Value = el.Attribute("value").Value
                    End If
                Next
            Catch ex As Exception
                Throw
            End Try
        End Set

    End Property
#End Region
#Region "Properties"
    Public ReadOnly Property Product() As IProduct Implements IClient.Product
        Get
            Return _Product
        End Get
    End Property
#End Region
#Region "internal functions"
    ''' <summary>
    ''' Parses the client XML, hands its Root element to Load, and then runs the current key values
    ''' through the worker. Each failing stage returns its own code-2 LicenseException.
    ''' </summary>
    Protected Friend Function FuncLoad(ClientString As String) As LicenseException
        Dim returnvalue As XDocument
        Try

        Catch ex As Exception
            Return New LicenseException("Could not Decrypt ClientFile.", 2, HomeURI)
        End Try
        Try
            returnvalue = XDocument.Parse(ClientString)
            If returnvalue IsNot Nothing Then
                ' The first Root element, or Nothing if there is none. Load turns Nothing into a
                ' single "Uncomplete ClientFile" entry.
                Dim root = returnvalue.Elements(XName.Get("Root", "")).ElementAtOrDefault(0)
                Load(root)
            Else
                Return New LicenseException("Could not parse ClientFile.", 2, HomeURI)
            End If
        Catch ex As Exception
            Return New LicenseException("Could not parse ClientFile.", 2, HomeURI)
        End Try

        Try
            ' This round trip must follow Load, because the Keys getter needs _Machine. The getter
            ' serializes, the worker returns a string, and the setter writes matching values back
            ' into the existing keys.
            Keys = _Worker.FillKeys(Keys)
        Catch ex As Exception
            Return New LicenseException("Could not fill Keys.", 2, HomeURI)
        End Try

        Return New LicenseException

    End Function
    ''' <summary>
    ''' Reads the whole file line by line and joins the lines without separators before delegating
    ''' to FuncLoad(String). Permission and security errors become code 1 with the original message.
    ''' A missing file gives code 1 "File not Found", and other read errors give code 2.
    ''' </summary>
    Protected Friend Function FuncLoad(ClientFile As FileInfo) As LicenseException
        Try
            Dim cftext As String = ""
            If (ClientFile.Exists) Then
                Try
                    Dim readClient As StreamReader = ClientFile.OpenText()
                    Dim readBuild As StringBuilder = New StringBuilder("")
                    Do While readClient.EndOfStream = False
                        readBuild.Append(readClient.ReadLine())
                    Loop
                    cftext = readBuild.ToString()
                    readClient.Close()
                Catch ex As SecurityException
                    Return New LicenseException(ex.Message, 1)
                Catch ex As UnauthorizedAccessException
                    Return New LicenseException(ex.Message, 1)
                Catch ex As Exception
                    Return New LicenseException("Could not load ClientFile from hard disc.", 2, HomeURI)
                End Try
                Return FuncLoad(cftext)
            Else
                Return New LicenseException("File not Found", 1)
            End If
        Catch ex As Exception
            Return New LicenseException("Unknown Exception.", 2, HomeURI)
        End Try
    End Function

    ''' <summary>
    ''' Each attribute is read through Common.FillAttribute, which receives the list, and that list
    ''' is returned to the caller. Every call replaces _Plugins and _Machine with fresh instances,
    ''' so reloading discards earlier plugins and keys. A Nothing element yields one "Uncomplete
    ''' ClientFile" entry instead of throwing.
    ''' </summary>
    Protected Friend Overridable Function Load(ClientFile As XElement) As IList(Of Exception) Implements ILoadable.Load
        Try
            Dim returnvalue As New List(Of Exception)

            If ClientFile IsNot Nothing Then
                Common.FillAttribute(ClientFile, "Guid", _Guid, returnvalue)
                Common.FillAttribute(ClientFile, "PrivateKey", _PrivateKey, returnvalue)
                Common.FillAttribute(ClientFile, "ProducerUri", _ProducerUri, returnvalue)
                Common.FillAttribute(ClientFile, "ProducerKey", _ProducerKey, returnvalue)
                Common.FillAttribute(ClientFile, "DateTime", _DateTime, returnvalue)

                _Plugins = New List(Of CLPlugin)
                Common.FillList(Of CLPlugin)(ClientFile, "Plugin", _Plugins, returnvalue)

                _Machine = New Machine
                returnvalue.AddRange(_Machine.Load(ClientFile.Element("Machine")))

            Else
                returnvalue.Add(New Exception("Uncomplete ClientFile"))
            End If

            Return returnvalue
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the client file as an XML string: root attributes, then each plugin's Save output,
    ''' then the machine's Save output, behind an XML declaration. Load must have run first, since
    ''' _Plugins and _Machine are enumerated directly.
    ''' </summary>
    Protected Friend Function Save() As String
        Try

            ' Attribute names are written lowercased, so "PrivateKey" becomes "privatekey".
            Dim attrs = {New XAttribute("Guid".ToLower(), _Guid),
                         New XAttribute("PrivateKey".ToLower(), _PrivateKey),
                         New XAttribute("ProducerUri".ToLower(), _ProducerUri),
                         New XAttribute("ProducerKey".ToLower(), _ProducerKey),
                         New XAttribute("DateTime".ToLower(), Common.DateTimeToString(_DateTime))}


            Dim Root As XElement = New XElement(XName.Get("Root", ""))
            Root.Add(attrs)

            Dim returnvalue As XElement = Root

            For Each plugin In _Plugins
                returnvalue.Add(CType(plugin, CLPlugin).Save())
            Next
            returnvalue.Add(_Machine.Save())

            Dim ClientFileBuilder As New StringBuilder("<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine)
            ClientFileBuilder.Append(returnvalue.ToString())
            Return ClientFileBuilder.ToString()

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region
#Region "producer functions"
    ''' <summary>
    ''' The public producer entry points forward to the numbered implementations in the region
    ''' below; AllowedTOAnswer1 and GetBindings1 return Nothing.
    ''' </summary>
    Public Function AllowedTOAnswer(ByVal Cyphertext As String) As String Implements IClient.AllowedTOAnswer
        Return AllowedTOAnswer1(Cyphertext)
    End Function
    Public Function GetBindings(ByVal Cyphertext As String) As String Implements IClient.GetBindings
        Return GetBindings1(Cyphertext)
    End Function
#End Region
#Region "client functions"
    Public Function GetClientFile(Optional ClientFile As FileInfo = Nothing) As String Implements IClient.GetClientFile
        Return GetClientFile1(ClientFile)
    End Function
#Region "plattform specific Code"
#Region "code to overwrite"
    ''' <summary>
    ''' Always returns the serialized text. When a file is given, it must already exist: it is
    ''' deleted, then reopened with OpenWrite, which creates it again, and the text plus a newline
    ''' is written. A LicenseException passes through unchanged; any other error is wrapped as code
    ''' 2.
    ''' </summary>
    Private Function GetClientFile1(Optional ClientFile As FileInfo = Nothing) As String
        Try
            Dim ClientFileText As String = Save()

            If ClientFile IsNot Nothing Then
                If (ClientFile.Exists) Then
                    Try
                        ClientFile.Delete()
                        Using nf As StreamWriter = New StreamWriter(ClientFile.OpenWrite())
                            nf.WriteLine(ClientFileText)
                        End Using
                    Catch ex As SecurityException
                        Throw New LicenseException(ex.Message, 1)
                    Catch ex As UnauthorizedAccessException
                        Throw New LicenseException(ex.Message, 1)
                    Catch ex As Exception
                        Throw New LicenseException("Could not save ClientFile to hard disc.", 2, HomeURI)
                    End Try
                Else
                    Throw New LicenseException("File not Found", 1)
                End If
            End If

            Return ClientFileText
        Catch ex As LicenseException
            Throw
        Catch ex As Exception
            Throw New LicenseException("Unknown Exception.", 2, HomeURI)
        End Try

    End Function
    Private Function AllowedTOAnswer1(ByVal Cyphertext As String) As String
        Return Nothing
    End Function
    ''' <summary>
    ''' True when any dependency of the calling plugin has the given Guid. Any failure while
    ''' enumerating yields False.
    ''' </summary>
    Private Function AllowedTOAnswer2(ByVal PluginCaller As CLPlugin, ByVal PluginCriticatFX As CLPlugin, ByVal CriticatFXGuid As Guid) As Boolean
        Try
            For Each dep As Dependencie In PluginCaller._Dependencie
                If dep.Guid = CriticatFXGuid Then
                    Return True
                End If
            Next
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function GetBindings1(ByVal Cyphertext As String) As String
        Return Nothing
    End Function
#End Region
#End Region
#End Region
#Region "internal functions"
#Region "Check"
    ''' <summary>
    ''' Crypt is Base64 text decrypted with the plugin's public key. The plaintext is split on "|"
    ''' into at most three parts: the plugin Guid, a salt Guid, and the data. For example,
    ''' "g1|g2|a|b" gives the data "a|b", so the data may itself contain "|". Salt is set to the
    ''' salt Guid's ToString form. The method returns "" when no data part exists, and Nothing with
    ''' Salt = Nothing on blank input, a Guid mismatch or any error.
    ''' </summary>
    Protected Friend Function IsAuth(Plugin As CLPlugin, Crypt As String, ByRef Salt As String) As String
        Try
            If Not String.IsNullOrWhiteSpace(Crypt) Then
                Dim Decrypt As String = sec.GetString(sec.DecryptData(sec.FromBase64(Crypt), Plugin._PublicKey))
                Dim Decrypts As String() = Decrypt.Split({"|"c}, 3)

                Dim PluginGuid As Guid = New Guid(Decrypts(0))
                Dim SaltGuid As Guid = New Guid(Decrypts(1))

                If PluginGuid = Plugin._Guid Then
                    Salt = SaltGuid.ToString
                    If Decrypts.Length > 2 Then
                        Return Decrypts(2)
                    Else
                        Return ""
                    End If
                Else
                    Salt = Nothing
                    Return Nothing
                End If
            Else
                Salt = Nothing
                Return Nothing
            End If
        Catch ex As Exception
            Salt = Nothing
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The token has the form "&lt;pluginGuid&gt;|&lt;crypt&gt;". The Guid selects the loaded
    ''' plugin, and the remainder is checked by the other IsAuth overload. The result is True only
    ''' when both data and salt come back. If the plugin is found but the check fails, Plugin keeps
    ''' the found plugin.
    ''' </summary>
    Protected Friend Function IsAuth(Token As String, ByRef Plugin As CLPlugin, ByRef Salt As String, ByRef Data As String) As Boolean
        Try
            Dim Tokens As String() = Token.Split({"|"c}, 2)
            If Tokens.Length > 1 Then
                Plugin = FindPlugin(Guid.Parse(Tokens(0)))

                If Plugin IsNot Nothing Then
                    Data = IsAuth(Plugin, Tokens(1), Salt)
                    If Data IsNot Nothing And Salt IsNot Nothing Then
                        Return True
                    Else
                        Salt = Nothing
                        Data = Nothing
                        Return False
                    End If
                Else
                    Salt = Nothing
                    Data = Nothing
                    Return False
                End If
            Else
                Plugin = Nothing
                Salt = Nothing
                Data = Nothing
                Return False
            End If
        Catch ex As Exception
            Plugin = Nothing
            Salt = Nothing
            Data = Nothing
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Linear scan over the loaded plugins. When several plugins share a Guid, the last one wins;
    ''' with no match the result is Nothing.
    ''' </summary>
    Protected Friend Function FindPlugin(ByVal ID As Guid) As CLPlugin
        Dim returnvalue As CLPlugin = Nothing
        For Each plugin As CLPlugin In _Plugins
            If plugin._Guid = ID Then
                returnvalue = plugin
            End If
        Next
        Return returnvalue
    End Function
#End Region
#Region "Key Usage and Load"
    Public Property UserKeys() As String Implements IClient.UserKeys
        Get
        End Get
        Set(value As String)
        End Set
    End Property
#End Region
#Region "Activation"
    Public Function CheckActivation() As Boolean Implements IClient.CheckActivation
        Return CheckActivation1()
    End Function

    ''' <summary>
    ''' Takes the machine hash, recomputes it with ReHash, and returns True when the two match. When
    ''' they differ, the function ends without a Return and yields the Boolean default False.
    ''' </summary>
    Protected Function CheckActivation1() As Boolean
        Try
            Dim err As New List(Of Exception)
            Dim Pre = _Machine._Hash
            _Machine.ReHash()
            If _Machine._Hash = Pre Then
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Register(ByVal Keys As String) As Boolean Implements IClient.Register
        Return Register1(Keys)
    End Function

    Public Function Register1(ByVal Keys As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Each read stores Now in _Time and returns it, so IsActive always compares against the moment
    ''' of the call.
    ''' </summary>
    Private ReadOnly Property Time As Date
        Get
            _Time = Now
            Return _Time
        End Get
    End Property
    Private _Time As Date

    ''' <summary>
    ''' Builds "&lt;salt&gt;|&lt;newGuid&gt;|&lt;data&gt;", encrypts it with the plugin's public key
    ''' and returns it as Base64. The layout matches what IsAuth takes apart, and the fresh Guid
    ''' makes two answers for the same data differ. A salt that is not a Guid gives Nothing.
    ''' </summary>
    Protected Friend Function Answer(Plugin As CLPlugin, Salt As String, Data As String) As String
        Try
            Dim SaltGuid As Guid = New Guid(Salt)
            Dim AnswerGuid As Guid = Guid.NewGuid()
            Dim Plaintext As String = SaltGuid.ToString() & "|" & AnswerGuid.ToString() & "|" & Data
            Return sec.ToBase64(sec.EncryptData(sec.GetBytes(Plaintext), Plugin._PublicKey))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region
#End Region
#Region "private functions"
    ''' <summary>
    ''' Data has the form "&lt;encrypted session key&gt;:&lt;payload&gt;". The first part, decrypted
    ''' with the private key, gives the session key, which then decrypts the second part. Every
    ''' failure, including the blank-key case thrown inside the Try, surfaces only as "Could not
    ''' Decrypt Data".
    ''' </summary>
    Private Function AsymDecrypt(ByVal Data As String, ByVal PrivateKey As String) As String

        Try
            If Not String.IsNullOrWhiteSpace(PrivateKey) Then
                Dim Parts As String() = Data.Split({":"c})
                Dim SessionKey As String = sec.GetString(sec.Decrypt(sec.GetBytes(Parts(0)), PrivateKey))
                Return sec.GetString(sec.DecryptData(sec.GetBytes(Parts(1)), SessionKey))
            Else
                Throw New Exception("No key to Decrypt Data")
            End If
        Catch ex As Exception
            Throw New Exception("Could not Decrypt Data")
        End Try

    End Function
    ''' <summary>
    ''' The inverse of AsymDecrypt: it generates a session key, encrypts the data with it, encrypts
    ''' the session key with the public key, and joins the two as "&lt;key&gt;:&lt;data&gt;" in the
    ''' order AsymDecrypt splits them.
    ''' </summary>
    Private Function AsymEncrypt(ByVal Data As String, ByVal PublicKey As String) As String

        Try
            If Not String.IsNullOrWhiteSpace(PublicKey) Then
                Dim SessionKey As String = sec.GetCryptKey()
                Dim Crypted As String = sec.GetString(sec.EncryptData(sec.GetBytes(Data), SessionKey))
                SessionKey = sec.GetString(sec.Encrypt(sec.GetBytes(SessionKey), PublicKey))
                Return SessionKey & ":" & Crypted
            Else
                Throw New Exception("No key to Encrypt Data")
            End If
        Catch ex As Exception
            Throw New Exception("Could not Encrypt Data")
        End Try

    End Function
    ''' <summary>
    ''' This and the SymEncrypt/SymDecrypt overloads below reject a blank key and replace any
    ''' underlying exception with a generic message, so the original cause is not passed on.
    ''' </summary>
    Private Function SymDecrypt(ByVal Data As String, ByVal key As String) As String

        Try
            If Not String.IsNullOrWhiteSpace(key) Then
                Return sec.GetString(sec.DecryptData(sec.GetBytes(Data), key))
            Else
                Throw New Exception("No key to Decrypt Data")
            End If
        Catch ex As Exception
            Throw New Exception("Could not Decrypt Data")
        End Try

    End Function
    Private Function SymDecrypt(ByVal Data As Byte(), ByVal key As String) As Byte()

        Try
            If Not String.IsNullOrWhiteSpace(key) Then
                Return sec.DecryptData(Data, key)
            Else
                Throw New Exception("No key to Decrypt Data")
            End If
        Catch ex As Exception
            Throw New Exception("Could not Decrypt Data")
        End Try

    End Function
    Private Function SymEncrypt(ByVal Data As String, ByVal key As String) As String

        Try
            If Not String.IsNullOrWhiteSpace(key) Then
                Return sec.GetString(sec.EncryptData(sec.GetBytes(Data), key))
            Else
                Throw New Exception("No key to Encrypt Data")
            End If
        Catch ex As Exception
            Throw New Exception("Could not Encrypt Data")
        End Try

    End Function
    Private Function SymEncrypt(ByVal Data As Byte(), ByVal key As String) As Byte()

        Try
            If Not String.IsNullOrWhiteSpace(key) Then
                Return sec.EncryptData(Data, key)
            Else
                Throw New Exception("No key to Encrypt Data")
            End If
        Catch ex As Exception
            Throw New Exception("Could not Encrypt Data")
        End Try
    End Function

#End Region
#Region "unsorted"
    ''' <summary>
    ''' Decrypts the querist's ciphertext symmetrically, using the plugin's _PublicKey string as the
    ''' key. Any failure gives Nothing.
    ''' </summary>
    Private Function GetCrypttext(Plugin As CLPlugin, QueristCiphertext As String) As String
        Try
            Dim key As String = Plugin._PublicKey
            Dim salt As String = Nothing
            Return SymDecrypt(QueristCiphertext, key)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds every plugin whose bindings are active to the dictionary, keyed by Guid. A second
    ''' active plugin with the same Guid is reported as "Overlaping Activation", and the first one
    ''' is kept. For example, active A, active A and expired B give {A} plus one overlap entry. If
    ''' the dictionary ends up empty, the ByRef argument is set to Nothing and "no Activation found"
    ''' is added.
    ''' </summary>
    Private Function GetActivations(ByRef Plugins As Dictionary(Of Guid, CLPlugin)) As IList(Of Exception)
        Try
            Dim returnvalue As New List(Of Exception)
            For Each plugin As CLPlugin In _Plugins
                If IsActive(plugin._Activation._Bindings) Then
                    If Not Plugins.ContainsKey(plugin._Guid) Then
                        Plugins.Add(plugin._Guid, plugin)
                    Else
                        returnvalue.Add(New Exception("Overlaping Activation: " & plugin._Guid.ToString))
                    End If
                End If
            Next

            If Plugins.Count < 1 Then
                returnvalue.Add(New Exception("no Activation found"))
                Plugins = Nothing
            End If

            Return returnvalue

        Catch ex As Exception
            Return New List(Of Exception) From {ex}
        End Try
    End Function
    ''' <summary>
    ''' Succeeds only when the querist's Guid belongs to a currently active plugin; in that case the
    ''' plugin is returned through the ByRef argument and the decrypted text is returned. Every
    ''' failure sets Plugin to Nothing and returns Nothing.
    ''' </summary>
    Private Function GetCryptPlugin(Querist As Guid, QueristCiphertext As String, ByRef Plugin As CLPlugin) As String
        Try
            Dim returnvalue As New List(Of Exception)
            Dim Activations As New Dictionary(Of Guid, CLPlugin)

            returnvalue.AddRange(GetActivations(Activations))

            ' GetActivations replaces the dictionary with Nothing when no plugin is active, so
            ' this test catches that case.
            If Activations Is Nothing Then
                Plugin = Nothing
                Return Nothing
            End If

            If Not Activations.TryGetValue(Querist, Plugin) Then
                Plugin = Nothing
                Return Nothing
            End If

            Return GetCrypttext(Plugin, QueristCiphertext)
        Catch ex As Exception
            Plugin = Nothing
            Return Nothing
        End Try
    End Function
#End Region
End Class
