' Hosts a TCP server that routes each received request either to built-in core commands or to a
' service worker chosen by ID. The constructor hands the object factory to AssemblyResolver and
' resolves the logger and settings through it. Initialize must then be called: it opens the port
' and wires the server events. It loads workers from XML setup files found in subfolders of the
' application folder into the ID-keyed _services table, and reports whether loading failed. Base
' conversion and hex helpers and client-side requests to another port are offered alongside, and
' Dispose detaches the handlers and disposes the server.
Imports log4net
Imports ConfigReader.Contracts
Imports ClientService.Contracts
Imports ObjectFactory.Contracts
Imports EntityStore.Contracts
Imports EntityStore.FileRepository

Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml.Linq
Imports TCPIPConnector
Imports ClientService.CallWrapper.Contracts

Public Class Core
    Implements ClientService.Contracts.ICore, IDisposable

    ''' <summary>
    ''' Root for the Workflow marker folder used by StoreMessage and LoadMessage; unlike
    ''' CommonDocuments it sits directly under the common documents folder, without the extra
    ''' subfolder.
    ''' </summary>
    Private _dataDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "DORROLIO.PMD")

#Region "Member"
    Private _log As ILog = Nothing

    Private _cancelByError As Boolean = False
    Private _errorMsg As String = String.Empty

    Private _server As TCPIPConnector.Server = Nothing
    Private _ioServices As IIOServices = Nothing

    Private _portFinder As ClientService.Contracts.ISettings.PortFinder = Nothing

    ''' <summary>
    ''' On a duplicate ID, Add throws in InitializeThread and the later worker is dropped, while the
    ''' entry already stored under that ID stays registered.
    ''' </summary>
    Private _services As IDictionary(Of Integer, IServiceWorker) = New Dictionary(Of Integer, IServiceWorker)
    ''' <summary>
    ''' Filled lazily by CommonDocuments and stays Nothing until that property is first read.
    ''' </summary>
    Private _commonDir As DirectoryInfo = Nothing
    Private _configFile As FileInfo = Nothing
    Private _factory As IObjectFactory = Nothing
    Private _setup As ClientService.Contracts.ISettings = Nothing

    ''' <summary>
    ''' Makes Dispose idempotent: once True, later calls skip the server cleanup.
    ''' </summary>
    Private disposed As Boolean
#End Region

    ''' <summary>
    ''' The factory must reach AssemblyResolver before any Resolve call, and the logger is resolved
    ''' before the settings so it can be passed to ResolveObjectLogged. The settings object is built
    ''' from the factory plus a config reader created on configFile. Any exception is rethrown
    ''' unchanged, so no partly built Core is returned.
    ''' </summary>
    Public Sub New(ByVal factory As IObjectFactory, ByVal configFile As FileInfo)
        Try
            ' check Member
            _factory = factory
            AssemblyResolver.SetObjectFactory(_factory)

            ' create Contracts
            _log = AssemblyResolver.ResolveObject(Of ILog)(REPOSITORY_SECTION_LOG, New Object() {GetType(Core), 500})

            'Set Config
            _configFile = configFile

            ' get config from XML
            _setup = AssemblyResolver.ResolveObjectLogged(Of ClientService.Contracts.ISettings)(_log, "Setup", New Object() {_factory, AssemblyResolver.ResolveObjectLogged(Of IConfigReader)(_log, "ClientSetupReader", New Object() {configFile})})

            _log.Debug("Konstruktor: Config Start: " & _configFile.FullName & " geladen!")

        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Helper"
    ''' <summary>
    ''' True only for a bare name with no invalid file-name characters (path separators among them)
    ''' that is not "." or "..", so the name can only refer to an entry directly inside the Workflow
    ''' folder; "AB12" passes, "..\x" fails.
    ''' </summary>
    Private Shared Function IsPlainFileName(ByVal name As String) As Boolean
        Return name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso name <> "." AndAlso name <> ".."
    End Function

    ''' <summary>
    ''' Returns the names of all *.tns marker files that StoreMessage writes without extension, joined by ":". For example,
    ''' A.tns and B.tns give "A:B", and no files give "". If the Workflow folder is missing,
    ''' GetFiles throws and the exception is passed on.
    ''' </summary>
    Private Function LoadMessage() As String
        Try
            ' The first name is taken as is and each later one gets a ":" prefix, so the result
            ' never starts with a separator; the order of names follows what GetFiles returns.
            Dim retVal As String = String.Empty

            Dim wfoStore As New System.IO.DirectoryInfo(Path.Combine(_dataDir, "Workflow"))
            For Each fileItem As FileInfo In wfoStore.GetFiles("*.tns")
                Dim blockVerfahrenLicence As String = Path.GetFileNameWithoutExtension(fileItem.FullName)

                retVal &= IIf(String.IsNullOrEmpty(retVal), blockVerfahrenLicence, ":" & blockVerfahrenLicence)
            Next

            Return retVal
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Toggles a marker in the Workflow store: when Load finds no entry for msg, the current time
    ''' is stored under that name; when one exists, it is deleted only if AllReady is True,
    ''' otherwise kept. The reply is always the refreshed list from LoadMessage. Example: empty
    ''' store, ("A", False) stores A and returns "A"; then ("A", True) deletes it and returns "".
    ''' </summary>
    Private Function StoreMessage(ByVal msg As String, ByVal AllReady As Boolean) As String
        Try
            Dim retVal As String = String.Empty

            Dim msgStore As EntityStore.Contracts.IEntityStore = New Entities(New DirectoryInfo(_dataDir), "Workflow")


            ' Casting to Object makes this a plain reference test against Nothing, whatever type
            ' Load declares.
            If DirectCast(msgStore.Load(msg), Object) Is Nothing Then
                msgStore.Store(Now, msg)
            Else
                If AllReady = True Then
                    msgStore.Delete(msg)
                End If
            End If

            retVal = LoadMessage()

            Return retVal
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Event"
    ''' <summary>
    ''' Raised by _server_CanceledByError to pass the server's exception on to subscribers.
    ''' </summary>
    Public Event OnCanceledByError(ByVal ex As Exception) Implements Contracts.ICore.OnCanceledByError
