' Loads localized message texts from SQL Server stored procedures into an in-memory dictionary and
' serves lookups by normalized path, plus a set of Friend helpers that read, compare and link key
' and message records for an admin side. The constructors first check the connector's connection,
' then fill `_messages` for the selected language or for all languages. Changing
' `SelectedLanguage` reloads the dictionary and raises `LanguageChanged`. Every database helper
' opens the shared `_connection` and closes it in `Finally`, so calls must run one after another;
' opening it while another call holds it open throws `InvalidOperationException`. After `Dispose`
' the connection is Nothing and any further database call fails.
Imports Localization.Contracts
Imports System.Data.SqlClient
Imports log4net
Imports SqlConnector.Contracts
Imports System.Text.RegularExpressions

''' <summary>
''' Implements both `ILanguage` and `IDisposable`; the two `Dispose` entry points end in the same
''' `Dispose(Boolean)` cleanup.
''' </summary>
Public Class SQLLanguage
    Implements ILanguage, IDisposable

    ''' <summary>
    ''' Raised only from `SetLanguage`, after the dictionary has been reloaded, with the code of the
    ''' new language such as "DE".
    ''' </summary>
    Public Event LanguageChanged(ByVal lng As String) Implements ILanguage.LanguageChanged

    Private logger As ILog = LogManager.GetLogger(GetType(SQLLanguage))
    ''' <summary>
    ''' Taken from the connector in `init(connector)` and owned from then on: `Dispose` closes and
    ''' disposes it even though the connector supplied it.
    ''' </summary>
    Friend _connection As SqlConnection = Nothing

    ''' <summary>
    ''' Keys are the paths exactly as the stored procedure returns them, while lookups normalize the
    ''' requested path first, so an entry is found only if its stored path is already in normalized
    ''' form.
    ''' </summary>
    Friend _messages As Dictionary(Of String, String)
    Dim SelectedLanguageId As Integer = 1

    ''' <summary>
    ''' The order of this list fixes the language ids, so inserting or reordering codes changes
    ''' which database language each id selects.
    ''' </summary>
    Private _Languages As List(Of String) = New List(Of String) From {"CS", "DE", "IT"}

#Region "Constructor"
    ''' <summary>
    ''' With `Buffer` True, texts of all languages are loaded into one dictionary instead of those
    ''' of the selected language only.
    ''' </summary>
    Public Sub New(ByVal connector As ISqlConnector, ByVal Buffer As Boolean)
        init(connector)
        init(Buffer)
    End Sub
    Public Sub New(ByVal connector As ISqlConnector)
        init(connector)
        init(False)
    End Sub
    ''' <summary>
    ''' Setting `SelectedLanguage` here already reloads the messages through `SetLanguage`, and the
    ''' following `init(False)` loads them a second time. An unsupported code throws before that
    ''' second load. No handler can be attached yet when `LanguageChanged` is raised from here.
    ''' </summary>
    Public Sub New(ByVal connector As ISqlConnector, ByVal Language As String)
        init(connector)
        SelectedLanguage = Language
        init(False)
    End Sub
#End Region

