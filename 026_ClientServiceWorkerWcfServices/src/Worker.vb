Imports System.ServiceModel
Imports System.Xml

''' <summary>
''' Plugin worker that relays client-service messages to a remote WCF responder and also maintains
''' proxy settings in its own worker config file. The host drives it through RunBeforeInit (logger,
''' security service, config file, settings, WCF client), Initialize (name, type, core service,
''' reload handler) and RunAfterInit (optional verification send, then sets _IsInit). DoWork rejects
''' every message until _IsInit has been set by RunAfterInit.
''' </summary>
Public Class Worker
    Inherits ClientService.Contracts.BaseWorker

    Private _securityService As Security.Contracts.ISecurity = Nothing
    Private _coreService As ClientService.Contracts.ICore = Nothing
    Private _globalSettings As ClientService.Contracts.ISettings = Nothing
    Private _initConfigFile As System.IO.FileInfo = Nothing
    ''' <summary>
    ''' Built in RunBeforeInit from the worker config file; it supplies host address, timeouts,
    ''' credential values and the secret used as the password-encryption key.
    ''' </summary>
    Private _workerSettings As ServerSettings = Nothing
    ''' <summary>
    ''' Set by ConnectWcfClient and left Nothing when the client could not be built; every
    ''' forwarding command in DoWork goes through its Responder.
    ''' </summary>
    Private _wcfClient As LizenzService.Contracts.IWCFClient = Nothing
    Private _logger As log4net.ILog = Nothing
    ''' <summary>
    ''' Read in RunAfterInit from the "ECShowTX" setting; when True, SendServiceRequest logs each
    ''' request key together with its reply or missing reply.
    ''' </summary>
    Private _showTransfer As Boolean = False
    ''' <summary>
    ''' The file that NormalizeProxyConfig and SaveProxySettings load, modify and save back in
    ''' place.
    ''' </summary>
    Private _workerConfigFile As System.IO.FileInfo = Nothing
    ''' <summary>
    ''' Cache filled lazily by GetServiceWorker; it stays Nothing after a failed resolve, so the
    ''' next call tries again.
    ''' </summary>
    Private _serviceWorker As ClientService.Contracts.IServiceWorker = Nothing
    Private _licenceConfig As System.Xml.XmlDocument = Nothing
    ''' <summary>
    ''' Initialisation vector shared by EncryptPassword and DecryptPassword; both must use the same
    ''' vector and key for a stored password to round-trip.
    ''' </summary>
    Private _cryptoIV As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}

    ''' <summary>
    ''' Dispatches on Message.CommandID, with Data carrying the request in and the reply out. A
    ''' CommandID with no matching case, such as 310 or 320, leaves Data as it came in. Errors are
    ''' not thrown to the caller: the outer catch turns them into the error prefix plus the
    ''' hex-encoded stack trace.
    ''' </summary>
    Public Overrides Sub DoWork(ByVal Message As ClientService.Contracts.IMessage, ByRef Data As String)
        Try
            Me._logger.Info("WCFWorker RequestMessage : " & Message.WorkerID.ToString & "." & Message.CommandID.ToString & "/" & Message.IsRequest.ToString & "/" & System.DateTime.Now.ToLongTimeString)
            If Not (Me._IsInit) Then
                ' Clearing Data has no lasting effect, because the catch below overwrites it with
                ' the error prefix and the hex stack trace.
                Data = String.Empty
                Throw (New System.Exception(Me.Name & " : !! Worker Is Not Initializied !! WCF Service is Not Active !!"))
            End If
            If Message Is Nothing Then Throw New ArgumentException("MessageString not Splitted !")
            ' Commands run only when there is payload; an empty Data only produces a warning and
            ' comes back empty.
            If Not (String.IsNullOrEmpty(Data)) Then
                Select Case Message.CommandID
                    ' Commands 1 and 2 both use the '$'-separated request format that
                    ' SendServiceRequest parses; 2 can add an extra value.
                    Case 1, 2
                        Me.SendServiceRequest(Message.CommandID, Message.IsRequest, Data)
                    Case 4
                        Me.SendMailQueue(Data)
                    Case 5
                        Me.SendMailFromServiceWorker(Data)
                    Case 101
                        Me.WriteXmlFile(Data)
                    ' Appends a looked-up separator and this worker's name, then sends the result
                    ' as request 3544. A reply that starts with the four-character prefix this
                    ' class also uses for error text has that prefix removed and the rest
                    ' hex-decoded. The length check keeps Substring from throwing on replies
                    ' shorter than four characters.
                    Case 32
                        Data = Data + EmbeddedStrings.LookupString(-399863850) + Me.Name
                        Data = Me._wcfClient.Responder.SendRequest(3544, Data)
                        If Data.Length >= 4 Then
                            If Data.Substring(0, 4) = EmbeddedStrings.LookupString(-399863841) Then
                                Data = Me._coreService.StringFromHex(Data.Substring(4))
                            End If
                        End If
                    Case 200
                        Try
                            With Me._securityService
                                Dim sXLines As String()
                                ' The payload is Base64 text decoded by the security service and
                                ' split on '@'. Only the first part is returned: "abc@def" gives
                                ' "abc", and text without '@' comes back whole. The empty Catch
                                ' leaves Data unchanged if decoding fails.
                                sXLines = .FromBase64(.GetBytes(Data)).Split("@"c)
                                Dim s1 As String = String.Empty
                                Dim s2 As String = String.Empty
                                If sXLines.Count > 0 Then s1 = sXLines(0)
                                If sXLines.Count > 1 Then s2 = sXLines(1)
                                Data = s1
                            End With
                        Catch
                        End Try
                    ' Forwards the payload unchanged as request 3000 + CommandID, so 305 is sent
                    ' as 3305. The ranges leave out 310 and 320, which match no case here.
                    Case 300 To 309, 311 To 319, 321 To 399
                        Data = Me._wcfClient.Responder.SendRequest(3000 + Message.CommandID, Data)
                    Case 400
                        Try
                            ' The payload is a serialized proxy-settings object. Failures in
                            ' deserializing or saving are returned as the error prefix plus the
                            ' exception message, and the outer catch is not reached.
                            Dim oProxy As ClientService.Contracts.IProxySettings = ClientService.Contracts.ProxySettings.Deserialize(Data)
                            Data = Me.SaveProxySettings(oProxy)
                        Catch ex As Exception
                            Data = EmbeddedStrings.LookupString(-399863841) + ex.Message
                        End Try
                End Select
            Else
                ' Both branches log the same warning; with an empty payload, neither the direction
                ' nor the command changes what happens.
                If Message.IsRequest Then
                    Me._logger.Warn("WCFWorker : Empty Message Data not Detected!")
                Else
                    Select Case Message.CommandID
                        Case Else
                            Me._logger.Warn("WCFWorker : Empty Message Data not Detected!")
                    End Select
                End If
            End If
            ' The same log line as on entry, written again so that start and end of each message
            ' can be matched in the log.
            Me._logger.Info("WCFWorker RequestMessage : " & Message.WorkerID.ToString & "." & Message.CommandID.ToString & "/" & Message.IsRequest.ToString & "/" & System.DateTime.Now.ToLongTimeString)
        Catch exc As Exception
            Me._logger.Error(exc.Message, exc)
            ' Callers detect failure by the error prefix; the stack trace is hex-encoded, so the
            ' reply text stays free of '$' and line breaks.
            Data = EmbeddedStrings.LookupString(-399863841) + Me._coreService.HexFromString(exc.StackTrace.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Parses a '$'-separated request, sends it with Request or Request2, and for a request-type
    ''' message polls Response with the key it gets back until an answer arrives or the time limit
    ''' runs out. Field 0 must be an integer and field 1 is passed as is. Resource and extra value
    ''' come from fields 4 and 5 or from fields 2 and 3, depending on which resource marker Data
    ''' contains.
    ''' </summary>
    Private Sub SendServiceRequest(ByVal CommandID As Integer, ByVal IsRequest As Boolean, ByRef Data As String)
        Try
            Dim s1s As String() = Split(Data, "$")
            Dim s1 As String = String.Empty
            Dim s2 As String = String.Empty
            Dim s3 As String = String.Empty
            Try
                Try
                    Dim s2s As String = String.Empty
                    Dim i2 As Integer = 0
                    ' IndexOf > 0 ignores a match at position 0. The ".asmx" form is tested first,
                    ' so when Data holds both markers it is parsed in the nine-field form.
                    If Data.IndexOf("LicenceModul.asmx") > 0 Then
                        i2 = 9
                    Else
                        If Data.IndexOf(EmbeddedStrings.LookupString(-399863961)) > 0 Then
                            i2 = 8
                        Else
                            ' Unrecognised requests throw; the inner catch logs and rethrows, and
                            ' DoWork turns the exception into the error reply.
                            Throw New System.ArgumentException("LicenceModul Anfrage wurde nicht als Service Ressource erkannt : " + Data + " : !")
                        End If
                    End If
                    s2s = String.Empty
                    s3 = String.Empty
                    Select Case i2
                        Case 9
                            ' Needs at least five fields: "7$name$p$LicenceModul.asmx$res$extra"
                            ' gives resource = prefix + "res" and extra = "extra". Without field 5
                            ' the extra value stays empty.
                            If s1s.Length > 4 Then
                                s2s = EmbeddedStrings.LookupString(-399863961) + s1s(4)
                                If s1s.Length > 5 Then
                                    s3 = s1s(5)
                                End If
                            Else
                                Throw New System.ArgumentException("LicenceModul Command : " + Data + " : !")
                            End If
                        Case 8
                            ' Needs at least four fields; field 2 becomes the resource and field 3
                            ' the extra value.
                            If s1s.Length > 3 Then
                                s2s = s1s(2)
                                If s1s.Length > 3 Then
                                    s3 = s1s(3)
                                End If
                            Else
                                Throw New System.ArgumentException("LicenceModul Command : " + Data + " : !")
                            End If
                    End Select
                    ' A missing client or responder does not throw. The explanatory text is
                    ' hex-encoded behind the error prefix and returned at once, before any request
                    ' is sent.
                    If Me._wcfClient Is Nothing Then
                        Data = "ClientService WCF Client wurde nicht gebildet ! Ohne WCF Client können keine Daten an die WCF Schnittstelle im Rechenzentrum gesendet werden ! Worker auf ClientService ist leider nicht aktiv ! Deaktivierung aller Funktionen !"
                        Me._logger.Error(Data)
                        Data = EmbeddedStrings.LookupString(-399863841) + Me._coreService.HexFromString(Data)
                        Exit Sub
                    Else
                        If Me._wcfClient.Responder Is Nothing Then
                            Data = "ClientService WCF Client ist aktiv, aber kein WCF Server erkannt ! Ohne WCF Server können keine Daten am Server in die Datenbank eingetragen werden ! WCF ClientServer arbeitet leider nicht vollständig ! Deaktivierung aller Funktionen !"
                            Me._logger.Error(Data)
                            Data = EmbeddedStrings.LookupString(-399863841) + Me._coreService.HexFromString(Data)
                            Exit Sub
                        Else
                            ' Command 1 always uses Request, and command 2 uses Request2 only when
                            ' an extra value was parsed. CInt throws on a non-numeric field 0,
                            ' which the catch below logs and rethrows.
                            Select Case CommandID
                                Case 1
                                    s1 = Me._wcfClient.Responder.Request(CInt(s1s(0)), s1s(1), s2s)
                                Case 2
                                    If Not String.IsNullOrEmpty(s3) Then
                                        s1 = Me._wcfClient.Responder.Request2(CInt(s1s(0)), s1s(1), s2s, s3)
                                    Else
                                        s1 = Me._wcfClient.Responder.Request(CInt(s1s(0)), s1s(1), s2s)
                                    End If
                            End Select
                        End If
                    End If
                Catch exi As Exception
                    Me._logger.Error(exi.Message, exi)
                    Throw
                End Try

                ' A reply carrying the error prefix is passed back to the caller unchanged; any
                ' other reply is taken as the key for polling the responder.
                If Left(s1, 4) = EmbeddedStrings.LookupString(-399863841) Then
                    Data = s1
                Else
                    s2 = s1
                    Me._logger.Debug("Query : " + s2)
                    s1 = String.Empty
                    If IsRequest Then
                        Dim dtNow As Date = Now
                        ' The first sleep is GetBufferSize ms and the deadline is
                        ' GetMaxMessageSize ms from now. Each sleep is three times the last: with
                        ' 100 and 2000, the sleeps are 100, 300 and 900 ms (1300 ms elapsed), then
                        ' 2700 ms, so the final poll can come well after the deadline.
                        Dim iTicks As Integer = Me._workerSettings.GetBufferSize
                        Do While String.IsNullOrEmpty(s1) And (Now - dtNow) < (New TimeSpan(0, 0, 0, 0, Me._workerSettings.GetMaxMessageSize))
                            Threading.Thread.Sleep(iTicks)
                            iTicks = iTicks + (iTicks + iTicks)
                            Me._logger.Debug("Query : " + System.DateTime.Now.ToString("HH:mm:ss:ffff"))
                            Try
                                ' A failed Response call is logged and rethrown, which stops
                                ' polling; only an empty reply leads to another round.
                                s1 = Me._wcfClient.Responder.Response(s2)
                            Catch
                                Me._logger.Error("WCF.Request :  Empfangsfehler...! Antwort nicht erhalten auf (anforder): " & s2)
                                Throw
                            End Try
                        Loop
                        If String.IsNullOrEmpty(s1) Then
                            ' The timeout text carries no error prefix, so callers that test for
                            ' the prefix will take it for an answer.
                            Data = "WCF-SERVICE Keine Antwort erhalten  ANFRAGE : -> -> -> -> -> " + s2 + " <- <- <- <- <- <- Keine Antwort erhalten ! -> keine Antwort gefunden ! Deserialize Call !"
                            If Me._showTransfer Then Me._logger.Debug("WCF :  No Response ERROR :  Anfrage : " & s2)
                        Else
                            Data = s1
                            If Me._showTransfer Then Me._logger.Debug("WCF :  Response OK :  Anfrage : " & s2 & " Empfang : " & Data)
                        End If
                    Else
                        ' Non-request messages are fire-and-forget: after a send that was
                        ' accepted, the caller gets an empty Data.
                        Data = String.Empty
                    End If
                End If
            Catch exr As Exception
                Throw
            End Try
        Catch exe As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Asks the system client-service worker (message 1514) for a Base64 XML template and writes
    ''' Data into the first attribute of its root element. The result is re-encoded as UTF-8 Base64
    ''' and sent as request 3004. If the worker is missing or not initialised, Data is replaced by
    ''' an explanatory text and nothing is sent.
    ''' </summary>
    Private Sub SendMailFromServiceWorker(ByRef Data As String)
        Try
            Dim oEncoding As New System.Text.UTF8Encoding
            Dim oServiceWorker As ClientService.Contracts.IServiceWorker = FactoryResolver.ResolveType(Of ClientService.Contracts.IServiceWorker)("Worker_System_ClientService", New Object() {})
            If Not (oServiceWorker Is Nothing) Then
                If oServiceWorker.IsInit Then
                    Dim ssendata As String = String.Empty
                    oServiceWorker.DoWork(New ClientService.Contracts.Message(1514), ssendata)
                    ' The template is decoded with the system default encoding but re-encoded as
                    ' UTF-8 below, so characters outside ASCII can change between the two steps.
                    Dim xmlReceiv As String = System.Text.Encoding.Default.GetString(System.Convert.FromBase64String(ssendata))
                    Dim oXmlDoc As New System.Xml.XmlDocument
                    oXmlDoc.LoadXml(xmlReceiv)
                    ' The root element must have at least one attribute; otherwise the exception
                    ' is logged by the catch below and Data keeps the caller's text.
                    oXmlDoc.DocumentElement.Attributes(0).Value = Data
                    ssendata = System.Convert.ToBase64String(oEncoding.GetBytes(oXmlDoc.OuterXml))
                    Me._wcfClient.Responder.SendRequest(3004, ssendata)
                    ' The prefix test runs on the Base64 payload that was just built, and the
                    ' value returned by SendRequest is not used.
                    If ssendata.Substring(0, 4) <> EmbeddedStrings.LookupString(-399863841) Then
                        Me._logger.Debug("E-Mail Queue Send to LicenceService CommandID=4")
                        Data = ssendata
                    End If
                Else
                    Data = "WCF TalmeRo ClientService : E-Mail Worker Noch nicht initialisiert ! Warten und später neu anstoßen !"
                End If
            Else
                Data = "WCF TalmeRo ClientService : E-Mail Worker auf ClientService nicht gefunden ! Deaktiviert ! ClientService arbeitet somit nicht vollständig !"
            End If
        Catch ex As Exception
            ' Failures are only logged; the caller gets back either its original Data or whatever
            ' was assigned before the exception.
            Me._logger.Error(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes text to a file named in the request and returns a looked-up reply text, or the error
    ''' prefix plus the message. Because Split removes every '$', the path is rebuilt from two
    ''' fields with '$' in between: "text$C:\dir\a$b.xml" writes "text" to "C:\dir\a$b.xml".
    ''' </summary>
    Private Sub WriteXmlFile(ByRef Data As String)
        Try
            Dim sXmlData As String = String.Empty
            Dim sXmlAbsolute As String = String.Empty
            Dim sXmlLines As String() = Split(Data, "$")
            ' With the two-character prefix, the content is field 2 with the prefix restored and
            ' the path is fields 3 and 4. Too few fields, or Data shorter than two characters,
            ' throws and ends in the catch.
            If Data.Substring(0, 2) = EmbeddedStrings.LookupString(-399863961) Then
                sXmlData = EmbeddedStrings.LookupString(-399863961) + sXmlLines(2)
                sXmlAbsolute = sXmlLines(3) + "$" + sXmlLines(4)
            Else
                sXmlData = sXmlLines(0)
                sXmlAbsolute = sXmlLines(1) + "$" + sXmlLines(2)
            End If
            ' WriteAllText creates the file or overwrites it completely; the target directory must
            ' already exist.
            System.IO.File.WriteAllText(sXmlAbsolute, sXmlData)
            Data = EmbeddedStrings.LookupString(-399865526)
        Catch ex As Exception
            Data = EmbeddedStrings.LookupString(-399863841) + ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Forwards Data as request 3004. Unless Data itself starts with the error prefix, it is then
    ''' replaced by the looked-up reply text. Data shorter than four characters makes Substring
    ''' throw, and the exception is rethrown to DoWork.
    ''' </summary>
    Private Sub SendMailQueue(ByRef Data As String)
        Try
            Me._wcfClient.Responder.SendRequest(3004, Data)
            If Data.Substring(0, 4) <> EmbeddedStrings.LookupString(-399863841) Then
                Me._logger.Debug("E-Mail Queue Send to LicenceService CommandID=4")
                Data = EmbeddedStrings.LookupString(-399865526)
            End If
        Catch
            Throw
        End Try
    End Sub


    Friend Function BuildProxyUri(ByVal sUri As String, ByVal sPort As String) As String
        Dim sResponse As String
        If Not (String.IsNullOrEmpty(sUri)) Then
            Dim sUriAP As String() = Me._workerSettings.GetConfiguredHost.Split("/"c)
            Dim sUriApp As String = EmbeddedStrings.LookupString(-399865549)
            If sUriAP.Length > 3 Then
                sUriApp = sUriAP(3)
            End If
            ' The formatted text goes through exUri and back to a string; an address that exUri
            ' rejects throws to the caller.
            sResponse = (New ClientService.Contracts.exUri(String.Format(EmbeddedStrings.LookupString(-399865567), sUri, sPort, sUriApp))).ToString
        Else
            sResponse = Me._workerSettings.GetConfiguredHost
        End If
        Return sResponse
    End Function

    ''' <summary>
    ''' Cleans up the settings section of the worker config file and saves it back, but only when
    ''' the section node is found. Load throws when the file does not exist yet, and that is only
    ''' logged. All errors are logged, never rethrown.
    ''' </summary>
    Private Sub NormalizeProxyConfig()
        Try
            Dim oExDoc As New System.Xml.XmlDocument
            Dim oExNode As System.Xml.XmlNode
            oExDoc.Load(Me._workerConfigFile.FullName)
            oExNode = oExDoc.DocumentElement.SelectSingleNode(EmbeddedStrings.LookupString(-399864434))
            If Not (oExNode Is Nothing) Then
                Dim oExElement As System.Xml.XmlElement
                Dim iExNodesCount As Integer = 0
                Dim bDefaultCredentials As Boolean = False
                Dim oExElements As New List(Of System.Xml.XmlElement)
                ' Only element children count; comments and text nodes inside the section are
                ' skipped.
                For Each oExNode1 As XmlNode In oExNode.ChildNodes
                    If oExNode1.GetType Is GetType(System.Xml.XmlElement) Then
                        oExElement = DirectCast(oExNode1, System.Xml.XmlElement)
                        If oExElement.HasAttribute("Name") Then
                            If oExElement.GetAttribute("Name").ToLower = EmbeddedStrings.LookupString(-399865587) Then
                                If oExElement.HasAttribute("Value") Then
                                    Dim bDefaultCredentialsExists As Boolean = False
                                    ' A Value that does not parse leaves the flag False for that
                                    ' entry; the results of all matching entries are ORed
                                    ' together.
                                    Boolean.TryParse(oExElement.GetAttribute("Value"), bDefaultCredentialsExists)
                                    bDefaultCredentials = bDefaultCredentials Or bDefaultCredentialsExists
                                End If
                                iExNodesCount += 1
                                oExElements.Add(oExElement)
                            End If
                        End If
                    End If
                Next
                ' Zero or several matching entries are replaced by exactly one new entry holding
                ' the merged flag. Entries "True" and "false" become one "True", and no entry
                ' becomes one "False". A single entry is left as it is.
                If iExNodesCount <> 1 Then
                    For Each oExElement In oExElements
                        oExNode.RemoveChild(oExElement)
                    Next
                    oExElement = oExDoc.CreateElement(EmbeddedStrings.LookupString(-399865643))
                    oExElement.SetAttribute("Name", EmbeddedStrings.LookupString(-399864493))
                    oExElement.SetAttribute("Value", bDefaultCredentials.ToString)
                    oExNode.AppendChild(oExElement)
                End If
                Try
                    oExElement = CType(oExNode.SelectSingleNode(EmbeddedStrings.LookupString(-399865639)), System.Xml.XmlElement)
                    If Not (oExElement Is Nothing) Then
                        Dim sECU As String = oExElement.GetAttribute("Value")
                        oExElement.SetAttribute("Value", sECU.Replace(EmbeddedStrings.LookupString(-399865690), EmbeddedStrings.LookupString(-399865549)))
                        oExElement.SetAttribute("Value", sECU.Replace(EmbeddedStrings.LookupString(-399865707), EmbeddedStrings.LookupString(-399865549)))
                        oExElement.SetAttribute("Value", sECU.Replace(EmbeddedStrings.LookupString(-399865728), EmbeddedStrings.LookupString(-399865762)))
                    End If
                Catch exp As Exception
                    Me._logger.Error(exp.Message, exp)
                End Try
                Try
                    ' Each of the following fixes runs in its own Try, so a failure in one still
                    ' lets the others run and the file be saved.
                    oExElement = CType(oExNode.SelectSingleNode(EmbeddedStrings.LookupString(-399865819)), System.Xml.XmlElement)
                    If Not (oExElement Is Nothing) Then
                        Dim sECU As String = oExElement.GetAttribute("Value")
                        ' Only an exact match of the whole value is replaced; values that merely
                        ' contain the text stay as they are.
                        If sECU = EmbeddedStrings.LookupString(-399865853) Then
                            sECU = EmbeddedStrings.LookupString(-399865845)
                            oExElement.SetAttribute("Value", sECU)
                        End If
                    End If
                Catch exp As Exception
                    Me._logger.Error(exp.Message, exp)
                End Try
                Try
                    ' Adds an entry with a default value when the section has none; an existing
                    ' entry is never touched.
                    If CType(oExNode.SelectSingleNode(EmbeddedStrings.LookupString(-399864834)), System.Xml.XmlElement) Is Nothing Then
                        oExElement = oExDoc.CreateElement(EmbeddedStrings.LookupString(-399865643))
                        oExElement.SetAttribute("Name", EmbeddedStrings.LookupString(-399864517))
                        oExElement.SetAttribute("Value", EmbeddedStrings.LookupString(-399864892))
                        oExNode.AppendChild(oExElement)
                    End If
                Catch exp As Exception
                    Me._logger.Error(exp.Message, exp)
                End Try
                ' The file is saved whenever the section exists, even if nothing was changed.
                oExDoc.Save(Me._workerConfigFile.FullName)
            End If
        Catch ex As Exception
            Me._logger.Error(ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Writes proxy host, credential flags, user name and encrypted password into the worker config
    ''' file. It returns the looked-up success text, or the error prefix plus the message. The
    ''' passed settings object is changed in place: credentials are cleared when there is no host or
    ''' when default credentials are used, and a zero port is taken from the configured host.
    ''' </summary>
    Private Function SaveProxySettings(ByVal oProxySettings As ClientService.Contracts.IProxySettings) As String
        Try
            ' Normalising first saves the file, and the reload below then sees exactly one
            ' credential-flag entry.
            Me.NormalizeProxyConfig()
            Dim oExpDoc As New System.Xml.XmlDocument
            oExpDoc.Load(Me._workerConfigFile.FullName)
            Dim oExNode As System.Xml.XmlElement = Nothing
            Dim oUriProxy As New ClientService.Contracts.exUri(Me._workerSettings.GetConfiguredHost)

            ' A Nothing HostName makes Trim throw, which ends in the catch and returns the error
            ' reply.
            If String.IsNullOrEmpty(oProxySettings.HostName.Trim) Then
                oProxySettings.UseDefaultCredentials = False
                oProxySettings.UserName = String.Empty
                oProxySettings.PassWord = String.Empty
            End If
            If (oProxySettings.Port = 0) Then
                oProxySettings.Port = oUriProxy.Port
            End If
            If oProxySettings.UseDefaultCredentials Then
                oProxySettings.UserName = String.Empty
                oProxySettings.PassWord = String.Empty
            End If

            Dim sUriApp As String = Me.BuildProxyUri(oProxySettings.HostName, oProxySettings.Port.ToString)
            ' An empty proxy host makes BuildProxyUri return the configured host, and that case is
            ' stored as an empty value meaning no proxy.
            If sUriApp = Me._workerSettings.GetConfiguredHost Then
                sUriApp = String.Empty
            End If

            oExNode = CType(oExpDoc.DocumentElement.SelectSingleNode(EmbeddedStrings.LookupString(-399864888)), System.Xml.XmlElement)
            If Not (oExNode Is Nothing) Then
                oExNode.SetAttribute("Value", sUriApp)
                Me._logger.DebugFormat(EmbeddedStrings.LookupString(-399864943), sUriApp)
            Else
                Me._logger.Warn(EmbeddedStrings.LookupString(-399864948))
            End If
            oExNode = CType(oExpDoc.DocumentElement.SelectSingleNode(EmbeddedStrings.LookupString(-399865004)), System.Xml.XmlElement)
            If Not (oExNode Is Nothing) Then
                oExNode.SetAttribute("Value", oProxySettings.UseDefaultCredentials.ToString)
                Me._logger.DebugFormat(EmbeddedStrings.LookupString(-399865042), oProxySettings.UseDefaultCredentials)
            Else
                Me._logger.Warn(EmbeddedStrings.LookupString(-399865087))
            End If
            oExNode = CType(oExpDoc.DocumentElement.SelectSingleNode(EmbeddedStrings.LookupString(-399865111)), System.Xml.XmlElement)
            If Not (oExNode Is Nothing) Then
                oExNode.SetAttribute("Value", oProxySettings.UseProxyCredantials.ToString)
                Me._logger.DebugFormat(EmbeddedStrings.LookupString(-399865179), oProxySettings.UseProxyCredantials)
            Else
                Me._logger.Warn(EmbeddedStrings.LookupString(-399865087))
            End If
            oExNode = CType(oExpDoc.DocumentElement.SelectSingleNode(EmbeddedStrings.LookupString(-399865209)), System.Xml.XmlElement)
            If Not (oExNode Is Nothing) Then
                oExNode.SetAttribute("Value", oProxySettings.UserName)
                Me._logger.DebugFormat(EmbeddedStrings.LookupString(-399865236), oProxySettings.UserName)
            Else
                Me._logger.Warn(EmbeddedStrings.LookupString(-399865087))
            End If
            oExNode = CType(oExpDoc.DocumentElement.SelectSingleNode(EmbeddedStrings.LookupString(-399865253)), System.Xml.XmlElement)
            If Not (oExNode Is Nothing) Then
                ' An empty password is stored as empty; otherwise the stored value is the Base64
                ' ciphertext from EncryptPassword, and the log shows only asterisks.
                If String.IsNullOrEmpty(oProxySettings.PassWord) Then
                    oExNode.SetAttribute("Value", String.Empty)
                    Me._logger.DebugFormat(EmbeddedStrings.LookupString(-399865312), String.Empty)
                Else
                    oExNode.SetAttribute("Value", Me.EncryptPassword(oProxySettings.PassWord))
                    Me._logger.DebugFormat(EmbeddedStrings.LookupString(-399865312), "********")
                End If
            Else
                Me._logger.Warn(EmbeddedStrings.LookupString(-399865313))
            End If
            oExpDoc.Save(Me._workerConfigFile.FullName)
            Me._logger.InfoFormat(EmbeddedStrings.LookupString(-399866393), Me._workerConfigFile.FullName)
            Return EmbeddedStrings.LookupString(-399865526)
        Catch exResult As Exception
            Me._logger.Error(exResult.Message, exResult)
            Return EmbeddedStrings.LookupString(-399863841) + exResult.Message
        End Try
    End Function

    ''' <summary>
    ''' Attached to AfterReload in Initialize; since the body is empty, a reload of the global
    ''' settings changes nothing in this worker.
    ''' </summary>
    Private Sub OnSettingsReloaded()

    End Sub


    Private Function GetServiceWorker() As ClientService.Contracts.IServiceWorker
        Try
            If Me._serviceWorker Is Nothing Then
                ' Resolution failures are swallowed and give Nothing, so callers must check the
                ' result before using it.
                Me._serviceWorker = FactoryResolver.ResolveWithLoaders(Of ClientService.Contracts.IServiceWorker)(Me._logger, "Worker_System_ClientService", New Object() {})
            End If
            Return Me._serviceWorker
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets the licence configuration from the system client-service worker with message 1001 and
    ''' keeps it in _licenceConfig. The document is requested only while the cache is Nothing; after
    ''' that the cached document is returned. Any failure, including text that is not valid XML, is
    ''' logged as a warning and returns Nothing.
    ''' </summary>
    Private Function GetLicenceConfiguration(ByVal bReload As Boolean) As System.Xml.XmlDocument
        Try
            If ((Me._licenceConfig Is Nothing) Or bReload) AndAlso Not (GetServiceWorker() Is Nothing) Then
                If Me._licenceConfig Is Nothing Then
                    Dim sResult As String = String.Empty
                    Me.GetServiceWorker.DoWork(New ClientService.Contracts.Message(1001), sResult)
                    Me._licenceConfig = New XmlDocument
                    Me._licenceConfig.LoadXml(sResult)
                End If
            End If
            Return Me._licenceConfig
        Catch
            Me._logger.Warn("LicenceSevice Application was not STARTED in ClientService ! LicenceService Configuration not applicable !")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Encrypts with TripleDES in the provider's default CBC mode with PKCS7 padding, and returns
    ''' Base64. The key is the decrypted secret read as bytes in the system default encoding, so it
    ''' must come to a valid 16- or 24-byte key. A 6-byte password pads to one 8-byte block, giving
    ''' 12 Base64 characters. Any failure returns the input unchanged.
    ''' </summary>
    Private Function EncryptPassword(ByVal sEnPassword As String) As String
        Try
            Dim oData As Byte()
            Dim oResult As Byte()
            Dim oKey As Byte() = System.Text.Encoding.Default.GetBytes(Me._workerSettings.GetDecryptedSecret)
            Dim oTDESP As New System.Security.Cryptography.TripleDESCryptoServiceProvider
            oData = New System.Text.UTF8Encoding().GetBytes(sEnPassword)
            Dim oEncryptor As System.Security.Cryptography.ICryptoTransform = oTDESP.CreateEncryptor(oKey, Me._cryptoIV)
            Dim oMSt As New System.IO.MemoryStream()
            Dim oCSt As New System.Security.Cryptography.CryptoStream(oMSt, oEncryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            oCSt.Write(oData, 0, oData.Length)
            oCSt.FlushFinalBlock()
            oMSt.Position = 0
            ' The buffer is sized to the stream length after FlushFinalBlock, which includes the
            ' padding block.
            ReDim oResult(CInt(oMSt.Length - 1))
            oMSt.Read(oResult, 0, CInt(oMSt.Length))
            oCSt.Close()
            Return System.Convert.ToBase64String(oResult)
        Catch
            Return sEnPassword
        End Try
    End Function

    ''' <summary>
    ''' Reverses EncryptPassword with the same key and vector. Text that is not valid Base64, or
    ''' that fails padding checks, comes back unchanged, so a password stored in plain text is
    ''' passed through as is.
    ''' </summary>
    Private Function DecryptPassword(ByVal sDePassword As String) As String
        Try
            Dim oData As Byte()
            Dim oKey As Byte() = System.Text.Encoding.Default.GetBytes(Me._workerSettings.GetDecryptedSecret)
            Dim oTDESP As System.Security.Cryptography.TripleDESCryptoServiceProvider
            Dim oUTF8 As New System.Text.UTF8Encoding()
            Dim oDecryptor As System.Security.Cryptography.ICryptoTransform
            oTDESP = New System.Security.Cryptography.TripleDESCryptoServiceProvider
            oDecryptor = oTDESP.CreateDecryptor(oKey, Me._cryptoIV)
            Dim outMemoryStream As New System.IO.MemoryStream
            Dim oCSt As New System.Security.Cryptography.CryptoStream(outMemoryStream, oDecryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            oData = System.Convert.FromBase64String(sDePassword)
            oCSt.Write(oData, 0, oData.Length)
            oCSt.FlushFinalBlock()
            outMemoryStream.Position = 0
            Dim Result(CInt(outMemoryStream.Length - 1)) As Byte
            outMemoryStream.Read(Result, 0, CType(outMemoryStream.Length, Integer))
            oCSt.Close()
            Return New System.Text.UTF8Encoding().GetString(Result)
        Catch
            Return sDePassword
        End Try
    End Function

    ''' <summary>
    ''' Builds a credential from GetCredentialName as user and GetServiceAddress, decrypted, as
    ''' password. It returns Nothing when either value is empty or anything fails, and callers then
    ''' connect without a network credential.
    ''' </summary>
    Private Function GetNetworkCredential(ByVal oConfigItem As ServerSettings) As System.Net.NetworkCredential
        Try
            If String.IsNullOrEmpty(oConfigItem.GetCredentialName) Or String.IsNullOrEmpty(oConfigItem.GetServiceAddress) Then
                Return Nothing
            Else
                Return New System.Net.NetworkCredential(oConfigItem.GetCredentialName, Me.DecryptPassword(oConfigItem.GetServiceAddress))
            End If
        Catch
            Me._logger.Warn("Konfigurationseinstellungen bzw. Netzwerk-Credential konnten nicht angewendet werden ! Encoding wird ohne Netzwerk-Credentials versucht !")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Constructs the WCF client with the given host, password, credential and timeouts. When
    ''' validate10 is True, it probes the responder with GetLicenceNumber and returns Nothing if the
    ''' probe fails. ConnectWcfClient always passes False, so on that path the probe is skipped.
    ''' Construction errors are logged and give Nothing.
    ''' </summary>
    Private Function CreateWcfClient(ByVal sHostname As String, ByVal sPassword As String,
                        ByVal oNetworkCredential As Net.NetworkCredential, ByVal isDefaultCredential As Boolean,
                        ByVal oReceiveTimeOut As System.TimeSpan, ByVal oSendTimeOut As System.TimeSpan, ByVal validate10 As Boolean) As LizenzService.Core.WcfClient
        Try
            Me._logger.Debug("WCF Client : WCF Response TimeOut : " & oReceiveTimeOut.ToString + " - Responder Initialize - start !")
            Me._logger.Debug("WCF Client : WCF Send TimeOut : " & oSendTimeOut.ToString + " - Responder Initialize - start !")
            Dim oWCFClient As New LizenzService.Core.WcfClient(sHostname, sPassword, oNetworkCredential, isDefaultCredential, oReceiveTimeOut, oSendTimeOut)
            If validate10 Then
                Try
                    Dim sReceive As String = oWCFClient.Responder.GetLicenceNumber
                    Me._logger.Warn("WCF Client : TalmeRo/NrCheck (10) -> Receive = " + sReceive)
                Catch exVeri_10 As Exception
                    Me._logger.Error("WCF Client : WCF.Test ERROR ! -> TalmeRo/NrCheck (10) -> !!! WCF_Responder ist nicht Lauffähig und Antwortet nicht -> Können keine Daten mit WCF_ReZ_Schnittstelle ausgetauschet werden !!! -> ", exVeri_10)
                    oWCFClient = Nothing
                End Try
            End If
            Return oWCFClient
        Catch ePr As ServiceModel.ProtocolException
            Me._logger.Error(ePr.Message)
            Return Nothing
        Catch exResult As Exception
            Me._logger.Error(exResult.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Records name and type, resolves the core service used for hex encoding, and subscribes to
    ''' settings reloads. It resets _IsInit to False, so DoWork stays closed until RunAfterInit
    ''' runs. Each call adds one more AfterReload subscription.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal Name As String, ByVal Type As Integer, ByVal Factory As ObjectFactory.Contracts.IObjectFactory, ByVal ConfigFile As System.IO.FileInfo, ByVal GlobalSettings As ClientService.Contracts.ISettings)
        Try
            FactoryResolver.SetObjectFactory(Factory)
            Me._IsInit = False
            Me._Name = Name
            Me._Type = Type
            Me._coreService = FactoryResolver.ResolveWithLoaders(Of ClientService.Contracts.ICore)(Me._logger, "Core", New Object() {})
            Me._initConfigFile = ConfigFile
            Me._globalSettings = GlobalSettings
            AddHandler Me._globalSettings.AfterReload, AddressOf Me.OnSettingsReloaded
        Catch ex As Exception
            Me._logger.Error(ex.Message, ex)
            Me._IsInit = False
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads console keys until Enter, echoing '*' for each one. Every other key, Backspace
    ''' included, is appended as its KeyChar. When console input is redirected, ReadKey throws, and
    ''' the catch logs a warning and returns an empty string.
    ''' </summary>
    Private Function ReadMaskedInput() As String
        Try
            Dim s1 As String = String.Empty
            Dim c As System.ConsoleKeyInfo = Console.ReadKey(True)
            Do While c.Key <> System.ConsoleKey.Enter
                Console.Write("*")
                s1 = s1 + CStr(c.KeyChar)
                c = Console.ReadKey(True)
            Loop
            Return s1
        Catch
            Me._logger.Warn(EmbeddedStrings.LookupString(-399866695))
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Picks credentials from the worker settings, creates the WCF client, and registers it in the
    ''' object factory as a singleton, replacing any earlier registration under the same key. It
    ''' returns False when the host is not a valid Uri, the client could not be built, or anything
    ''' else throws.
    ''' </summary>
    Private Function ConnectWcfClient() As Boolean
        Try
            Dim sUT As New System.Uri(Me._workerSettings.GetConfiguredHost)
            Dim sName As String = String.Empty
            Dim sPass As String = String.Empty
            Dim cNetworkCredential As Net.NetworkCredential = Me.GetNetworkCredential(Me._workerSettings)
            Dim bisDefaultCredentials As Boolean = False
            Dim tsRcv As TimeSpan = TimeSpan.MinValue
            Dim tsSnd As TimeSpan = TimeSpan.MinValue
            Dim bValidate10 As Boolean = False
            ' Send and receive timeouts both come from GetRetryLimit in milliseconds, so 30000
            ' gives 30 seconds each.
            Dim tsReady As New TimeSpan(0, 0, 0, 0, Me._workerSettings.GetRetryLimit)
            tsRcv = tsReady
            tsSnd = tsReady
            sName = Me._workerSettings.GetConfiguredHost
            Me._logger.Info("WCF Verbundung Host : " + sName)
            ' With no GetWorkerName value, the connection uses no password and no credentials.
            ' Otherwise GetWorkerName is the password. IsTraceEnabled together with IsDebugEnabled
            ' selects default credentials, trace alone keeps the credential from
            ' GetNetworkCredential (which may be Nothing), and trace off clears it.
            If String.IsNullOrWhiteSpace(Me._workerSettings.GetWorkerName) Then
                Me._logger.Info("WCF Verbundung User-Passwort wurde nicht hinterlegt ! WCF Verbundung wird unverschlüsselt versucht !")
                sPass = Nothing
                cNetworkCredential = Nothing
                bisDefaultCredentials = False
            Else
                Me._logger.Info("WCF Credential User-Passwort wurde hinterlegt ! WCF Verbundung wird unter User : " + Me._workerSettings.GetWorkerName)
                sPass = Me._workerSettings.GetWorkerName
                If Me._workerSettings.IsTraceEnabled Then
                    Me._logger.Info("WCF Default Credentials flag : TRUE ! Windows Credentials erwartet ! -> OK ! -> Verbindung ohne Benutzeranmeldedaten !")
                    If Me._workerSettings.IsDebugEnabled Then
                        Me._logger.Info("WCF Direkte Anmeldung ist im Worker registriert ! Kein weiterer Envelope -> Keine Kopfdaten mit Zugriffsreferenz / Credentials für den Zugriff auf das WCF Programm im Zielsystem !")
                        cNetworkCredential = Nothing
                        bisDefaultCredentials = True
                    Else
                        Me._logger.Info("WCF Authentification - Windows Credential benötigt ! -> Currentes App-Pool Credential !")
                        If Not (cNetworkCredential Is Nothing) Then
                            Me._logger.Info("WCF Direkte Anmeldung ist deaktiviert ! WCF Windows Anmeldung erwartet : User = " + cNetworkCredential.UserName + " - OK : Kopfdaten mit Zugriffsreferenz für den Zugriff auf das WCF Programm im Zielsystem !")
                        Else
                            Me._logger.Info("WCF Current App-Pool Credential nicht verfügbar ! Laufende Anwendungs-Pool-Identität ist nicht im Windows Domainen-Verbund oder nicht als Benutzer im jeweiligen Zielsystem registriert ! -> If WCF Application at Server configured as Windows Anonymus not found, the Service will be Inacessible ! -> It's EXCEPTION !")
                        End If
                    End If
                Else
                    Me._logger.Info("WCF Default Credentials flag : NOT TRUE ! App-Basic-Credential im Worker konfiguriert sein -> Verbindung mittels Beauftragter Anmeldung bei Server ... -> Defaultwert -> Anmeldedaten sind nicht übereinstimmend ! Anmeldedaten sind ggf. schadhaft ! -> siehe clientservice.config !")
                    cNetworkCredential = Nothing
                    bisDefaultCredentials = False
                End If
            End If
            Me._wcfClient = Me.CreateWcfClient(sName, sPass, cNetworkCredential, bisDefaultCredentials, tsRcv, tsSnd, bValidate10)
            If Me._wcfClient Is Nothing Then
                Me._logger.Error("WCF Ein Client konnte nicht erstellt werden ! Keine Kommunikation in Rechenzentrum ! Alle Funktionen dieses TalmeRoz / ClientService Agent deaktiviert sein / keine Datengewinnung ist möglich ! -> WCF Client wird nach Anweisung im CoreClientService nicht angelegt !")
                ConnectWcfClient = False
            Else
                Me._logger.Info("WCF Client erzeugt : Kommunikation zum Rechenzentrum ist hergestellt. -> Anfragen können jetzt und wie freigeschaltet verarbeitet werden ! -> Leite ClientWCF in Global Factory Bund ein !")
                ' Removing the old entry first allows a repeated connect to register the new
                ' client under the same key.
                If Me._Factory.ContainsKey(EmbeddedStrings.LookupString(-399866189)) Then Me._Factory.Remove(EmbeddedStrings.LookupString(-399866189))
                Me._Factory.AddSingletonObject(Of LizenzService.Contracts.IWCFClient)(Me._wcfClient, EmbeddedStrings.LookupString(-399866189))
                ConnectWcfClient = True
            End If
        Catch ex As Exception
            Me._logger.Error(ex.Message, ex)
            ConnectWcfClient = False
        End Try
    End Function

    ''' <summary>
    ''' Prepares everything DoWork depends on: logger, security service, worker config file,
    ''' settings and the WCF client. It returns whether the client connected. If the worker config
    ''' file is missing, a default Worker.cfg is copied from the application's WCFServices folder
    ''' when one exists there. Any exception is logged and rethrown.
    ''' </summary>
    Public Overrides Function RunBeforeInit(ByVal factory As ObjectFactory.Contracts.IObjectFactory, ByVal configFile As System.IO.FileInfo, ByVal log As log4net.ILog, ByVal cmdOptions As ClientService.Contracts.ICmdOptions) As Boolean
        FactoryResolver.SetObjectFactory(factory)
        Try
            Me._logger = FactoryResolver.ResolveType(Of log4net.ILog)("Plugin", New Object() {GetType(Worker), 2000})
            Me._logger.Debug("WCF Security Worker RunBeforeInit ist jetzt, nach initialize Transmitter_CoreSystem, gestartet ! Alle anderen Worker sind noch nicht gestartet ! Object se003 ist zwar verfügbar, wird aber von diesem Worker selbst ebenso gestartet. -> Mit Idleworker -> wird se003 erstmalig für andere Worker verfügbar. Strategie -> Aufräumen -> Bereinigen ! Deadlock beseitigen ! ClientService-WorkerFly wurde programmiert !")
            Me._Factory = factory
            Me._securityService = FactoryResolver.ResolveWithLoaders(Of Security.Contracts.ISecurity)(Me._logger, "se003", New Object() {})
            Me._workerConfigFile = configFile
            ' Normalising runs before the existence check, so a config file that has just been
            ' copied is normalised only on a later SaveProxySettings.
            Me.NormalizeProxyConfig()
            If Not (Me._workerConfigFile.Exists) Then
                Dim oSourceFile As New System.IO.FileInfo(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "WCFServices", "Worker.cfg"))
                If oSourceFile.Exists Then
                    oSourceFile.CopyTo(Me._workerConfigFile.FullName)
                End If
                ' Refresh updates the cached FileInfo state after the copy, so later Exists checks
                ' and the config reader see the new file.
                Me._workerConfigFile.Refresh()
            End If
            ' The settings need both the config reader bound to this file and the security
            ' service, which is why they are built after both are ready.
            Me._workerSettings = New ServerSettings(FactoryResolver.ResolveWithLoaders(Of ConfigReader.Contracts.IConfigReader)(Me._logger, "ConfigReader_CSWorker", New Object() {Me._workerConfigFile}), Me._securityService)
            Me._Options = cmdOptions
            ' Constructing the Uri throws on an invalid configured host, which aborts the startup
            ' through the rethrow below.
            Dim uri As New System.Uri(Me._workerSettings.GetConfiguredHost)
            System.Net.WebRequest.Create(uri).Proxy.GetProxy(uri)
            Me._logger.Debug("WCF Proxy über WebRequest in System.Net Adress : " + uri.ToString)
            Me._logger.Debug("WCF Worker Uri = " + Me._workerSettings.GetConfiguredHost)
            Me._logger.Debug("WCF Worker ServiceCredentials = " + Me._workerSettings.GetWorkerName)
            Me._logger.Debug("WCF Worker ReceiveTimeOut = " + Me._workerSettings.GetCredentialName)
            Me._logger.Debug("WCF Worker Password Text = ********")
            Me._logger.Debug("WCF Worker TimeOut (ReceiveTimeOut und SendTimeOut = " + Me._workerSettings.GetRetryLimit.ToString + " Millisec !")
            Return Me.ConnectWcfClient
        Catch ex As Exception
            Me._logger.Error(ex.Message, ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs once: while _IsInit is False it can send verification codes, reads the show-transfer
    ''' flag and then opens DoWork by setting _IsInit. Later calls do nothing and return True.
    ''' </summary>
    Public Overrides Function RunAfterInit() As Boolean
        Try
            If Not (Me._IsInit) Then
                ' The verification send happens only when the command-line options have both
                ' Enabled and Verify set, and only if VerificationCodes.txt exists in the
                ' application folder.
                If Me._Options.Enabled And Me._Options.Verify Then
                    Dim oFI As New System.IO.FileInfo(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "VerificationCodes.txt"))
                    If oFI.Exists Then
                        Dim oMessage As New ClientService.Contracts.Message(2513)
                        ' The file text follows a looked-up prefix; only whether DoWork returned
                        ' any text at all decides which message is logged.
                        Dim sData As String = EmbeddedStrings.LookupString(-399867524) + System.IO.File.ReadAllText(oFI.FullName)
                        Me.DoWork(oMessage, sData)
                        If sData.Length > 0 Then
                            Me._logger.Info("Verification Tokens wurden an den Server gesendet und sind OK ! Laufende Operationen aus der Queue beendet !")
                        Else
                            Me._logger.Warn("Verification Tokens der Nutzungspositionen konnten, trotz erfülltem AnmeldeProtokoll, nicht an den Server übergeben werden, weil kein Antwortsignal vom LizenzService gesendet wurde ! Verbindung OK ! Aufgabe nicht erledigt !")
                        End If

                    Else
                        Me._logger.Warn("Verification Tokens zur Anmeldung am Server nicht gefunden ! " + oFI.FullName + " wird nicht gefunden !")
                    End If
                End If
                ' The default string "TRUE" parses to True; a stored value that does not parse
                ' leaves _showTransfer False.
                Boolean.TryParse(CStr(Me._workerSettings.GetValue("ECShowTX", "TRUE")), Me._showTransfer)
                Me._IsInit = True
            End If
            Return True
        Catch ex As Exception
            Me._logger.Error(ex.Message, ex)
            Throw
        End Try
    End Function

End Class