#End Region

#Region "ICore - Property"
    ''' <summary>
    ''' The folder is created on disk on first access if missing; later reads return the cached
    ''' DirectoryInfo without checking again whether it still exists.
    ''' </summary>
    Public ReadOnly Property CommonDocuments As DirectoryInfo Implements Contracts.ICore.CommonDocuments
        Get
            If _commonDir Is Nothing Then
                _commonDir = New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Outlook", "DORROLIO.PMD"))
                If _commonDir.Exists = False Then
                    _commonDir.Create()
                End If
            End If

            Return _commonDir
        End Get
    End Property

    Public ReadOnly Property ConfigFile As FileInfo Implements Contracts.ICore.ConfigFile
        Get
            Return _configFile
        End Get
    End Property

    Public ReadOnly Property Factory As ObjectFactory.Contracts.IObjectFactory Implements Contracts.ICore.Factory
        Get
            Return _factory
        End Get
    End Property

    Public ReadOnly Property Settings As ClientService.Contracts.ISettings Implements Contracts.ICore.Settings
        Get
            Return _setup
        End Get
    End Property
#End Region

#Region "ICore - Public Methode"
    ''' <summary>
    ''' Call once after construction. The server is created and its events hooked before Start, the
    ''' IO services are resolved, the port is chosen, and then InitializeThread loads the workers.
    ''' Port and server-start problems throw; the False result only reflects an error caught inside
    ''' InitializeThread.
    ''' </summary>
    Public Function Initialize(ByVal runAsService As Boolean, ByVal portFinder As ClientService.Contracts.ISettings.PortFinder, ByVal cmdOptions As ClientService.Contracts.ICmdOptions) As Boolean Implements Contracts.ICore.Initialize
        Try
            If cmdOptions.Enabled Then
                Dim showConfig As Boolean = cmdOptions.Verify
                Dim runDbg As Boolean = cmdOptions.RunConfig
                Dim mustEdit As Boolean = cmdOptions.MustEdit
            End If

            '****************************************************************************
            '* SERVER Info
            '****************************************************************************

            ' start Server
            _server = New TCPIPConnector.Server()
            ' Hooked before Start so requests and errors arriving as soon as the port opens reach
            ' these handlers.
            AddHandler _server.RecievedMessage, AddressOf OwServer_RecievedMobileMessage
            AddHandler _server.CanceledByError, AddressOf _server_CanceledByError

            ' IOService anlegen oder von Container abholen
            _ioServices = AssemblyResolver.ResolveObjectLogged(Of IIOServices)(_log, "IOServices", New Object() {})

            '****************************************************************************
            '* INTERN + EXTERN Serviceport eval
            '****************************************************************************

            ' *** EXTERN
            Dim Port As Integer = _setup.ServicePort
            _log.Debug("Server: OpenPort To Server: " & Port.ToString())
            ' *** INTERN
            If portFinder IsNot Nothing Then
                ' A given portFinder overrides the configured port; e.g. configured 5000 and
                ' finder result 5001 means 5001 is opened and written back into _setup below. A
                ' result of 0 from either source aborts with IOException.
                Port = portFinder(_setup)
            End If
            If Port = 0 Then
                Throw New IOException("Server: Der Serviceport " & Port.ToString() & " konnte nicht geöffnet werden!")
            End If

            ' Writing the opened port back keeps Settings in step with the real port; the same
            ' _setup object is later handed to workers in Initialize.
            If _setup.ServicePort <> Port Then
                _log.Debug("Server: EXTERN-Serviceport-Port (" & _setup.ServicePort.ToString() & ") ist nicht gleich mit Intern-Serviceport(" & Port.ToString() & ") und wird geändert!")
                _setup.ServicePort = Port
            End If

            ' erst geprüft verwenden
            _log.Debug("Server: Offen: " & Port.ToString())

            Try
                _server.Start(Port)
            Catch
                Throw
            End Try
            _log.Debug("Server: Serviceport " & Port.ToString() & " geöffnet!")

            Dim serviceHasError As Boolean = False
            '*** Service Manager
            ' Ini Services Manager
            InitializeThread(runAsService, serviceHasError, cmdOptions)

            ' Only logs workers whose RunAfterInit is True; an exception while checking one worker
            ' is logged as a warning and the loop goes on with the rest.
            For Each kvp As KeyValuePair(Of Integer, IServiceWorker) In _services
                ' *** Service External laufen
                Try
                    ' Starten der Service(Active)
                    If kvp.Value.RunAfterInit Then
                        _log.Info(kvp.Value.Name & " wurde gestartet!")
                    End If
                Catch ex As Exception
                    _log.Warn(ex.Message)
                End Try
            Next
            _log.Debug("Service: HasError: " & (Not serviceHasError).ToString())

            Return Not serviceHasError
        Catch
            Throw
        End Try
    End Function

    Public Sub Dispose() Implements Contracts.ICore.Dispose, IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Event"
    ''' <summary>
    ''' Sets the cancel flag and forwards the server's exception unchanged to OnCanceledByError
    ''' subscribers.
    ''' </summary>
    Private Sub _server_CanceledByError(ByVal ex As System.Exception)
        _cancelByError = True
        ' bubble Event
        RaiseEvent OnCanceledByError(ex)
    End Sub

    ''' <summary>
    ''' Handles each request from the server. msg is ByRef, so assignments here are seen by the
    ''' caller after return; paths that exit without assigning leave the request text in it. Every
    ''' exception is caught and logged, so nothing propagates back into the server.
    ''' </summary>
    Private Sub OwServer_RecievedMobileMessage(ByVal WorkerID As Integer, ByRef msg As String)     'Event Kommando aus dem OW Server

        Dim dm As IMessage
        Try
            'Mobilen Client Finden und Nachricht schicken.
            dm = New Message(WorkerID)

            _log.Debug("XXXKommunikation: " & WorkerID.ToString() & " am " & Now.ToString())
            '*******************************************************************
            '* CoreCommands
            '*******************************************************************
            If dm.WorkerID = 0 Then
                Select Case dm.CommandID
                    Case 0 'LoadMessage
                        ' "True:ABC" splits into "True" and "ABC" and takes the store branch; text
                        ' without ":" gives one element and returns the marker list. Segments
                        ' after the second are ignored.
                        Dim param() As String = msg.Split(":")


                        If param.Length > 1 Then 'StoreMessage
                            Dim ReadyOrCanceled As Boolean = False
                            ' An unparsable first segment leaves ReadyOrCanceled False, so an
                            ' existing marker is kept rather than deleted.
                            Boolean.TryParse(param(0), ReadyOrCanceled)

                            Dim licence As String = param(1)

                            ' An empty or non-plain name ends the handler before the store is
                            ' touched; msg still holds the request text.
                            If String.IsNullOrEmpty(licence) OrElse Not IsPlainFileName(licence) Then
                                Exit Sub
                            End If

                            msg = StoreMessage(licence, ReadyOrCanceled)

                            ' The batch file is started only once the store is empty. With markers
                            ' A and B, "True:B" replies "A" and starts nothing; a following
                            ' "True:A" leaves "" and starts it.
                            If Not String.IsNullOrEmpty(msg) Then
                                Exit Sub
                            End If

                            ' The batch file is looked up beside the configuration file; if Start
                            ' fails, the outer Catch logs the exception.
                            Dim fiFileSysC As New FileInfo(Path.Combine(Path.GetDirectoryName(_configFile.FullName), "Start_FileSysC.bat"))
                            Dim pr As New Process
                            pr.StartInfo.FileName = fiFileSysC.FullName
                            pr.StartInfo.UseShellExecute = True
                            pr.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            pr.Start()

                        Else 'LoadMessage
                            msg = LoadMessage()

                        End If
                    ' IDs 1 and 2 only log a warning and leave msg unchanged.
                    Case 1
                        _log.Warn("Worker[" & WorkerID.ToString() & "] is Canceled by Error")
                    Case 2
                        _log.Warn("Worker[" & WorkerID.ToString() & "] is Canceled by Error")
                    ' Calls a fixed web-service address; msg becomes "Success" on completion or
                    ' "Error" on any exception. Command IDs not listed here leave msg unchanged.
                    Case 3
                        Try
                            Dim startwebservice As Net.WebClient = New System.Net.WebClient()

                            If startwebservice IsNot Nothing Then
                                startwebservice.DownloadData("http://VTCICGCASERV05.telrilia.local/ALLEVAN-ClientWebService/ClientService.asmx/UpdateBlacklist")

                                msg = "Success"
                            Else
                                _log.Warn("Kein Dienst aktiv")

                            End If
                        Catch ex As Exception
                            _log.Error(ex.Message)
                            msg = "Error"
                        End Try

                End Select

                ' Core commands never reach the worker table, even if a worker were registered
                ' under ID 0.
                Exit Sub
            End If

            '*******************************************************************
            '* Work For Worker
            '*******************************************************************
            If _services.ContainsKey(dm.WorkerID) = True Then   'All Worker

                Dim cWorker As IServiceWorker = _services(dm.WorkerID)

                If cWorker IsNot Nothing Then
                    ' A worker not yet initialized is initialized on its first request, here with
                    ' the main configuration file rather than its own setup file; failures are
                    ' logged and the request is still processed below.
                    If cWorker.IsInit = False Then     'Noch Verfügbar

                        Try
                            _log.Debug("Worker[" & cWorker.Name & "] wird initialisiert...")
                            cWorker.Initialize(cWorker.Name, WorkerID, _factory, ConfigFile, _setup)
                            _log.Debug("Initialisierung durchgeführt!")

                        Catch ex As InitializeException
                            _log.Warn(ex.Message, ex)
                        Catch ex As System.Exception
                            _log.Error(ex.Message, ex)
                        End Try
                    End If

                    ' IDs that are multiples of 1000, e.g. 2000, get a status line as the reply
                    ' instead of work; any other ID is passed to DoWork, which receives msg and
                    ' may change it.
                    If WorkerID Mod 1000 = 0 Then
                        msg = "Service: " & cWorker.Name & " Type: " & cWorker.Type.ToString() & " IsInit: " & cWorker.IsInit.ToString()
                    Else
                        cWorker.DoWork(dm, msg)
                        _log.Debug("XXXDoWork: " & cWorker.Name & " am " & Now.ToString())
                    End If
                Else
                    _log.Error("Worker '" & dm.WorkerID.ToString() & "' konnte nicht als 'ICoreClientServiceService' erzeugt werden!")
                End If
            Else        'NOTFound
                _log.Info("Keine Worker mit ID : '" & dm.WorkerID.ToString() & "' registriert!")
            End If

        Catch ex As Exception
            _log.Error(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each immediate subfolder of the application folder is searched for a ClientService.*.xml
    ''' file, and the first workers element is read from it. When the named DLL exists and the
    ''' implement flag is True, the worker is mapped, created, registered under its XML ID and
    ''' initialized with that setup file. A failure creating or initializing one worker removes it
    ''' and moves on to the next folder. Any other exception ends the whole scan, keeps workers
    ''' already loaded and sets hasError.
    ''' </summary>
    Private Sub InitializeThread(ByVal runAsService As Boolean, ByRef hasError As Boolean, ByVal cmdOptions As ClientService.Contracts.ICmdOptions)
        Try
            '*******************************************
            '* Einfangen der vorhandenen Worker Type
            '*******************************************
            Dim buildVer As New Text.StringBuilder
            For Each drItem As DirectoryInfo In New DirectoryInfo(My.Application.Info.DirectoryPath).GetDirectories
                Dim SetupFile As FileInfo = drItem.GetFiles("ClientService.*.xml").GetFirstOrDefault

                If SetupFile IsNot Nothing Then
                    Dim selectedElement As IEnumerable(Of Xml.Linq.XElement) = XDocument.Load(SetupFile.FullName).Descendants(XML_NODE_WORKERS)
                    ' If the file has no workers element, xelFirst is Nothing and the attribute
                    ' read below throws, which ends the scan with hasError set.
                    Dim xelFirst As Xml.Linq.XElement = selectedElement.Select(Function(xxx) xxx).FirstOrDefault

                    ' Ini
                    Dim WorkerID As Integer = CInt(xelFirst.Attribute(XML_NODE_WORKERID))
                    Dim filename As String = SetupFile.Directory.FullName & "\" & CStr(xelFirst.Attribute(XML_NODE_DLLFILE))

                    ' Version info is read only for a DLL that exists. A missing DLL is handled
                    ' by the File.Exists check below.
                    Dim fviFile As FileVersionInfo = If(File.Exists(filename), FileVersionInfo.GetVersionInfo(filename), Nothing)

                    Dim NS As String = xelFirst.Attribute(XML_NODE_NAMESPACE)
                    Dim CS As String = xelFirst.Attribute(XML_NODE_CLASS)
                    ' Boolean.Parse accepts only "True" or "False", ignoring case; any other value
                    ' throws and ends the scan.
                    Dim ImpC As Boolean = Boolean.Parse(xelFirst.Attribute(XML_NODE_IMPLEMENTTYPE))

                    '****************************************************
                    '* Korrigiert die Abhängigkeit zwischen Console oder Service
                    '****************************************************
                    If File.Exists(filename) Then
                        ' The mapping is added for every DLL that exists, including those whose
                        ' implement flag is False and that are then never created.
                        _factory.AddMapping(Of IServiceWorker)(filename, NS, CS, True)

                        Dim Worker As IServiceWorker = Nothing

                        If ImpC = True Then
                            Try
                                ' create Instance
                                Worker = AssemblyResolver.ResolveObjectLogged(Of IServiceWorker)(_log, CS, New Object() {})

                                ' add Service Worker to List
                                Try
                                    _services.Add(WorkerID, Worker)
                                    _log.Debug("AddWorker: " & CS & " Mit ID: " & WorkerID.ToString() & " zur Tabelle hinzugefügt...")
                                Catch ex As Exception
                                    _log.Warn("Service: " & CS & "_" & ex.StackTrace.ToString())
                                    ImpC = False
                                    If _services.ContainsKey(WorkerID) AndAlso _services(WorkerID) Is Worker Then _services.Remove(WorkerID)
                                    _log.Warn("Service: " & CS & " wird nicht verwendet!")
                                    Continue For
                                End Try

                            Catch ex As Exception
                                _log.Warn("Service: " & CS & "_" & ex.StackTrace.ToString())
                                ImpC = False
                                If _services.ContainsKey(WorkerID) AndAlso _services(WorkerID) Is Worker Then _services.Remove(WorkerID)
                                _log.Warn("Service: " & CS & " wird nicht verwendet!")
                                Continue For
                            End Try

                            Try
                                ' Initialize Instance
                                _log.Debug("Worker[" & CS & "] wird initialisiert...")
                                ' RunBeforeInit acts as a gate: False drops the worker before
                                ' Initialize is called.
                                If Worker.RunBeforeInit(_factory, SetupFile, _log, cmdOptions) Then
                                    Try
                                        Worker.Initialize(CS, WorkerID, _factory, SetupFile, _setup)
                                        If Worker.IsInit Then
                                            _log.Debug(Worker.Name & "] wurde initialisiert...")
                                        End If
                                    Catch ex As Exception
                                        _log.Warn("Fehler bei der Ausführung von '" & Worker.Name & "' - " & ex.StackTrace.ToString())
                                        _log.Error(ex.StackTrace.ToString())
                                        ImpC = False
                                        ' Removal by ID alone here, since this worker was added
                                        ' under that ID a few lines above.
                                        _services.Remove(WorkerID)
                                        _log.Warn("Service: " & CS & " wird nicht verwendet!")
                                        Continue For
                                    End Try
                                Else
                                    ImpC = False
                                    _services.Remove(WorkerID)
                                    _log.Warn("Service: " & CS & " wird nicht verwendet!")
                                    Continue For
                                End If

                            Catch ex As InitializeException
                                _log.Warn(ex.StackTrace.ToString())
                            Catch
                                Throw
                            End Try

                            ' Info Versionen
                            buildVer.Append(CS & "('" & fviFile.FileVersion.ToString() & " ")
                        Else
                            _log.Warn("Service: " & CS & " wird nicht verwendet!")
                        End If
                    Else
                        _log.Warn("Service '" & filename & "' liegt nicht lokal für den Worker '" & CS & "' vor!")
                    End If
                End If
            Next
        Catch ex As Exception
            _log.Error(ex.Message)
            hasError = True
        End Try
    End Sub

    Private Sub OnCoreCanceledByError(ByVal workerID As Integer, ByVal errorMsg As String)
        _cancelByError = True
        _errorMsg = errorMsg
    End Sub
#End Region

#Region "Helper - Number To Alphanumeric"
    ' AlphaToNum receives an Alpha-Numeric String and 
    ' returns a Long called lNum in another System
    '(iSystem between 2 and 62)
    Function AlphaToNum(ByVal AlphaNum As String, ByVal iSystem As Integer) As Long Implements Contracts.ICore.AlphaToNum
        ' Digit values: 0–9 map to 0–9, A–Z to 10–35 (Asc − 55), a–z to 36–61 (Asc − 61). Example
        ' "123" base 10: first digit gives lPlaceValue 10 and lNum 10, the second gives 20 and
        ' lNum 120, and the last digit ends the loop and is added to give 123. Returns -1 for a
        ' base outside 2–62, an empty string or any other character, and 0 when an exception such
        ' as Long overflow occurs.
        Dim lNum As Long = 0
        Dim lPlaceValue As Long
        Dim sDigit As String

        AlphaToNum = -1
        Try
            If iSystem > 62 Or iSystem < 2 Then Exit Function

            Do
                sDigit = Mid(AlphaNum, 1, 1)
                Select Case sDigit
                    Case "0" To "9"
                        lPlaceValue = Convert.ToInt64(sDigit)
                    Case "A" To "Z"
                        lPlaceValue = Asc(sDigit) - 55
                    Case "a" To "z"
                        lPlaceValue = Asc(sDigit) - 61
                    Case Else
                        Exit Function
                End Select

                If Len(AlphaNum) = 1 Then Exit Do
                lPlaceValue = lPlaceValue * iSystem
                lNum = lNum * iSystem
                lNum = lNum + lPlaceValue
                AlphaNum = Mid(AlphaNum, 2)
            Loop

            lNum = lNum + lPlaceValue

            AlphaToNum = lNum
        Catch
            AlphaToNum = 0
        End Try
    End Function

    ' NumToAlpha receives a Long Value in the Normal System (base 10)
    ' and returns a String Value in the iSystem System
    ' (iSystem between 2 And 62)
    Function NumToAlphaNum(ByVal lNum As Long, ByVal iSystem As Integer) As String Implements Contracts.ICore.NumToAlphaNum
        ' Peels off the lowest digit with Mod and prepends its character, using the same digit
        ' alphabet as AlphaToNum. Example 26 base 16: remainder 10 gives "A" and 16 / 16 leaves 1;
        ' remainder 1 gives "1A" and 0 ends the loop. An input of 0 gives "0", and a base outside
        ' 2–62 gives "".
        Dim sNum As String = String.Empty
        Dim sign As Decimal

        Dim sAs As Decimal = New Decimal(lNum)
        Dim sDigit As Decimal

        Try
            If iSystem > 62 Or iSystem < 2 Then
                NumToAlphaNum = String.Empty
                Exit Function
            End If

            Do
                sign = sAs Mod iSystem
                sDigit = sign

                Select Case sDigit

                    Case 0 To 9
                        sNum = CStr(sign) & sNum

                    Case 10 To 35
                        sNum = Chr(55 + Convert.ToInt16(sign)) & sNum

                    Case Else
                        sNum = Chr(61 + Convert.ToInt16(sign)) & sNum
                End Select

                sAs = sAs - sign

                If sAs = 0 Then
                    Exit Do
                Else
                    ' The remainder was subtracted first, so the division is exact and
                    ' Convert.ToInt64 has no fraction to round.
                    sAs = New Decimal(Convert.ToInt64(sAs / iSystem))
                End If
            Loop

            NumToAlphaNum = sNum
        Catch
            NumToAlphaNum = String.Empty
        End Try
    End Function
#End Region

#Region "HEXRechnung"

    ''' <summary>
    ''' Keeps only hex characters in their original order; "0x1F-a" becomes "01Fa".
    ''' </summary>
    Public Function RepairHex(ByVal hexStr As String) As String Implements Contracts.ICore.RepairHex
        Dim cHexCharSet As String = "0123456789ABCDEFabcdef"
        Dim stb As New StringBuilder, i As Integer, sChar As String
        For i = 0 To hexStr.Length - 1
            sChar = hexStr.Substring(i, 1)
            If cHexCharSet.IndexOf(sChar) >= 0 Then stb.Append(sChar)
        Next i
        RepairHex = stb.ToString()
    End Function

    ''' <summary>
    ''' Non-hex characters are stripped first, then each remaining character's code is written as
    ''' two hex digits; "A1" gives "4131" and "zz" gives "".
    ''' </summary>
    Public Function HexFromString(ByVal Str As String) As String Implements Contracts.ICore.HexFromString
        Dim l As Integer = 0
        Dim stb As New StringBuilder
        Str = RepairHex(Str)
        For l = 0 To Str.Length - 1
            stb.Append(Hex(Asc(Str.Substring(l, 1))).PadLeft(2, "0"))
        Next l
        Return stb.ToString()
    End Function

    ''' <summary>
    ''' Decodes consecutive pairs, so an odd trailing character is ignored; "41424" gives "AB". An
    ''' invalid pair is logged with its index and the input, and "" is returned.
    ''' </summary>
    Public Function StringFromHex(ByVal HexStr As String) As String Implements Contracts.ICore.StringFromHex
        Dim i As Long = 0
        Dim sb As New System.Text.StringBuilder(HexStr.Length \ 2 + 1)
        Try
            For i = 0 To HexStr.Length \ 2 - 1
                sb.Append(Chr(CInt("&H" & HexStr.Substring(CInt(i * 2), 2))))
            Next
            Return sb.ToString()
        Catch ex As Exception
            _log.Error(ex.Message & " " & i.ToString & " '" & HexStr & "'", ex)
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' True when a running process whose name contains "Start_FileSysC" has a first module path
    ''' equal to fileName, ignoring case. Any exception, such as being denied access to another
    ''' process's modules, ends the scan with False, even if a later process would match.
    ''' </summary>
    Public Function CheckController(ByVal serviceName As String, ByVal fileName As String) As Boolean Implements Contracts.ICore.CheckController
        Try
            Dim Service As String = "Start_FileSysC"

            '*Laufende Prozesse ermitteln
            'Array mit allen Prozessen des Systems erstellen
            Dim processes() As Process = Process.GetProcesses()
            For i As Integer = 0 To processes.Length - 1
                If processes(i).ProcessName.Contains(Service) Then
                    'Module(Dateien) auflisten
                    If processes(i).Modules(0).FileName.ToLower() = fileName.ToLower() Then
                        Return True
                    End If

                End If
            Next i

            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Connects a client to port on the local side (empty host) and, when clientFile exists, sends
    ''' its content as a load-message request; a nonempty reply is logged as a successful update.
    ''' The client is disposed in Finally even when Connect throws.
    ''' </summary>
    Public Sub SendRequestExtern(ByVal port As Integer, ByVal clientFile As FileInfo) Implements Contracts.ICore.SendRequestExtern
        Try
            Dim vtcpclient As New Client
            Try
                vtcpclient.Connect(port, String.Empty)

                If clientFile.Exists Then
                    Dim ServerReply As String = LoadClientInstanceMessage(vtcpclient, clientFile.FullName)

                    If ServerReply IsNot Nothing AndAlso ServerReply.StartsWith("Cannot", StringComparison.Ordinal) Then

                    End If

                    If Not String.IsNullOrEmpty(ServerReply) Then
                        _log.Info("IO-Manager wurde mit der neue Konfiguration aktualisiert...")
                    End If
                Else
                    _log.Warn("Service '" & clientFile.FullName & " nicht vorhanden!")
                End If

            Finally
                CType(vtcpclient, IDisposable).Dispose()
            End Try

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sends the CMD_LOADMSG constant, ":" and the whole file text with the fixed first argument
    ''' 2513; a missing file gives "" without sending anything.
    ''' </summary>
    Private Function LoadClientInstanceMessage(ByVal owClient As TCPIPConnector.Client, ByVal ClientRegFile As String) As String
        Try
            If File.Exists(ClientRegFile) Then
                Return owClient.SendRequest(2513, CMD_LOADMSG & ":" & File.ReadAllText(ClientRegFile))
            End If

            Return String.Empty
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs IOAddMachine.exe from the application folder with "-P:" port and "-A:" file path and
    ''' blocks until it exits. Exit codes -1 to -4 are logged as warnings, and any other code as
    ''' already registered. If the executable is absent, nothing happens.
    ''' </summary>
    Public Sub SendRequestIntern(ByVal port As Integer, ByVal clientFile As FileInfo) Implements Contracts.ICore.SendRequestIntern
        Try
            '1. Schritt: IOMEssage User eintragen.
            Dim apfad As New FileInfo(My.Application.Info.DirectoryPath & "\IOAddMachine.exe")

            If apfad.Exists Then
                Dim IOParam As String = "-P:" & port.ToString() & " -A:" & clientFile.FullName
                Dim ProcessStartInfo = Process.Start(apfad.FullName, IOParam)
                ProcessStartInfo.WaitForExit()

                Select Case ProcessStartInfo.ExitCode
                    Case -4
                        _log.Warn("Kann die Konfigurationsdatei nicht finden!")
                        Exit Sub
                    Case -3
                        _log.Warn("Port ist eine Text!")
                        Exit Sub
                    Case -2
                        _log.Warn("Der Port konnte nicht eindeutig identifiziert werden!")
                        Exit Sub
                    Case -1
                        _log.Warn("IP Address Invalid!")
                        Exit Sub
                    Case Else
                        _log.Info("Die Konfiguration war bereit bei IOManager registriert!")
                        Exit Sub
                End Select
            End If

        Catch
            Throw
        End Try
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' The handlers are removed before the server is disposed so no event reaches this object
    ''' afterwards; with disposing False the server is left alone. The disposed flag is set on every
    ''' path.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing AndAlso _server IsNot Nothing Then
                RemoveHandler _server.RecievedMessage, AddressOf OwServer_RecievedMobileMessage
                RemoveHandler _server.CanceledByError, AddressOf _server_CanceledByError
                Dim serverDisposable As IDisposable = TryCast(_server, IDisposable)
                If serverDisposable IsNot Nothing Then serverDisposable.Dispose()
            End If
        End If
        Me.disposed = True
    End Sub

#End Region

End Class
