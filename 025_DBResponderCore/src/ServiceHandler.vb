Imports DBResponder.Contracts
Imports System.ServiceModel

''' <summary>
''' Implements IDBResponder by forwarding calls to a connector service at mConnectorAddress. Each
''' method that contacts the connector opens its own ConnectorProxy in a Using block, so no
''' connection outlives a call. Caught failures are turned into strings by the injected exception
''' handler instead of being thrown to the caller.
''' </summary>
Public Class ServiceHandler
    Implements IDBResponder

    ''' <summary>
    ''' Used only when mDebugMode is set.
    ''' </summary>
    Dim mLogger As log4net.ILog = log4net.LogManager.GetLogger(GetType(DBResponder.Core.ServiceHandler))

    Dim mConnectorAddress As Uri = Nothing
    ''' <summary>
    ''' The timeout and both size limits are passed unchanged to every ConnectorProxy this class
    ''' creates.
    ''' </summary>
    Dim mConnectorTimeOut As Integer = 500
    Dim mMaxBufferSize As Integer = 65536
    Dim mMaxReceivedMessageSize As Integer = 65536
    Dim mDebugMode As Boolean = False

    ''' <summary>
    ''' Receives caught exceptions; the string it returns becomes the result of the public method
    ''' that caught them.
    ''' </summary>
    Dim mExceptionHandlerCallBack As IDBResponder.ExceptionHandler = Nothing

    Public Sub New(ByVal exceptionHandler As IDBResponder.ExceptionHandler,
                   ByVal connectorAddress As Uri,
                   Optional connectorTimeOut As Integer = 500,
                   Optional maxBufferSize As Integer = 65536,
                   Optional maxReceivedMessageSize As Integer = 65536,
                   Optional debugMode As Boolean = False)
        ' Both the exception callback and the connector address are required; a null one raises
        ' NullReferenceException, which the catch rethrows unchanged, so construction fails. The
        ' numeric settings are stored without range checks.
        Try

            If exceptionHandler Is Nothing Then Throw New NullReferenceException("internal error")
            If connectorAddress Is Nothing Then Throw New NullReferenceException("address of host is null-reference")

            Me.mExceptionHandlerCallBack = exceptionHandler
            Me.mConnectorAddress = connectorAddress
            Me.mConnectorTimeOut = connectorTimeOut
            Me.mMaxBufferSize = maxBufferSize
            Me.mMaxReceivedMessageSize = maxReceivedMessageSize
            Me.mDebugMode = debugMode

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the current clock ticks written in base 36 through getNewtoBase, so the value uses
    ''' only 0-9 and A-Z and grows over time; a failure yields the callback's string instead.
    ''' </summary>
    Public Function GetLicenceNumber() As String Implements IDBResponder.GetLicenceNumber
        Dim result As String = String.Empty

        Try

            Dim tmplicenceNo As String = getNewtoBase(Now.Ticks, 36)

            If Me.mDebugMode Then Me.mLogger.DebugFormat("licence NO : {0}", tmplicenceNo)

            result = tmplicenceNo

        Catch ex As Exception
            result = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Request and Request2 differ only in WMIData. Passing String.Empty here makes HandleRequest
    ''' use connector function 3001, while a non-empty WMIData given to Request2 selects 3002.
    ''' </summary>
    Public Function Request(ByVal Type As Integer, ByVal TargetID As String, ByVal Data As String) As String Implements IDBResponder.Request
        Dim methodResult As String = String.Empty
        Try

            Dim responseSTR As String = Me.HandleRequest(Type, TargetID, Data, String.Empty)
            methodResult = responseSTR
        Catch ex As Exception
            methodResult = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try

        Return methodResult
    End Function

    Public Function Request2(ByVal Type As Integer, ByVal TargetID As String, ByVal Data As String, ByVal WMIData As String) As String Implements IDBResponder.Request2
        Dim methodResult As String = String.Empty
        Try

            Dim responseSTR As String = Me.HandleRequest(Type, TargetID, Data, WMIData)
            methodResult = responseSTR
        Catch ex As Exception
            methodResult = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try

        Return methodResult
    End Function

    ''' <summary>
    ''' Response and Response2 both go through GetResponse. The Long in Response2 is converted
    ''' implicitly to its decimal text, so 42 and "42" send the same request.
    ''' </summary>
    Public Function Response(ByVal RequestID As String) As String Implements IDBResponder.Response
        Dim methodResult As String = String.Empty
        Try
            Dim responseSTR As String = Me.GetResponse(RequestID, getUserIdentity)
            methodResult = responseSTR
        Catch ex As Exception
            methodResult = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try

        Return methodResult
    End Function

    Public Function Response2(ByVal RequestID As Long) As String Implements IDBResponder.Response2
        Dim methodResult As String = String.Empty
        Try
            Dim responseSTR As String = Me.GetResponse(RequestID, getUserIdentity)
            methodResult = responseSTR
        Catch ex As Exception
            methodResult = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try

        Return methodResult
    End Function

    ''' <summary>
    ''' listen methode for message from other services
    ''' </summary>
    ''' <param name="Type">reserved for future usage</param>
    ''' <param name="Data">message</param>
    ''' <remarks>no authendication-checking will take place while using this methode,</remarks>
    Public Function SendMessage(ByVal Type As Integer, ByVal Data As String) As String Implements IDBResponder.SendMessage
        Dim methodResult As String = String.Empty

        Try
            ' A fresh proxy serves each call, and Using disposes it even when SendMessage throws.
            ' On success the result is always String.Empty, so any other result comes from the
            ' exception callback.
            Using wcfConnector As New ConnectorProxy(Me.mConnectorAddress, AddressOf Me.HandleExceptions, Me.mConnectorTimeOut, Me.mMaxBufferSize, Me.mMaxReceivedMessageSize)

                wcfConnector.SendMessage(Type, Data)
                methodResult = String.Empty

            End Using
        Catch ex As Exception
            methodResult = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try
        Return methodResult
    End Function

    ''' <summary>
    ''' Handles SendRequest type 0, treating Data as a user name compared case-insensitively. For
    ''' "none" it asks the connector for function 3000 with empty data; an empty or "#sql-error"
    ''' reply is returned untouched, and any other reply becomes "&lt;caller address&gt; Date is
    ''' &lt;reply&gt;". Any other name returns only the caller's address from getUserIdentity,
    ''' without contacting the connector. A null name throws, and the catch in SendRequest routes
    ''' that to the callback.
    ''' </summary>
    Private Function ExecuteLicence(ByVal serviceProxy As ConnectorProxy, ByVal UserName As String) As String
        Dim methodResult As String
        Select Case UserName.ToLower
            Case "none"
                Dim dateStr As String = CType(serviceProxy.SendRequest(3000, String.Empty), String)
                If String.IsNullOrEmpty(dateStr) Or dateStr.Contains("#sql-error") Then
                    methodResult = dateStr
                Else
                    methodResult = String.Format("{0} Date is {1}", Me.getUserIdentity, dateStr)
                End If

            Case Else
                methodResult = String.Format("{0}", Me.getUserIdentity)
        End Select
        Return methodResult
    End Function

    ''' <summary>
    ''' communication with DB resources via wcf
    ''' </summary>
    Public Function SendRequest(ByVal Type As Integer, ByVal Data As String) As String Implements IDBResponder.SendRequest

        Dim methodResult As String = String.Empty
        Try
            Using wcfConnector As New ConnectorProxy(Me.mConnectorAddress, AddressOf Me.HandleExceptions, Me.mConnectorTimeOut, Me.mMaxBufferSize, Me.mMaxReceivedMessageSize)

                ' Type 0 is answered by ExecuteLicence using this same proxy; every other type
                ' goes straight to the connector with Data unchanged.
                If Type = 0 Then
                    methodResult = Me.ExecuteLicence(wcfConnector, Data)

                Else
                    methodResult = CType(wcfConnector.SendRequest(Type, Data), String)

                End If
            End Using
        Catch ex As Exception
            methodResult = Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try
        Return methodResult
    End Function

    Public Sub SetRequestTimeOut(ByVal MilliSeconds As Integer) Implements IDBResponder.SetRequestTimeOut

    End Sub

    ''' <summary>
    ''' The handler holds no binding: each forwarded call opens its own connector client.
    ''' </summary>
    Public ReadOnly Property Binding As Channels.Binding Implements IDBResponder.Binding
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MaxBufferSize As Integer Implements IDBResponder.MaxBufferSize
        Get
            Return Me.mMaxBufferSize
        End Get
    End Property

    Public ReadOnly Property MaxReceivedMessageSize As Integer Implements IDBResponder.MaxReceivedMessageSize
        Get
            Return Me.mMaxReceivedMessageSize
        End Get
    End Property

    ''' <summary>
    ''' Converts a non-negative number to text in the given base, taking the lowest digit on each
    ''' pass and prepending it. Remainders 0-9 become digits, 10-35 become 'A'-'Z' (Chr 65-90), and
    ''' 36-61 become 'a'-'z' (Chr 97-122). Example, 71 in base 36: remainder 35 gives "Z", then
    ''' 71-35=36 and 36/36=1; remainder 1 gives "1Z", then 1-1=0 ends the loop. Zero gives "0".
    ''' </summary>
    Private Shared Function getNewtoBase(ByVal num As Long, ByVal base As Integer) As String
        Dim remainder As Decimal
        Dim rs As Decimal

        'Se espera un numero entero como mínimo 2 y máximo 62
        getNewtoBase = String.Empty

        Dim resultado As String = String.Empty
        rs = num
        Try
            ' A base outside 2..62 jumps past the assignment below, so the function returns
            ' String.Empty.
            If base > 62 Or base < 2 Then GoTo out
            Do
                remainder = Decimal.Remainder(rs, base)
                Select Case remainder
                    Case 0 To 9
                        resultado = CStr(remainder) & resultado
                    Case 10 To 35
                        resultado = CStr(Chr(55 + Convert.ToInt16(remainder))) & resultado
                    Case Else
                        resultado = CStr(Chr(61 + Convert.ToInt16(remainder))) & resultado
                End Select
                ' Subtracting the remainder first makes rs an exact multiple of base, so the
                ' division below yields a whole number.
                rs -= remainder

                If rs = 0 Then
                    Exit Do
                End If
                rs = Convert.ToDecimal(rs / base)
            Loop

            getNewtoBase = resultado
        Catch
            Throw
        End Try
out:
    End Function

    ''' <summary>
    ''' Returns the last nine digits of the 100-nanosecond ticks elapsed since local midnight.
    ''' </summary>
    Private Function getUsername() As String

        Dim methodResult As String

        Try
            Dim today As DateTime = New DateTime(Now.Year, Now.Month, Now.Day)
            Dim thisTime As DateTime = DateTime.Now
            methodResult = Right((thisTime.Ticks - today.Ticks).ToString, 9)
        Catch
            Throw
        End Try
        Return methodResult

    End Function

    ''' <summary>
    ''' Returns the caller's remote address as WCF sees it. Outside a service operation
    ''' OperationContext.Current is Nothing, and the result is "none". If the message carries no
    ''' remote endpoint property, the exception goes to the callback, whose return value is ignored,
    ''' and "none" is still returned.
    ''' </summary>
    Private Function getUserIdentity() As String

        Dim methodResult As String
        Dim userName As String = "none"

        Try
            Dim oprContext As System.ServiceModel.OperationContext
            oprContext = System.ServiceModel.OperationContext.Current
            If Not oprContext Is Nothing Then
                Dim msgProperties As System.ServiceModel.Channels.MessageProperties = oprContext.IncomingMessageProperties
                Dim endPointProperty As System.ServiceModel.Channels.RemoteEndpointMessageProperty = TryCast(msgProperties(System.ServiceModel.Channels.RemoteEndpointMessageProperty.Name), System.ServiceModel.Channels.RemoteEndpointMessageProperty)
                userName = endPointProperty.Address
            End If
        Catch ex As Exception
            Me.mExceptionHandlerCallBack.Invoke(ex)
        End Try
        methodResult = userName
        Return methodResult

    End Function

    Private Function HandleRequest(ByVal requestID As String, ByVal targetID As String, ByVal Data As String, ByVal WMIData As String) As String
        Dim result As String

        Try
            Dim requestFunction As Integer
            Dim message As String
            Dim responseSTR As String

            If Data.StartsWith("#w", StringComparison.Ordinal) Then
            End If

            If targetID = String.Empty Then targetID = "none"

            requestFunction = CInt(IIf(String.IsNullOrEmpty(WMIData), 3001, 3002))
            responseSTR = String.Empty

            ' Colons in the address become "@", so an IPv6 caller such as "::1" is sent as "@@1".
            Dim currentuser As String = Me.getUserIdentity.Replace(":"c, "@"c)

            message = requestID.ToString & "|" & targetID & "|" & currentuser & "|" & Data & "|" & WMIData

            Using wcfConnector As New ConnectorProxy(Me.mConnectorAddress, AddressOf Me.HandleExceptions, Me.mConnectorTimeOut, Me.mMaxBufferSize, Me.mMaxReceivedMessageSize)

                responseSTR = CType(wcfConnector.SendRequest(requestFunction, message), String)

            End Using

            If Me.mDebugMode Then
                Me.mLogger.Info(String.Format("command [{0}], info [{1}]", requestID, message))
                Me.mLogger.Debug(String.Format("received data [{0}]", responseSTR))
            End If


            result = responseSTR
        Catch ex As Exception
            result = "#sql-error" & ex.Message
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Fetches a reply through connector function 3003. An error reply is decoded and returned with
    ''' its marker. For an ID such as "a|b", "|" plus getUserByExternalID of the second field is
    ''' appended: "42|none" appends the daily token, and "42|abc" appends "abc". Exceptions yield
    ''' "#sql-error", the message, " - " and any reply already received.
    ''' </summary>
    Private Function GetResponse(ByVal RequestID As String, ByVal UserName As String) As String
        Dim result As String
        Dim responseSTR As String = String.Empty
        Try

            Using wcfConnector As New ConnectorProxy(Me.mConnectorAddress, AddressOf Me.HandleExceptions, Me.mConnectorTimeOut, Me.mMaxBufferSize, Me.mMaxReceivedMessageSize)

                responseSTR = CType(wcfConnector.SendRequest(3003, RequestID), String)

            End Using

            If Not String.IsNullOrEmpty(responseSTR) Then
                If InStr(responseSTR, "#sql-error") > 0 Then
                    ' The 10 skipped characters are the length of "#sql-error", so the marker must
                    ' open the reply. The remaining text is read as Base64 and decoded with the
                    ' system default encoding.
                    responseSTR = "#sql-error" & System.Text.Encoding.Default.GetString(Convert.FromBase64String(responseSTR.Substring(10, responseSTR.Length - 10)))
                    If Me.mDebugMode Then Me.mLogger.Error(responseSTR)
                    Return responseSTR

                End If
                If InStr(RequestID, "|") > 0 Then
                    Dim targetID As String = RequestID.Split("|"c)(1)
                    Dim userByTargetID As String = Me.getUserByExternalID(targetID)
                    result = responseSTR & "|" & userByTargetID
                Else
                    result = responseSTR
                End If
            Else
                result = responseSTR
            End If

        Catch ex As Exception
            result = "#sql-error" & ex.Message & " - " & responseSTR
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Any ID other than "none" (case-insensitive) is returned unchanged. For "none", today's date
    ''' as yyyyMMdd is hashed and Base64-encoded, then joined with "#" and the date. That text is
    ''' encrypted and Base64-encoded again through the Security provider, so the token changes from
    ''' one calendar day to the next.
    ''' </summary>
    Private Function getUserByExternalID(ByVal requestID As String) As String
        Dim result As String

        If requestID.ToLower = "none" Then

            Dim securityProvider As New Security.Security
            Dim dateSTR As String = Now.ToString("yyyyMMdd")
            Dim hashSTR As String = securityProvider.ToBase64(securityProvider.GetHash(dateSTR))
            Dim fullHash As String = securityProvider.ToBase64(securityProvider.EncryptData(securityProvider.GetBytes(hashSTR & "#" & dateSTR), "ENCRYPTION_KEY_PLACEHOLDER"))

            result = fullHash

        Else
            result = requestID

        End If
        Return result
    End Function

    ''' <summary>
    ''' Given to each ConnectorProxy as its error callback; it forwards to the injected handler and
    ''' discards the string that handler returns.
    ''' </summary>
    Private Sub HandleExceptions(ByVal ex As Exception)

        Me.mExceptionHandlerCallBack.Invoke(ex)

    End Sub

End Class
