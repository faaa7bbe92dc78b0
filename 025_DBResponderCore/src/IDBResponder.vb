Imports System.ServiceModel

Namespace Global.DBResponder.Contracts

    ''' <summary>
    ''' Service contract of the DB responder: served by DBResponderService (ServiceHost), called by Client.
    ''' </summary>
    <ServiceContract()>
    Public Interface IDBResponder

        <OperationContract()> Function GetLicenceNumber() As String
        <OperationContract()> Function Request(Type As Integer, TargetID As String, Data As String) As String
        <OperationContract()> Function Request2(Type As Integer, TargetID As String, Data As String, WMIData As String) As String
        <OperationContract()> Function Response(RequestID As String) As String
        <OperationContract()> Function Response2(RequestID As Long) As String
        <OperationContract()> Function SendMessage(Type As Integer, Data As String) As String
        <OperationContract()> Function SendRequest(Type As Integer, Data As String) As String
        <OperationContract()> Sub SetRequestTimeOut(MilliSeconds As Integer)

        ''' <summary>
        ''' Connection settings of an implementation; they are not service operations.
        ''' </summary>
        ReadOnly Property Binding As Channels.Binding
        ReadOnly Property MaxBufferSize As Integer
        ReadOnly Property MaxReceivedMessageSize As Integer

        ''' <summary>
        ''' Turns an exception into the text that the failed operation returns.
        ''' </summary>
        Delegate Function ExceptionHandler(ex As Exception) As String

    End Interface

End Namespace
