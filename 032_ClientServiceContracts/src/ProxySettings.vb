' Holds proxy and service connection settings and turns them into, and back from, Base64 text of
' BinaryFormatter output. Assigning ProxyUrl also tries to fill HostName and Port from the parsed
' address. Deserialize admits only the ProxySettings type through a private binder. While it runs,
' it hooks AppDomain assembly resolution so that a request for a fully qualified assembly can be
' retried by simple name.
Option Strict On
Option Explicit On


Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

''' <summary>
''' Represents a class containing proxy propertyes
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class ProxySettings
  Implements IProxySettings

  Private _ProxyUrl As String = String.Empty
  Private _HostName As String = String.Empty
  ''' <summary>
  ''' Port starts at 80 and HostName empty; a ProxyUrl that parses replaces both, and one that does
  ''' not leaves them as they were.
  ''' </summary>
  Private _Port As Integer = 80

  Property ProxyUrl() As String Implements IProxySettings.ProxyUrl
    Get
      Return _ProxyUrl
    End Get
    Set(ByVal value As String)
      _ProxyUrl = value
      ' Any failure while building exUri or reading its Host and Port is swallowed, so every
      ' string is stored as ProxyUrl.
      Try
        Dim uri = New exUri(value)
        _HostName = uri.Host
        _Port = uri.Port
      Catch
      End Try
    End Set
  End Property

  Property HostName() As String Implements IProxySettings.HostName
    Get
      Return _HostName
    End Get
    Set(ByVal value As String)
      ' A direct assignment lasts only until a later ProxyUrl that parses overwrites it.
      _HostName = value
    End Set
  End Property

  Property Port() As Integer Implements IProxySettings.Port
    Get
      Return _Port
    End Get
    Set(ByVal value As Integer)
      _Port = value
    End Set
  End Property

  Private _UseDefaultCredentials As Boolean
  Property UseDefaultCredentials() As Boolean Implements IProxySettings.UseDefaultCredentials
    Get
      Return _UseDefaultCredentials
    End Get
    Set(ByVal value As Boolean)
      _UseDefaultCredentials = value
    End Set
  End Property

  Private _UseProxyCredentials As Boolean
  Property UseProxyCredantials() As Boolean Implements IProxySettings.UseProxyCredantials
    Get
      Return _UseProxyCredentials
    End Get
    Set(ByVal value As Boolean)
      _UseProxyCredentials = value
    End Set
  End Property

  Private _DomainName As String
  Property DomainName() As String Implements IProxySettings.DomainName
    Get
      Return _DomainName
    End Get
    Set(ByVal value As String)
      _DomainName = value
    End Set
  End Property

  Private _UserName As String
  Property UserName() As String Implements IProxySettings.UserName
    Get
      Return _UserName
    End Get
    Set(ByVal value As String)
      _UserName = value
    End Set
  End Property

  Private _PassWord As String
  Property PassWord() As String Implements IProxySettings.PassWord
    Get
      Return _PassWord
    End Get
    Set(ByVal value As String)

      _PassWord = value
    End Set
  End Property

  Private _Version As String
  Property Version() As String Implements IProxySettings.Version
    Get
      Return _Version
    End Get
    Set(ByVal value As String)
      _Version = value
    End Set
  End Property

  Private _ServiceUrl As String
  Property ServiceUrl() As String Implements IProxySettings.ServiceUrl
    Get
      Return _ServiceUrl
    End Get
    Set(ByVal value As String)
      _ServiceUrl = value
    End Set
  End Property


  Private _ServiceName As String
  Property ServiceName() As String Implements IProxySettings.ServiceName
    Get
      Return _ServiceName
    End Get
    Set(ByVal value As String)
      _ServiceName = value
    End Set
  End Property


  Private _ServicePort As Integer
  Property ServicePort() As Integer Implements IProxySettings.ServicePort
    Get
      Return _ServicePort
    End Get
    Set(ByVal value As Integer)
      _ServicePort = value
    End Set
  End Property

  Private _CryptKey As String
  Property CryptKey() As String Implements IProxySettings.CryptKey
    Get
      Return _CryptKey
    End Get
    Set(ByVal value As String)
      _CryptKey = value
    End Set
  End Property

  Private _WillSave As Boolean
  Property WillSave() As Boolean Implements IProxySettings.WillSave
    Get
      Return _WillSave
    End Get
    Set(ByVal value As Boolean)
      _WillSave = value
    End Set
  End Property


  ''' <summary>
  ''' Serializes this object to a  base 64 string
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>To store proxy settings under Custom Actions</remarks>
  Public Function Serialize() As String Implements IProxySettings.Serialize
    ' BinaryFormatter writes every field of this Serializable class, including the credentials and
    ' CryptKey, and the bytes become Base64 text; the Catch only rethrows, so errors reach the
    ' caller unchanged.
    Try
      Using stream = New MemoryStream()
        Dim bf As BinaryFormatter = New BinaryFormatter()
        bf.Serialize(stream, Me)
        Return System.Convert.ToBase64String(stream.ToArray())
      End Using
    Catch
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Only allows the ProxySettings type to be rebuilt from serialized data
  ''' </summary>
  Private NotInheritable Class ProxySettingsBinder
    Inherits SerializationBinder

    ''' <summary>
    ''' Called for each type named in the stream; only the exact full name of ProxySettings binds,
    ''' and any other name stops deserialization with a SerializationException. The assembly name is
    ''' ignored, so data written by a differently named assembly still binds.
    ''' </summary>
    Public Overrides Function BindToType(ByVal asmName As String, ByVal typeName As String) As Type
      If typeName = GetType(ProxySettings).FullName Then
        Return GetType(ProxySettings)
      End If
      Throw New SerializationException("Unexpected type in proxy settings data: " & typeName)
    End Function
  End Class

  ''' <summary>
  ''' deGuard serializes Deserialize calls, so the process-wide AssemblyResolve handler is always
  ''' added and removed as a matched pair.
  ''' </summary>
  Private Shared ReadOnly deGuard As New Object
  Private Shared Function deBinary_AssemblyResolve(ByVal caller As Object, ByVal e As ResolveEventArgs) As System.Reflection.Assembly
    ' When e.Name carries version or culture details, its simple name differs and the load is
    ' retried by simple name alone; that retry raises this event again with a plain name, which
    ' returns Nothing and ends the loop.
    Dim asmName As AssemblyName = New AssemblyName(e.Name)
    If asmName.Name = e.Name Then
      Return Nothing
    End If
    Return DirectCast(caller, AppDomain).Load(asmName.Name)
  End Function
  Private Shared Function deBinary_Deserialize(ByVal bf As BinaryFormatter, ByVal stream As Stream) As Object
    SyncLock deGuard
      AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf deBinary_AssemblyResolve
      Try
        ' Finally removes the handler even when deserialization throws, so it stays attached only
        ' for this call.
        Return bf.Deserialize(stream)
      Finally
        RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf deBinary_AssemblyResolve
      End Try
    End SyncLock
  End Function

  ''' <summary>
  ''' Create a proxySettings object from a base64 string
  ''' </summary>
  ''' <param name="serStr"></param>
  ''' <returns></returns>
  ''' <remarks>To rebuild proxy settings object</remarks>
  Public Shared Function Deserialize(ByVal serStr As String) As ProxySettings

    Try

      Using stream = New MemoryStream()
        ' Text that is not valid Base64 throws here, and the Catch rethrows it unchanged.
        Dim data As Byte() = Convert.FromBase64String(serStr)
        stream.Write(data, 0, data.Length)
        Dim bf As BinaryFormatter = New BinaryFormatter()
        bf.Binder = New ProxySettingsBinder()
        ' Writing the bytes leaves the position at the end, so it must go back to 0 or the
        ' formatter would find no data.
        stream.Position = 0
        Return CType(deBinary_Deserialize(bf, stream), ProxySettings)
      End Using
    Catch
      Throw
    End Try
  End Function

  Private disposedValue As Boolean ' To detect redundant calls


  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
    End If
    ' Dispose holds nothing to release; it only records that it ran.
    Me.disposedValue = True
  End Sub

End Class