#Region "public interface"

    ''' <summary>
    ''' Validates the connector and probes its connection with an `Open` and `Close` before keeping
    ''' it. It must run before `init(Buffer)`, which uses `_connection`. If `Open` fails,
    ''' `_connection` is left unassigned and the exception propagates.
    ''' </summary>
    Private Sub init(ByVal connector As ISqlConnector)
        Try
            If connector Is Nothing Then
                Throw New ArgumentException("connector cannot be null.", "connector")
            End If
            If connector.Connection Is Nothing Then
                Throw New ArgumentException("connector Database connection cannot be null.", "connector")
            End If
            ' Opening and closing at once only proves that the connection string works; later
            ' calls open the connection again each time they need it.
            connector.Connection.Open()
            connector.Connection.Close()
            _connection = connector.Connection
        Catch
            Throw
        Finally
            If _connection IsNot Nothing Then
                _connection.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Replaces `_messages` with a fresh dictionary and fills it from the reader, column 0 as path
    ''' and column 1 as text. A failure mid-read leaves the dictionary holding only the rows read so
    ''' far, and the exception is rethrown after the connection is closed.
    ''' </summary>
    Private Sub init(ByVal Buffer As Boolean)
        Try
            _connection.Open()

            Dim key, txt As String
            Dim values() As Object

            _messages = New Dictionary(Of String, String)

            'Bufferdaten abholen
            Dim cmd As SqlCommand
            ' `GetLangStringsById` is limited to `SelectedLanguageId` through `@l_id`, and
            ' `GetAllLangStrings` gets no parameter.
            If Buffer = False Then
                cmd = New SqlCommand("GetLangStringsById", _connection)
            Else
                cmd = New SqlCommand("GetAllLangStrings", _connection)
            End If

            Using cmd
                cmd.CommandType = CommandType.StoredProcedure
                If Not Buffer Then cmd.Parameters.AddWithValue("@l_id", SelectedLanguageId)
                Dim dr As SqlDataReader = cmd.ExecuteReader()

                If dr.HasRows Then
                    While dr.Read()
                        ReDim values(dr.FieldCount - 1)
                        dr.GetValues(values)

                        ' Rows with a null path or a null text are only logged at debug level and
                        ' skipped, so they never reach the dictionary.
                        If dr.IsDBNull(0) Or dr.IsDBNull(1) Then
                            If dr.IsDBNull(0) Then
                                logger.Debug("Datenbankeintrag (""" & TryCast(values(1), String) & """) ohne Pfad.")
                            Else
                                logger.Debug("Datenbankeintrag (""" & TryCast(values(0), String) & """) ohne Text.")
                            End If
                        Else
                            key = TryCast(values(0), String)
                            txt = TryCast(values(1), String)

                            ' When a path appears twice, the first text is kept and each later
                            ' duplicate is logged as a warning instead of failing the load.
                            Try
                                _messages.Add(key, txt)
                            Catch ae As ArgumentException
                                logger.Warn("Path (""" & key & """) exists. Current Text """ & txt & """ gets escapted.")
                            End Try

                        End If

                    End While
                End If
            End Using

        Catch
            Throw
        Finally
            _connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads only from the buffer filled by `init`. A missing key gives an empty string, not an
    ''' exception.
    ''' </summary>
    Public Function GetMsgText(ByVal Key As String) As String Implements ILanguage.GetMsgText
        Return GetBufferedMsgText(Key)
    End Function

    ''' <summary>
    ''' Normalizes the path with the same rules used for texts, then tries the dictionary. If the
    ''' lookup throws, for instance while `_messages` is still Nothing, the empty `Catch` falls
    ''' through to `Return Nothing`, so callers may get either an empty string or Nothing.
    ''' </summary>
    Private Function GetBufferedMsgText(ByVal path As String) As String

        Try
            Dim result As String = String.Empty

            'Aus dem Array auslesen
            If _messages.TryGetValue(NormalizePath(path), result) Then
                Return result
            End If
            Return String.Empty
        Catch

        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' Returns the internal list itself. A caller that changes it changes which codes `SetLanguage`
    ''' accepts and which code each id maps to.
    ''' </summary>
    ReadOnly Property Languages As IList(Of String) Implements Contracts.ILanguage.Languages
        Get
            Return _Languages
        End Get
    End Property


    Public Function NormalizePath(ByVal Path As String) As String Implements Contracts.ILanguage.NormalizePath
        Return _NormalizeText(Path)
    End Function


    Public Function NormalizeText(ByVal Text As String) As String Implements Contracts.ILanguage.NormalizeText
        Return _NormalizeText(Text)
    End Function
    ''' <summary>
    ''' Strips leading and trailing dots, turns slashes and backslashes into dots, runs
    ''' `FormatText`, removes every underscore and caps the result at 500 characters. Any exception,
    ''' including a Nothing or empty input, is caught and gives an empty string.
    ''' </summary>
    Private Function _NormalizeText(ByVal Text As String) As String
        Try
            ' For "..a.b.." these two loops leave "a.b". An input made only of dots is reduced to
            ' empty, and the next `Substring` then throws, which the `Catch` turns into an empty
            ' string.
            While Text.Substring(0, 1) = "."
                Text = Text.Substring(1)
            End While
            While Text.Substring(Text.Length - 1, 1) = "."
                Text = Text.Substring(0, Text.Length - 1)
            End While
            ' Only reached once the dot loops have finished on a non-empty string. `Trim` runs
            ' after the dot stripping, so a path like " .a" keeps its inner dot.
            If Text.Length = 0 Then Return String.Empty

            ' Slashes are replaced after the dot stripping, so "/Menu/" becomes ".Menu." here and
            ' keeps its outer dots.
            Text = Text.Trim.Replace("/"c, ".").Replace("\"c, ".")

            Text = FormatText(Text)

            ' The underscores that `FormatText` inserts only shape its later regex passes; none of
            ' them survive in the returned key.
            Text = Text.Replace("_", String.Empty)
            ' A 600-character result is cut to its first 500 characters; shorter results are
            ' returned whole.
            If Text.Length > 500 Then
                Return Text.Substring(0, 500)
            Else
                Return Text
            End If

        Catch
            Return String.Empty
        End Try

    End Function


    Property SelectedLanguage As String Implements Contracts.ILanguage.SelectedLanguage
        Get
            Return _SelectedLanguage()
        End Get
        Set(ByVal value As String)
            SetLanguage(value)
        End Set
    End Property
    ''' <summary>
    ''' Maps the one-based id back to its code, for example id 2 to index 1 to "DE".
    ''' </summary>
    Private Function _SelectedLanguage() As String
        Return _Languages.Item(Me.SelectedLanguageId - 1)
    End Function
    ''' <summary>
    ''' `List.IndexOf` compares case-sensitively, so "de" is rejected while "DE" gives index 1 and
    ''' id 2. The id is changed before the reload, so a failing `init(False)` leaves the new id in
    ''' place with a partly filled dictionary. An unsupported code leaves the id and messages
    ''' untouched and throws.
    ''' </summary>
    Private Sub SetLanguage(ByVal newLanguage As String)
        Dim newId As Integer = _Languages.IndexOf(newLanguage)

        If newId >= 0 Then
            SelectedLanguageId = newId + 1
            init(False)
            RaiseEvent LanguageChanged(_Languages.Item(SelectedLanguageId - 1))
        Else
            Throw New Exception(newLanguage & " is not supported.")
        End If
    End Sub


    ''' <summary>
    ''' Applies a fixed sequence of regex replacements, collapses double underscores, trims
    ''' underscores from both ends and turns question marks into underscores. The order matters
    ''' because each pass works on the previous result. A string that becomes empty makes the
    ''' trimming `Substring` throw, which is rethrown to `_NormalizeText`.
    ''' </summary>
    Private Function FormatText(ByVal s As String) As String
        Try
            ' Both matched letters are replaced by a single underscore, so "aB" becomes "_". The
            ' next pattern does the same with an upper-case pair followed by a lower-case letter,
            ' for example "ABc" becomes "_c".
            s = Regex.Replace(s, "([a-z])([A-Z])", "_", RegexOptions.None)
            s = Regex.Replace(s, "([A-Z])([A-Z][a-z])", "_", RegexOptions.None)
            ' A run of whitespace that follows a word boundary becomes two underscores.
            s = Regex.Replace(s, "\b\s+", "__", RegexOptions.None)
            ' A word joined by an apostrophe is replaced whole, so "don't" becomes "x". The next
            ' line does the same for the typographic apostrophe.
            s = Regex.Replace(s, "\w+'\w+", "x", RegexOptions.None)
            s = Regex.Replace(s, "\w+’\w+", "x", RegexOptions.None)
            ' Separates letters from digits with a double underscore: "a1" becomes "a__1" and, by
            ' the next pattern, "1a" becomes "1__a".
            s = Regex.Replace(s, "([a-z])([0-9])", "$1" + "__" + "$2", RegexOptions.None)
            s = Regex.Replace(s, "([0-9])([a-zA-Z])", "$1" + "__" + "$2", RegexOptions.None)
            s = Regex.Replace(s, "([a-zA-Z])([-_])([a-zA-Z])", "$1" + "__" + "$3", RegexOptions.None)
            s = Regex.Replace(s, StringResources.GetString(1557444775), StringResources.GetString(1557444797), RegexOptions.None)
            ' This single pass replaces non-overlapping pairs, so four underscores in a row become
            ' two, not one.
            s = Regex.Replace(s, "__", "_", RegexOptions.None)

            'Zeichen vorne abschneiden
            While s.Substring(0, 1) = "_"
                s = s.Substring(1)
            End While

            'Zeichen hinten abschneiden
            While s.Substring(s.Length - 1, 1) = "_"
                s = s.Substring(0, s.Length - 1)
            End While

            'löscht alle Fragezeichen
            While s.IndexOf("?") >= 0
                ' One `Replace` already removes every question mark, so the loop body runs at most
                ' once.
                s = s.Replace("?", "_")
            End While
            Return s

        Catch

            Throw
        End Try

    End Function

#Region "Dispose"
    Private already_disposed As Boolean

    ''' <summary>
    ''' Uses the `already_disposed` flag so that a repeated call does not touch the connection
    ''' again. After this `_connection` is Nothing, and every method that opens it fails.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' dispose of the managed and unmanaged resources
        If Not already_disposed AndAlso Not IsNothing(_connection) Then
            _connection.Close()
            ' in this case they are the same
            _connection.Dispose()
            _connection = Nothing
        End If
        already_disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Routes `ILanguage.Dispose` to the same cleanup as `IDisposable.Dispose`.
    ''' </summary>
    Public Sub Dispose1() Implements ILanguage.Dispose
        Dispose()
    End Sub

#End Region


#End Region


#Region "Admin Interface: Between Webseite and DB"

#Region "Pull"
    ''' <summary>
    ''' Groups adjacent rows that share the same text into one element holding all their paths as
    ''' keys and that text as its single message. Only adjacent rows are grouped, so the result
    ''' depends on the order in which the procedure returns rows. A `lng` of 0 means the selected
    ''' language.
    ''' </summary>
    Friend Function LoadLangDbElements(ByVal lng As Integer) As List(Of LangDBElement)
        Dim RET As New List(Of LangDBElement)

        Try

            ' In VB, comparing an Integer with Nothing tests for 0, so 0 selects
            ' `SelectedLanguageId`.
            If lng = Nothing Then lng = SelectedLanguageId

            _connection.Open()

            Dim keylst As New List(Of Key)
            ' Starts with an empty text as a placeholder message. The first real row differs from
            ' it and pushes an element holding the empty key list, which `RemoveAt(0)` drops at
            ' the end. With no rows, only the final `Add` runs and `RemoveAt(0)` leaves an empty
            ' list.
            Dim curMsg As New Msg(String.Empty, SelectedLanguageId)
            Dim path, txt As String
            Dim values() As Object

            'Bufferdaten abholen
            Using cmd As New SqlCommand("GetLangStringsById", _connection)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.AddWithValue("@l_id", lng)
                Dim dr As SqlDataReader = cmd.ExecuteReader()

                If dr.HasRows Then
                    While dr.Read()
                        ReDim values(dr.FieldCount - 1)
                        dr.GetValues(values)

                        If dr.IsDBNull(0) Or dr.IsDBNull(1) Then
                            If dr.IsDBNull(0) Then
                                logger.Debug("Datenbankeintrag (""" & TryCast(values(1), String) & """) ohne Pfad.")
                            Else
                                logger.Debug("Datenbankeintrag (""" & TryCast(values(0), String) & """) ohne Text.")
                            End If
                        Else
                            path = TryCast(values(0), String)
                            txt = TryCast(values(1), String)

                            ' Rows with text "A","A","B" for paths p1,p2,p3 give one element with
                            ' keys p1 and p2 and message "A", then, after the loop, one with key
                            ' p3 and message "B".
                            If curMsg.Msg = txt Then
                                keylst.Add(New Key(path))
                            Else
                                RET.Add(New LangDBElement(keylst, New List(Of Msg) From {curMsg}))
                                keylst = New List(Of Key) From {New Key(path)}
                                curMsg = New Msg(txt, lng)
                            End If

                        End If

                    End While
                End If
            End Using

            'letztes Element (runs in no more while loop)
            RET.Add(New LangDBElement(keylst, New List(Of Msg) From {curMsg}))
            'first element - remove empty dummy String data base element
            RET.RemoveAt(0)

        Catch
            Throw
        Finally
            _connection.Close()
        End Try

        Return RET
    End Function

    ''' <summary>
    ''' Fetches the text for the element's first key in each language id and replaces `MsgList` with
    ''' the texts found. Elements without keys are left unchanged.
    ''' </summary>
    Friend Sub FillMessages(ByRef ele As LangDBElement)
        If ele.KeyList.Count > 0 Then
            Dim msgLst As New List(Of Msg)

            ' The bounds are inclusive, so with three codes this runs for ids 0 to 3 and makes
            ' four database calls.
            For i As Integer = 0 To _Languages.Count
                Dim msgText As String = FindMessage(ele.KeyList(0).Key, i)
                If Not msgText Is Nothing Then msgLst.Add(New Msg(msgText, i))
            Next

            ele.MsgList = msgLst
        End If
    End Sub
    ''' <summary>
    ''' Returns the stored text for a key and language id, or Nothing for a DBNull result or for any
    ''' exception, which is swallowed here.
    ''' </summary>
    Friend Function FindMessage(ByVal key As String, ByVal lng As Integer) As String
        Try
            _connection.Open()

            Using sqlComm As New SqlCommand("dbo.GetMsgByLngId_KeyId", _connection)
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.Parameters.AddWithValue("@key", key)
                sqlComm.Parameters.AddWithValue("@lng", lng)

                Dim Result As Object
                Result = sqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CStr(Result)
                Else
                    Return Nothing
                End If
            End Using
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function


    ''' <summary>
    ''' Compares `leftEle` and `rightEle` position by position, first keys and then messages, and
    ''' resolves differing entries to database ids. Entries that cannot be resolved are collected in
    ''' the returned element, and the resolved ids are then linked pairwise through the join
    ''' procedures, whose results are ignored. The right lists must be at least as long as the left
    ''' lists, or indexing throws and the exception is rethrown.
    ''' </summary>
    Friend Function MergeElements(ByVal leftEle As LangDBElement, ByVal rightEle As LangDBElement) As LangDBElement
        Try
            Dim RET As New LangDBElement()
            Dim left2rightKeyLst As New List(Of Guid)
            Dim joinLeft2RightKeyLst As New List(Of Guid)
            Dim left2rightJoinMsgLst As New List(Of Guid)
            Dim joinLeft2RightMsgLst As New List(Of Guid)
            For leftIndex = 0 To leftEle.KeyList.Count - 1
                ' A blank left key with a filled right key is treated as newly added, and a filled
                ' left key with a blank right key as removed. Two different filled keys are
                ' checked as a renamed combination.
                If rightEle.KeyList(leftIndex).Key <> leftEle.KeyList(leftIndex).Key Then
                    'joinLeft2RightKey
                    If String.IsNullOrWhiteSpace(leftEle.KeyList(leftIndex).Key) Then
                        ' An id found here is linked later. When no id is found, the right key is
                        ' returned to the caller as unresolved.
                        Dim GuidT As Guid = FindKeyId(rightEle.KeyList(leftIndex).Key)
                        If Guid.Empty = GuidT Then
                            RET.KeyList.Add(rightEle.KeyList(leftIndex))
                        Else
                            joinLeft2RightKeyLst.Add(GuidT)
                        End If

                        'joinRight2LeftKey
                    ElseIf String.IsNullOrWhiteSpace(rightEle.KeyList(leftIndex).Key) Then
                        ' A resolved id of a removed left key goes to `left2rightKeyLst`, which is
                        ' linked against the joined message ids and the right messages below.
                        Dim GuidT As Guid = GetOldKeyId(leftEle.KeyList(leftIndex).Key)
                        If Guid.Empty = GuidT Then
                            RET.KeyList.Add(leftEle.KeyList(leftIndex))
                        Else
                            left2rightKeyLst.Add(GuidT)
                        End If
                        'update der Key Kombination
                    Else
                        ' The right key is kept in the result only when `GetJoinKey` finds nothing
                        ' for the left key's id together with the new path.
                        Dim keyGuidT As Guid = GetKeyId(leftEle.KeyList(leftIndex).Key)
                        If Guid.Empty = FindMessageIdForKey(keyGuidT, rightEle.KeyList(leftIndex).Key) Then
                            RET.KeyList.Add(rightEle.KeyList(leftIndex))
                        End If
                    End If
                End If
            Next


            ' Right keys beyond the left count are handled like added keys. For example, with left
            ' keys "a","b" and right keys "a","","c", index 1 goes through `GetOldKeyId("b")` and
            ' "c" is resolved here.
            For leftIndex = leftEle.KeyList.Count To rightEle.KeyList.Count - 1
                Dim GuidT As Guid = FindKeyId(rightEle.KeyList(leftIndex).Key)
                If Guid.Empty = GuidT Then
                    RET.KeyList.Add(rightEle.KeyList(leftIndex))
                Else
                    joinLeft2RightKeyLst.Add(GuidT)
                End If
            Next

            For leftIndex = 0 To leftEle.MsgList.Count - 1
                ' Messages differ when either their text or their language id differs. A right
                ' message with a language id below 1 is always returned as unresolved, even when
                ' an id was found.
                If rightEle.MsgList(leftIndex).Msg <> leftEle.MsgList(leftIndex).Msg Or rightEle.MsgList(leftIndex).Lng <> leftEle.MsgList(leftIndex).Lng Then
                    'joinLeft2RightMsg
                    If String.IsNullOrWhiteSpace(leftEle.MsgList(leftIndex).Msg) Then
                        Dim GuidT As Guid = GetMessageIdForLanguageOf(rightEle.MsgList(leftIndex))
                        If Guid.Empty = GuidT Or rightEle.MsgList(leftIndex).Lng < 1 Then
                            RET.MsgList.Add(rightEle.MsgList(leftIndex))
                        Else
                            joinLeft2RightMsgLst.Add(GuidT)
                        End If

                        'joinRight2LeftMsg
                    ElseIf String.IsNullOrWhiteSpace(rightEle.MsgList(leftIndex).Msg) Then
                        Dim GuidT As Guid = GetLatestMessageIdOf(leftEle.MsgList(leftIndex))
                        If Guid.Empty = GuidT Then
                            RET.MsgList.Add(leftEle.MsgList(leftIndex))
                        Else
                            left2rightJoinMsgLst.Add(GuidT)
                        End If

                        'update der MsgLng Kombination
                    Else
                        Dim msgGuidT As Guid = GetMessageIdOf(leftEle.MsgList(leftIndex))
                        ' A language id below 1 cannot be linked, so the message is returned as
                        ' is. Otherwise it is kept only when no link exists between the left
                        ' message's id and the new text.
                        If rightEle.MsgList(leftIndex).Lng < 1 Then
                            RET.MsgList.Add(rightEle.MsgList(leftIndex))
                        ElseIf Guid.Empty = FindKeyMessageId(msgGuidT, rightEle.MsgList(leftIndex).Msg) Then
                            RET.MsgList.Add(rightEle.MsgList(leftIndex))
                        End If
                    End If

                End If
            Next

            For leftIndex = leftEle.MsgList.Count To rightEle.MsgList.Count - 1
                Dim GuidT As Guid = GetMessageIdForLanguageOf(rightEle.MsgList(leftIndex))
                If Guid.Empty = GuidT Or rightEle.MsgList(leftIndex).Lng < 1 Then
                    RET.MsgList.Add(rightEle.MsgList(leftIndex))
                Else
                    joinLeft2RightMsgLst.Add(GuidT)
                End If
            Next

            ' Links each removed key id with each message id from `left2rightJoinMsgLst`, then
            ' with the id of each right message that is not already in `joinLeft2RightMsgLst`.
            For Each g In left2rightKeyLst
                For Each m In left2rightJoinMsgLst
                    FindLinkedKeyId(g, m)
                Next
            Next

            For Each g In left2rightKeyLst
                For es = 0 To rightEle.MsgList.Count - 1
                    Dim m2 As Guid = GetMessageIdOf(rightEle.MsgList(es))
                    If Not joinLeft2RightMsgLst.Contains(m2) Then
                        FindLinkedKeyId(g, m2)
                    End If
                Next
            Next

            ' insert right2(leftKeyGuid -> left2rightJoinMsgGuid)
            For Each g In left2rightJoinMsgLst
                ' Resolves each right key by path and links it with each message id from
                ' `left2rightJoinMsgLst`, skipping keys already collected as joined keys.
                For Each k In rightEle.KeyList
                    Dim k2 As Guid = GetKeyId(k.Key)
                    If Not joinLeft2RightKeyLst.Contains(k2) Then
                        FindLinkedKeyId(k2, g)
                    End If
                Next
            Next

            ' Links each joined key id with each joined message id through `FindLinkedMessageId`,
            ' skipping `Guid.Empty` on either side.
            For Each k In joinLeft2RightKeyLst
                For Each m In joinLeft2RightMsgLst
                    If Guid.Empty <> k And Guid.Empty <> m Then
                        FindLinkedMessageId(k, m)
                    End If
                Next
            Next

            'update right2(leftKeyGuid->MsgGuid) msg refactoring
            For Each g In joinLeft2RightKeyLst
                ' Links each joined key id with each right message not already joined; the loop
                ' after this one links each joined message id with each right key not already
                ' joined.
                For es = 0 To rightEle.MsgList.Count - 1
                    Dim m2 As Guid = GetMessageIdOf(rightEle.MsgList(es))
                    If Not joinLeft2RightMsgLst.Contains(m2) AndAlso (Guid.Empty <> g And Guid.Empty <> m2) Then
                        FindLinkedMessageId(g, m2)
                    End If
                Next
            Next

            'update right2(KeyGuid->leftMsgGuid) msg refactoring
            For Each g In joinLeft2RightMsgLst
                For Each k In rightEle.KeyList
                    Dim k2 As Guid = GetKeyId(k.Key)
                    If Not joinLeft2RightKeyLst.Contains(k2) AndAlso (Guid.Empty <> k2 And Guid.Empty <> g) Then
                        FindLinkedMessageId(k2, g)
                    End If
                Next
            Next
        Return RET
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs the join procedure for a key and a message and reads nothing back. Exceptions propagate
    ''' after the connection is closed.
    ''' </summary>
    Friend Sub InsertKeyMapping(ByVal key As String, ByVal msg As String)
        Try
            _connection.Open()

            Using sqlComm As New SqlCommand("InsertLanguageJoinLanguage", _connection)
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.Parameters.AddWithValue("@key", key)
                sqlComm.Parameters.AddWithValue("@msg", msg)

                sqlComm.ExecuteReader()
            End Using
        Catch
            Throw
        Finally
            _connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a path to its key id through `InsertOrGetKeyByPath`. Like every Guid helper below,
    ''' a DBNull result or any swallowed exception returns Nothing, which a Guid receives as
    ''' `Guid.Empty`, and callers test for that value.
    ''' </summary>
    Friend Function GetKeyId(ByVal key As String) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("InsertOrGetKeyByPath", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@key", key)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    Friend Function GetOldKeyId(ByVal key As String) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("InsertOrGetLanguageByMsg", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@key", key)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Looks up a key id by path through `GetGuidByPath`. `MergeElements` uses it for added keys
    ''' and treats `Guid.Empty` as not found.
    ''' </summary>
    Friend Function FindKeyId(ByVal key As String) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("GetGuidByPath", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@key", key)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Looks up a message id by text and language id.
    ''' </summary>
    Friend Function GetMessageId(ByVal msg As String, ByVal lng As Integer) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("GetGuidByMsgLngId", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@msg", msg)
                SqlComm.Parameters.AddWithValue("@lng", lng)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    Friend Function GetMessageIdOf(ByVal message As Msg) As Guid
        Return GetMessageId(message.Msg, message.Lng)
    End Function
    ''' <summary>
    ''' Same parameters as `GetMessageId`, but through `GetGuidByL8gIdMsgLngId`. `MergeElements`
    ''' uses it for messages removed on the right.
    ''' </summary>
    Friend Function GetLatestMessageId(ByVal msg As String, ByVal Language As Integer) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("GetGuidByL8gIdMsgLngId", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@msg", msg)
                SqlComm.Parameters.AddWithValue("@lng", Language)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    Friend Function GetLatestMessageIdOf(ByVal message As Msg) As Guid
        Return GetLatestMessageId(message.Msg, message.Lng)
    End Function
    ''' <summary>
    ''' Resolves a message id by text and language id through `InsertOrGetMsgL8GByMsg`.
    ''' `MergeElements` uses it for added messages.
    ''' </summary>
    Friend Function GetMessageIdForLanguage(ByVal msg As String, ByVal lng As Integer) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("InsertOrGetMsgL8GByMsg", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@msg", msg)
                SqlComm.Parameters.AddWithValue("@lng", lng)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    Friend Function GetMessageIdForLanguageOf(ByVal message As Msg) As Guid
        Return GetMessageIdForLanguage(message.Msg, message.Lng)
    End Function
    ''' <summary>
    ''' Returns the id found by `GetJoinKey` for a key id and a path. `Guid.Empty` makes
    ''' `MergeElements` keep the right key.
    ''' </summary>
    Friend Function FindMessageIdForKey(ByVal keyGuid As Guid, ByVal key As String) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("GetJoinKey", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@keyId", keyGuid)
                SqlComm.Parameters.AddWithValue("@key", key)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    Friend Function FindKeyMessageId(ByVal msgGuid As Guid, ByVal msg As String) As Guid
        Try
            _connection.Open()
            Using SqlComm As New SqlCommand("GetJoinMsgByMsgLngGuid", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@keyId", msgGuid)
                SqlComm.Parameters.AddWithValue("@msg", msg)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Calls `joinLeft2RightJoinKey` with a key id and a message id. `MergeElements` ignores the
    ''' returned Guid.
    ''' </summary>
    Friend Function FindLinkedMessageId(ByVal leftGuid As Guid, ByVal rightGuid As Guid) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("joinLeft2RightJoinKey", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@key", leftGuid)
                SqlComm.Parameters.AddWithValue("@msg", rightGuid)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
    Friend Function FindLinkedKeyId(ByVal leftGuid As Guid, ByVal rightGuid As Guid) As Guid
        Try
            _connection.Open()

            Using SqlComm As New SqlCommand("joinLeft2RightJoinMsg", _connection)
                SqlComm.CommandType = CommandType.StoredProcedure
                SqlComm.Parameters.AddWithValue("@key", leftGuid)
                SqlComm.Parameters.AddWithValue("@msg", rightGuid)

                Dim Result As Object
                Result = SqlComm.ExecuteScalar()

                If Not IsDBNull(Result) Then
                    Return CType(Result, Guid)
                End If
            End Using
            Return Nothing
        Catch
            Return Nothing
        Finally
            _connection.Close()
        End Try
    End Function
#End Region
#Region "Push"
    ''' <summary>
    ''' Writes a path, text and language id through `InsertOrUpdate`, with the id sent as a string.
    ''' Nothing is read back, and exceptions propagate after the connection is closed.
    ''' </summary>
    Friend Sub InsertMessage(ByVal path As String, ByVal txt As String, ByVal l8gId As Integer)
        Try
            _connection.Open()

            Using sqlComm As New SqlCommand("InsertOrUpdate", _connection)
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.Parameters.AddWithValue("@key", path)
                sqlComm.Parameters.AddWithValue("@msg", txt)
                sqlComm.Parameters.AddWithValue("@lng", l8gId.ToString())

                sqlComm.ExecuteReader()
            End Using
        Catch
            Throw
        Finally
            _connection.Close()
        End Try
    End Sub

#End Region
#End Region


End Class
