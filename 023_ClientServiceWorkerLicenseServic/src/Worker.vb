' Runs a licensing worker that answers encoded license questions passed through DoWork and watches
' the system clock for backward shifts between runs. Initialize resolves loggers, the security
' service and the config reader, and RunAfterInit resolves the helper workers and starts a
' one-minute watcher timer. When that timer fires, ScheduleTimeRequest replaces it with two
' repeating timers: one re-reads the last network-time record, and one re-runs InitWatcher.
' InitWatcher decrypts a time-table file, works out how far the clock has gone backwards, and
' writes the record back. Any time-table error sets _UseFrida, after which
' DoWorkDecryptAnswerDataAuth refuses every request for the rest of the process.
Imports ProductBuilder.Contracts
Imports ClientService.Contracts
Imports log4net
Imports Security.Contracts
Imports System.Text.RegularExpressions

''' <summary>
''' Only FillKeys is bound to ILicenseWorker; because it is declared Private, outside code can reach
''' it only through an ILicenseWorker reference.
''' </summary>
Public Class Worker
    Inherits BaseWorker
    Implements ILicenseWorker

#Region "Variables"


#Region "Base Fields"
    Private BackGroundWorker As ComponentModel.BackgroundWorker = Nothing
    ''' <summary>
    ''' Licensed applications keyed by session Guid; CreateOrGetLicensedApplication looks entries up
    ''' and DisableLicenseApplication removes them by their session token.
    ''' </summary>
    Private Productes As New Dictionary(Of Guid, Application)
