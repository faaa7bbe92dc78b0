' Client and Host wrap the WCF ClientBase and ServiceHost for the IWcfConnector contract, choosing
' a BasicHttpBinding or NetTcpBinding from the address scheme and applying the given buffer and
' message size limits. Client sends Ping, SendMessage and SendRequest over its channel, turning
' payload text into bytes with the system default encoding and then into Base64. Host builds a
' WcfConnectorService from the handlers and registers one endpoint at the address. Both
' constructors catch setup errors, including the rejected https scheme, and pass them to the
' exception handler instead of throwing, so an instance can exist without a usable binding.
#Disable Warning IDE1006 ' Benennungsstile
#Enable Warning IDE1006 ' Benennungsstile

Public Class Client
    Inherits System.ServiceModel.ClientBase(Of Contracts.IWcfConnector)
    Implements Contracts.IWcfConnector

    Private _binding As System.ServiceModel.Channels.Binding = Nothing
    Private _maxBufferSize As Integer
    Private _maxReceivedMessageSize As Integer
    Private _exceptionHandler As Contracts.IWcfConnector.ExceptionHandler = Nothing
    Private _resultHandler As Contracts.IWcfConnector.ResultHandler = Nothing

    ''' <summary>
    ''' timeOut is in milliseconds and becomes the binding's SendTimeout; with the default 500 the
    ''' TimeSpan is half a second. Both size limits default to 1024 * 64 = 65536 bytes.
    ''' </summary>
    Public Sub New(address As Uri, exceptionHandler As Contracts.IWcfConnector.ExceptionHandler, Optional resultHandler As Contracts.IWcfConnector.ResultHandler = Nothing, Optional timeOut As Integer = 500, Optional maxBufferSize As Integer = 1024 * 64, Optional maxReceivedMessageSize As Integer = 1024 * 64, Optional cert As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing)
        MyBase.New(New System.ServiceModel.NetTcpBinding(), New System.ServiceModel.EndpointAddress(address))
        Try
            _exceptionHandler = exceptionHandler

            ' Without a caller handler, PassThrough hands the decoded reply back unchanged.
            If resultHandler Is Nothing Then
                _resultHandler = New Contracts.IWcfConnector.ResultHandler(AddressOf PassThrough)
            Else
                _resultHandler = resultHandler
            End If

            _maxBufferSize = maxBufferSize
            _maxReceivedMessageSize = maxReceivedMessageSize

            Select Case (address.AbsoluteUri.ToLower().Split(":"c)(0))
                Case "http"
                    _binding = New System.ServiceModel.BasicHttpBinding()
                    DirectCast(_binding, System.ServiceModel.BasicHttpBinding).MaxBufferSize = _maxBufferSize
                    DirectCast(_binding, System.ServiceModel.BasicHttpBinding).MaxReceivedMessageSize = _maxReceivedMessageSize

                Case "https"
                    Throw New Exception("HTTPS service not supported. Use TCP for secured connection")

                Case "net.tcp"
                    _binding = New System.ServiceModel.NetTcpBinding()
                    DirectCast(_binding, System.ServiceModel.NetTcpBinding).MaxBufferSize = _maxBufferSize
                    DirectCast(_binding, System.ServiceModel.NetTcpBinding).MaxReceivedMessageSize = _maxReceivedMessageSize

            End Select

            Endpoint.Binding = _binding
            ' This is a process-wide ServicePointManager setting, so it affects every HTTP request
            ' in the application, not only this client.
            System.Net.ServicePointManager.Expect100Continue = False
            _binding.SendTimeout = New TimeSpan(0, 0, 0, 0, timeOut)

        Catch ex As Exception
            _exceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Always returns an empty string, not the endpoint address.
    ''' </summary>
    Public Function Address() As String Implements Contracts.IWcfConnector.Address
        Return String.Empty
    End Function

    ''' <summary>
    ''' A timeout returns an empty string and is not reported, while any other failure goes to the
    ''' exception handler and comes back as an error text, so callers can tell the two apart.
    ''' </summary>
    Public Function Ping(Optional sender As String = "") As String Implements Contracts.IWcfConnector.Ping
        Dim result As String

        Try
            result = Channel.Ping(sender)
        Catch ex As TimeoutException
            result = String.Empty
        Catch ex As Exception
            _exceptionHandler(ex)
            result = String.Format("Error pining service '{0}'", ex.Message)
        End Try

        Return result
    End Function

    Public Sub SendMessage(type As Integer, data As String) Implements Contracts.IWcfConnector.SendMessage
        Try
            ' The receiver has to reverse both steps, Base64 and then the system default encoding,
            ' to recover the original text.
            Dim utfBytes As Byte() = System.Text.Encoding.[Default].GetBytes(data)
            Channel.SendMessage(type, Convert.ToBase64String(utfBytes))
        Catch ex As Exception
            _exceptionHandler(ex)
        End Try
    End Sub

    Public Function SendRequest(type As Integer, data As String) As Object Implements Contracts.IWcfConnector.SendRequest
        Dim rid As String = Nothing
        Try
            Dim utfBytes As Byte() = System.Text.Encoding.[Default].GetBytes(data)
            ' The reply is cast to String and passed through FromBase64 once here, then a second
            ' time on the next line before the result handler sees it.
            rid = CStr(Channel.SendRequest(type, Convert.ToBase64String(utfBytes))).FromBase64()
            Return _resultHandler(rid.FromBase64())
        Catch ex As Exception
            _exceptionHandler(ex)
        End Try
        ' This is reached only after an error: rid is Nothing if the call or the first decode
        ' failed, or holds the once-decoded reply if the second decode or the result handler
        ' failed.
        Return rid
    End Function

    ''' <summary>
    ''' Holds Nothing if the constructor failed before a binding was chosen.
    ''' </summary>
    Public ReadOnly Property Binding As System.ServiceModel.Channels.Binding Implements Contracts.IWcfConnector.Binding
        Get
            Return _binding
        End Get
    End Property
    Public ReadOnly Property MaxBufferSize As Integer Implements Contracts.IWcfConnector.MaxBufferSize
        Get
            Return _maxBufferSize
        End Get
    End Property
    Public ReadOnly Property MaxReceivedMessageSize As Integer Implements Contracts.IWcfConnector.MaxReceivedMessageSize
        Get
            Return _maxReceivedMessageSize
        End Get
    End Property

    Private Function PassThrough(value As String) As String
        Return value
    End Function

