' Plugs a text comparison into a host plugin framework: it answers identity queries, routes
' external actions, refreshes menus and protocol views when selected, and turns file selections
' into comparisons. Files arrive through FilesSelected and are collected by AddSelectedFiles into
' _entries. Once two are held, the active settings are cloned, a protocol and a compare unit are
' created, each file is loaded, and StartComparison runs. ImportFile drives an importer through
' Create, a buffer load, MakeStructure and MakeTML, copying the import protocols into the compare
' unit's notifications on success, and BuildDocumentXml wraps the resulting TML structure in an
' XDocument. Most import failures are reported through ShowDialogMessage and end in Nothing rather
' than an exception.
Imports log4net
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid

Partial Public Class TextCompare
    Inherits PrileTix.Contracts.PluginBase
    Implements PrileTix.TextCompare.Contracts.ITextCompare

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' Reports a status text, then returns the number of items in _fileList, which is kept apart
    ''' from the two-file selection held in _entries.
    ''' </summary>
    Private Function CountFiles() As Integer
        ReportStatus(StringDecoder.GetString(-41252600))
        Return _fileList.Count
    End Function
#End Region ' Properties

#Region "IPlugin"

#Region "Properties"

    ' GUID der Erweiterung
    Public Overrides ReadOnly Property ID() As Guid
        Get
            ' Parsed from decoded text on every read; Guid.Parse throws a FormatException if that
            ' text is not a valid GUID.
            Return Guid.Parse(StringDecoder.GetString(-41252580))
        End Get
    End Property

    ' Name
    Public Overrides ReadOnly Property Name() As String
        Get
            Return StringDecoder.GetString(-41247523)
        End Get
    End Property

    ' Version
    Public Overrides ReadOnly Property Version() As System.Version
        Get
            ' Read from the metadata of the executing assembly, so it follows the build of this
            ' plugin assembly rather than the host.
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        End Get
    End Property

    Public Overrides ReadOnly Property AssemblyName As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        End Get
    End Property

