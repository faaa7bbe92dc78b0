Option Explicit On

Imports ConfigReader.Contracts

''' <summary>
''' This class implements ISettings and is the base class for all Settings. 
''' </summary>
''' <remarks></remarks>
Public MustInherit Class BaseSettings : Implements ISettings

  ''' <summary>
  ''' ConfigReader for Reading Settings
  ''' </summary>
  ''' <remarks></remarks>
  Protected _ConfigReader As IConfigReader = Nothing

  ''' <summary>
  ''' Egt a named Setting Value
  ''' </summary>
  ''' <param name="PropertyName"></param>
  ''' <param name="DefaultValue"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetValue(ByVal PropertyName As String, ByVal DefaultValue As String) As Object Implements ISettings.GetValue
    ' Reads always come from the "Worker" section. Every failure, including a missing
    ' _ConfigReader, returns DefaultValue, so callers cannot tell a missing key from a read
    ' error.
    Try
      Return _ConfigReader.GetValue("Worker", PropertyName, DefaultValue)
    Catch
      Return DefaultValue
    End Try
  End Function

  ''' <summary>
  ''' Reload Settins From the Config File
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Reload() Implements ISettings.Reload
    ' A missing _ConfigReader or a failed reload throws here. AfterReload is raised only after
    ' the reload succeeds.
    _ConfigReader.Reload()
    RaiseEvent AfterReload()
  End Sub

  ''' <summary>
  ''' Event called after settings are reloaded
  ''' </summary>
  ''' <remarks></remarks>
  Public Event AfterReload As ISettings.AfterReloadEventHandler Implements ISettings.AfterReload


  ''' <summary>
  ''' Service Name used by worker
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property ServiceName() As String Implements ISettings.ServiceName
    Get
      ' Returns an empty string when the key is missing or unreadable. The Object result is
      ' converted to String implicitly because this file does not turn on Option Strict.
      Return GetValue("ServiceName", String.Empty)
    End Get
  End Property

  ''' <summary>
  ''' Service Port used by worker
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public MustOverride Property ServicePort() As Integer Implements ISettings.ServicePort

End Class
