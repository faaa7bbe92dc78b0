' Reads the service name and port through an injected config reader and writes a new port straight
' into the XML configuration file. The constructor must run first, since it sets up the logger and
' the reader that both properties use. Reading the port never throws: a bad value gives 0. Writing
' the port backs up the file, edits the System element, saves it, and then calls Reload.
Imports ClientService.Contracts
Imports ConfigReader.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports System.IO
Imports System.Xml

''' <summary>
''' Settings zur Webseite bereitstellen
''' </summary>
''' <remarks>
''' -> ist ein prozessorientiertes Konstrukt 
''' </remarks>
Public Class Settings
    Inherits BaseSettings

#Region "Private"
    
    ''' <summary>
    ''' Logger
    ''' </summary>
    Private _logger As ILog = Nothing

    ''' <summary>
    ''' Liste von Kennungen
    ''' </summary>
    Private _identifiers As IDictionary(Of Integer, String) = Nothing

#End Region

#Region "Constructor"


    ''' <summary>
    ''' The logger is resolved before the null check, so a missing factory fails before a missing
    ''' reader does.
    ''' </summary>
    Public Sub New(factory As IObjectFactory, configReader As IConfigReader)
        Try
            'Logger instanziieren 
            _logger = factory.Resolve(Of ILog)("normal_logger", New Object() {GetType(Settings), 500})
            If (configReader Is Nothing) Then Throw New NullReferenceException("configReader = Nothing")


            'Config-Reader instanziieren 
            _ConfigReader = configReader
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region


#Region "Properties"


    Public ReadOnly Property ServiceName As String
        Get
            ' An empty string is passed as the fallback for a missing ServiceName.
            Return _ConfigReader.GetValue("System", "ServiceName", String.Empty)
        End Get
    End Property

    Public Overrides Property ServicePort As Integer
        Get
            Dim result As Integer
            Try
                ' "50000" is passed as the fallback; a stored value such as "abc" makes CInt
                ' throw.
                result = CInt(_ConfigReader.GetValue("System", "ServicePort", "50000"))
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
                ' 0 marks an unreadable port, so callers must treat 0 as invalid.
                result = 0
            End Try


            Return result
        End Get
        Set(value As Integer)
            Try
                'Zuerst Backup der Datei erstellen 
                Dim configFile As String = _ConfigReader.ConfigFile.FullName
                Dim document As New XmlDocument
                document.Load(configFile)

                _logger.Debug("configuration file " & configFile & " was loaded")

                ' For example, "app.config" gets the backup "app.config.backup.xml".
                Dim backupFile As String = configFile & ".backup.xml"

                'Backupdatei löschen (falls vorhanden) 
                If (File.Exists(backupFile) = True) Then
                    ' File.Copy does not overwrite, so the old backup is removed first; if that
                    ' delete fails, the copy below fails too and only logs a warning.
                    Try
                        File.Delete(backupFile)
                        _logger.Warn("backup configuration file " & backupFile & " was deleted")
                    Catch
                        _logger.Warn("backup configuration file " & backupFile & " was not deleted")
                    End Try
                End If

                'Backup erstellen 
                Try
                    File.Copy(configFile, backupFile)
                    _logger.Debug(configFile & " was copied to " & backupFile)
                Catch
                    _logger.Warn(configFile & " was not copied to " & backupFile)
                End Try

                'Originaldatei ändern 
                Dim systemElement As XmlElement = CType(document.DocumentElement.SelectSingleNode("/configuration/System"), XmlElement)
                ' Without a System element the file is still saved, but it is unchanged.
                If (systemElement IsNot Nothing) Then
                    systemElement.SetAttribute("ServicePort", value.ToString)
                Else
                    _logger.Warn("Originaldatei konnte nicht bearbeitet werden")
                End If

                'Originaldatei speichern und ERNEUT laden 
                Try
                    ' Reload is called only after Save succeeds.
                    document.Save(configFile)

                    'Zwischenspeicher löschen 
                    Reload()
                Catch
                    _logger.Warn("Configurationdatei " & configFile & " wurde nicht verändert")
                End Try
            Catch
                ' Any failure, such as malformed XML in Load, only logs here and is never passed
                ' on to the caller.
                _logger.Warn("Configurationdatei wurde nicht verändert")
            End Try
        End Set
    End Property
#End Region

End Class
