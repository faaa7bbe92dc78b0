' A single shared WCF service instance that may serve several calls at once. It keeps the
' delegates given to its constructor and hands each incoming payload, after FromBase64, to the
' message delegate, wrapped as a Message or a Request. Ping answers with the machine name and
' local time and tells the ping delegate who called. Once the message delegate is missing,
' including after Dispose clears the stored delegates, calls raise OnUnhandled to handlers added
' with AddErrorHandler. Address and the binding and size properties report empty values.
Imports WCFConnector.Contracts
Imports System.ServiceModel

''' <summary>
''' Implementation of service contract
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Friend NotInheritable Class WcfConnectorService
    Implements IWcfConnector

    Private Event OnUnhandled As ExceptionCallback
    Private Ident As Guid = Guid.NewGuid()
    Private OnMessageEvent As IWcfConnector.MessageHandler = Nothing
    Private OnExceptionEvent As IWcfConnector.ExceptionHandler = Nothing
    Private GetIdentFunc As IWcfConnector.GetIdent = Nothing
    Private OnPingRecievedEvent As IWcfConnector.PingRecieved = Nothing
    Private DoDispose As Integer = 500

    ''' <summary>
    ''' Creation of service
    ''' </summary>
    ''' <param name="msg">Method to handle incoming messages</param>
    ''' <param name="ex">Method to handle exceptions on recieving</param>
    Public Sub New(ByVal msg As IWcfConnector.MessageHandler,
                   ByVal ex As IWcfConnector.ExceptionHandler,
                   Optional ByVal Dispose As Integer = 500,
                   Optional ByVal gt As IWcfConnector.GetIdent = Nothing,
                   Optional ByVal pr As IWcfConnector.PingRecieved = Nothing)
        Try
            OnMessageEvent = msg
            OnExceptionEvent = ex
            GetIdentFunc = gt
            OnPingRecievedEvent = pr
        Catch
            Throw
        End Try
    End Sub

    Public Sub AddErrorHandler(ByVal handler As ExceptionCallback)
        ' Handlers run in the order they were added; if none are registered, RaiseEvent does
        ' nothing, so the no-handler errors below are then lost silently.
        AddHandler OnUnhandled, handler
    End Sub

    Public Sub RemoveErrorHandler(ByVal handler As ExceptionCallback)
        RemoveHandler OnUnhandled, handler
    End Sub

    Public Function Ping(Optional ByVal Sender As String = "") As String Implements IWcfConnector.Ping
        Dim response As String = String.Format("Pong from {0}. Time: {1}", My.Computer.Name, My.Computer.Clock.LocalTime)
        ' The field is copied to a local first because calls may run concurrently; a Dispose
        ' between the check and the call would otherwise leave a Nothing delegate to be invoked.
        Dim pinged As IWcfConnector.PingRecieved = OnPingRecievedEvent
        ' Sender defaults to an empty string and is passed on unchanged; it does not appear in the
        ' returned reply.
        If pinged IsNot Nothing Then pinged(Sender)
        Return response
    End Function

    ''' <summary>
    ''' Proceed incoming messages
    ''' </summary>
    Public Sub SendMessage(ByVal ident As Integer, ByVal Value As String) Implements IWcfConnector.SendMessage
        ' The same local copy guards against Dispose clearing the field mid-call.
        Dim handler As IWcfConnector.MessageHandler = OnMessageEvent
        If handler IsNot Nothing Then
            ' A Message wraps one-way traffic; no reply reaches the caller, unlike SendRequest.
            handler(New Message(ident, Value.FromBase64))
        Else
            RaiseEvent OnUnhandled(New ArgumentException("No MessageHandler available"))
        End If
    End Sub

    ''' <summary>
    ''' Proceed incoming requests
    ''' </summary>
    Public Function SendRequest(ByVal ident As Integer, ByVal Value As String) As Object Implements IWcfConnector.SendRequest
        ' As in SendMessage, with no message handler, or after disposal, OnUnhandled is raised
        ' and Nothing is returned. The reply is encoded with the
        ' system ANSI code page before Base64.
        Dim handler As IWcfConnector.MessageHandler = OnMessageEvent
        If handler Is Nothing Then
            RaiseEvent OnUnhandled(New ArgumentException("No MessageHandler available"))
            Return Nothing
        End If
        Return Convert.ToBase64String(System.Text.Encoding.Default.GetBytes(handler.Invoke(New Request(ident, Value.FromBase64)))).ToBase64
    End Function

    ''' <summary>
    ''' The connection settings belong to the Host that serves this instance.
    ''' </summary>
    Public Function Address() As String Implements IWcfConnector.Address
        Return String.Empty
    End Function

    ''' <summary>
    ''' Like Address, these members report nothing about the real connection: Nothing for the
    ''' binding and zero for the sizes.
    ''' </summary>
    Public ReadOnly Property Binding As Channels.Binding Implements IWcfConnector.Binding
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MaxBufferSize As Integer Implements IWcfConnector.MaxBufferSize
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property MaxReceivedMessageSize As Integer Implements IWcfConnector.MaxReceivedMessageSize
        Get
            Return 0
        End Get
    End Property

#Region " IDisposable Support "

    ' To detect redundant calls
    Private disposedValue As Boolean

    ''' <summary>
    ''' With disposing False, nothing is cleared and only the flag is set. With disposing True, a
    ''' second call finds the flag set and skips the clearing.
    ''' </summary>
    Protected Sub ReleaseResources(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                OnMessageEvent = Nothing
                OnExceptionEvent = Nothing
                GetIdentFunc = Nothing
                OnPingRecievedEvent = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' This delegate type is shared by the OnUnhandled event and by AddErrorHandler and
    ''' RemoveErrorHandler.
    ''' </summary>
    Public Delegate Sub ExceptionCallback(ByVal ex As Exception)

End Class
