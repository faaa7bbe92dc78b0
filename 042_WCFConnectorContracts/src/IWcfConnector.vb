' Service contract for a connector that lets a client send a typed message, send a typed request
' that returns a value, or ping. Implementations must also be disposable and report their endpoint
' address, binding and size limits.
Imports System.ServiceModel

<ServiceContract>
Public Interface IWcfConnector
    Inherits IDisposable

    <OperationContract()> Sub SendMessage(type As Integer, data As String)
    <OperationContract()> Function SendRequest(type As Integer, data As String) As Object
    <OperationContract()> Function Ping(Optional sender As String = "") As String

    ''' <summary>
    ''' Connection settings of an implementation; they are not service operations.
    ''' </summary>
    Function Address() As String
    ReadOnly Property Binding As Channels.Binding
    ReadOnly Property MaxBufferSize As Integer
    ReadOnly Property MaxReceivedMessageSize As Integer

    ''' <summary>
    ''' These nested delegates carry no OperationContract attribute, so WCF does not expose them;
    ''' they only fix handler signatures.
    ''' </summary>
    Delegate Function MessageHandler(message As IMessage) As String
    Delegate Function GetIdent() As String
    Delegate Function ResultHandler(result As String) As String
    Delegate Sub PingRecieved(sender As String)
    Delegate Sub ExceptionHandler(ex As Exception)

End Interface
