Imports log4net
Imports System.ServiceModel
Imports LizenzService.Contracts
Imports System.Net

''' <summary>
''' Represent a preconfigured WCFClient
''' </summary>
Public Class WcfBasicClient

    Implements IDisposable
    Implements IWCFClient


#Region "private fields"
    Private Log As ILog = LogManager.GetLogger("LizenzService")

    Private tBasicHttpBinding As BasicHttpBinding = Nothing

    Private tChannelFactory As ChannelFactory(Of IDBResponder) = Nothing
    Private tRequestSender As IDBResponder = Nothing

    Private disposed As Boolean = False

#End Region


    ''' <summary>
    ''' Initializes a new object and creates the WCFClient
    ''' </summary>
    ''' <param name="ServiceUrl">URL of the Service</param>
    ''' <param name="ProxyUrl">URL of the Proxy</param>
    ''' <param name="ProxyCredentials">Domain/Network Credentials for the Proxy</param>
    ''' <param name="OpenTimeout">Timeout for the initialize</param>
    ''' <param name="SendTimeout">Timeout for the Send</param>
    Public Sub New(ByVal ServiceUrl As String, ByVal ProxyUrl As String, ByVal ProxyCredentials As NetworkCredential, ByVal OpenTimeout As TimeSpan, ByVal SendTimeout As TimeSpan)
        Try
            tBasicHttpBinding = New BasicHttpBinding
            tBasicHttpBinding.ReaderQuotas.MaxStringContentLength = 262144
            tBasicHttpBinding.MaxReceivedMessageSize = 1048576
            tBasicHttpBinding.Security.Mode = BasicHttpSecurityMode.None
            tBasicHttpBinding.UseDefaultWebProxy = True
            tBasicHttpBinding.OpenTimeout = OpenTimeout
            tBasicHttpBinding.SendTimeout = SendTimeout

            If Not String.IsNullOrEmpty(ProxyUrl) Then
                Dim Wproxy As New WebProxy(ProxyUrl)
                Wproxy.Credentials = ProxyCredentials
                WebRequest.DefaultWebProxy = Wproxy
                Log.Debug("WebProxy: " & Wproxy.Address.ToString())
            End If

            tChannelFactory = New ChannelFactory(Of IDBResponder)(tBasicHttpBinding, ServiceUrl)
            tRequestSender = tChannelFactory.CreateChannel

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Returns the Responder interface for the WCFClient
    ''' </summary>
    ''' <returns>Leased Interface for the generated WCFClient</returns>
    Public ReadOnly Property Responder As IDBResponder Implements IWCFClient.Responder
        Get
            Return tRequestSender
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                'cleanup
                tRequestSender = Nothing
                tChannelFactory.Close()
                tChannelFactory = Nothing

                tBasicHttpBinding = Nothing
            End If
        End If
        Me.disposed = True
    End Sub
    Public Sub Dispose() Implements IWCFClient.Dispose, IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

''' <summary>
''' Represent a preconfigured WCFClient
''' </summary>
Public Class WcfClient
    Implements IDisposable
    Implements IWCFClient


#Region "private fields"
    Private Log As ILog = LogManager.GetLogger("LizenzService")

    Private tWSHttpbinding As WSHttpBinding = Nothing

    Private tChannelFactory As ChannelFactory(Of IDBResponder) = Nothing
    Private tRequestSender As IDBResponder = Nothing

    Private disposed As Boolean = False

#End Region


    ''' <summary>
    ''' Initializes a new object and creates the WCFClient
    ''' </summary>
    ''' <param name="serviceUrl">URL of the Service</param>
    ''' <param name="proxyUrl">URL of the Proxy</param>
    ''' <param name="proxyCredentials">Domain/Network Credentials for the Proxy</param>
    ''' <param name="useDefaultCredentials">flag for using network defaults credentials instead of proxyCredentials</param>
    ''' <param name="openTimeout">Timeout for the initialize</param>
    ''' <param name="sendTimeout">Timeout for the Send</param>
    Public Sub New(ByVal serviceUrl As String, ByVal proxyUrl As String, ByVal proxyCredentials As NetworkCredential, useDefaultCredentials As Boolean, ByVal openTimeout As TimeSpan, ByVal sendTimeout As TimeSpan)
        Try
            tWSHttpbinding = New WSHttpBinding
            tWSHttpbinding.ReaderQuotas.MaxStringContentLength = 262144
            tWSHttpbinding.MaxReceivedMessageSize = 1048576

            tWSHttpbinding.Security.Mode = SecurityMode.None
            tWSHttpbinding.UseDefaultWebProxy = True
            tWSHttpbinding.OpenTimeout = openTimeout
            tWSHttpbinding.SendTimeout = sendTimeout


            If Not String.IsNullOrEmpty(proxyUrl) Then
                WebRequest.DefaultWebProxy = New WebProxy(proxyUrl) With {.UseDefaultCredentials = useDefaultCredentials, .Credentials = proxyCredentials}
            End If
            ServicePointManager.Expect100Continue = False

            tChannelFactory = New ChannelFactory(Of IDBResponder)(tWSHttpbinding, serviceUrl)
            tRequestSender = tChannelFactory.CreateChannel

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Responder interface for the WCFClient
    ''' </summary>
    ''' <returns>Leased Interface for the generated WCFClient</returns>
    Public ReadOnly Property Responder As IDBResponder Implements IWCFClient.Responder
        Get
            Return tRequestSender
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                'cleanup
                tRequestSender = Nothing
                tChannelFactory.Close()
                tChannelFactory = Nothing

                tWSHttpbinding = Nothing
            End If
        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IWCFClient.Dispose, IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
