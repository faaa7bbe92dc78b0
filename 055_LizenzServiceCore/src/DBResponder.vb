Imports System.ServiceModel
Imports log4net
Imports LizenzService.Contracts
Imports ObjectFactory.Contracts
Imports ConfigReader.Contracts
Imports ttActivator.Contracts
Imports ttActivator.Activator
Imports TCPIPConnector

''' <summary>
''' Represents the request responder
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Single)>
Public Class DBResponder
    Implements LizenzService.Contracts.IDBResponder


    Private tObjectFactory As IObjectFactory = Nothing

    Private ThokenServiceSecret As String = "@ThuringiaTravelAreaStartupCommunity"

    Private tSQLConnectionTimeOut As Integer = 2000
    Private tSQLconnectionString As String = ""
    Private tSLQProzedur As String = ""

    Private tSocketPort As Integer = 8000

    Private Log As ILog = LogManager.GetLogger(GetType(DBResponder))

    Private tConfigReader As IConfigReader = Nothing
    Private Crypter As IActivator = Nothing

    Public Sub New(ByVal factory As IObjectFactory)
        Try
            tObjectFactory = factory
            tConfigReader = tObjectFactory.Resolve(Of IConfigReader)("ttLSConfig")

            Integer.TryParse(tConfigReader.GetValue("LSConfig", "Connection_Timeout", "2000"), tSQLConnectionTimeOut)

            tSQLconnectionString = tConfigReader.GetValue("LSConfig", "Connection_String", "")
            tSLQProzedur = tConfigReader.GetValue("LSConfig", "Procedure", "")
            Integer.TryParse(tConfigReader.GetValue("LSConfig", "SocketPort", "8000"), tSocketPort)

            Crypter = New Activator(ThokenServiceSecret)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' sets the request timeout
    ''' </summary>
    ''' <param name="MilliSeconds">timeout in milliseconds</param>
    Public Sub SetRequestTimeOut(ByVal MilliSeconds As Integer) Implements IDBResponder.SetRequestTimeOut
        tSQLConnectionTimeOut = MilliSeconds
    End Sub

    Private Function GetRemoteAddress() As String
        Try
            Dim endpoint As Channels.RemoteEndpointMessageProperty = CType(OperationContext.Current.IncomingMessageProperties(Channels.RemoteEndpointMessageProperty.Name), Channels.RemoteEndpointMessageProperty)
            Return endpoint.Address
        Catch
            Return "unknown"
        End Try
    End Function
    ''' <summary>
    ''' Request a Lizenz number
    ''' </summary>
    Public Function GetLicenceNumber() As String Implements IDBResponder.GetLicenceNumber

        Try
            'Generate unique licenz
            Dim CreateLizenz = Crypter.Crypt.NumToAlpha(Now.Ticks, 36)

            Log.Debug("Request from " & GetRemoteAddress() & ", Licence Number:" & CreateLizenz)

            Return CreateLizenz
        Catch ex As Exception
            Log.Error("Request from " & GetRemoteAddress() & ", Error:" & ex.Message, ex)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Executes a stored procedure in MSSQL
    ''' </summary>
    ''' <param name="Type">Type of the request</param>
    ''' <param name="TargetID">SubID for the request</param>
    ''' <param name="Data">String based data for the function</param>
    ''' <returns>ID of the request (can be used as polling for callback)</returns>

    Public Function Request(ByVal Type As Integer, ByVal TargetID As String, ByVal Data As String) As String Implements IDBResponder.Request
        Try

            Using LActivator As New ActivatorConnection(Crypter, tSQLConnectionTimeOut, tSQLconnectionString, tSLQProzedur, tSocketPort)
                Dim ClientAddress As String = GetRemoteAddress()
                Request = LActivator.SendCommand(CStr(Type), TargetID, ClientAddress, Data, String.Empty)
            End Using

        Catch ex As Exception

            Log.Error("Request from " & GetRemoteAddress() & ", Error:" & ex.Message, ex)

            Return "ERR:" & Crypter.String2Hex(ex.StackTrace.ToString)
        End Try

    End Function


    Public Function Request2(ByVal Type As Integer, ByVal TargetID As String, ByVal Data As String, ByVal WMIData As String) As String Implements IDBResponder.Request2
        Try

            Using LActivator As New ActivatorConnection(Crypter, tSQLConnectionTimeOut, tSQLconnectionString, tSLQProzedur, tSocketPort)
                Request2 = LActivator.SendCommand(CStr(Type), TargetID, GetRemoteAddress(), Data, WMIData)
            End Using

        Catch ex As Exception

            Log.Error("Request from " & GetRemoteAddress() & ", Error:" & ex.Message, ex)

            Return "ERR:" & Crypter.String2Hex(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Response for a given request (pre June 2015)
    ''' </summary>
    ''' <param name="RequestID">ID of the request</param>
    ''' <returns>Response of the request (ERR/OK/expired)</returns>

    Public Function Response(ByVal RequestID As String) As String Implements IDBResponder.Response
        Try

            Using LActivator As New ActivatorConnection(Crypter, tSQLConnectionTimeOut, tSQLconnectionString, tSLQProzedur, tSocketPort)
                Response = LActivator.FetchDocument(RequestID, GetRemoteAddress)
            End Using

        Catch ex As Exception
            Log.Error("Request from " & GetRemoteAddress() & ", Error:" & ex.Message, ex)

            Return "ERR:" & Crypter.String2Hex(ex.StackTrace.ToString)
        End Try

    End Function



    ''' <summary>
    ''' Response for a given request (after June 2015)
    ''' </summary>
    ''' <param name="RequestID">ID of the request</param>
    ''' <returns>Response of the request (ERR/OK/expired)</returns>
    Public Function Response2(ByVal RequestID As Int64) As String Implements IDBResponder.Response2
        Try

            Using LActivator As New ActivatorConnection(Crypter, tSQLConnectionTimeOut, tSQLconnectionString, tSLQProzedur, tSocketPort)
                Response2 = LActivator.FetchDocument(RequestID.ToString, GetRemoteAddress)
            End Using

        Catch ex As Exception
            Log.Error("Request from " & GetRemoteAddress() & ", Error:" & ex.Message, ex)

            Return "ERR:" & Crypter.String2Hex(ex.StackTrace.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Send a message to the local TCPIPService of the DB
    ''' </summary>
    ''' <param name="Type">Type of the message</param>
    ''' <param name="Data">Raw String encoded data for the message</param>
    Public Function SendMessage(ByVal Type As Integer, ByVal Data As String) As String Implements IDBResponder.SendMessage
        Try
            Using LActivator As New Client
                'Connect the WS to the DB Service/Server
                LActivator.Connect(tSocketPort, tSLQProzedur, tSQLConnectionTimeOut, -1)
                Log.Debug("Request from " & GetRemoteAddress() & ", SendMessage Type: " & Type.ToString)
                LActivator.SendMessage(Type, Data)
                Return String.Empty
            End Using

        Catch ex As Exception
            Log.Error("Request from " & GetRemoteAddress() & ", Error:" & ex.Message, ex)

            Return "ERR:" & Crypter.String2Hex(ex.StackTrace.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Send a message to the local TCPIPService of the DB and wait for the response
    ''' </summary>
    ''' <param name="Type">Type of the message</param>
    ''' <param name="Data">Raw String encoded data for the message</param>
    Public Function SendRequest(ByVal Type As Integer, ByVal Data As String) As String Implements IDBResponder.SendRequest
        Try
            Using LActivator As New Client
                'Connect the WS to the DB Service/Server
                LActivator.Connect(tSocketPort, tSLQProzedur, tSQLConnectionTimeOut, -1)
                Log.Debug("Request from " & GetRemoteAddress() & ", SendRequest Type: " & Type.ToString)
                Return LActivator.SendRequest(Type, Data)
            End Using
        Catch ex As Exception
            Log.Error(ex.Message, ex)
            Return "ERR:" & Crypter.String2Hex(ex.StackTrace.ToString)
        End Try
    End Function

End Class
