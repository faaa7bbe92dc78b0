Imports System.ServiceModel
Imports System.ServiceModel.Description


Friend NotInheritable Class ServerSettings
    Inherits ClientService.Contracts.WorkerSettings

#Region "Variables"

    ''' <summary>
    ''' Logger configuration for the current instance
    ''' </summary>
    Private Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ServerSettings))

    Private _security As Security.Contracts.ISecurity = Nothing

#Region "Members"

    'Base Directory to search the services
    Private _servicesBaseDir As String = String.Empty
    'Proxy Service name
    Private _proxyServiceName As String = String.Empty
    'Service Name
    Private _serviceName As String = String.Empty
    ''' <summary>
    ''' Service Port
    ''' </summary>
    Private _servicePort As Int32

    Private _useNETPipeService As Boolean = False
    Private _useNETTcpService As Boolean = False
#End Region

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Initializes the settings from the configuration reader
    ''' </summary>
    ''' <param name="configReader"></param>
    ''' <param name="security"></param>
    Public Sub New(configReader As ConfigReader.Contracts.IConfigReader, security As Security.Contracts.ISecurity)

        Try
            _security = security

            If configReader Is Nothing Then Throw New NullReferenceException("Unable to create an instance of IConfiguration Reader")

            Me._ConfigReader = configReader

            Me._servicesBaseDir = _ConfigReader.GetValue("WorkerSettings", "ServicesBaseDir", String.Empty)
            Me._serviceName = _ConfigReader.GetValue("WorkerSettings", "ServiceName", String.Empty)
            Boolean.TryParse(_ConfigReader.GetValue("WorkerSettings", "UseNetPipeBinding", "False"), Me._useNETPipeService)
            Boolean.TryParse(_ConfigReader.GetValue("WorkerSettings", "UseNetTcpBinding", "False"), Me._useNETTcpService)
            Me._proxyServiceName = _ConfigReader.GetValue("WorkerSettings", "ProxyServiceName", String.Empty)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the config value for the base dir of all client worker services
    ''' </summary>
    ''' <returns></returns>
    Public Function GetConfiguredHost() As String
        Return _ConfigReader.GetValue("WorkerSettings", "ServicesBaseDir", String.Empty)
    End Function

#Region "Property"

    ''' <summary>
    ''' Gets the Services Base Directory
    ''' </summary>
    ''' <returns></returns>
    Public Function GetWorkerName() As String
        Return Me._servicesBaseDir
    End Function

    ''' <summary>
    '''  Sets the Services Base Directory
    ''' </summary>
    ''' <param name="value"></param>
    Public Sub SetWorkerName(value As String)
        Me._servicesBaseDir = value
    End Sub

    ''' <summary>
    ''' Gets the config value if the cleanup of the proxies should be handled by the worker
    ''' </summary>
    ''' <returns>Default value of 10 second</returns>
    Public Function GetRetryLimit() As Integer
        Dim value As Integer = 10
        Integer.TryParse(_ConfigReader.GetValue("WorkerSettings", "ProxyCleanupPollingInterval", "10"), value)
        Return value
    End Function

    ''' <summary>
    ''' Gets the config value for the defined proxy service lifetime (InactivityTimeout)
    ''' </summary>
    ''' <returns>Default value of 200 second</returns>
    Public Function GetBufferSize() As Integer
        Dim value As Integer = 200
        Integer.TryParse(_ConfigReader.GetValue("WorkerSettings", "ProxyServiceInstanceInactivityTimeout", "200"), value)
        Return value
    End Function

    ''' <summary>
    ''' Gets the config value for the service interactionpolling interval
    ''' </summary>
    ''' <returns>Default value of 200 second</returns>
    Public Function GetMaxMessageSize() As Integer
        Dim value As Integer = 200
        Integer.TryParse(_ConfigReader.GetValue("WorkerSettings", "ProxyServiceCallTimeout", "200"), value)
        Return value
    End Function

    ''' <summary>
    ''' Gets the config value for the proxy service name
    ''' </summary>
    Public Function GetServiceAddress() As String
        Return Me._proxyServiceName
    End Function

    ''' <summary>
    ''' Set the config value for the proxy service name
    ''' </summary>
    Public Sub SetServiceAddress(name As String)
        Me._proxyServiceName = name
    End Sub

    ''' <summary>
    ''' Gets the config value for the service Name (Name of the WorkerService)
    ''' </summary>
    Public Function GetCredentialName() As String
        Return Me._serviceName
    End Function
    ''' <summary>
    ''' Sets the config value for the service Name (Name of the WorkerService)
    ''' </summary>
    Public Sub SetCredentialName(name As String)
        Me._serviceName = name
    End Sub

    Public Function IsDebugEnabled() As Boolean
        Return Me._useNETPipeService
    End Function

    Public Function GetDecryptedSecret() As String
        Dim value = Me._ConfigReader.GetValue("WorkerSettings", "ServicePassword", String.Empty)
        Return _security.DecryptString(_security.GetString(_security.Hex2Bytes(value)))
    End Function

    Public Function IsTraceEnabled() As Boolean
        Return Me._useNETTcpService
    End Function

    Public Overrides Property ServicePort() As Integer
        Get
            Return _servicePort
        End Get
        Set(value As Integer)
            _servicePort = value
        End Set
    End Property
#End Region

#End Region

End Class
