' Reads a text file line by line into one in-memory DataSet table and a StringBuilder holding the
' same lines, then serves those lines through a movable cursor. The constructor resolves the
' importer from the object factory and uses it as both plugin and notifier for message texts and
' progress reporting. All LoadFromFile overloads pass into the two-argument version, which
' rebuilds the table, fills both stores and steps progress until it finishes or the user cancels.
' Row, NextRow, PrevRow, EOF and BOF share the cursor _rowIndex, which a load sets to 0 and Reset
' sets to -1. Reads outside the table yield an empty string instead of raising.
Imports System.IO
Imports System.Text
Imports log4net
Imports PrileTix.Import.Contracts
Imports ObjectFactory.Contracts


Public Class Buffer
    Implements PrileTix.Import.Contracts.IBuffer
    ''' <summary>cDataSet</summary>
    Dim _dataSet As New System.Data.DataSet
    ''' <summary>SBText</summary>
    Dim _lineBuffer As New StringBuilder
    ''' <summary>Table</summary>
    Dim _rowTable As DataTable = Nothing
    ''' <summary>Logging</summary>
    Private _logger As ILog = log4net.LogManager.GetLogger(GetType(Buffer))
    ''' <summary>BufferPos</summary>
    Private _rowIndex As Integer = -1
    ''' <summary>Filename</summary>
    Private _fileName As String


    ''' <summary>set local Factory</summary>
    Private _objectFactory As IObjectFactory
    ''' <summary>get plugin interface</summary>
    Private _plugin As PrileTix.Contracts.IPlugin
    ''' <summary>get interface</summary>
    Private _importer As PrileTix.Import.Contracts.IImport
    ''' <summary>Progress</summary>
    Private _progressTrigger As PrileTix.Contracts.IProgressTrigger
    ''' <summary>loaded</summary>
    Private _loaded As Boolean


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="factory"></param>
    ''' <remarks></remarks>
    Sub New(ByVal factory As IObjectFactory)
        'check if it's possible to init plugin iface
        Try
            'set object factory
            Me._objectFactory = factory
            'set interface
            Me._importer = Me._objectFactory.Resolve(Of PrileTix.Import.Contracts.IImport)(Consts.IFACE_GAEB_IMPORT, factory)
            ' If the importer does not implement IPlugin, this cast throws, and the error is passed
            ' on, since loading needs the plugin.
            Me._plugin = CType(Me._importer, PrileTix.Contracts.IPlugin)

            ' This lookup runs after _plugin is set, so the Catch below can tell a failed
            ' progress-trigger lookup (plugin set, error swallowed) from a failed importer lookup
            ' or cast (plugin Nothing, error rethrown).
            Me._progressTrigger = Me._objectFactory.Resolve(Of PrileTix.Contracts.IProgressTrigger)(Consts.IFACE_PROGRESS_TRIGGER)
        Catch
            ' Only a missing progress trigger is ignored here.
            If Me._plugin Is Nothing Then Throw
        End Try
    End Sub
    ''' <summary>Filename</summary>
    Public Property [FileName]() As String Implements IBuffer.FileName
        Get
            Return Me._fileName
        End Get
        Set(ByVal value As String)
            Me._fileName = value
        End Set
    End Property
    ''' <summary>File encoding</summary>
    Public Property [Encoding]() As System.Text.Encoding Implements IBuffer.Encoding

    ''' <summary>LoadFromFile</summary>
    ''' <returns>IBuffer.LoadFromFileResults</returns>
    Public Function [LoadFromFile]() As IBuffer.LoadFromFileResults Implements IBuffer.LoadFromFile
        ' Uses the FileName and Encoding properties; if Encoding was never set, the two-argument
        ' overload falls back to code page 850.
        Return LoadFromFile(Me.FileName, Me.Encoding)
    End Function

    ''' <summary>LoadFromFile</summary>
    ''' <param name="enc">System.Text.Encoding</param>
    ''' <returns>IBuffer.LoadFromFileResults</returns>
    Public Function [LoadFromFile](ByVal enc As System.Text.Encoding) As IBuffer.LoadFromFileResults Implements IBuffer.LoadFromFile
        Return LoadFromFile(Me.FileName, enc)
    End Function
    ''' <summary>Ldr sFileName</summary>
    Public Function [LoadFromFile](ByVal sFileName As String) As IBuffer.LoadFromFileResults Implements IBuffer.LoadFromFile
        Return LoadFromFile(sFileName, Me.Encoding)
    End Function
    ''' <summary>get loaded</summary>
    Public ReadOnly Property [Loaded]() As Boolean Implements IBuffer.Loaded
        Get
            Return Me._loaded
        End Get
    End Property

    Public Function [LoadFromFile](ByVal sFileName As String, ByVal Encoding As System.Text.Encoding) As IBuffer.LoadFromFileResults Implements IBuffer.LoadFromFile
        Dim iLineCount As Integer = 0
        Dim Row As String = String.Empty

        ' This runs outside any Try, so a path that FileInfo rejects raises here before progress
        ' is started. The plugin must also implement INotifier for the DirectCast on the next
        ' line.
        Dim _msg As String = _plugin.MsgText("LoadFromFile_Title", "LoadFromFile_Msg", New FileInfo(sFileName).Name)
        Dim msgCancel As String = DirectCast(_plugin, PrileTix.Contracts.INotifier).MsgText("Login_Cancel", "Loading aborted.")

        Const secondBasis = 5
        Dim cancelPending As Boolean = False
        ' Stays 0 when the size cannot be read, including files too large for CInt, which raise an
        ' overflow that the Catch swallows.
        Dim fileSizeInBytes As Integer = 0
        Try
            Dim fileInfo As New FileInfo(sFileName)
            fileSizeInBytes = CInt(fileInfo.Length)
        Catch
            ' ignore all errors here, useless for enduser
        End Try
        ' The progress total is the file size in bytes, and the loop below steps once per
        ' character plus two per line to roughly match it.
        _plugin.StartProgress(_plugin, fileSizeInBytes, secondBasis, PrileTix.Contracts.INotifier.CancelBy.Instance, _msg,
                              True, True, msgCancel)
        Try
            Try
                'complete new load file >> so clear plus init
                Me._fileName = sFileName
                ' Loading always starts from an empty table and text buffer. Both resets leave the
                ' cursor at 0, so after a load Row gives the first line and NextRow returns the
                ' second.
                Me.ResetTable()
                Me.ClearLines(sFileName)

                If Encoding Is Nothing Then
                    Encoding = System.Text.Encoding.GetEncoding(850)
                End If
                ' The True argument lets a byte order mark in the file override the given
                ' encoding.
                Using sr As StreamReader = New StreamReader(sFileName, Encoding, True)
                    While sr.Peek >= 0
                        iLineCount += 1
                        Row = sr.ReadLine

                        ' Stores the 1-based line number in the position column and the line text
                        ' in the row column. For example, the third line "ABC" becomes (3, "ABC").
                        _rowTable.Rows.Add(iLineCount, Row)
                        _lineBuffer.AppendLine(Row)

                        ' Runs Row.Length + 2 times, so "ABC" takes 5 progress steps and an empty
                        ' line takes 2.
                        For iChar As Integer = 0 To Row.Length - 1 + 2
                            _plugin.SuccProgress(_plugin, cancelPending)
                            If cancelPending Then
                                ' Lines read so far stay in the table and StringBuilder, and
                                ' _loaded is not set on this path.
                                Return IBuffer.LoadFromFileResults.CancelByUser
                            End If
                        Next
                    End While
                    sr.Close()
                End Using
                ' Reached only after the whole file is read without cancellation.
                Me._loaded = True
                Return IBuffer.LoadFromFileResults.Success
            Catch ex As Exception
                _logger.Error(ex.Message)
                ' The error is logged and then passed to the caller; the Finally still clears
                ' progress.
                Throw
            End Try
        Finally
            ' Runs on success, cancel and error alike, so the progress display started above is
            ' always closed.
            _plugin.ClearProgress(_plugin)
        End Try
    End Function


    ''' <summary>DS</summary>
    Public ReadOnly Property [DS]() As System.Data.DataSet Implements IBuffer.DS
        Get
            Return Me._dataSet
        End Get
    End Property
    ''' <summary>SB</summary>
    Public ReadOnly Property [SB]() As StringBuilder Implements IBuffer.SB
        Get
            Return Me._lineBuffer
        End Get

    End Property

    ''' <summary>Count</summary>
    Public ReadOnly Property [Count]() As Integer Implements IBuffer.Count
        Get
            Try
                ' If the table does not exist yet, the lookup fails and the Catch reports 0.
                Return Me._dataSet.Tables(Consts.IMPORT_BUFFER).Rows.Count()
            Catch
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>Row</summary>
    Public ReadOnly Property [Row]() As String Implements IBuffer.Row
        Get
            ' Reads at the cursor without moving it; at -1 or past the end it gives String.Empty.
            Return Me.Row(Me._rowIndex)
        End Get
    End Property
    ''' <summary>Row byIndex</summary>
    Public ReadOnly Property [Row](ByVal index As Integer) As String Implements IBuffer.Row
        Get
            If Me.IsRowInRange(index) Then
                ' The index is 0-based, so index 0 is the line numbered 1 in the position column.
                Return Me._dataSet.Tables(Consts.IMPORT_BUFFER).Rows(index).Item(Consts.IMPORT_BUFFER_ROW).ToString()
            Else
                ' An empty file line also returns String.Empty, so this result alone cannot show
                ' that an index was out of range.
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>NextRow</summary>
    Public ReadOnly Property [NextRow]() As String Implements IBuffer.NextRow
        Get
            ' The cursor moves before the check, so repeated calls past the end keep raising the
            ' index while EOF stays True.
            Me._rowIndex += 1
            If Me.HasCurrentRow() Then
                Return Me._dataSet.Tables(Consts.IMPORT_BUFFER).Rows(Me._rowIndex).Item(Consts.IMPORT_BUFFER_ROW).ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>PrevRow</summary>
    Public ReadOnly Property [PrevRow]() As String Implements IBuffer.PrevRow
        Get
            ' The cursor moves first, so PrevRow at index 0 moves to -1, returns String.Empty and
            ' makes BOF True.
            Me._rowIndex -= 1
            If Me.HasCurrentRow() Then
                Return Me._dataSet.Tables(Consts.IMPORT_BUFFER).Rows(Me._rowIndex).Item(Consts.IMPORT_BUFFER_ROW).ToString()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>EOF</summary>
    Public ReadOnly Property [EOF]() As Boolean Implements IBuffer.EOF
        Get
            Return Me.IsPastEnd(Me._rowIndex)
        End Get
    End Property

    ''' <summary>BOF</summary>
    Public ReadOnly Property [BOF]() As Boolean Implements IBuffer.BOF
        Get
            Return Me.IsBeforeStart(Me._rowIndex)
        End Get
    End Property

    ''' <summary>Rows</summary>
    Public ReadOnly Iterator Property [Rows]() As IEnumerable(Of String) Implements IBuffer.Rows
        Get
            ' Reads by index through Row and never moves the cursor, so enumeration does not
            ' disturb NextRow or PrevRow.
            For index As Integer = 0 To Me.Count - 1
                Yield Me.Row(index)
            Next index
        End Get
    End Property
    ''' <summary>BufferPos</summary>
    Public ReadOnly Property [BufferPos]() As Integer Implements IBuffer.BufferPos
        Get
            Return Me._rowIndex
        End Get
    End Property
    ''' <summary>Reset</summary>
    Public Sub [Reset]() Implements IBuffer.Reset
        ' After Reset, the first NextRow returns the first line (index 0).
        Me._rowIndex = -1
    End Sub
    ''' <summary>check BOF</summary>
    ''' <param name="index">check byIndex</param>
    ''' <returns>bool</returns>
    Private Function IsBeforeStart(ByVal index As Integer) As Boolean
        ' Any negative index counts as before the start, not only -1.
        Return index <= -1
    End Function

    ''' <summary>check EOF</summary>
    ''' <param name="index">check byIndex</param>
    ''' <returns>bool</returns>
    Private Function IsPastEnd(ByVal index As Integer) As Boolean
        ' With 3 rows, index 3 and above count as past the end; this reads the live row count on
        ' each call.
        Return index >= (Me._dataSet.Tables(Consts.IMPORT_BUFFER).Rows.Count)
    End Function

    ''' <summary>Check EOF and BOF</summary>
    Private Function HasCurrentRow() As Boolean
        ' Uses the non-short-circuit And, so both EOF and BOF are evaluated on every call.
        Return Not BOF And Not EOF
    End Function
    ''' <summary>Check EOF and BOF</summary>
    Private Function IsRowInRange(ByVal index As Integer) As Boolean
        Return Not Me.IsBeforeStart(index) And Not Me.IsPastEnd(index)
    End Function

    ''' <summary>reset buffer</summary>
    Private Sub ResetTable()

        Try
            ' clear
            Me._dataSet.Tables.Clear()
            ' Removing the tables first and then clearing makes sure no old table or row from a
            ' previous load survives.
            Me._dataSet.Clear()

            ' ini
            Me._rowTable = Me._dataSet.Tables.Add(Consts.IMPORT_BUFFER)
            ' Columns added by name alone are typed String, so the line number in the position
            ' column is stored as text.
            Me._rowTable.Columns.Add(Consts.IMPORT_BUFFER_POS)
            Me._rowTable.Columns.Add(Consts.IMPORT_BUFFER_ROW)

            'init
            Me._rowIndex = 0
        Catch ex As Exception
            _logger.Error(ex.Message)
        End Try

    End Sub

    ''' <summary>clear text buffer</summary>
    Private Sub ClearLines(ByVal sFileName As String)
        Try

            'clear
            Me._lineBuffer.Clear()
            ' Resets the cursor again independently of ResetTable, so the cursor is still 0 even
            ' if ResetTable logged an error.
            Me._rowIndex = 0

        Catch ex As Exception
            _logger.Error(ex.Message)
        End Try
    End Sub

End Class