#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' Catch/Throw rethrows unchanged, so callers see the original exception from GetHelpFilePath.
    ''' </summary>
    Public Overrides Function GetHelpFileName() As String
        Try
            Return GetHelpFilePath()
        Catch
            Throw
        End Try
    End Function

    Private Function GetHelpFilePath() As String
        Try
            ' The path is built by plain string concatenation onto the directory's full name, so
            ' the appended text must supply its own separator. A missing file gives String.Empty
            ' plus a warning, not an exception.
            Dim filename As String = _helpDirectory.FullName + StringDecoder.GetString(-41252352)
            If File.Exists(filename) Then
                Return filename
            Else
                Log.Warn(StringDecoder.GetString(-41250138) + filename + StringDecoder.GetString(-41250124))
                Return String.Empty
            End If
        Catch
            Throw
        End Try
    End Function

    Public Overrides Function GetVideos() As Uri
        Try
            ' The configuration read falls back to String.Empty, which leads to Nothing rather
            ' than an empty Uri.
            Dim uri As String = Config.GetValue(StringDecoder.GetString(-41247626), StringDecoder.GetString(-41252308), String.Empty)
            If Not String.IsNullOrEmpty(uri) Then
                ' A malformed value makes New Uri throw; the Catch below logs it as a warning and
                ' returns Nothing, so a bad setting never reaches the caller as an exception.
                Return New Uri(uri)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Log.Warn(ex.Message, ex)
            Return Nothing
        End Try
    End Function

    Private Function BuildDocumentXml(compareset As PrileTix.TextCompare.Contracts.ICompareUnit, importer As PrileTix.Import.Contracts.IImport, filename As String) As XDocument
        Try
            ' Unlike ImportFile, a missing file here surfaces as an ArgumentException to the
            ' caller; ImportFile itself is only reached for an existing path.
            LogDebug(StringDecoder.GetString(-41252291))
            ' Dies soll ein Prüfung, ob die zu importierende Datei vorhanden ist.
            If Not File.Exists(filename) Then Throw New ArgumentException(StringDecoder.GetString(-41252137) + filename + StringDecoder.GetString(-41250124))
            Dim tmlStructure As XDocument = Nothing
            ' ImportFile catches its own exceptions and returns Nothing, so the null check below
            ' is the only failure signal seen here; in that case Nothing is returned as the
            ' document.
            Dim importObject As PrileTix.Import.Contracts.IImportObject = ImportFile(compareset, importer, filename)
            LogDebug(StringDecoder.GetString(-41252124))
            If importObject IsNot Nothing Then
                tmlStructure = New XDocument(importObject.TMLStructure)
            Else
                Log.Debug(StringDecoder.GetString(-41252212))
            End If
            LogDebug(StringDecoder.GetString(-41252165))
            LogDebug(StringDecoder.GetString(-41251997))
            Return tmlStructure
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Importiert eine Datei auf Datenstruktur
    ''' </summary>
    ''' <param name="filename">Dateiname</param>
    ''' <returns>Datenstruktur oder null</returns>
    ''' <remarks>Es werden keine Nutzereingriffe in der Form von Fragen vorgenommen.</remarks>
    Private Function ImportFile(compareset As PrileTix.TextCompare.Contracts.ICompareUnit, importer As PrileTix.Import.Contracts.IImport, filename As String) As PrileTix.Import.Contracts.IImportObject
        Try
            LogDebug(StringDecoder.GetString(-41251974))
            Dim resultMsg As String = String.Empty
            ' Create runs before the progress group is opened; its result is only evaluated
            ' afterwards, so every failure branch still passes through the Finally that ends the
            ' progress group.
            Dim resImport As PrileTix.Import.Contracts.CreateImportResult = importer.Create(filename)
            ' Progress Start
            Dim title As String = MsgText(StringDecoder.GetString(-41252072), StringDecoder.GetString(-41252072)) + StringDecoder.GetString(-41246970) + Path.GetFileName(filename) + StringDecoder.GetString(-41252057) + MsgText(StringDecoder.GetString(-41252047), StringDecoder.GetString(-41252047))
            ' The four trailing values total 100 in both branches; for the listed GAEB DA XML
            ' types 70 of them go to the third of the four steps instead of an even 30/30/30
            ' split.
            Select Case importer.ImportType
                Case PrileTix.Import.Contracts.IDocumentStructure.StructureType.GAEB_DA_XML_X80, PrileTix.Import.Contracts.IDocumentStructure.StructureType.GAEB_DA_XML_X81, PrileTix.Import.Contracts.IDocumentStructure.StructureType.GAEB_DA_XML_X83, PrileTix.Import.Contracts.IDocumentStructure.StructureType.GAEB_DA_XML_X84
                    StartProgressGroup(Me, 4, 1, title, 10, 10, 70, 10)
                Case Else
                    StartProgressGroup(Me, 4, 1, title, 30, 30, 30, 10)
            End Select

            ' Only Successful falls through to the load step. For Unknown, the three X81..X86
            ' import types show an error dialog; every other non-success result only sets
            ' resultMsg and returns Nothing without showing it.
            Select Case resImport
                Case PrileTix.Import.Contracts.CreateImportResult.Successful
                Case PrileTix.Import.Contracts.CreateImportResult.Unknown
                    If importer.ImportType = PrileTix.Import.Contracts.IDocumentStructure.StructureType.X81__X84_X86__Import OrElse importer.ImportType = PrileTix.Import.Contracts.IDocumentStructure.StructureType.X81__X84_X86_Import_noAccess OrElse importer.ImportType = PrileTix.Import.Contracts.IDocumentStructure.StructureType.X81__X84_X86_Import_Offline Then
                        resultMsg = StringDecoder.GetString(-41251865)
                        ShowDialogMessage(resultMsg, PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Error)
                    Else
                        resultMsg = StringDecoder.GetString(-41251948)
                    End If
                    Return Nothing
                Case PrileTix.Import.Contracts.CreateImportResult.Failed
                    resultMsg = StringDecoder.GetString(-41251897)
                    Return Nothing
                Case PrileTix.Import.Contracts.CreateImportResult.FileNotFound
                    resultMsg = String.Concat(StringDecoder.GetString(-41250138), filename, StringDecoder.GetString(-41251906))
                    Return Nothing
                Case Else
                    resultMsg = StringDecoder.GetString(-41253787)
                    Return Nothing
            End Select

            ' Create reported success, yet ImportObject may still be Nothing; that case is shown
            ' as an error and the numeric Create result is logged.
            Dim importObject As PrileTix.Import.Contracts.IImportObject = importer.ImportObject
            If importObject IsNot Nothing Then
                ' The buffer is loaded from the same path that was passed to Create.
                Dim loadResult As PrileTix.Import.Contracts.IBuffer.LoadFromFileResults = importObject.Buffer.LoadFromFile(filename)
                Select Case loadResult
                    Case PrileTix.Import.Contracts.IBuffer.LoadFromFileResults.Successful
                    Case PrileTix.Import.Contracts.IBuffer.LoadFromFileResults.Cancel
                        resultMsg = StringDecoder.GetString(-41253839)
                        Log.Debug(StringDecoder.GetString(-41253679) + loadResult.ToString())
                    Case PrileTix.Import.Contracts.IBuffer.LoadFromFileResults.Failed
                        resultMsg = StringDecoder.GetString(-41253665)
                    Case Else
                        resultMsg = StringDecoder.GetString(-41253639)
                End Select

                ' Only a successful load reaches MakeStructure; Cancel, Failed and any other
                ' result go to the Else branch, which shows the message chosen in the Select
                ' above.
                If loadResult = PrileTix.Import.Contracts.IBuffer.LoadFromFileResults.Successful Then
                    Dim structureResult As PrileTix.Import.Contracts.IImportObject.MakeStructureResults = importObject.MakeStructure(StringDecoder.GetString(-41253697))
                    Select Case structureResult
                        Case PrileTix.Import.Contracts.IImportObject.MakeStructureResults.Successful
                            ' OK
                        Case PrileTix.Import.Contracts.IImportObject.MakeStructureResults.StructureError, PrileTix.Import.Contracts.IImportObject.MakeStructureResults.NoStructure, PrileTix.Import.Contracts.IImportObject.MakeStructureResults.InvalidFile, PrileTix.Import.Contracts.IImportObject.MakeStructureResults.IdError
                            ' KO
                            resultMsg = StringDecoder.GetString(-41253555)
                            Log.Debug(StringDecoder.GetString(-41253526) + structureResult.ToString())
                        Case Else
                            resultMsg = StringDecoder.GetString(-41253621)
                    End Select

                    ' Non-successful structure results skip this block and fall to the shared
                    ' error dialog further down.
                    If structureResult = PrileTix.Import.Contracts.IImportObject.MakeStructureResults.Successful Then
                        ' Rendering zum TML-Document
                        Dim questionId As New Guid
                        ' The key returned by WriteQuestion is handed to MakeTML and then checked
                        ' with CheckAnswer using the same questionId, so this write, MakeTML,
                        ' check order has to be kept together.
                        Dim key As String = Core.Security.WriteQuestion(SessionId, SessionKey, questionId, StringDecoder.GetString(-41253412), StringDecoder.GetString(-41253390))
                        Dim resultTML As PrileTix.Import.Contracts.IImportObject.MakeTMLResults = importObject.MakeTML(key)
                        CheckAnswer(key, questionId)
                        Select Case resultTML
                            Case PrileTix.Import.Contracts.IImportObject.MakeTMLResults.Successful
                                ' On success the import protocols are copied into the compare unit
                                ' before the object is returned; this is the only path that
                                ' returns a non-null object.
                                FillNotifications(compareset, importObject)
                                Return importObject
                            ' The three multi-import results show an error dialog; any other
                            ' MakeTML result sets resultMsg but returns without showing it.
                            Case PrileTix.Import.Contracts.IImportObject.MakeTMLResults.NoMultiImportPossible, PrileTix.Import.Contracts.IImportObject.MakeTMLResults.MultiKeyExists, PrileTix.Import.Contracts.IImportObject.MakeTMLResults.MultiKeyError
                                resultMsg = StringDecoder.GetString(-41253485)
                                ShowDialogMessage(resultMsg, PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Error)
                                Return Nothing
                            Case Else
                                resultMsg = StringDecoder.GetString(-41253443)
                                Return Nothing
                        End Select
                    End If
                    ' Fehler ausgeben und --> Return Nothing
                    ShowDialogMessage(resultMsg, PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Error)
                    ' Shared exit for every failed MakeStructure result, showing the message
                    ' chosen above.
                    Return Nothing
                Else
                    ' Fehler ausgeben und --> Return Nothing
                    ShowDialogMessage(resultMsg, PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Error)
                    Return Nothing
                End If
            Else
                ' Reached when Create succeeded but produced no import object.
                ShowDialogMessage(StringDecoder.GetString(-41253363), PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Error)
                Log.DebugFormat(StringDecoder.GetString(-41253182), CInt(resImport).ToString())
                Return Nothing
            End If
        Catch ex As Exception
            ' Any exception is logged at debug level with only its message and turned into
            ' Nothing, so BuildDocumentXml sees a null result rather than an exception.
            Log.DebugFormat(StringDecoder.GetString(-41253124), ex.Message)
            Return Nothing
        Finally
            ' Runs on every exit from the Try, including the early returns, so the progress group
            ' opened above is ended on both success and failure paths.
            LogDebug(StringDecoder.GetString(-41253221))
            ' Progress Stop
            EndProgressGroup(Me)
        End Try
    End Function

    ''' <summary>
    ''' Public ITextCompare entry that shows an information dialog with a single OK button.
    ''' </summary>
    Public Sub ShowInfoMessage(message As String) Implements PrileTix.TextCompare.Contracts.ITextCompare.ShowInfoMessage
        Try
            ShowDialogMessage(message, PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Information)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ShowDialogMessage(message As String, buttons As PrileTix.Contracts.INotifier.TaskDialogButtons, icon As PrileTix.Contracts.INotifier.TaskDialogIcons)
        Try
            ' Title comes from MsgText(Name, Description); the caller's buttons and icon are
            ' passed through, and the remaining text slots are left empty.
            ShowTaskDialog(MsgText(Name, Description), String.Empty, MsgText(StringDecoder.GetString(-41253191) + message, message), String.Empty, String.Empty, String.Empty, buttons, icon, PrileTix.Contracts.INotifier.TaskDialogIcons.None, MsgText(StringDecoder.GetString(-41253050), StringDecoder.GetString(-41253010)), String.Empty, String.Empty)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Walks every value of the ProtocolKeys enum, fetches that protocol from the import object and
    ''' registers it in compareset.Notifications under its Id string.
    ''' </summary>
    Private Sub FillNotifications(compareset As PrileTix.TextCompare.Contracts.ICompareUnit, importObject As PrileTix.Import.Contracts.IImportObject)
        Try
            Dim uiprotocol As UIControls.Contracts.INotifications
            ' An exception, such as an InvalidCastException from the DirectCast, is caught below,
            ' logged as a warning and ends the loop; entries added before it stay in
            ' Notifications.
            For Each protocolKey As PrileTix.Import.Contracts.IImportObject.ProtocolKeys In [Enum].GetValues(GetType(PrileTix.Import.Contracts.IImportObject.ProtocolKeys))
                uiprotocol = importObject.GetProtocol(protocolKey)
                Log.DebugFormat(StringDecoder.GetString(-41253095), DirectCast(uiprotocol, UIControls.Contracts.IProtocol).Name, uiprotocol.Count())
                ' Debug.Print is conditional on the DEBUG symbol, so this line only produces
                ' output in debug builds.
                Debug.Print(StringDecoder.GetString(-41253095), DirectCast(uiprotocol, UIControls.Contracts.IProtocol).Name, uiprotocol.Count())
                compareset.Notifications.Add(DirectCast(uiprotocol, UIControls.Contracts.IProtocol).Id.ToString(), DirectCast(uiprotocol, UIControls.Contracts.IProtocol))
            Next
            Log.Debug(StringDecoder.GetString(-41252916) + compareset.Notifications.Count().ToString)
        Catch ex As Exception
            Log.Warn(ex)
        End Try
    End Sub

