Imports DBResponder.Contracts
Imports System.ServiceModel

''' <summary>
''' Self-hosted WCF host that publishes IDBResponder at serviceAddress. It is backed by a single
''' DBResponderService instance wrapping one ServiceHandler, which forwards calls to the connector
''' address.
''' </summary>
Public Class ServiceHost
    Inherits ServiceModel.ServiceHost

    Dim mBinding As Channels.Binding = Nothing
    Dim mServiceHandler As IDBResponder = Nothing
    Dim mServiceTimeOut As Integer = 500
    Dim mMaxBufferSize As Integer = 65536
    Dim mMaxReceivedMessageSize As Integer = 65536
    Dim mExceptionHandlerCallBack As IDBResponder.ExceptionHandler = Nothing
    Dim mConnectorAddress As Uri = Nothing
    Dim mConnectorTimeOut As Integer = 500
    Dim mDebugMode As Boolean = False


    Public Sub New(ByVal serviceAddress As Uri,
                   ByVal connectorAddress As Uri,
                   ByVal exceptionHandler As IDBResponder.ExceptionHandler,
                   Optional serviceTimeOut As Integer = 500,
                   Optional connectorTimeOut As Integer = 500,
                   Optional maxBufferSize As Integer = 65536,
                   Optional maxReceivedMessageSize As Integer = 65536,
                   Optional debugMode As Boolean = False)

        ' The ServiceHandler is built inside the base call, before the Try. A null callback or
        ' connector address therefore throws from its constructor straight to the caller instead
        ' of reaching the callback.
        MyBase.New(New DBResponderService(New ServiceHandler(exceptionHandler, connectorAddress, connectorTimeOut, maxBufferSize, maxReceivedMessageSize, debugMode)), serviceAddress)
        Try
            If exceptionHandler Is Nothing Then Throw New NullReferenceException("exceptionHandler")
            Me.mServiceTimeOut = serviceTimeOut
            Me.mMaxBufferSize = maxBufferSize
            Me.mMaxReceivedMessageSize = maxReceivedMessageSize
            Me.mExceptionHandlerCallBack = exceptionHandler
            Me.mConnectorTimeOut = connectorTimeOut
            Me.mDebugMode = debugMode

            Select Case serviceAddress.AbsoluteUri.ToLower.Split(":"c)(0)
                Case "http"

                    Me.mBinding = New BasicHttpBinding
                    CType(Me.mBinding, BasicHttpBinding).MaxBufferSize = Me.mMaxBufferSize
                    CType(Me.mBinding, BasicHttpBinding).MaxReceivedMessageSize = Me.mMaxReceivedMessageSize
                    CType(Me.mBinding, BasicHttpBinding).MessageEncoding = WSMessageEncoding.Text
                    CType(Me.mBinding, BasicHttpBinding).TextEncoding = System.Text.Encoding.UTF8

                ' These throws land in the catch below, so the host is left without an endpoint
                ' and the error reaches only the callback.
                Case "https"
                    Throw New Exception("protocol is not implemented [https].")

                Case "net.pipe"
                    Throw New Exception("protocols is not implemented [net.pipe].")

                ' Other schemes leave mBinding as Nothing, which AddServiceEndpoint rejects; that
                ' failure also goes to the callback.
                Case Else

            End Select


            Me.AddServiceEndpoint(GetType(IDBResponder),
                                  Me.mBinding,
                                  serviceAddress)

        Catch ex As Exception
            Me.mExceptionHandlerCallBack(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Reports the constructor's serviceTimeOut, which this class only stores and reports.
    ''' </summary>
    Public ReadOnly Property ServiceTimeOut As Integer
        Get
            Return Me.mServiceTimeOut
        End Get
    End Property

    Public ReadOnly Property ConnectorTimeOut As Integer
        Get
            Return Me.mConnectorTimeOut
        End Get
    End Property

    Public ReadOnly Property MaxBufferSize As Integer
        Get
            Return Me.mMaxBufferSize
        End Get
    End Property

    Public ReadOnly Property MaxReceivedMessageSize As Integer
        Get
            Return Me.mMaxReceivedMessageSize
        End Get
    End Property

End Class
