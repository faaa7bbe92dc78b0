Imports System.Runtime.InteropServices.Marshal
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Runtime.Remoting
Imports System.IO
Imports TCPIPConnector.Contracts
Imports System.Runtime.InteropServices

''' <summary>
''' Client control
''' </summary>
<ComClass(Client.ClassId, Client.InterfaceId, Client.EventsId)>
Public Class Client
  Implements IClient

  ''' <summary>
  ''' These GUIDs identify the class to COM hosts, so changing them breaks existing registrations.
  ''' </summary>
  Public Const ClassId As String = "49642B2E-A4C1-47B4-9C23-2C0AD73B5A4B"
  Public Const InterfaceId As String = "1F50CDC4-BBCB-4A63-91BD-B594E6900B1F"
  Public Const EventsId As String = "80C12C01-FC87-469A-81FD-539EEDFE8BD1"

#Region "Add-Ons : Optional"
  Private _hostAddress As String = String.Empty
  Private _port As Integer = 0
  Private _timeOut As Integer = 0
  Private _readTimeOut As Integer = -1
  Private disposedValue As Boolean

  ''' <summary>
  ''' Set the TCP server to connect to
  ''' </summary>
  ''' <param name="port">Port on the server to connect to</param>
  ''' <param name="hostAddress">Host addresss to connect to. Defaults to local machine if not supplied or blank</param>
  ''' <param name="timeOut">How long should we wait for the connection</param>
  ''' <param name="readTimeout">Read timeout waiting for reply message</param>
  <ComVisible(True)>
  Public Sub Connect(ByVal port As Integer, Optional ByVal hostAddress As String = "", Optional ByVal timeOut As Integer = 0, Optional ByVal readTimeout As Integer = -1) Implements IClient.Connect
	' Only stores settings. Nothing is checked or contacted until a message is sent.
	_port = port
	_hostAddress = hostAddress
    _timeOut = timeOut
    _readTimeOut = readTimeout
  End Sub

  ''' <summary>
  ''' Send a message without waiting for a reply
  ''' </summary>
  ''' <param name="type">Message type to use</param>
  ''' <param name="data">Message data to pass to server</param>
  <ComVisible(True)>
  Public Sub SendMessage(ByVal type As Integer, ByVal data As String) Implements IClient.SendMessage
    Try
      SendDataNoRead(type, data)
    Catch
      ' A bare Throw keeps the original stack trace.
      Throw 'Bubble
    End Try
  End Sub

  ''' <summary>
  ''' Send a message without reading a message back - use this one if your sending loads of messages, and you don't care about the reply
  ''' </summary>
  ''' <param name="type">Message type to use</param>
  ''' <param name="data">Message data to pass to server</param>
  Private Sub SendDataNoRead(ByVal type As Integer, ByVal data As String)
    Try

      ' Every message opens and closes its own connection, and nothing is kept between calls.
      Using _client As New TcpClient
        ' Only positive values, in milliseconds, replace the client's defaults. Zero or negative
        ' leaves them unchanged.
        If _timeOut > 0 Then
          _client.SendTimeout = _timeOut
          _client.ReceiveTimeout = _timeOut
        End If

        ' VB compares Nothing as equal to an empty string, so a null host also goes to loopback.
        If _hostAddress = String.Empty Then
          _client.Connect(IPAddress.Loopback, _port)
        Else
          _client.Connect(_hostAddress, _port)
        End If

        Using _stream As System.Net.Sockets.NetworkStream = _client.GetStream()
          If _stream.CanWrite Then
            Using writer As New StreamWriter(_stream)
              ' The wire format is the type, six dollar signs, the data, then a line break. For
              ' example, type 5 with data "abc" sends "5$$$$$$abc" plus a newline. A line break
              ' inside data splits the message.
              writer.WriteLine(type.ToString + "$$$$$$" + data)
              writer.Flush()
            End Using
          Else
            Throw New ApplicationException("Can't write data to stream to server, on connection")
          End If
        End Using
      End Using
    Catch
      Throw 'Bubble
    End Try
  End Sub

  ''' <summary>
  ''' Send a message and wait for a reply after sending
  ''' </summary>
  ''' <param name="type">Message type to use</param>
  ''' <param name="data">Message data to pass to server</param>
  <ComVisible(True)>
  Public Function SendRequest(ByVal type As Integer, ByVal data As String) As String Implements IClient.SendRequest
    Try
      Return SendDataAndRead(type, data)
    Catch
      Throw
    End Try
  End Function

  Private Function SendDataAndRead(ByVal type As Integer, ByVal data As String) As String
    Try

      Using _client As New TcpClient
        If _timeOut > 0 Then
          _client.SendTimeout = _timeOut
          _client.ReceiveTimeout = _timeOut
        End If

        If _hostAddress = String.Empty Then
          _client.Connect(IPAddress.Loopback, _port)
        Else
          _client.Connect(_hostAddress, _port)
        End If

        Using _stream As NetworkStream = _client.GetStream()
          ' NetworkStream accepts only a positive millisecond value or -1 (Timeout.Infinite),
          ' and 0 throws ArgumentOutOfRangeException. The default of -1 waits for the reply
          ' without limit.
          _stream.ReadTimeout = _readTimeOut
          If _stream.CanWrite Then
            Using writer As New StreamWriter(_stream)
              writer.WriteLine(type.ToString + "$$$$$$" + data)
              writer.Flush()
              If _stream.CanRead Then
                Using reader As New StreamReader(_stream)
                  ' Returns the first reply line without its terminator, or Nothing if the
                  ' server closes without sending one.
                  Return reader.ReadLine()
                End Using
              Else
                Throw New ApplicationException("Can't write data to stream on host/port")
              End If
            End Using
          Else
            Throw New ApplicationException("Can't write data to stream to server, on connection")
          End If
        End Using
      End Using
    Catch
      Throw
    End Try
  End Function

#End Region

#Region "IDisposable Support"
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' There is nothing to release, since each send disposes its own connection.
    If Not disposedValue Then
  
    End If
    disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IClient.Dispose, IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#Region "Console Helpers"

  Private Sub Print(ByVal message As String)
    Print(message, String.Empty, 500)
  End Sub

  Private Sub Print(ByVal message As String, ByVal status As String)
    Print(message, status, 500)
  End Sub

  Private Sub Print(ByVal message As String, ByVal status As String, ByVal maxStatusLength As Integer)
    Dim displayString As String
    If status IsNot Nothing And message IsNot Nothing Then
      If status.Length > maxStatusLength Then
        ' With the default limit of 500, a 600-character status prints its first 500 characters
        ' followed by "[TRUNCATED]".
        status = status.Substring(0, maxStatusLength) + "[TRUNCATED]"
      End If
      displayString = DateTime.Now.ToString("dd-MMM-yyyy HH:mm:ss") + " " + message + ":" + status
    Else
      displayString = "ERROR: message or status is null"
    End If
    Console.WriteLine(displayString)
  End Sub

#End Region


End Class
