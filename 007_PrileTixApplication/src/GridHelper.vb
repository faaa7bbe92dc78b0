Option Compare Text
Imports System.Reflection
Imports System.Text
Imports C1.Win.C1TrueDBGrid

Friend Module GridHelper

    ''' <summary>
    ''' Displays or hides columnes of the C1TrueDBGrid according to a given ColumnList
    ''' </summary>
    ''' <param name="c1tdb">The C1TrueDBGrid of which columns shall be displayed or hidden</param>
    ''' <param name="commaSeparatedColumnList">The ColumnList define which columns of the datagrid shall be displayed</param>
    Public Sub SetColumnsVisible(ByVal c1tdb As C1TrueDBGrid, ByVal commaSeparatedColumnList As String, ByVal displayed As Boolean)
        ' Without a data source nothing is changed and the method returns early.
        If c1tdb.DataSource Is Nothing Then Return
        Dim checklist = New Hashtable

        ' Keys are lower-cased so matching ignores case. Hashtable.Add throws on a duplicate key,
        ' so naming one column twice, in any case, raises an exception.
        For Each elem As String In Split(commaSeparatedColumnList, StringResources.GetString(1793902552))
            checklist.Add(elem.ToLower, elem)
        Next

        With c1tdb
            ' Only the first split is changed. Columns not named in the list keep their current
            ' visibility.
            For i As Integer = 0 To .Columns.Count - 1
                Dim name As String = .Splits(0).DisplayColumns(i).Name
                ' The Hashtable indexer returns Nothing for a missing key, so names not in the
                ' list are skipped.
                Dim found = checklist(name.ToLower)
                If Not (found Is Nothing) Then .Splits(0).DisplayColumns(i).Visible = displayed
            Next
        End With
    End Sub

    Public Sub SetColumnWidth(ByVal c1tdb As C1TrueDBGrid, ByVal column As Integer, ByVal width As Integer)
        If c1tdb.DataSource Is Nothing Then Exit Sub
        Try
            Dim dst = c1tdb.Splits(0)
            dst.DisplayColumns(column).Width = width
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function GetColumnWidth(ByVal c1tdb As C1TrueDBGrid, ByVal column As Integer) As Integer
        If c1tdb.DataSource Is Nothing Then Return 0
        Try
            Dim dst = c1tdb.Splits(0)
            Return dst.DisplayColumns(column).Width
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a String tat contains all names of currently displayed columns
    ''' </summary>
    ''' <returns>Comma separated list of names of displayed columns</returns>
    Public Function GetColumnNames(ByVal c1tdb As C1TrueDBGrid) As String
        If c1tdb.DataSource Is Nothing Then Return String.Empty
        Dim commaSeparatedList = New StringBuilder
        With c1tdb
            For i = 0 To .Columns.Count - 1
                Dim name = .Splits(0).DisplayColumns(i).Name
                ' The separator goes only between names, so the result has none at the start or
                ' end. A grid with no columns gives an empty string.
                If commaSeparatedList.Length = 0 Then
                    commaSeparatedList.Append(name)
                Else
                    commaSeparatedList.Append(String.Concat(StringResources.GetString(1793902552), name))
                End If
            Next
        End With
        Return commaSeparatedList.ToString
    End Function

    ''' <summary>
    ''' Returns the list of the columns of the C1TrueDBGrid
    ''' </summary>
    ''' <returns>List(Of C1DisplayColumn)</returns>
    Public Function GetDisplayColumns(ByVal c1tdb As C1TrueDBGrid) As IList(Of C1DisplayColumn)
        Dim fields As IList(Of C1DisplayColumn) = New List(Of C1DisplayColumn)
        Dim colnumber As Integer
        If Not c1tdb.DataSource Is Nothing Then
            For colnumber = 0 To c1tdb.Columns.Count - 1
                fields.Add(c1tdb.Splits(0).DisplayColumns(colnumber))
            Next
        End If

        Return fields
    End Function

    ''' <summary>
    ''' Fills the whole grid with the last column (only setting the width of the last column)
    ''' </summary>
    ''' <param name="c1tdb">C1TrueDBGrid that shall be resized</param>
    Public Sub FitLastColumnToGrid(ByVal c1tdb As C1TrueDBGrid)
        Try
            Dim cumLastWidth As Integer
            Dim lastColumn As C1DisplayColumn = Nothing
            If Not c1tdb.DataSource Is Nothing Then
                ' Only visible columns count, and the last visible one is the column that gets
                ' resized.
                For Each c1tdisp In GetDisplayColumns(c1tdb)
                    If c1tdisp.Visible Then
                        cumLastWidth += c1tdisp.Width
                        lastColumn = c1tdisp
                    End If
                Next
                ' With visible widths 100, 150 and 200 and a grid width of 600, the sum is 450 and
                ' then 250. The last column becomes 600 - 250 - 40 = 310. With no visible column,
                ' lastColumn stays Nothing, the empty Catch swallows the exception, and nothing
                ' changes.
                cumLastWidth -= lastColumn.Width
                lastColumn.Width = c1tdb.Width - cumLastWidth - 40
            End If
        Catch
        End Try
    End Sub

    Public Function SaveLayoutToString(ByVal c1tdb As C1TrueDBGrid) As String
        Dim columns As String
        Try
            Using buffer = New System.IO.MemoryStream
                c1tdb.SaveLayout(buffer)
                ' Encoding.Default is the system ANSI code page, so the same encoding is needed to
                ' turn this string back into layout bytes.
                columns = Encoding.Default.GetString(buffer.ToArray)
            End Using
        Catch
            Throw
        End Try
        Return columns
    End Function

    Public Sub ApplyFilterPlaceholder(ByVal c1tdb As C1TrueDBGrid, ByVal columns As String)
        Try
        Catch
            Throw
        End Try
    End Sub

End Module