End Class

Public Class Host
    Inherits System.ServiceModel.ServiceHost

    Private _binding As System.ServiceModel.Channels.Binding = Nothing
    Private _maxBufferSize As Integer
    Private _maxReceivedMessageSize As Integer
    Private _messageHandler As Contracts.IWcfConnector.MessageHandler = Nothing
    Private _exceptionHandler As Contracts.IWcfConnector.ExceptionHandler = Nothing
    Private _pingRecieved As Contracts.IWcfConnector.PingRecieved = Nothing

    Public Sub New(address As Uri, messageHandler As Contracts.IWcfConnector.MessageHandler, exceptionHandler As Contracts.IWcfConnector.ExceptionHandler, Optional timeOut As Integer = 500, Optional maxBufferSize As Integer = 1024 * 64, Optional maxReceivedMessageSize As Integer = 1024 * 64, Optional getIdent As Contracts.IWcfConnector.GetIdent = Nothing, Optional pingRecieved As Contracts.IWcfConnector.PingRecieved = Nothing, Optional cert As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing)
        ' The service instance, which receives the handlers, timeOut, getIdent and pingRecieved,
        ' is built before the null check below runs.
        MyBase.New(New WcfConnectorService(messageHandler, exceptionHandler, timeOut, getIdent, pingRecieved), {address})
        Try
            ' The throw happens before any field is stored, so setup stops at this point.
            If messageHandler Is Nothing Then
                Throw New NullReferenceException("No message handler declared")
            End If

            _maxBufferSize = maxBufferSize
            _maxReceivedMessageSize = maxReceivedMessageSize

            _messageHandler = messageHandler
            _exceptionHandler = exceptionHandler
            _pingRecieved = pingRecieved

            Select Case (address.AbsoluteUri.ToLower().Split(":"c)(0))
                Case "http"
                    _binding = New System.ServiceModel.BasicHttpBinding()

                    DirectCast(_binding, System.ServiceModel.BasicHttpBinding).MaxBufferSize = _maxBufferSize
                    DirectCast(_binding, System.ServiceModel.BasicHttpBinding).MaxReceivedMessageSize = _maxReceivedMessageSize

                Case "https"
                    Throw New Exception("HTTPS service not supported. Use TCP for secured connection")

                Case "net.tcp"
                    _binding = New System.ServiceModel.NetTcpBinding()

                    DirectCast(_binding, System.ServiceModel.NetTcpBinding).MaxBufferSize = _maxBufferSize
                    DirectCast(_binding, System.ServiceModel.NetTcpBinding).MaxReceivedMessageSize = _maxReceivedMessageSize

            End Select

            ' One endpoint is registered for the contract, using the scheme-specific binding.
            ' Unlike Client, Host sets no SendTimeout on its binding.
            Me.AddServiceEndpoint(GetType(Contracts.IWcfConnector), _binding, address)

        Catch ex As Exception
            _exceptionHandler(ex)
        End Try
    End Sub

    Public ReadOnly Property Binding As System.ServiceModel.Channels.Binding
        Get
            Return _binding
        End Get
    End Property
    Public ReadOnly Property MaxBufferSize As Integer
        Get
            Return _maxBufferSize
        End Get
    End Property
    Public ReadOnly Property MaxReceivedMessageSize As Integer
        Get
            Return _maxReceivedMessageSize
        End Get
    End Property

    ''' <summary>
    ''' This only works while a service operation is running; outside a call
    ''' OperationContext.Current is Nothing and the result stays empty.
    ''' </summary>
    Public Function GetClientIP() As String
        Dim result As String = String.Empty
        Try
            Dim context As System.ServiceModel.OperationContext = System.ServiceModel.OperationContext.Current
            If context IsNot Nothing Then
                Dim prop As System.ServiceModel.Channels.MessageProperties = context.IncomingMessageProperties
                ' TryCast gives Nothing if the message has no remote endpoint property; the failed
                ' Address access is then caught and reported, and the result stays empty.
                Dim endpoint As System.ServiceModel.Channels.RemoteEndpointMessageProperty = TryCast(prop(System.ServiceModel.Channels.RemoteEndpointMessageProperty.Name), System.ServiceModel.Channels.RemoteEndpointMessageProperty)
                result = endpoint.Address
            End If
        Catch ex As Exception
            _exceptionHandler(ex)
        End Try
        Return result
    End Function

End Class
