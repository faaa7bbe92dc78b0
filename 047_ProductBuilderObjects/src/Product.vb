' Represents a licensed product loaded from an XML product file, and creates and keeps its Client
' object. The constructor calls Init, which stores the worker and HDDKey from the first parameter
' and then calls Load. Load reads the file, parses it and hands the Root/Product element to
' FuncLoad, which fills the fields and the Bundle, Key, Binding and SalesInfo children. Failures
' surface as LicenseException, and the constructor treats Target 0 as success. CreateClientObject
' builds a Client through NewClient, passing this instance, the worker and HDDKey to it.
Imports System.IO
Imports ProductBuilder.Contracts
Imports Security.Contracts
Imports System.Xml.Linq

Public Class Product
    Implements IProduct

    ''' <summary>
    ''' Stored by Init and passed to each Client that NewClient creates.
    ''' </summary>
    Private _Worker As ILicenseWorker
    ''' <summary>
    ''' Set from the first constructor parameter. Init and Load both stop when it is blank, and
    ''' NewClient hands it to the Client.
    ''' </summary>
    Private HDDKey As String = ""
    Private sec As ISecurity = New Security.Security
    Private HomeURI As New Uri("http://www.producer.example")
    Private _Client As IClient = Nothing

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new ProductObject by loading the ProductFile
    ''' </summary>
    Public Sub New(ByVal ProductFile As FileInfo, ByRef Worker As ILicenseWorker, ParamArray Params As Object())
        Me.New()
        Dim ErrorData As LicenseException = Init(ProductFile, Worker, Params)
        ' Init reports success as a LicenseException with Target 0 rather than as Nothing, so any
        ' other Target means construction failed, and that error object itself is thrown.
        If ErrorData.Target <> 0 Then
            Throw ErrorData
        End If
    End Sub

    ''' <summary>
    ''' Every failure path returns a LicenseException, and success is one with an empty message and
    ''' Target 0. For example, Params = {} gives the "empty Key" error. Params = {42} makes TryCast
    ''' yield Nothing, which gives the "given Key" error.
    ''' </summary>
    Private Function Init(ByVal ProductFile As FileInfo, ByRef Worker As ILicenseWorker, ParamArray Params As Object()) As LicenseException
        Dim _ex As LicenseException
        Try
            _Worker = Worker
            If Params.Length > 0 Then
                HDDKey = TryCast(Params(0), String)
                If Not String.IsNullOrWhiteSpace(HDDKey) Then
                    Try
                        ' Errors from Load are returned at once. A LicenseException keeps its own
                        ' message and Target; anything else becomes a generic Target 2 error.
                        Load(ProductFile)
                    Catch _licex As LicenseException
                        _ex = _licex
                        Return _ex
                    Catch ex As Exception
                        _ex = New LicenseException("Could not load ProductObject.", 2, HomeURI)
                        Return _ex
                    End Try
                Else
                    _ex = New LicenseException("Could not initialise ProductObject with given Key.", 2, HomeURI)
                    ' Exit Try skips the success assignment below, so the error set here is the
                    ' one Init returns.
                    Exit Try
                End If
            Else
                _ex = New LicenseException("Could not initialise ProductObject with empty Key.", 2, HomeURI)
                Exit Try
            End If
            ' Reached only when Load returned without throwing.
            _ex = New LicenseException("", 0)
        Catch ex As Exception
            _ex = New LicenseException("Could not initialise ProductObject.", 2, HomeURI)
        End Try
        Return _ex
    End Function

    Public ReadOnly Property Client() As IClient Implements IProduct.Client
        Get
            Return _Client
        End Get
    End Property

    Private _Time As DateTime
    ''' <summary>
    ''' Each read overwrites _Time with the current local time, so it holds the moment of the last
    ''' read.
    ''' </summary>
    Private ReadOnly Property Time As DateTime
        Get
            _Time = Now
            Return _Time
        End Get
    End Property


    Protected _Guid As Guid = Guid.Empty
    Public ReadOnly Property Guid As Guid Implements IProduct.Guid
        Get
            Return _Guid
        End Get
    End Property

    Protected _Name As String = ""
    Public ReadOnly Property Name As String Implements IProduct.Name
        Get
            Return _Name
        End Get
    End Property

    Protected _PrivateKey As String = ""
    Friend ReadOnly Property PrivateKey As String
        Get
            Return _PrivateKey
        End Get
    End Property

    ''' <summary>
    ''' Version.Parse("0.0") gives a two-part version, which is the value before FuncLoad runs.
    ''' </summary>
    Protected _Version As Version = Version.Parse("0.0")
    Public ReadOnly Property Version As Version Implements IProduct.Version
        Get
            Return _Version
        End Get
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so HomeURI is already set when this default is
    ''' taken.
    ''' </summary>
    Protected _ProducerUri As Uri = HomeURI
    Public ReadOnly Property ProducerUri As Uri Implements IProduct.ProducerUri
        Get
            Return _ProducerUri
        End Get
    End Property

    Protected _ProducerKey As String = ""
    Friend ReadOnly Property ProducerKey As String
        Get
            Return _ProducerKey
        End Get
    End Property


    Protected _ActivationType As IProduct.ActivationTypes = Nothing
    Friend ReadOnly Property ActivationType As IProduct.ActivationTypes
        Get
            Return _ActivationType
        End Get
    End Property

    Protected _Bindings As Binding
    Friend ReadOnly Property Bindings As Binding
        Get
            Return _Bindings
        End Get
    End Property

    Protected _Bundles As IList
    Friend ReadOnly Property Bundles As IList
        Get
            Return _Bundles
        End Get
    End Property

    Protected _SalesInfo As SalesInfo
    Friend ReadOnly Property SalesInfo As SalesInfo
        Get
            Return _SalesInfo
        End Get
    End Property

    Protected _ValidationKeys As IList
    Public ReadOnly Property ValidationKeys As IList Implements IProduct.ValidationKeys
        Get
            Return _ValidationKeys
        End Get
    End Property

    Public Function IsAuth(ByVal Token As String, ByVal Answer As String) As Boolean Implements IProduct.IsAuth
        Return False
    End Function

    Private Function IsAuth1(ByVal Token As String, ByVal Answer As String) As String
        Try
            Dim AR As Guid = Nothing
            Dim Value As String = ReadAppRequest(_Guid, _PrivateKey, AR, Token)
            If Not String.IsNullOrEmpty(Value) Then
                Return WriteAppResponse(_Guid, _PrivateKey, AR, Answer)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins the Salt parsed as a Guid, a fresh random Guid and Data with "|" separators, encrypts
    ''' the bytes with _PrivateKey through sec, and returns the result as Base64. A Salt that is not
    ''' a valid Guid string makes the Guid constructor throw, and any failure returns Nothing.
    ''' </summary>
    Protected Friend Function Answer(ByVal Salt As String, ByVal Data As String) As String
        Try
            Dim _guid1 As New Guid(Salt)
            Dim _guid2 As Guid = Guid.NewGuid

            Dim data1 = _guid1.ToString & "|" & _guid2.ToString & "|" & Data
            Dim data_t = sec.GetString(sec.EncryptData(sec.GetBytes(data1), _PrivateKey))

            Return sec.ToBase64(sec.EncryptData(sec.GetBytes(data1), _PrivateKey))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loading the given FileInfo to the ProductObject
    ''' </summary>
    ''' <param name="ProductFile"></param>
    Protected Friend Sub Load(ProductFile As FileInfo) Implements IProduct.Load
        Try
            Dim pff As String = ""
            ' A Nothing ProductFile throws here, and the outer handler turns that into "Unknown
            ' Exception."
            If ProductFile.Exists Then
                Try
                    Dim pf As StreamReader = ProductFile.OpenText()
                    Dim pfa As New Text.StringBuilder("")
                    ' Lines are appended without separators, so the XML is parsed as one string
                    ' with its line breaks removed.
                    Do While Not pf.EndOfStream
                        pfa.Append(pf.ReadLine())
                    Loop
                    pff = pfa.ToString
                    pf.Close()
                Catch se As System.Security.SecurityException
                    Throw New LicenseException(se.Message, 1)
                Catch uae As UnauthorizedAccessException
                    Throw New LicenseException(uae.Message, 1)
                Catch ex As Exception
                    Throw New LicenseException("Could not load ProductFile from hard disc.", 2, HomeURI)
                End Try

                Try
                    If Not String.IsNullOrWhiteSpace(HDDKey) Then
                    Else
                        Throw New LicenseException("Could not Decrypt ProductFile.", 2, HomeURI)
                    End If
                Catch ex As Exception
                    Throw New LicenseException("Could not Decrypt ProductFile.", 2, HomeURI)
                End Try

                ' Any exception in this block, including a LicenseException thrown inside it,
                ' leaves as "Could not parse ProductFile."
                Try
                    Dim doc As XDocument = XDocument.Parse(pff)
                    If Not doc Is Nothing Then
                        ' Takes the first Product element under the Root document element. If
                        ' either one is missing, this is Nothing and FuncLoad reports "Uncomplete
                        ' ProductFile".
                        Dim product_node As XElement = doc.Elements(XName.Get("Root", "")).
                            Elements(XName.Get("Product", "")).ElementAtOrDefault(0)

                        Dim err As List(Of Exception) = FuncLoad(product_node)
                        ' One collected problem is enough to reject the whole file, even one from
                        ' a missing Binding or SalesInfo child.
                        If err.Count <> 0 Then
                            Throw New LicenseException("Could not load ProductFile.", 2, HomeURI)
                        End If
                    Else
                        Throw New LicenseException("Could not parse ProductFile.", 2, HomeURI)
                    End If
                Catch ex As Exception
                    Throw New LicenseException("Could not parse ProductFile.", 2, HomeURI)
                End Try
            Else
                ' A missing file uses Target 1 and no producer URI.
                Throw New LicenseException("File not Found", 1, Nothing)
            End If
        Catch ex As LicenseException
            Throw
        Catch ex As Exception
            Throw New LicenseException("Unknown Exception.", 2, HomeURI)
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same pattern as the Load methods of Module, Plugin and SalesInfo. Fields are
    ''' filled through FillAttribute, child lists are recreated, and every problem is collected into
    ''' one list that goes back to Load.
    ''' </summary>
    Private Function FuncLoad(ProductFile As XElement) As List(Of Exception)
        Try
            Dim Exceptions As New List(Of Exception)

            If Not ProductFile Is Nothing Then
                FillAttribute(Of Guid)(ProductFile, "Guid", _Guid, Exceptions)
                FillAttribute(Of String)(ProductFile, "Name", _Name, Exceptions)
                FillAttribute(Of String)(ProductFile, "PrivateKey", _PrivateKey, Exceptions)
                FillAttribute(Of Version)(ProductFile, "Version", _Version, Exceptions)
                FillAttribute(Of IProduct.ActivationTypes)(ProductFile, "ActivationType", _ActivationType, Exceptions)
                FillAttribute(Of Uri)(ProductFile, "ProducerUri", _ProducerUri, Exceptions)
                FillAttribute(Of String)(ProductFile, "ProducerKey", _ProducerKey, Exceptions)

                _Bundles = New List(Of Bundle)
                FillList(Of Bundle)(ProductFile, "Bundle", _Bundles, Exceptions)

                _ValidationKeys = New List(Of Key)
                ' Key elements fill ValidationKeys, the list that IProduct exposes.
                FillList(Of Key)(ProductFile, "Key", _ValidationKeys, Exceptions)

                _Bindings = New Binding
                Exceptions.AddRange(_Bindings.Load(ProductFile.Element("Binding")))

                _SalesInfo = New SalesInfo
                Exceptions.AddRange(_SalesInfo.Load(ProductFile.Element("SalesInfo")))
            Else
                Exceptions.Add(New Exception("Uncomplete ProductFile"))
            End If

            Return Exceptions
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Creates a new ClientObject with given ClientFile.
    ''' </summary>
    ''' <param name="ClientFile"></param>
    Public Function CreateClientObject(ClientFile As String) As Boolean Implements IProduct.CreateClientObject
        ' Both CreateClientObject overloads only forward to the CreateClientObject2 that matches
        ' the argument type.
        Return CreateClientObject2(ClientFile)
    End Function

    ''' <summary>
    ''' Creates a new ClientObject WITH a new ClientFile.
    ''' </summary>
    Public Function CreateClientObject(ClientFile As FileInfo) As Boolean Implements IProduct.CreateClientObject
        Return CreateClientObject2(ClientFile)
    End Function

    Protected Function NewClient() As Client
        ' A LicenseException from the Client constructor is rethrown as it is; any other failure
        ' becomes "Error creating ClientFile."
        Try
            Return New Client(Me, _Worker, HDDKey)
        Catch licex As LicenseException
            Throw licex
        Catch ex As Exception
            Throw New LicenseException("Error creating ClientFile.", 2, HomeURI)
        End Try
    End Function


    ''' <summary>
    ''' Creates a new ClientObject WITH a new ClientFile.
    ''' </summary>
    ''' <returns>Returns true, if ClientFile is valid and activated</returns>
    Protected Function CreateClientObject2(ClientFile As FileInfo) As Boolean
        ' The new Client is kept in _Client only when its FuncLoad reports Target 0; otherwise
        ' _Client is cleared. In both cases the return value comes from CheckActivation on the new
        ' Client. Any exception, including a LicenseException from NewClient, is replaced by
        ' "Error while loading ClientFile."
        Try
            Dim _clientObj As Client = NewClient()
            If (_clientObj.FuncLoad(ClientFile).Target = 0) Then
                _Client = _clientObj
            Else
                _Client = Nothing
            End If
            Return _clientObj.CheckActivation()
        Catch ex As Exception
            Throw New LicenseException("Error while loading ClientFile.", 2, HomeURI)
        End Try
    End Function

    ''' <summary>
    ''' Creates a new ClientObject by loading the ClientFile WITHOUT a new ClientFile.
    ''' </summary>
    ''' <returns>Returns true, if ClientFile is valid and activated</returns>
    Protected Function CreateClientObject2(ClientFile As String) As Boolean
        ' Takes the same steps as the FileInfo overload, but FuncLoad receives the string instead.
        Try
            Dim _clientObj As Client = NewClient()
            If (_clientObj.FuncLoad(ClientFile).Target = 0) Then
                _Client = _clientObj
            Else
                _Client = Nothing
            End If
            Return _clientObj.CheckActivation()
        Catch ex As Exception
            Throw New LicenseException("Error while loading ClientFile.", 2, HomeURI)
        End Try
    End Function

End Class
