' Holds a block of text as rows of tab-separated columns and answers lookups against it. Exists
' replaces the whole table: it splits its argument on CRLF into rows, and each TextSegment splits
' its row on tabs. The finders scan one column of every row and return matching row numbers, which
' SelectValues and ReadRange turn back into values. Exists must run before any query, because
' until then the row array is Nothing. Under Option Compare Text, every string = here ignores
' case.
Option Compare Text

Public Class DelimitedTextIndex
    Implements IDataQuery

#Region "Fields"

    Private m_logger As log4net.ILog = log4net.LogManager.GetLogger(StringResources.GetString(1793911275))
    ''' <summary>
    ''' Parsed rows in input order; the array index is the row number that the finders return and
    ''' that ReadRange accepts.
    ''' </summary>
    Private m_rulesList As TextSegment()
    Private m_lineCount As Integer = 0

#End Region 'Fields

#Region "Methods"

    ''' <summary>
    ''' The old table is discarded before parsing, and a parse exception is logged at debug level;
    ''' the caller gets False in both cases.
    ''' </summary>
    Public Function Exists(searchString As String) As Boolean Implements IDataQuery.Exists
        Try
            ClearRules()
            LoadRules(searchString)
        Catch ex As Exception
            m_logger.Debug(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Soll eine Liste mit indexen liefern die der Suchstring matched
    ''' </summary>
    Function FindIndexes(position As Integer, searchString As String, exactMatch As Boolean) As IList(Of Integer) Implements IDataQuery.FindIndexes
        Return FindIndexesMatching(position, searchString, exactMatch, False)
    End Function

    ''' <summary>
    ''' Soll eine Liste mit indexen liefern die der Suchstring matched
    ''' </summary>
    ''' <param name="returnFirst">Wenn gesetzt wird nach dem ersten Fund abgebrochen</param>
    Function FindIndexesMatching(position As Integer, searchString As String, exactMatch As Boolean, returnFirst As Boolean) As IList(Of Integer) Implements IDataQuery.FindIndexesMatching
        Try
            Dim result As IList(Of Integer) = New List(Of Integer)
            Dim actString As String = String.Empty
            ' Row numbers come out in ascending order; with no rows loaded the loop throws, and
            ' the catch returns an empty list.
            For index As Integer = 0 To m_rulesList.GetUpperBound(0)
                actString = m_rulesList(index).Element(position)
                Dim found As Boolean
                If (exactMatch) Then
                    found = actString = searchString
                Else
                    ' For a prefix match with searchString "ab", a value of "ABC" matches, because
                    ' Substring(0, 2) gives "AB" and case is ignored; a shorter value such as "A"
                    ' is rejected before Substring could throw.
                    If (actString.Length < searchString.Length) Then
                        found = False
                    Else
                        found = actString.Substring(0, searchString.Length) = searchString
                    End If
                End If
                If (found) Then
                    result.Add(index)
                    If (returnFirst) Then
                        Return result
                    End If
                End If
            Next
            Return result
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
        Return New List(Of Integer)
    End Function

    ''' <summary>
    ''' Aus einem Indexer und einer bestimmten Komponenete einen Wert extrahieren
    ''' </summary>
    ''' <param name="distinct">wiederholungen entfernen</param>
    Public Function SelectValues(position As Integer, indexerList As IList(Of Integer), distinct As Boolean) As IList(Of String) Implements IDataQuery.SelectValues
        ' An out-of-range row number throws in ReadRange, and the catch then returns the values
        ' gathered before it.
        Dim resultList As IList(Of String) = New List(Of String)
        Try
            For Each i As Integer In indexerList
                resultList.Add(ReadRange(i, position))
            Next

            If (distinct) Then
                ' Distinct uses the default case-sensitive comparer, so "Ab" and "ab" both stay.
                Return resultList.Distinct.ToList
            End If
            Return resultList
        Catch ex As Exception
            m_logger.Error(ex)
        End Try

        Return resultList
    End Function

    Public Function ReadRange(lineCode As Integer, position As Integer) As String Implements IDataQuery.ReadRange
        Return m_rulesList(lineCode).Element(position)
    End Function

    Public Function Count() As Integer Implements IDataQuery.Count
        Return m_lineCount
    End Function

#Region "Helper"

    Private Sub ClearRules()
        m_lineCount = 0
        m_rulesList = Nothing
    End Sub

    Private Sub LoadRules(csv As String)
        Dim line As TextSegment
        Dim actList As String()
        Dim separator As String() = New String(0) {Constants.vbCrLf}

        actList = csv.Split(separator, StringSplitOptions.RemoveEmptyEntries)

        ' Blank lines are dropped, so empty input gives a count of 0 and an empty array from New
        ' TextSegment(-1).
        m_lineCount = actList.GetUpperBound(0) + 1
        m_rulesList = New TextSegment(m_lineCount - 1) {}

        For index As Integer = 0 To m_lineCount - 1
            line = New TextSegment
            line.Line = actList(index)
            m_rulesList(index) = line
        Next
    End Sub

    ''' <summary>
    ''' Eine Zeile aus rules in einer Klasse speichern
    ''' </summary>
    Private NotInheritable Class TextSegment
        Public WriteOnly Property Line As String
            Set(value As String)
                ' m_lineLength holds the highest column index: "a" + Tab + "b" gives 1.
                m_slicedLine = value.Split(Constants.vbTab)
                m_lineLength = m_slicedLine.GetUpperBound(0)
            End Set
        End Property

        Public Function Element(position As Integer) As String
            ' Columns past the last tab read as empty, so Element(2) on that row returns
            ' String.Empty.
            If (position <= m_lineLength) Then
                Return m_slicedLine(position)
            End If
            Return String.Empty
        End Function

        Private m_lineLength As Integer
        Private m_slicedLine As String()

    End Class

#End Region

#End Region 'Methods

End Class
