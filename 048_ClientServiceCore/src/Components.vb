' Builds the set of enabled service workers from the "serviceWorkers" configuration section and
' keeps it. The constructor stores the config reader and object factory. The ServiceWorkers
' property later reads that section and resolves each enabled worker by name through the factory.
Imports System.Xml
Imports ClientService.Contracts
Imports ConfigReader.Contracts
Imports ObjectFactory.Contracts
Imports log4net

Public Class Components
    
    Private _log As ILog = Nothing
    Private _configReader As IConfigReader = Nothing
    Private _factory As IObjectFactory = Nothing
    Private _serviceWorkers As IDictionary(Of String, IServiceWorker) = Nothing


    Public Sub New(ByVal configReader As IConfigReader, ByVal factory As IObjectFactory)
        Try
            ' The logger comes from the factory before the config check, so a null factory fails
            ' here rather than with the message below.
            _log = factory.Resolve(Of ILog)("ClientService", New Object() {GetType(Settings), &H1FE})
            If configReader Is Nothing Then
                Throw New NullReferenceException("No se ha creado el objeto de configuracion a usar")
            End If
            _configReader = configReader
            _factory = factory
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public ReadOnly Property ServiceWorkers() As IDictionary(Of String, IServiceWorker)
        Get
            Try
                ' Built on the first read. The dictionary is cached only after the loop completes,
                ' so if a resolve fails, nothing is cached and the next read tries again.
                If _serviceWorkers Is Nothing Then
                    Dim workers As New Dictionary(Of String, IServiceWorker)
                    For Each e As Object In _configReader.GetSection("serviceWorkers")
                        ' Checking the runtime type name skips any section entry that is not an
                        ' XmlElement.
                        If e.[GetType]().Name = "XmlElement" Then
                            Dim xmlEl As XmlElement = DirectCast(e, XmlElement)
                            Dim state As String = xmlEl.GetAttribute("state")
                            Dim name As String = xmlEl.GetAttribute("name")
                            ' The match is exact and case-sensitive. A missing "state" attribute
                            ' yields an empty string, so that worker is skipped.
                            If state = "enabled" Then
                                ' A repeated enabled name makes Add throw. The error is logged,
                                ' nothing is cached, and the next read fails the same way.
                                workers.Add(name, _factory.Resolve(Of IServiceWorker)(name, Nothing))
                            End If
                        End If
                    Next
                    _serviceWorkers = workers
                End If
            Catch ex As Exception
                ' The error is logged and rethrown unchanged, so callers still see the original
                ' exception.
                _log.Error(ex.Message, ex)
                Throw
            End Try
            Return _serviceWorkers
        End Get
    End Property

End Class
