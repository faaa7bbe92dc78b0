Imports System.Xml
Imports ClientService.Contracts
Imports ConfigReader.Contracts
Imports log4net

''' <summary>
''' Settings object built from the ClientServiceManagerSection of the injected config reader; the
''' constructor fills a dictionary from the section, and the port is read on demand.
''' </summary>
Friend NotInheritable Class ConfigWorkerSettings : Inherits WorkerSettings

    Dim Log As ILog = LogManager.GetLogger(GetType(ConfigWorkerSettings))
    ''' <summary>
    ''' Keyed by each child element's id attribute; a repeated id makes Dictionary.Add throw, and
    ''' the constructor rethrows it.
    ''' </summary>
    Dim _sectionsDictionary As IDictionary(Of String, String) = New Dictionary(Of String, String)
    Dim _port As Integer

    'Constructor
    Public Sub New(configReader As IConfigReader)
        Try
            If configReader Is Nothing Then
                Throw New System.NullReferenceException("System doesn't configured properly please check your configs.")
            End If

            MyBase._ConfigReader = configReader

            Dim serviceSection As XmlNode = _ConfigReader.GetSection("ClientServiceManagerSection")

            ' A missing section is not an error: the dictionary simply stays empty.
            If serviceSection IsNot Nothing Then
                For Each element As System.Xml.XmlElement In serviceSection.SelectNodes("*")
                    'Add Setting To Dictionary
                    _sectionsDictionary.Add(element.GetAttribute("id"), element.GetAttribute("value"))
                Next
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gets listen port.
    ''' </summary>
    Public Function ReadServicePort() As Int32
        Try
            ' On any read or conversion failure the error is logged and Nothing is returned, which
            ' for Int32 is 0.
            Return CInt(_ConfigReader.GetValue("ClientServiceManagerSection", "ServicePort", "Port"))
        Catch ex As Exception
            Log.Error(ex.Message, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Independent of ReadServicePort: holds only what a caller assigns, and is 0 until set.
    ''' </summary>
    Public Overrides Property ServicePort As Integer
        Get
            Return _port
        End Get
        Set(value As Integer)
            _port = value
        End Set
    End Property

End Class