#End Region

    Private _ConfigFile As IO.FileInfo = Nothing
    Private _GlobalSettings As ClientService.Contracts.ISettings = Nothing
    Private _Core As ClientService.Contracts.ICore = Nothing
    Private _Security As Security.Contracts.ISecurity = Nothing
    ''' <summary>
    ''' Key passed to every EncryptLevel1, DecryptLevel1 and CryptERR call, so the time-table file
    ''' and the debug lines can be read back only with this same value.
    ''' </summary>
    Private _Passphrase As String = "PASSPHRASE_PLACEHOLDER"
    ''' <summary>
    ''' Once True, DoWorkDecryptAnswerDataAuth returns a "session disabled" error;
    ''' DisableLicenseSessions is the only place that changes it, and nothing in this class sets it
    ''' back to False.
    ''' </summary>
    Private _UseFrida As Boolean = False
    Private _WriteOnlyEncrypted As Boolean = False

    ''' <summary>
    ''' Fallback URI used by DoWorkSendEmail when the caller passes Nothing.
    ''' </summary>
    Private _Producer As Uri = New Uri("https://producer.zalsano.example/")


    ''' <summary>
    ''' _Watcher fires once, a minute after start-up; _TimeTableRecord then repeats InitWatcher, and
    ''' _UpdateSettings repeats CheckNetworkDateTime.
    ''' </summary>
    Private WithEvents _TimeTableRecord As Timers.Timer
    Private WithEvents _UpdateSettings As Timers.Timer
    Private WithEvents _Watcher As Timers.Timer
    ''' <summary>
    ''' _InfoWriter takes plain log lines; _DebugWriter is written only through WriteDebug, which
    ''' encrypts each line before logging it.
    ''' </summary>
    Private _InfoWriter As log4net.ILog = Nothing
    Private _DebugWriter As log4net.ILog = Nothing
    ''' <summary>
    ''' _ServiceWorker carries authorization payloads for DoWorkAuth, and _LicenseWorker collects
    ''' client data for SendClientFile.
    ''' </summary>
    Private _ServiceWorker As ClientService.Contracts.IServiceWorker = Nothing
    Private _UtilsWorker As ClientService.Contracts.IServiceWorker = Nothing
    Private _LicenseWorker As ClientService.Contracts.IServiceWorker = Nothing
    Private _IniReader As ConfigReaderWrapper = Nothing

    ''' <summary>
    ''' _WorkingPeriodCheckTimeout limits the gap between the two network-check stamps,
    ''' _TimeDiffCheckTimeout limits the gap between the last check and now, and
    ''' _NetworkDateTimeCheckTimeout limits the accumulated backward shift; each is 24 hours.
    ''' </summary>
    Private _WorkingPeriodCheckTimeout As TimeSpan = New TimeSpan(24, 0, 0)
    Private _TimeDiffCheckTimeout As TimeSpan = New TimeSpan(24, 0, 0)
    Private _TimeShiftCheckTimeout As TimeSpan = New TimeSpan(90, 0, 0, 0)
    Private _NetworkDateTimeCheckTimeout As TimeSpan = New TimeSpan(24, 0, 0)

    ''' <summary>
    ''' Time servers that GetNetworkDateTime tries in this order over the daytime port.
    ''' </summary>
    Private _DateTimeHosts As String() = {
            "time-a-g.nist.gov",
            "time-b-g.nist.gov",
            "time-c-g.nist.gov",
            "ntp-b.nist.gov",
            "ntp1.net.berkeley.edu",
            "ntp2.net.berkeley.edu",
            "ntp0.broad.mit.edu",
            "ntp1.us.ibm.com",
            "time.ien.it",
            "ntp1.tecnick.com"
        }

    ''' <summary>
    ''' Field initializers run in declaration order, so this holds the same Uri instance as
    ''' _Producer.
    ''' </summary>
    Private _UpdateWorkingPeriodCheckUri As Uri = _Producer
    ''' <summary>
    ''' Starts at construction time and is set to DateTime.Now on each InitWatcher pass;
    ''' DoWorkDecryptAnswerDataAuth compares it against its fixed cut-off moment.
    ''' </summary>
    Private _LastTimeTableCheck As DateTime = DateTime.Now
    ''' <summary>
    ''' DateTime.MinValue means "no value"; CheckNetworkDateTime fills the success stamp from
    ''' GetLastTimeTableRecord and resets the other one to MinValue.
    ''' </summary>
    Private _LastSuccessNetworkDateTimeCheck As DateTime = DateTime.MinValue
    Private _LastNetworkDateTimeCheck As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Timer intervals in milliseconds: 3120000 is 52 minutes between InitWatcher runs, 7200000 is
    ''' 2 hours between network-record reloads, and 60000 is the one-minute start delay.
    ''' </summary>
    Private _TimeTableRecordInterval As Integer = 3120000
    Private _TimeTableRecordFailureInterval As Integer = 7200000
    Private _TimeTableRecordTimeout As Integer = 60000

    ''' <summary>
    ''' The writers and parsers share these formats, and the regexes in ParseTimeTableDate and
    ''' CheckTimeSpan must match the same shapes. For example, a span of 1 day 2 h 30 min is written
    ''' as "1.02:30:00".
    ''' </summary>
    Private _DefaultDateTimeFormat As String = "dd.MM.yyyy HH:mm:ss"
    Private _DefaultTimeSpanFormat As String = "d\.hh\:mm\:ss"

    Private _KeysWithMultiProductAccess As New Dictionary(Of Guid, String) From {
        {New Guid("c212b818-6998-4981-c242-c58e510f33ab"), "02bff2cf-c173-4813-c226-c58e510f33ae"},
        {New Guid("156dcc25-b061-42fe-8141-a11d10e7391f"), "02bff2cf-c173-4813-c226-c58e510f33ae"},
        {New Guid("3963eb97-8bb6-40e5-c299-3cfc610eaec7"), "02bff2cf-c173-4813-c226-c58e510f33ae"},
        {New Guid("23e0bb03-c838-471e-c32b-7703c575075f"), "02bff2cf-c173-4813-c226-c58e510f33ae"},
        {New Guid("bed89952-69a6-48f8-8296-b9019ea23d5a"), "02bff2cf-c173-4813-c226-c58e510f33ae"},
        {New Guid("1f9e33ea-291f-4e4a-82a5-025458cff1ef"), "b7c44da6-52b3-4529-8195-025452b2f9c0"},
        {New Guid("12f6566f-91e7-4fa3-4282-2d1152e27aa5"), "b7c44da6-52b3-4529-8195-025452b2f9c0"},
        {New Guid("ebb69afd-9b7a-4464-5254-3313707adcc2"), "b7c44da6-52b3-4529-8195-025452b2f9c0"},
        {New Guid("1c014dfc-fc40-4b1b-f144-2eda9221eb29"), "b7c44da6-52b3-4529-8195-025452b2f9c0"},
        {New Guid("c96a5593-17a3-41de-c24d-821b05fa2ca9"), "b7c44da6-52b3-4529-8195-025452b2f9c0"},
        {New Guid("20a2ddf5-e03f-4e41-a145-fc031d8bfdea"), "d1929861-9e70-4f8d-c544-353e469f681c"},
        {New Guid("eeb1a480-cb4a-401e-3428-7b27b032ded0"), "d1929861-9e70-4f8d-c544-353e469f681c"},
        {New Guid("2fb10480-c1ea-47e1-8141-120f7c30f1b8"), "d1929861-9e70-4f8d-c544-353e469f681c"}
        }
    ''' <summary>
    ''' Maps a question id to the type key whose text GetQuestionPassword returns; ids not listed
    ''' here are looked up directly as type keys.
    ''' </summary>
    Private _CardTypeKeysWithMultiProductAccess As New Dictionary(Of Guid, Guid) From {
        {New Guid("c212b818-6998-4981-c242-c58e510f33ab"), New Guid("02bff2cf-c173-4813-c226-c58e510f33ae")},
        {New Guid("156dcc25-b061-42fe-8141-a11d10e7391f"), New Guid("02bff2cf-c173-4813-c226-c58e510f33ae")},
        {New Guid("3963eb97-8bb6-40e5-c299-3cfc610eaec7"), New Guid("02bff2cf-c173-4813-c226-c58e510f33ae")},
        {New Guid("23e0bb03-c838-471e-c32b-7703c575075f"), New Guid("02bff2cf-c173-4813-c226-c58e510f33ae")},
        {New Guid("bed89952-69a6-48f8-8296-b9019ea23d5a"), New Guid("02bff2cf-c173-4813-c226-c58e510f33ae")},
        {New Guid("1f9e33ea-291f-4e4a-82a5-025458cff1ef"), New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0")},
        {New Guid("12f6566f-91e7-4fa3-4282-2d1152e27aa5"), New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0")},
        {New Guid("ebb69afd-9b7a-4464-5254-3313707adcc2"), New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0")},
        {New Guid("1c014dfc-fc40-4b1b-f144-2eda9221eb29"), New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0")},
        {New Guid("c96a5593-17a3-41de-c24d-821b05fa2ca9"), New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0")},
        {New Guid("20a2ddf5-e03f-4e41-a145-fc031d8bfdea"), New Guid("d1929861-9e70-4f8d-c544-353e469f681c")},
        {New Guid("eeb1a480-cb4a-401e-3428-7b27b032ded0"), New Guid("c9afe7bd-bd09-4785-2776-9071d3a270df")},
        {New Guid("2fb10480-c1ea-47e1-8141-120f7c30f1b8"), New Guid("a0ffded7-0b23-4406-c3a1-8ed03a074713")}
        }
    ''' <summary>
    ''' Text per type key that GetQuestionPassword hands to the security service as the password for
    ''' reading and writing a question.
    ''' </summary>
    Private _LicenseTypeTextByTypeKey As New Dictionary(Of Guid, String) From {
        {New Guid("02bff2cf-c173-4813-c226-c58e510f33ae"), "CARD_PASSWORD_1"},
        {New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0"), "CARD_PASSWORD_2"},
        {New Guid("d1929861-9e70-4f8d-c544-353e469f681c"), "CARD_PASSWORD_3"},
        {New Guid("c9afe7bd-bd09-4785-2776-9071d3a270df"), "CARD_PASSWORD_4"},
        {New Guid("a0ffded7-0b23-4406-c3a1-8ed03a074713"), "CARD_PASSWORD_5"}
        }

    ''' <summary>
    ''' Answer text chosen by DoWorkSetAnswer, keyed by the Guid parsed from the CRC value that
    ''' ReadQuestion yields.
    ''' </summary>
    Private _LicenseInitTypeTextByLicenseInitTypeKey As New Dictionary(Of Guid, String) From {
        {New Guid("02bff2cf-c173-4813-c226-c58e510f33ae"), "LICENSE_INIT_VALUE_1"},
        {New Guid("c212b818-6998-4981-c242-c58e510f33ab"), "LICENSE_INIT_VALUE_1"},
        {New Guid("156dcc25-b061-42fe-8141-a11d10e7391f"), "LICENSE_INIT_VALUE_1"},
        {New Guid("3963eb97-8bb6-40e5-c299-3cfc610eaec7"), "LICENSE_INIT_VALUE_1"},
        {New Guid("23e0bb03-c838-471e-c32b-7703c575075f"), "LICENSE_INIT_VALUE_1"},
        {New Guid("bed89952-69a6-48f8-8296-b9019ea23d5a"), "LICENSE_INIT_VALUE_1"},
        {New Guid("b7c44da6-52b3-4529-8195-025452b2f9c0"), "LICENSE_INIT_VALUE_1"},
        {New Guid("1f9e33ea-291f-4e4a-82a5-025458cff1ef"), "LICENSE_INIT_VALUE_1"},
        {New Guid("12f6566f-91e7-4fa3-4282-2d1152e27aa5"), "LICENSE_INIT_VALUE_1"},
        {New Guid("ebb69afd-9b7a-4464-5254-3313707adcc2"), "LICENSE_INIT_VALUE_1"},
        {New Guid("1c014dfc-fc40-4b1b-f144-2eda9221eb29"), "LICENSE_INIT_VALUE_1"},
        {New Guid("c96a5593-17a3-41de-c24d-821b05fa2ca9"), "LICENSE_INIT_VALUE_1"},
        {New Guid("d1929861-9e70-4f8d-c544-353e469f681c"), "LICENSE_INIT_VALUE_2"},
        {New Guid("20a2ddf5-e03f-4e41-a145-fc031d8bfdea"), "LICENSE_INIT_VALUE_2"},
        {New Guid("c9afe7bd-bd09-4785-2776-9071d3a270df"), "LICENSE_INIT_VALUE_3"},
        {New Guid("eeb1a480-cb4a-401e-3428-7b27b032ded0"), "LICENSE_INIT_VALUE_3"},
        {New Guid("a0ffded7-0b23-4406-c3a1-8ed03a074713"), "LICENSE_INIT_VALUE_4"},
        {New Guid("2fb10480-c1ea-47e1-8141-120f7c30f1b8"), "LICENSE_INIT_VALUE_4"}
        }
    ''' <summary>
    ''' Keyed by the inner (server-time) question id; each list holds the outer question ids that
    ''' DoWorkDecryptAnswerDataAuth accepts for it. The Guid arrays serve as IList(Of Guid), so
    ''' Contains works but the lists are fixed in size.
    ''' </summary>
    Private _CardTypeKeysByLicenseInitTypeKeys As Dictionary(Of Guid, IList(Of Guid)) =
    New Dictionary(Of Guid, IList(Of Guid)) From {{New Guid("d1929861-9e70-4f8d-c544-353e469f681c"), New Guid() {New Guid("20a2ddf5-e03f-4e41-a145-fc031d8bfdea"),
   New Guid("c212b818-6998-4981-c242-c58e510f33ab"), New Guid("156dcc25-b061-42fe-8141-a11d10e7391f"), New Guid("3963eb97-8bb6-40e5-c299-3cfc610eaec7")}},
   {New Guid("c9afe7bd-bd09-4785-2776-9071d3a270df"), New Guid() {New Guid("eeb1a480-cb4a-401e-3428-7b27b032ded0"),
   New Guid("1f9e33ea-291f-4e4a-82a5-025458cff1ef"), New Guid("12f6566f-91e7-4fa3-4282-2d1152e27aa5"), New Guid("ebb69afd-9b7a-4464-5254-3313707adcc2"),
   New Guid("c212b818-6998-4981-c242-c58e510f33ab"), New Guid("156dcc25-b061-42fe-8141-a11d10e7391f"), New Guid("3963eb97-8bb6-40e5-c299-3cfc610eaec7")}},
   {New Guid("a0ffded7-0b23-4406-c3a1-8ed03a074713"), New Guid() {New Guid("2fb10480-c1ea-47e1-8141-120f7c30f1b8")}}}