#Region "Application"

    Public Overrides Function OnAction(actionKey As String, ParamArray params As Object()) As Object
        Try
            ' External actions are forwarded to HandleAction; exceptions are rethrown unchanged.
            Return HandleAction(actionKey, params)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Führt eine Aktion aus, die von aussen angefordert wird
    ''' </summary>
    ''' <param name="actionKey">Befehl was aufgerufen werden soll</param>
    ''' <param name="[params]">Aufrufparameter</param>
    ''' <returns>Nothing</returns>
    ''' <remarks>Funktionsaufruf von aussen</remarks>
    Private Function HandleAction(actionKey As String, params As Object()) As Object
        Try
            LogDebug(StringDecoder.GetString(-41252407))
            ' hier die Actions schalten
            Select Case actionKey
                Case StringDecoder.GetString(-41252391)
                    ' CBool converts params(0), so this key expects at least one argument that is
                    ' convertible to Boolean.
                    If HasWorkSpace() Then RetrieveWorkSpace().HideNotifications = CBool(params(0))
                    Exit Select
                Case StringDecoder.GetString(-41252365)
                    ' Without arguments this key does nothing; params(0) must implement IProtocol,
                    ' or DirectCast throws.
                    If params IsNot Nothing AndAlso params.Count > 0 Then
                        Dim protocol As UIControls.Contracts.IProtocol = DirectCast(params(0), UIControls.Contracts.IProtocol)
                        protocol.Clear()
                    End If
                    Exit Select
                Case Else
                    ' Unknown keys return at once and skip the closing debug line; every path in
                    ' this method returns Nothing.
                    Return Nothing
            End Select
            LogDebug(StringDecoder.GetString(-41252471))
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    Public Overrides Sub AfterSelection()
        Try
            ' Called by the host after this plugin is selected; rebuilds the menu and redisplays
            ' any existing results.
            UpdateMenuState()
        Catch
            Throw
        End Try
    End Sub

    Private Sub UpdateMenuState()
        Try
            ' The app menu items are reset first, then five items are hidden, then the license is
            ' applied, so the menu state is rebuilt from scratch on each selection.
            ResetAppMenuItems()
            ShowAppMenuItem(PrileTix.Contracts.INotifier.AppMenuItem.Import, False)
            ShowAppMenuItem(PrileTix.Contracts.INotifier.AppMenuItem.Information, False)
            ShowAppMenuItem(PrileTix.Contracts.INotifier.AppMenuItem.Print, False)
            ShowAppMenuItem(PrileTix.Contracts.INotifier.AppMenuItem.Export, False)
            ShowAppMenuItem(PrileTix.Contracts.INotifier.AppMenuItem.Menu, False)

            ApplyLicense(CurrentSettings)
            ' gibt es schon Ergebnisse?
            If HasWorkSpace() Then
                If RetrieveWorkSpace().CompareUnit IsNot Nothing Then
                    ShowCompareResults(RetrieveWorkSpace().CompareUnit)
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub ApplyLicense(settings As PrileTix.Compare.Contracts.ISettings)
        Try
            ' Nothing settings leave the action state untouched.
            If settings Is Nothing Then
                Return
            End If
            ' Only ActivatedExtendet passes True to the same action; NotActivated, ActivatedSimple
            ' and any other value pass False.
            Select Case settings.License
                Case PrileTix.Compare.Contracts.ISettings.enLicense.NotActivated, PrileTix.Compare.Contracts.ISettings.enLicense.ActivatedSimple
                    DoAction(Me, StringDecoder.GetString(-41252455), False)
                Case PrileTix.Compare.Contracts.ISettings.enLicense.ActivatedExtendet
                    DoAction(Me, StringDecoder.GetString(-41252455), True)
                Case Else
                    DoAction(Me, StringDecoder.GetString(-41252455), False)
            End Select
        Catch
            Throw
        End Try
    End Sub

    Public Overrides Sub BeforeLostSelection()
        ResetState()
    End Sub

    Private Sub ResetState()
    End Sub
#End Region ' Application

    ''' <summary>
    ''' löscht alle Protokolle und zeigt dann den Vergleich an
    ''' </summary>
    ''' <param name="compareset">Objekt mit allen Daten (Protokollvergleich)</param>
    Private Sub ShowCompareResults(compareset As PrileTix.TextCompare.Contracts.ICompareUnit)
        Try
            LogDebug(StringDecoder.GetString(-41252430))
            If HasWorkSpace() Then
                Dim hideNotifications As Boolean = RetrieveWorkSpace().HideNotifications
            End If
            ' Protocols are cleared even when compareset or its Notifications is Nothing, in which
            ' case nothing new is shown afterwards.
            ClearProtocols(Me)
            If compareset IsNot Nothing AndAlso compareset.Notifications IsNot Nothing Then
                Log.Debug(StringDecoder.GetString(-41252275) + compareset.Notifications.Count().ToString)
                ' Shows the protocols that FillNotifications collected for this compare unit.
                ShowProtocols(Me, compareset.Notifications, False)
            End If
            LogDebug(StringDecoder.GetString(-41252247))
        Catch
            Throw
        End Try
    End Sub

#End Region 'Methods
#End Region ' IPlugin

#Region "ITextCompare"

    Public Overrides Sub FilesSelected(sender As PrileTix.Contracts.IPlugin, ParamArray fileNames As String())
        Try
            ' Forwards to HandleFilesSelected, which logs its own exceptions instead of rethrowing
            ' them.
            HandleFilesSelected(sender, fileNames)
        Catch
            Throw
        End Try
    End Sub

    Private Sub HandleFilesSelected(plugin As PrileTix.Contracts.IPlugin, fileNames As String())
        Try
            LogDebug(StringDecoder.GetString(-41252865))
            ' Only selections sent by this plugin itself are handled; a call from any other plugin
            ' is ignored.
            If plugin Is Me Then
                ' close all open frmStatistik's
                If _statisticsForm IsNot Nothing Then
                    ' An open statistics form is closed before a new selection is handled.
                    _statisticsForm.Close()
                End If

                ' AddSelectedFiles returns how many files are now held: 0 stops here, 1 asks for
                ' the partner file, and 2 starts a comparison.
                Select Case AddSelectedFiles(fileNames)
                    Case 0
                        ' es ist nichts angekommen
                        Exit Select
                    Case 1
                        ' With one file held, the dialog asks for the second; the nested
                        ' FilesSelected call adds it as the second entry, reaches case 2 and runs
                        ' the comparison before WorkDirectory is updated here.
                        Dim fod As New OpenFileDialog()
                        If ShowOpenFileDialog(fod, StringDecoder.GetString(-41252974), False) = DialogResult.OK Then
                            FilesSelected(Me, New String() {fod.FileName})
                            _activeSettings.WorkDirectory = Path.GetDirectoryName(fod.FileName)
                        End If
                        Exit Select
                    Case 2
                        ' Rechecks the stored count, since the comparison below loads every entry
                        ' in _entries.
                        If _entries.Count = 2 Then
                            Dim selectset As PrileTix.Compare.Contracts.ISettings = Nothing
                            ' Settings are cloned so each comparison gets its own settings object,
                            ' labelled with the number of existing compare units plus one.
                            selectset = CloneSettings(_activeSettings)
                            If selectset IsNot Nothing Then
                                ' A new protocol replaces _protocol, and the previous compare unit
                                ' is passed to CreateCompareUnit together with the cloned
                                ' settings.
                                _protocol = CreateProtocol(_protocol, selectset)
                                SetCompareUnit(CreateCompareUnit(GetCompareUnit(), selectset, _protocol))
                                If GetCompareUnit() IsNot Nothing Then
                                    For Each fileName As String In _entries
                                        ' Files are loaded in _entries order, which is the order
                                        ' they were selected or passed in.
                                        LoadFile(GetCompareUnit(), fileName)
                                    Next
                                    StartComparison(_InitUI, GetCompareUnit())
                                End If
                            End If
                        End If
                        Exit Select
                End Select
            End If
        Catch ex As Exception
            ' Exceptions are logged as errors and not rethrown, so the host never sees failures
            ' from a file selection.
            Log.Error(ex.Message, ex)
        Finally
            LogDebug(StringDecoder.GetString(-41252947))
            ' Runs for the nested call from the file dialog as well, so progress is cleared once
            ' after the inner call and once again here.
            ClearProgress(Me)
        End Try
    End Sub

    Private Function CreateProtocol(protocol As PrileTix.TextCompare.Contracts.IProtocol, compareparam As PrileTix.Compare.Contracts.ISettings) As PrileTix.TextCompare.Contracts.IProtocol
        Try
            ' The protocol name is Name, a decoded separator and the number of existing compare
            ' units plus one; with two existing units the suffix is 3. The incoming protocol
            ' argument is only replaced and not read.
            Dim newProtocol As New Protocol(Me, compareparam, Name + StringDecoder.GetString(-41247573) + (GetCompareUnits().Count + 1).ToString())
            ' A protocol starts closed when the settings say the protocol should not be shown.
            newProtocol.IsClosed = Not compareparam.ShowProtocol
            protocol = newProtocol

            Return protocol
        Catch
            Throw
        End Try
    End Function

    Private Function CloneSettings(settings As PrileTix.Compare.Contracts.ISettings) As PrileTix.Compare.Contracts.ISettings
        Try
            Dim clonedSettings As PrileTix.Compare.Contracts.ISettings = Nothing
            If _settings Is Nothing Then Log.Warn(StringDecoder.GetString(-41254848))
            If settings IsNot Nothing Then
                ' The clone label uses the same count plus one as the protocol name in
                ' CreateProtocol.
                clonedSettings = settings.Clone(StringDecoder.GetString(-41254806) + (GetCompareUnits().Count + 1).ToString)
                ' If Clone yields Nothing, the original settings object is returned without
                ' subscribing to template changes, so the new comparison shares it with the
                ' caller.
                If clonedSettings IsNot Nothing Then
                    SubscribeTemplateChanges(clonedSettings)
                    Return clonedSettings
                Else
                    Return settings
                End If
            Else
                ' Nothing settings give Nothing, which makes HandleFilesSelected skip the
                ' comparison.
                Log.Warn(StringDecoder.GetString(-41254789))
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Übernimmt die ausgewählten Dateien
    ''' </summary>
    ''' <param name="fileNames">der zu prüfende Array</param>
    ''' <returns>Anzahl der gemerkten Dateien oder 0</returns>
    Private Function AddSelectedFiles(fileNames As String()) As Integer
        Try
            ' Dispatches on the number of names passed: 0 returns 0, 1 adds to the current pair, 2
            ' replaces it, and more than 2 shows a warning, empties both lists and returns 0.
            Select Case fileNames.Count
                Case 0
                    Return 0
                Case 1
                    ' A single missing file is rejected with a warning and leaves _entries
                    ' unchanged.
                    If Not System.IO.File.Exists(fileNames(0)) Then
                        Log.Warn(StringDecoder.GetString(-41250138) + fileNames(0) + StringDecoder.GetString(-41250124))
                        Return 0
                    End If
                    If _entries IsNot Nothing Then
                        ' When a full pair is already held, it is dropped before the new file is
                        ' added; for example, entries A and B followed by C leave only C, and 1 is
                        ' returned so the caller asks for a partner.
                        Select Case _entries.Count
                            Case 0 ' nichts
                            Case 1
                            Case 2
                                _entries.Clear()
                                ClearFileList()
                        End Select
                        ' es wird eine selektiert
                        _entries.Add(fileNames(0))
                        Return _entries.Count
                    End If
                    ' Reached only when _entries is Nothing.
                    Return 0
                Case 2
                    ' With two names, missing files are only warned about; both names are still
                    ' stored.
                    For Each fileName As String In fileNames
                        If Not System.IO.File.Exists(fileName) Then
                            Log.Warn(StringDecoder.GetString(-41250138) + fileName + StringDecoder.GetString(-41250124))
                        End If
                    Next
                    If _entries IsNot Nothing Then
                        _entries.Clear()
                        For Each fileName As String In fileNames
                            _entries.Add(fileName)
                        Next
                        ' _fileList is emptied whenever _entries is replaced by a new pair.
                        ClearFileList()
                        Return _entries.Count
                    Else
                        Return 0
                    End If
                Case Else
                    ShowMessageBox(StringDecoder.GetString(-41254719), StringDecoder.GetString(-41254689), PrileTix.Contracts.INotifier.TaskDialogButtons.OK, PrileTix.Contracts.INotifier.TaskDialogIcons.Warning)
                    ClearFileList()
                    If _entries IsNot Nothing Then _entries.Clear()
                    Return 0
            End Select
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' departure picks the mode: 0 checks that the given files exist, 1 asks for a file and starts
    ''' a new selection, 2 rebuilds the compare unit from _fileList and runs it, and any other value
    ''' empties the file list and shows a message.
    ''' </summary>
    Private Sub ApplyFileListMode(departure As Integer, selectSettingsToUi As PrileTix.Compare.Contracts.ISettings, fileSelect As String())
        Try
            Select Case departure
                Case 0 ' load File
                    For Each fileName As String In fileSelect
                        If Not File.Exists(fileName) Then
                            Log.Warn(StringDecoder.GetString(-41250138) + fileName + StringDecoder.GetString(-41250124))
                            ' Exit Select leaves both the loop and the Select, so checking stops
                            ' at the first missing file.
                            Exit Select
                        End If
                    Next
                    Exit Select
                Case 1 ' neuen Vergleich starten
                    Dim fod As New OpenFileDialog()
                    If ShowOpenFileDialog(fod, StringDecoder.GetString(-41252974), False) = DialogResult.OK Then
                        FilesSelected(Me, New String() {fod.FileName})
                        ' The chosen folder is written to both the passed settings and _settings,
                        ' after the nested FilesSelected call has run.
                        selectSettingsToUi.WorkDirectory = Path.GetDirectoryName(fod.FileName)
                        _settings.WorkDirectory = Path.GetDirectoryName(fod.FileName)
                    End If
                    Exit Select
                Case 2
                    ' The work directory is taken from CurrentSettings before the compare unit is
                    ' created with these settings.
                    selectSettingsToUi.WorkDirectory = CurrentSettings.WorkDirectory
                    SetCompareUnit(CreateCompareUnit(GetCompareUnit(), selectSettingsToUi, _protocol))
                    If GetCompareUnit() IsNot Nothing Then
                        ' The compare unit's list is emptied and then refilled with new
                        ' FileListItem objects holding each name and doc from _fileList, in the
                        ' same order.
                        GetCompareUnit().FileList.Clear()
                        For Each item As PrileTix.Compare.Contracts.FileListItem In _fileList
                            GetCompareUnit().FileList.Add(New PrileTix.Compare.Contracts.FileListItem() With {.name = item.name, .doc = item.doc})
                        Next
                        StartComparison(_InitUI, GetCompareUnit())
                    End If
                    Exit Select
                Case Else
                    ' For an unrecognised departure value, the file list is emptied before the
                    ' information message is shown.
                    ClearFileList()
                    ShowInfoMessage(MsgText(StringDecoder.GetString(-41254672), StringDecoder.GetString(-41254765)))
                    Log.Debug(StringDecoder.GetString(-41254592))
                    Exit Select
            End Select
        Catch
            Throw
        End Try
    End Sub
#End Region ' ITextCompare

End Class
