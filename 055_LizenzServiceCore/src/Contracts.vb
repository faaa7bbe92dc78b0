Imports System.ServiceModel

Namespace Global.LizenzService.Contracts

    ''' <summary>
    ''' Service contract of the licence server: served by DBResponder, called through WcfClient.Responder.
    ''' </summary>
    <ServiceContract()>
    Public Interface IDBResponder

        <OperationContract()> Sub SetRequestTimeOut(MilliSeconds As Integer)
        <OperationContract()> Function GetLicenceNumber() As String
        <OperationContract()> Function Request(Type As Integer, TargetID As String, Data As String) As String
        <OperationContract()> Function Request2(Type As Integer, TargetID As String, Data As String, WMIData As String) As String
        <OperationContract()> Function Response(RequestID As String) As String
        <OperationContract()> Function Response2(RequestID As Int64) As String
        <OperationContract()> Function SendMessage(Type As Integer, Data As String) As String
        <OperationContract()> Function SendRequest(Type As Integer, Data As String) As String

    End Interface

    ''' <summary>
    ''' A preconfigured WCF client of the licence server.
    ''' </summary>
    Public Interface IWCFClient

        ReadOnly Property Responder As IDBResponder
        Sub Dispose()

    End Interface

End Namespace