#End Region

#Region "Methods"

    ''' <summary>Иницализирует рабочего</summary>
    ''' <param name="Name">Наименование рабочего</param>
    ''' <param name="Type">Тип рабочего</param>
    ''' <param name="Factory">Объект создающий рабочих</param>
    ''' <param name="GlobalSettings">Настройки</param>
    ''' <param name="ConfigFile">Файл конфигурации</param>
    Public Overrides Sub Initialize(Name As String, Type As Integer,
                           Factory As ObjectFactory.Contracts.IObjectFactory,
                           ConfigFile As IO.FileInfo, GlobalSettings As ClientService.Contracts.ISettings)
        Try
            ' The resolver must be set up first, because every CreateObject call below goes
            ' through it.
            ComponentResolver.Initialize(Factory)

            ' Reset here so that DoWork rejects messages until RunAfterInit has completed without
            ' an exception.
            _IsInit = False
            _Name = Name
            _Type = Type
            _Factory = Factory
            _ConfigFile = ConfigFile
            _GlobalSettings = GlobalSettings
            _InfoWriter = ComponentResolver.CreateObject(Of ILog)("Writers.Info", New Object() {GetType(Worker), 6000})
            _DebugWriter = ComponentResolver.CreateObject(Of ILog)(_InfoWriter, "Writers.Info", New Object() {GetType(Worker).ToString + "Debug", 6500})
            ' Each settings reload writes a short debug line through WriteDebug, which needs
            ' _Security, so the handler relies on the resolution further down having succeeded.
            AddHandler _GlobalSettings.AfterReload, Sub() WriteDebug(True, "AfterReload", "Initialize", False)
            ' Mappings are loaded from the config file before Core, Security and Ini are resolved,
            ' so those three are created with the mappings in place.
            _Factory.LoadMappings(_ConfigFile)
            _Core = ComponentResolver.CreateObject(Of ClientService.Contracts.ICore)(_InfoWriter, "Core", New Object() {})
            _Security = ComponentResolver.CreateObject(Of Security.Contracts.ISecurity)(_InfoWriter, "Security", New Object() {})
            _IniReader = New ConfigReaderWrapper(ComponentResolver.CreateObject(Of ConfigReader.Contracts.IConfigReader)(_InfoWriter, "Ini", New Object() {_ConfigFile}))
        Catch ex As Exception
            ' Initialization failures are only logged; _IsInit stays False, so DoWork will refuse
            ' work.
            _InfoWriter.Error(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>Запускает работу рабочего после инициализации</summary>
    ''' <returns>Возвращает Истину в случае успешного зучпуска</returns>
    Public Overrides Function RunAfterInit() As Boolean
        Try

            _InfoWriter.Debug("Запуск рабочего: Лицензирование")

            ' Each helper worker is resolved by its mapping key; Utils is resolved here alongside
            ' the others.
            _ServiceWorker = ComponentResolver.CreateObject(Of ClientService.Contracts.IServiceWorker)(_InfoWriter, "Service", New Object() {})
            _UtilsWorker = ComponentResolver.CreateObject(Of ClientService.Contracts.IServiceWorker)(_InfoWriter, "Utils", New Object() {})
            _LicenseWorker = ComponentResolver.CreateObject(Of ClientService.Contracts.IServiceWorker)(_InfoWriter, "LicenseWorker", New Object() {})

            ' The result of the service worker's RunAfterInit is not checked, so a False result
            ' does not stop start-up.
            _ServiceWorker.RunAfterInit()

            ' Starts only the one-minute watcher; the first time-table check and the repeating
            ' timers begin when that timer fires.
            InitTimers()

            WriteDebug(True, "Загрузка настроек _UseFrida: " + _UseFrida.ToString, "RunAfterInit", False)
            _IsInit = True
        Catch ex As Exception
            _InfoWriter.Error(ex.Message, ex)
            _IsInit = False
        End Try

        ' True only when every step above ran without an exception.
        Return _IsInit
    End Function

    Private Sub SetUseFridaSetting()

    End Sub

    ''' <summary>Выполняет работу рабочего</summary>
    ''' <param name="Message">Сообщение на основании которого выполняется работа рабочего</param>
    ''' <param name="Data">Данные на основании которых выполняется работа рабочего</param>
    Public Overrides Sub DoWork(Message As IMessage, ByRef Data As String)
        Dim question As Integer
        Dim is_Request As Boolean
        Dim CommandID As String

        Try

            ' Builds a log label. For example, command 84 gives "84/20(" (84 Mod 64 = 20), while
            ' command 9 gives "9".
            If Message.CommandID >= 64 Then
                CommandID = Message.CommandID.ToString & "/" & (Message.CommandID Mod 64).ToString & "("
            Else
                CommandID = Message.CommandID.ToString
            End If

            _InfoWriter.Info("Вход в рабочего: " + Message.WorkerID.ToString + ", команда: " + CommandID +
                               ", Request: " + Message.IsRequest.ToString + " в " + DateTime.Now.ToLongTimeString)

            ' Refuses work before RunAfterInit succeeds; the thrown message ends up in the catch
            ' block's error text.
            If _IsInit = False Then
                Data = String.Empty
                Throw New Exception(Name + ": рабочий не инициализирован (_IsInit = False)")
            End If

            If Message Is Nothing Then
                Throw New ArgumentException("Отсутствует информация о сообщении (Message)")
            End If

            If Not (String.IsNullOrEmpty(Data)) Then

                ' is_Request comes from the command number (64 or more), not from
                ' Message.IsRequest. For example, 84 is treated as request question 20, and 20 as
                ' non-request question 20.
                question = Message.CommandID Mod 128
                is_Request = Message.CommandID >= 64
                question = Message.CommandID Mod 64
                Select Case question
                    ' Question 9, as a request, sends the payload with auth code 4 on the
                    ' restricted command.
                    Case 9
                        If is_Request Then
                            Data = DoWorkAuth(Data, 4, True)
                        End If

                    ' Question 16 sends auth code 1 when it is a request; otherwise it only goes
                    ' through ReadWorkPeriodQuestionAuthHash.
                    Case 16
                        If is_Request Then
                            Data = DoWorkAuth(Data, 1, True)
                            _WriteOnlyEncrypted = True
                        Else
                            ReadWorkPeriodQuestionAuthHash(Data)
                        End If

                    ' Question 17 sends auth code 2 on the unrestricted command and then clears
                    ' Data, so the final check below replaces it with the error text when the
                    ' message is a request.
                    Case 17
                        If is_Request Then
                            Data = DoWorkAuth(Data, 2, False)
                            _WriteOnlyEncrypted = False
                            Data = Nothing
                        End If

                    Case 20 'Получение информации о лицензии по токену лицензии ---------------------------------------------------------'
                        ' Auth code 256 looks up license information; an empty reply becomes an
                        ' "invalid license code" error object.
                        If is_Request Then
                            Data = DoWorkAuth(Data, 256, True)
                            If String.IsNullOrEmpty(Data) Then Data = "{ Error: ""Ошибка при получении информации о Лицензии: неверный код лицензии"" }"
                        Else
                            Data = String.Empty
                        End If

                    ' Question 33 unwraps and answers a two-layer question in place, through Data.
                    Case 33
                        If is_Request Then
                            DoWorkDecryptAnswerDataAuth(Data)
                        Else
                            Data = String.Empty
                        End If

                    ' Question 34 answers a single-layer question in place, through Data.
                    Case 34
                        If is_Request Then
                            DoWorkSetAnswer(Data)
                        Else
                            Data = String.Empty
                        End If

                    Case Else
                        Data = String.Empty
                End Select

            Else
                ' With empty Data the switch is skipped; only a warning is logged, and the check
                ' below decides the final Data.
                If Message.IsRequest Then
                    _InfoWriter.Warn("MAIN: Сообщение требует await. Data value is null or empty, but message is request")
                Else
                    _InfoWriter.Warn("MAIN: Сообщение не требует await. Передано не пустое значение Data")
                End If

            End If

            ' After this check a request always leaves with non-empty Data (an error object if
            ' needed), and a non-request leaves with empty or Nothing Data.
            If Message.IsRequest And String.IsNullOrEmpty(Data) Then
                _InfoWriter.Warn("MAIN: Сообщение требует await. Data value is null or empty, but message is request")
                Data = "{ Error: ""Ошибка при получении данных: отсутсвует код запрашиваемой лицензии. Сообщите об ошибке разработчикам !"" }"
            ElseIf Not (Message.IsRequest) And (Not String.IsNullOrEmpty(Data)) Then
                _InfoWriter.Warn("MAIN: Сообщение не требует await. Data value is not null or empty, but message is not request")
                Data = Nothing
            End If

            If Productes.Count > 0 Then
                For Each item In Productes
                Next
            End If

            _InfoWriter.Info("Вход в рабочего: " + Message.WorkerID.ToString + ", команда: " + CommandID +
                               ", Request: " + Message.IsRequest.ToString + " в " + DateTime.Now.ToLongTimeString)

        Catch ex As Exception

            ' Any failure returns an error text that starts with the exception message, so callers
            ' still receive a non-empty reply.
            _InfoWriter.Error(ex.Message, ex)
            Data = "{ Error: ""Ошибка при работе лицензии: " + ex.Message
        End Try

    End Sub

#Region "Watcher"

    ''' <summary>
    ''' Reads the time table and merges the backward clock shift seen since the last run into it.
    ''' Any problem goes to TimeTableError and disables license sessions. When the table is read,
    ''' the updated record is written back, even if errors were reported along the way.
    ''' </summary>
    Private Sub InitWatcher()
        WriteDebug(True, DateTime.Now.ToLongTimeString, "InitWatcher", True)

        Dim LastPeriodStart As DateTime
        Dim StartTime As DateTime
        Dim LastPeriodEnd As Tuple(Of DateTime, DateTime, TimeSpan)
        Dim LastCheckTime As DateTime = DateTime.MinValue

        'Разбираем пути к файлу временной таблицы записей запуска ОС
        Dim TimeTablePath As String
        ' Both branches build the same path under the Windows folder.
        If Environment.Is64BitOperatingSystem Then
            TimeTablePath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Zalsano", "Win.Os", "WRK00000-000.data")
        Else
            TimeTablePath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Zalsano", "Win.Os", "WRK00000-000.data")
        End If
        ' ПРОВЕРКА ВРЕМЕНИ РАБОТЫ
        Try
            If IO.File.Exists(TimeTablePath) Then

                Dim TimeTableData As String = IO.File.ReadAllText(TimeTablePath)

                ' A file that starts with the plain marker is a seed. Its date starts at character
                ' 8, after one separator, and the first pass overwrites it with an encrypted
                ' record. A file shorter than 7 characters makes Substring throw, which lands in
                ' the catch block.
                If TimeTableData.Substring(0, 7) = "Time FF" Then

                    LastPeriodStart = DateTime.Now
                    StartTime = ParseTimeTableDate(TimeTableData.Substring(8))
                    LastPeriodEnd = Nothing

                    ' Writes the first encrypted record with no shift tuple: the current time,
                    ' then the seed date.
                    ScheduleTimeTableRecord(TimeTablePath, LastPeriodStart, StartTime, Nothing)

                Else

                    ' Encrypted records decrypt to "start;start-time[;from#to#span]"; a failed
                    ' decryption returns Nothing.
                    Dim TimeTableParts As String = DecryptTimeTableData(TimeTableData)

                    If TimeTableParts IsNot Nothing Then
                        Dim Times As String() = TimeTableParts.Split({";"c})

                        If Times.Length > 1 Then

                            LastPeriodStart = ParseTimeTableDate(Times(0))
                            StartTime = ParseTimeTableDate(Times(1))

                            If Times.Length > 2 Then
                                ' The limit of 3 keeps the span as one piece. For example,
                                ' "a#b#1.02:30:00" gives a tuple whose Item3 is 1 day 2 h 30 min.
                                Dim TimeDiff As String() = Times(2).Split({"#"c}, 3)
                                If TimeDiff.Length > 2 Then
                                    LastPeriodEnd = New Tuple(Of DateTime, DateTime, TimeSpan)(ParseTimeTableDate(TimeDiff(0)), ParseTimeTableDate(TimeDiff(1)), CheckTimeSpan(TimeDiff(2)))
                                Else
                                    LastPeriodEnd = Nothing
                                End If
                            Else
                                LastPeriodEnd = Nothing
                            End If

                            'Загружаем интернет - время
                            If _LastSuccessNetworkDateTimeCheck > DateTime.MinValue And _LastNetworkDateTimeCheck > DateTime.MinValue Then
                                ' When both network stamps are set and lie within 24 hours of each
                                ' other, the success stamp replaces StartTime and becomes the
                                ' reference for the check below.
                                If (_LastSuccessNetworkDateTimeCheck - _LastNetworkDateTimeCheck).Duration() < _WorkingPeriodCheckTimeout Then
                                    StartTime = _LastSuccessNetworkDateTimeCheck
                                    LastCheckTime = _LastSuccessNetworkDateTimeCheck
                                Else
                                    TimeTableError("Время в таблице записи даты/времени запуска ОС устарело, выполним проверку локального времени")
                                End If
                            ElseIf _LastSuccessNetworkDateTimeCheck > DateTime.MinValue Then
                                StartTime = _LastSuccessNetworkDateTimeCheck
                                LastCheckTime = _LastSuccessNetworkDateTimeCheck
                            ElseIf _LastNetworkDateTimeCheck > DateTime.MinValue Then
                                LastCheckTime = _LastNetworkDateTimeCheck
                            End If

                            ' Each pass stamps the current local time; DoWorkDecryptAnswerDataAuth
                            ' also reads this stamp.
                            _LastTimeTableCheck = DateTime.Now

                            'Вычисляем разницу между последним сохраненным временем завершения рабочей сессии и текущим временем
                            If _LastTimeTableCheck < LastPeriodStart Then
                                ' The current time is earlier than the stored start, so the clock
                                ' went back. For example, a stored 10:00 with now at 09:30 gives
                                ' the tuple (09:30, 10:00, 0:30).
                                If LastPeriodEnd Is Nothing Then
                                    LastPeriodEnd = New Tuple(Of DateTime, DateTime, TimeSpan)(_LastTimeTableCheck, LastPeriodStart, (LastPeriodStart - _LastTimeTableCheck).Duration())
                                Else
                                    Dim dfDiffTime As TimeSpan = LastPeriodEnd.Item3
                                    'Если новое время окончания периода больше последней записи
                                    If LastPeriodStart > LastPeriodEnd.Item2 Then
                                        ' The stored start lies past the old window, so the new
                                        ' gap is added. For example, (09:30, 10:00, 0:30) with
                                        ' stored 10:20 and now 09:40 gives a span of 0:30 + 0:40 =
                                        ' 1:10.
                                        dfDiffTime = dfDiffTime.Add((LastPeriodStart - _LastTimeTableCheck).Duration())
                                    ElseIf _LastTimeTableCheck < LastPeriodEnd.Item1 Then
                                        ' Now lies before the old window, so the old window's
                                        ' length is replaced by the distance from now to the
                                        ' window's end.
                                        dfDiffTime = dfDiffTime.Subtract((LastPeriodEnd.Item2 - LastPeriodEnd.Item1).Duration())
                                        dfDiffTime = dfDiffTime.Add((LastPeriodEnd.Item2 - _LastTimeTableCheck).Duration())
                                    End If

                                    ' The window widens to cover both the old range and the new
                                    ' one, keeping the adjusted accumulated span.
                                    LastPeriodEnd = New Tuple(Of DateTime, DateTime, TimeSpan)(min(LastPeriodEnd.Item1, _LastTimeTableCheck), max(LastPeriodEnd.Item2, LastPeriodStart), dfDiffTime)
                                End If
                            Else
                                ' No backward shift was seen, so the next record starts from the
                                ' current time.
                                LastPeriodStart = _LastTimeTableCheck
                            End If

                            If LastCheckTime > DateTime.MinValue Then

                                ' A reference check within 24 hours of now clears the shift tuple;
                                ' an older check reports an error.
                                If (LastCheckTime - _LastTimeTableCheck).Duration() < _TimeDiffCheckTimeout Then
                                    'Последняя запись периода - проверка перекрытий не выполняется
                                    LastPeriodEnd = Nothing
                                Else
                                    TimeTableError("Время в таблице записи даты/времени последнего успешного периода работы истекло, выполним проверку сдвига времени")
                                End If
                            End If

                            'Проверяем период времени перед последним запуском
                            If LastPeriodEnd IsNot Nothing AndAlso LastPeriodEnd.Item3 > _NetworkDateTimeCheckTimeout Then
                                ' More than 24 hours of accumulated backward shift disables
                                ' license sessions, although the record is still saved.
                                TimeTableError("Последний запись о завершении рабочей сессии отличается больше чем на критичный сдвиг по времени")
                            End If

                            'Сохраняем информацию по запуску ОС в таблицу запуска ОС
                            ScheduleTimeTableRecord(TimeTablePath, LastPeriodStart, StartTime, LastPeriodEnd)
                        Else
                            TimeTableError("Ошибка при проверке таблицы записи даты/времени запуска ОС: не обнаружено записей по сохраннию предыдущих сессий")
                        End If
                    Else
                        TimeTableError("Ошибка при проверке таблицы записи даты/времени запуска ОС: не удалось распаковать данные таблицы записи lTimeTableParts")
                    End If


                End If
            Else
                TimeTableError("Ошибка при проверке таблицы записи даты/времени запуска ОС: Файл таблицы записи даты/времени запуска ОС не найден")
            End If

        Catch ex As Exception
            ' This also catches a short seed file and invalid date text; each such case disables
            ' license sessions.
            TimeTableError("Ошибка при проверке таблицы записи даты/времени запуска ОС: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Загрузка сетевого времени</summary>
    Private Function GetNetworkDateTime() As DateTime
        ' Returns after the first host whose connect and read both complete; an unparseable reply
        ' comes back as MinValue from ParseCustomDateString. If every host fails, the result is
        ' MinValue.
        Dim TcpClient As System.Net.Sockets.TcpClient
        Try
            Dim strTime As String
            Dim RecBuf As Byte()
            Dim WaitTime As Integer = 500

            For i As Integer = 0 To _DateTimeHosts.Length - 1
                WriteDebug(True, "Запрос сетевого времени с " & _DateTimeHosts(i) & ": " & FormatTimeTableDate(DateTime.Now), "GetNetworkDateTime", True)

                Try
                    strTime = String.Empty
                    TcpClient = New Net.Sockets.TcpClient
                    Using TcpClient
                        TcpClient.SendTimeout = WaitTime
                        TcpClient.ReceiveTimeout = WaitTime

                        RecBuf = New Byte(19) {}

                        ' The lookup result is discarded; a resolution failure throws into the
                        ' per-host catch, so the loop moves on to the next host.
                        Net.Dns.GetHostEntry(_DateTimeHosts(i))

                        ' Port 13 is the daytime service. The 500 ms timeouts apply to send and
                        ' receive, not to the connect call.
                        TcpClient.Connect(_DateTimeHosts(i), 13)
                        WriteDebug(True, "Соединение установлено с " & _DateTimeHosts(i) & ": " & TcpClient.Connected.ToString, "GetNetworkDateTime", True)
                        ' A single read fills at most 20 bytes; bytes not filled stay zero in the
                        ' decoded string.
                        TcpClient.GetStream.Read(RecBuf, 0, RecBuf.Length)
                        strTime = System.Text.Encoding.ASCII.GetString(RecBuf)
                    End Using
                    WriteDebug(True, "Сетевое время c " & _DateTimeHosts(i) & ": " & strTime, "GetNetworkDateTime", True)
                    Return ParseCustomDateString(strTime, "yy-MM-dd HH:mm:ss") ' Преобразуем дату и время сервера в локальную дату и время
                Catch ex As Exception
                    WriteDebug(True, "Не удалось выполнить проверку сетевого, ошибка при работе с " + _DateTimeHosts(i) + ": " + ex.Message, "GetNetworkDateTime", 500, True)
                End Try
            Next
            Return DateTime.MinValue
        Catch ex As Exception
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Reads the product-directory record and asks the service worker to validate it; any missing
    ''' file, rejected reply or exception yields MinValue.
    ''' </summary>
    Private Function GetLastTimeTableRecord() As DateTime
        Try
            Dim dictTimeTableData As String()
            ' The file name is appended directly to DirectoryPath, with no separator added.
            Dim TimeTablePath As String = ProductLocator.GetCurrent().Info.DirectoryPath + "mgbtmp.tmp"

            If IO.File.Exists(TimeTablePath) Then
                Dim TimeTableData As String = IO.File.ReadAllText(TimeTablePath)
                ' The file content is sent with auth code 257. The reply is accepted only if
                ' it splits on ":" into at least four parts, and only if "BELLAFEN#" followed
                ' by the third part equals the raw file text. The fourth part is then
                ' decrypted as a date.
                Dim dfData As String = DoWorkAuth(TimeTableData, 257, True)

                ' An empty reply skips validation and falls through to MinValue.
                If dfData.Length > 0 Then
                    dictTimeTableData = dfData.Split({":"c})
                    If dictTimeTableData.Length > 3 AndAlso "BELLAFEN#" & dictTimeTableData(2) = TimeTableData Then
                        Dim mgbtmp As String = DecryptTimeTableData(dictTimeTableData(3))

                        Return ParseTimeTableDate(mgbtmp)
                    End If
                End If
            End If
            Return DateTime.MinValue
        Catch ex As Exception
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' The first field is the caller's first date argument and the second field is the second one.
    ''' InitWatcher passes its LastPeriodStart first and reads it back from field 0, so the order
    ''' must stay in step with that reader.
    ''' </summary>
    Private Sub ScheduleTimeTableRecord(ByVal FilePath As String, ByVal StartTime As DateTime, ByVal LastPeriodStart As DateTime, ByVal LastPerioRecord As Tuple(Of DateTime, DateTime, TimeSpan))
        Dim dfData As Text.StringBuilder = New Text.StringBuilder
        dfData.Append(FormatTimeTableDate(StartTime))
        dfData.Append(";"c)
        dfData.Append(FormatTimeTableDate(LastPeriodStart))

        If LastPerioRecord IsNot Nothing Then
            dfData.Append(";"c)
            dfData.Append(FormatTimeTableDate(LastPerioRecord.Item1))
            dfData.Append("#"c)
            dfData.Append(FormatTimeTableDate(LastPerioRecord.Item2))
            dfData.Append("#"c)
            dfData.Append(FormatTimeSpan(LastPerioRecord.Item3))
        End If

        Dim pckData As String = dfData.ToString

        ' With IsError True this call writes nothing.
        WriteDebug(True, pckData, "ScheduleTimeTableRecord", 500, True)

        pckData = EncryptTimeTableData(pckData)
        ' Overwrites the whole file with the encrypted record. A failed encryption returns
        ' Nothing, which WriteAllText treats as empty content.
        IO.File.WriteAllText(FilePath, pckData)

    End Sub


    Private Sub InitTimers()
        Try
            ' The timer is created disabled and enabled only after its handler and interval are
            ' set, so it cannot fire half-configured.
            _Watcher = New Timers.Timer With {.Enabled = False}

            AddHandler _Watcher.Elapsed, AddressOf Watcher_Elapsed

            With _Watcher
                .AutoReset = True
                .Interval = _TimeTableRecordTimeout
                .Enabled = True
            End With
        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs once, from the watcher's first tick: it stops the watcher, loads the network stamp,
    ''' runs InitWatcher immediately, then starts the two repeating timers.
    ''' </summary>
    Private Sub ScheduleTimeRequest()
        Try
            ' The watcher is disposed first, so its AutoReset cannot start this setup a second
            ' time.
            StopTimeRecordWatcher()
            ' The stamp must be loaded before InitWatcher runs, because InitWatcher uses it as the
            ' time reference.
            CheckNetworkDateTime(Nothing, Nothing)
            WriteDebug(True, "Таблица записей времени последнего запуска лицензии ОС " & _LastSuccessNetworkDateTimeCheck.ToString, "ScheduleTimeRequest", False)
            TimeTableRecord_Elapsed(Nothing, Nothing)

            ' Repeats InitWatcher every 52 minutes.
            _TimeTableRecord = New Timers.Timer With {.Enabled = False}

            AddHandler _TimeTableRecord.Elapsed, AddressOf TimeTableRecord_Elapsed

            With _TimeTableRecord
                .AutoReset = True
                .Interval = _TimeTableRecordInterval
                .Enabled = True
            End With

            ' Reloads the network stamp every 2 hours.
            _UpdateSettings = New Timers.Timer With {.Enabled = False}

            AddHandler _UpdateSettings.Elapsed, AddressOf CheckNetworkDateTime

            With _UpdateSettings
                .AutoReset = True
                .Interval = _TimeTableRecordFailureInterval
                .Enabled = True
            End With


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub TimeTableRecord_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        Try
            WriteDebug(True, "Запись таблицы запуска лицензии ОС", String.Empty, True)
            InitWatcher()
        Catch ex As Exception

            ' On the .NET Framework, System.Timers.Timer suppresses exceptions thrown from Elapsed
            ' handlers, so these rethrows end only the current tick.
            Throw
        End Try
    End Sub

    Private Sub CheckNetworkDateTime(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        Try
            WriteDebug(True, "Проверка таблицы запуска лицензии ОС", String.Empty, True)
            ' GetLastTimeTableRecord returns MinValue on any failure, which clears the success
            ' stamp.
            _LastSuccessNetworkDateTimeCheck = GetLastTimeTableRecord()
            ' Always resets the second stamp, so InitWatcher's reference comes from the success
            ' stamp alone.
            _LastNetworkDateTimeCheck = DateTime.MinValue
        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fires once, a minute after RunAfterInit, and hands over to ScheduleTimeRequest.
    ''' </summary>
    Private Sub Watcher_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        Try
            WriteDebug(True, "Таймаут проверки приложения по таблице запуска лицензии ОС", String.Empty, True)
            ScheduleTimeRequest()

        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Disables, disposes and clears the watcher; later calls find Nothing and do nothing.
    ''' </summary>
    Private Sub StopTimeRecordWatcher()
        If _Watcher IsNot Nothing Then
            _Watcher.Enabled = False
            _Watcher.Dispose()
            _Watcher = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Latches the flag that makes DoWorkDecryptAnswerDataAuth refuse every request.
    ''' </summary>
    Private Sub DisableLicenseSessions()
        _UseFrida = True
    End Sub

    ''' <summary>
    ''' Every time-table problem goes through here, so each one both logs and disables license
    ''' sessions.
    ''' </summary>
    Private Sub TimeTableError(ByVal Info As String)
        WriteDebug(True, Info, "TimeTableError", 500, False)
        DisableLicenseSessions()
    End Sub

    ''' <summary>
    ''' Writes only when IsError is False, and never truncates, because it passes -1 on.
    ''' </summary>
    Private Sub WriteDebug(ByVal IsTemp As Boolean, ByVal Info As String, ByVal Hash As String, ByVal IsError As Boolean)
        If Not IsError Then
            WriteDebug(IsTemp, Info, Hash, -1)
        End If
    End Sub

    ''' <summary>
    ''' Writes only when IsError is False, passing the truncation length on.
    ''' </summary>
    Private Sub WriteDebug(ByVal IsTemp As Boolean, ByVal Info As String, ByVal Hash As String, ByVal ErrorCode As Integer, ByVal IsError As Boolean)
        If Not IsError Then
            WriteDebug(IsTemp, Info, Hash, ErrorCode)
        End If
    End Sub

    Private Sub WriteDebug(ByVal IsTemp As Boolean, ByVal Info As String, ByVal Hash As String, ByVal ErrorCode As Integer)
        Try
            ' Truncates only when 0 <= ErrorCode <= Info.Length. For example, with 500, an
            ' 800-character text keeps 500 characters plus " #DSRF", while a 300-character text
            ' stays whole; -1 never truncates.
            If ErrorCode >= 0 AndAlso ErrorCode <= Info.Length Then
                Info = Info.Substring(0, ErrorCode) + " #DSRF"
            End If

            ' Each line is encrypted with _Passphrase before logging, so the debug log cannot be
            ' read without it. Any failure, including a null Info, propagates to the caller.
            _DebugWriter.Debug(_Security.CryptERR("Worker: " & Hash & ", CheckTm: ", Info, _Passphrase))
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Time Handlers"
    ''' <summary>
    ''' Text that does not match the exact pattern, or that times out, yields MinValue instead of an
    ''' exception. The timeout is 1000000 ticks, which is 0.1 s.
    ''' </summary>
    Private Function ParseTimeTableDate(ByVal tt As String) As DateTime
        Try
            If Regex.IsMatch(tt, "^\d\d\.\d\d\.\d\d\d\d\s\d\d:\d\d:\d\d$", RegexOptions.None, New TimeSpan(1000000)) Then
                Return ParseCustomDateString(tt, _DefaultDateTimeFormat)
            End If

            Return DateTime.MinValue
        Catch
            Return DateTime.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Uses the invariant culture, so the separators in Format are matched literally; invalid text
    ''' yields MinValue.
    ''' </summary>
    Private Function ParseCustomDateString(ByVal dt As String, ByVal Format As String) As DateTime
        Try
            Return DateTime.ParseExact(dt, Format, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return DateTime.MinValue
        End Try
    End Function

    Private Function FormatTimeTableDate(ByVal dt As DateTime) As String
        Try
            Return dt.ToString(_DefaultDateTimeFormat)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Accepts only "days.hh:mm:ss" with at least one day digit. For example, "1.02:30:00" is 1 day
    ''' 2 h 30 min; anything else yields TimeSpan.MinValue, which never exceeds the 24-hour limit in
    ''' InitWatcher.
    ''' </summary>
    Private Function CheckTimeSpan(ByVal tt As String) As TimeSpan
        Try
            If Regex.IsMatch(tt, "^\d+\.\d\d\:\d\d\:\d\d$", RegexOptions.None, New TimeSpan(1000000)) Then
                Return TimeSpan.ParseExact(tt, _DefaultTimeSpanFormat, Globalization.CultureInfo.InvariantCulture)
            End If

            Return TimeSpan.MinValue
        Catch
            Return TimeSpan.MinValue
        End Try
    End Function

    ''' <summary>
    ''' InitWatcher stores only Duration() results, so the spans it writes are never negative.
    ''' </summary>
    Private Function FormatTimeSpan(ByVal ts As TimeSpan) As String
        Try
            Return ts.ToString(_DefaultTimeSpanFormat)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' On equal values the second argument is returned; this does not change the result.
    ''' </summary>
    Private Function max(ByVal dt1 As DateTime, ByVal dt2 As DateTime) As DateTime
        If dt1 > dt2 Then
            Return dt1
        Else
            Return dt2
        End If
    End Function

    Private Function min(ByVal dt1 As DateTime, ByVal dt2 As DateTime) As DateTime
        If dt1 < dt2 Then
            Return dt1
        Else
            Return dt2
        End If
    End Function
#End Region

#Region "Crypts"

    ''' <summary>
    ''' Returns Nothing on failure rather than throwing.
    ''' </summary>
    Private Function EncryptTimeTableData(ByVal DataToEncrypt As String) As String
        Try
            Return _Security.EncryptLevel1(DataToEncrypt, _Passphrase)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing on failure; InitWatcher treats that as an unreadable table.
    ''' </summary>
    Private Function DecryptTimeTableData(ByVal DataToDecrypt As String) As String
        Try
            Return _Security.DecryptLevel1(DataToDecrypt, _Passphrase)
        Catch
            Return Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Maps a license exception to a reply. Target 1 returns an error object, target 2 disables
    ''' sessions and logs client data with code 256, target 3 logs with code 128, and every other
    ''' target returns Input unchanged.
    ''' </summary>
    Private Function GetErrorInputLine(ByVal [error] As LicenseException, ByVal Input As String) As String
        Select Case [error].Target
            Case 1
                Return "{ Error: ""Ошибка при работе лицензии: " + [error].Message
            Case 2
                DisableLicenseSessions()
                Dim Info As String = String.Empty
                Try
                    Info = SendClientFile(String.Empty)
                Catch
                    Info = "Error while collecting Debug information"
                End Try

                DoWorkSendEmail(Info + "Message: " + [error].Message, 256, [error].URI)

                Return Input
            Case 3
                DoWorkSendEmail([error].Message, 128, [error].URI)

                Return Input
            Case Else
                Return Input
        End Select
    End Function
#Region "WorkOn"
    ''' <summary>
    ''' Sends "auth:BELLAFEN:input:client data" to the service worker and returns pdfInput as it
    ''' stands after that worker's DoWork call.
    ''' </summary>
    Private Function DoWorkAuth(ByVal Input As String, ByVal Auth As Integer, ByVal IsRestricted As Boolean) As String
        Dim CommandNumber As Integer = 2002 'Авторизовать пользователя системы
        ' A restricted request turns command 2002 into 2514.
        If IsRestricted Then CommandNumber += 512

        ' The payload is "auth:BELLAFEN:input:client data". Client data that comes back as
        ' Nothing adds nothing after the last colon.
        Dim pdfInput As String = Auth.ToString + ":BELLAFEN:" + Input + ":" + SendClientFile(String.Empty)

        ' The log line is cut to 500 characters plus the marker.
        WriteDebug(True, pdfInput, "DoWorkAuth", 500, False)
        _ServiceWorker.DoWork(New Message(CommandNumber), pdfInput)

        Return pdfInput
    End Function

    ''' <summary>
    ''' Logs Info under a header of Auth + 512 and the URI, then returns Info unchanged; a null
    ''' ProducerUri throws.
    ''' </summary>
    Private Function WriteProducerInfo(ByVal Info As String, ByVal Auth As Integer, ByVal ProducerUri As Uri) As String
        WriteDebug(True, Info, (Auth + 512).ToString + ": " + ProducerUri.ToString, 500, False)
        Return Info
    End Function

    ''' <summary>
    ''' Writes a debug entry headed by the code and URI; nothing else is done with Info here.
    ''' </summary>
    Private Sub DoWorkSendEmail(ByVal Info As String, ByVal Auth As Integer, ByVal ProducerUri As Uri)
        If ProducerUri Is Nothing Then ProducerUri = _Producer
        WriteDebug(True, Info, Auth.ToString + ": " + ProducerUri.ToString, 500, False)
    End Sub

    ''' <summary>
    ''' Unwraps two layers. The outer question id from Data selects a password, which reveals the
    ''' inner content; the inner id selects a second password, which reveals the server-time
    ''' content. The answer is then written back inside-out, with isAuth as text.
    ''' </summary>
    Private Function DoWorkDecryptAnswerDataAuth(ByRef Data As String) As Boolean
        Dim authQuestionId As Guid = Nothing
        Dim authCardType As Guid = Nothing
        Dim authPassword As String
        Dim svrDtPassword As String
        Dim adfData As String = "{ Error: ""Ошибка при обработке лицензии: ""}"
        Try
            Dim authContent As String
            ' Fixed cut-off moment: a later local check or network stamp rejects every request
            ' below.
            Dim dtNow As DateTime = New DateTime(2017, 10, 4, 9, 59, 59)
            Dim isError As Boolean = False
            Dim isAuth As Boolean = False
            authPassword = String.Empty
            Dim svrDtContent As String
            Dim svrDtCRC As String
            Dim lErrors As IList(Of Guid)
            Dim NewCheckPassword As String
            Dim authCRC As String = String.Empty
            Dim authKey As Guid = Nothing
            authContent = String.Empty
            svrDtPassword = String.Empty
            svrDtCRC = String.Empty
            Dim svrDtKey As Guid = Nothing
            svrDtContent = String.Empty

            ' Checked before anything is read, so a disabled session never reaches the security
            ' service.
            If _UseFrida Then
                Data = "{ Error: ""Ошибка при работе лицензии: сеанс лицензирования отключен"" }"
                Return False
            End If

            'ЕСЛИ ВРЕМЯ ПОСЛЕДНЕЙ ПРОВЕРКИ ИЛИ ВРЕМЯ ЗАПУСКА ОПЕРАЦИОННОЙ СИСТЕМЫ ПОЗЖЕ СТАТИЧЕСКОЙ ДАТЫ - ВЫВОДИМ ОШИБКУ
            If dtNow < _LastTimeTableCheck Or dtNow < _LastSuccessNetworkDateTimeCheck Then
                ' Both stamps are compared independently; a MinValue network stamp always passes.
                Data = "{ Error: ""Ошибка при получении определяющего параметра"" }"
                Return False
            End If

            If Not String.IsNullOrEmpty(Data) Then
                'ПОЛУЧАЕМ ID КАРТЫ АУТЕНТИФИКАЦИИ ИЗ ДАННЫХ ОТВЕТА
                authQuestionId = _Security.GetQuestionID(Data)
                'ПОЛУЧАЕМ КОД КАРТЫ АУТЕНТИФИКАЦИИ ИЗ ХРАНИЛИЩА
                authPassword = GetQuestionPassword(authQuestionId)

                ' GetQuestionPassword returns Nothing or empty for unknown ids, and both count as
                ' failure here.
                If Not (String.IsNullOrEmpty(authPassword)) Then

                    'ПРЕОБРАЗУЕМ СОДЕРЖАНИЕ ОТВЕТА В ОТКРЫТУЮ ФОРМУ И ПОЛУЧАЕМ ID КАРТЫ ПРОВЕРКИ СЕРВЕРНОГО ВРЕМЕНИ
                    authContent = _Security.ReadQuestion(authQuestionId, authPassword, authKey, authCRC, Data)

                    If Not String.IsNullOrEmpty(authContent) Then
                        ' The inner id is read from the decrypted outer content, not from the raw
                        ' Data.
                        authCardType = _Security.GetQuestionID(authContent)
                        svrDtPassword = GetQuestionPassword(authCardType)
                        If Not (String.IsNullOrEmpty(svrDtPassword)) Then
                            svrDtCRC = String.Empty
                            ' authKey, authCRC and svrDtKey are passed into ReadQuestion and
                            ' reused below when the answers are written.
                            svrDtContent = _Security.ReadQuestion(authCardType, svrDtPassword, svrDtKey, svrDtCRC, authContent)
                        Else
                            isError = True
                        End If
                    Else
                        isError = True
                    End If
                Else
                    isError = True
                End If
            Else
                isError = True
            End If

            ' Every failure in the unwrapping chain ends here with the same generic error object.
            If isError Then
                WriteDebug(True, adfData, String.Empty, False)
                Data = adfData
                Return False
            End If

            WriteDebug(True, "authCardType: " + authCardType.ToString + ", authQuestionId: " + authQuestionId.ToString, String.Empty, False)

            lErrors = New List(Of Guid)

            ' Approval needs the outer id to appear in the inner id's list. For example, an inner
            ' id that is the first key of the map, paired with the first outer id in its list,
            ' gives True; an unknown inner id leaves lErrors as Nothing and isAuth False.
            If _CardTypeKeysByLicenseInitTypeKeys.TryGetValue(authCardType, lErrors) Then
                If lErrors.Contains(authQuestionId) Then
                    isAuth = True
                Else
                    WriteDebug(True, authCardType.ToString + " does not contains " + authQuestionId.ToString + " in allowed keys", String.Empty, False)
                End If
            Else
                WriteDebug(True, authCardType.ToString + " does not contains in _CardTypeCheckKeysByLicenseAuthKeys", String.Empty, False)
            End If

            ' The inner answer is built first because it becomes the content of the outer answer
            ' on the next line.
            NewCheckPassword = _Security.WriteAnswer(authCardType, svrDtPassword, svrDtKey, isAuth.ToString, svrDtContent)

            Data = _Security.WriteAnswer(authQuestionId, authPassword, authKey, isAuth.ToString, NewCheckPassword)

            Return isAuth
        Catch ex As Exception
            ' Exceptions return the same generic error object as validation failures.
            Data = adfData
            WriteDebug(True, Data, String.Empty, False)
            Return False

        End Try
    End Function

    Private Function ReadWorkPeriodQuestionAuthHash(ByRef Data As String) As Guid
        Dim DecryptAnswerDataLocation As String = "Ошибка при обновлении рабочего периода"
        Try
            Return Nothing

        Catch ex As Exception
            Data = DecryptAnswerDataLocation
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Answers a single-layer question. The CRC value read alongside it must parse as a Guid found
    ''' in _LicenseInitTypeTextByLicenseInitTypeKey; that Guid's text becomes the answer, and
    ''' anything else yields the error object.
    ''' </summary>
    Private Sub DoWorkSetAnswer(ByRef Data As String)
        Dim Qid As Guid
        Dim Pwd As String
        Dim ErrorText As String = "{ Error: ""Ошибка при обработке лицензии: ""}"
        Try
            If Not String.IsNullOrEmpty(Data) Then

                'ПОЛУЧАЕМ ID КАРТЫ АУТЕНТИФИКАЦИИ
                Qid = _Security.GetQuestionID(Data)
                ' Unknown ids give Nothing, which the check below rejects.
                Pwd = GetQuestionPassword(Qid)

                Dim CRC As String
                Dim NewData As String
                Dim lCardPeriodCheckPassword As String
                Dim cardKey As Guid = Nothing
                CRC = String.Empty

                If Not (String.IsNullOrEmpty(Pwd)) Then

                    NewData = _Security.ReadQuestion(Qid, Pwd, cardKey, CRC, Data)

                    'ЕСЛИ ДАННЫЕ РАСПОЗНАНЫ КАК УСПЕШНЫЕ - ДОСТУП К ПРИЛОЖЕНИЮ РAЗРЕШЕН, ИНАЧЕ ДОСТУП ЗАПРЕТЕН
                    Dim _cardType As Guid = Nothing
                    lCardPeriodCheckPassword = String.Empty
                    ' CRC is taken as it stands after ReadQuestion; text that is not a Guid, or an
                    ' unlisted Guid, falls through to the error object.
                    If Guid.TryParse(CRC, _cardType) AndAlso _LicenseInitTypeTextByLicenseInitTypeKey.TryGetValue(_cardType, lCardPeriodCheckPassword) Then
                        Data = _Security.WriteAnswer(Qid, Pwd, cardKey, lCardPeriodCheckPassword, NewData)
                        Return
                    End If

                End If
            End If

            ' Reached by every path that did not write an answer, including empty Data.
            Data = ErrorText

        Catch ex As Exception
            Data = ErrorText
            WriteDebug(True, Data, String.Empty, False)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves an id to its password text in up to two steps: a mapped id goes through its type
    ''' key, and any other id is tried directly as a type key.
    ''' </summary>
    Private Function GetQuestionPassword(ByVal Id As Guid) As String
        Dim CardType As Guid = Guid.Empty
        Dim lCardPeriodCheckPassword As String = String.Empty

        ' On a miss, TryGetValue sets CardType to Guid.Empty, and the Else lookup is skipped in
        ' that case.
        If _CardTypeKeysWithMultiProductAccess.TryGetValue(Id, CardType) Then
            _LicenseTypeTextByTypeKey.TryGetValue(CardType, lCardPeriodCheckPassword)
        Else
            _LicenseTypeTextByTypeKey.TryGetValue(Id, lCardPeriodCheckPassword)
        End If

        ' On a failed lookup TryGetValue writes Nothing over the initial empty string, so callers
        ' get Nothing for unknown ids.
        Return lCardPeriodCheckPassword
    End Function

#End Region

    ''' <summary>
    ''' Expects "session|payload". A known session returns its application and strips Data down to
    ''' the payload; an unknown session, or text that is not a Guid, returns Nothing and leaves Data
    ''' untouched.
    ''' </summary>
    Private Function CreateOrGetLicensedApplication(ByRef Data As String) As Application
        Try
            ' The limit of 2 keeps any further "|" inside the payload.
            Dim parts As String() = Data.Split(New Char() {"|"c}, 2)

            Dim _Session As Guid = Guid.Parse(parts(0))

            Dim found As Application = Nothing
            ' A known session with no "|" throws on parts(1), and the catch returns Nothing with
            ' Data unchanged.
            If Productes.TryGetValue(_Session, found) Then
                Dim [object] As Application

                [object] = Productes.Item(_Session)
                Data = parts(1)
                Return [object]

            End If

            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Disables the app only if IsAuth returns non-empty text; that text becomes Data, and every
    ''' other outcome sets the error text.
    ''' </summary>
    Private Sub DisableLicenseApplication(ByRef Data As String, ByVal app As Application)

        Dim cErr As String = "ОШИБКА ПРИ ОТКЛЮЧЕНИИ ПРИЛОЖЕНИЯ"

        Try
            If app IsNot Nothing Then
                ' CStr turns a Nothing result into an empty string, which counts as failure below.
                Dim clean As String = CStr(app._Product.IsAuth(Data, "_ServiceSessionHash"))

                If Not String.IsNullOrEmpty(clean) Then

                    Dim Info As String = app._Product.Client.GetClientFile(app._ClientPath)

                    DoWorkSendEmail(Info, 1, app._Product.ProducerUri)

                    ' The entry is removed after the client data is logged, so a later lookup by
                    ' this session finds nothing.
                    Productes.Remove(app._SessionToken)

                    Data = clean
                Else
                    Data = cErr
                End If

            Else
                Data = cErr
            End If

        Catch ex As Exception
            Data = cErr
        End Try


    End Sub


#Region "Client functions"
    ''' <summary>
    ''' Forwards Keys to SendClientFile and returns its result.
    ''' </summary>
    Private Function FillKeys(ByVal Keys As String) As String Implements ILicenseWorker.FillKeys
        Return SendClientFile(Keys)
    End Function

    ''' <summary>
    ''' Uses command 1578 to collect client data when Client is empty, and command 1516 to submit
    ''' the given text.
    ''' </summary>
    Private Function SendClientFile(ByVal Client As String) As String
        Try
            If String.IsNullOrEmpty(Client) Then
                _LicenseWorker.DoWork(New Message(1578), Client)
            Else
                _LicenseWorker.DoWork(New Message(1516), Client)
            End If

            ' Returns Client as it stands after the license worker's DoWork call.
            Return Client
        Catch
            _InfoWriter.Warn("SendClientFile wars interrupted")
            ' Returns Nothing on failure. DoWorkAuth then appends nothing after its last colon,
            ' and GetErrorInputLine's concatenation still works.
            Return Nothing
        End Try
    End Function

#End Region


#End Region


End Class
