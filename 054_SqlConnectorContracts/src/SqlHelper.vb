' Runs parameterized SQL against a SqlConnection and adds helpers to check for and drop tables.
' The shared Transaction property sets connection handling for every call. When it is Nothing,
' each method opens the connection and closes it in Finally, even on error. When it is set,
' commands enlist in it and the caller keeps the connection open.
Imports System.Data.CommandType

Public Class SqlHelper
    ''' <summary>
    ''' Shared by all callers, so setting it changes every later call until it is reset to Nothing.
    ''' </summary>
    Public Shared Property Transaction As SqlClient.SqlTransaction
    Public Shared Function ExecuteScalar(connection As SqlClient.SqlConnection,
                                         sqlText As String,
                                         commandType As CommandType,
                                         ParamArray params() As KeyValuePair(Of String, Object)) As Object
        Try
            Using cmd As New SqlClient.SqlCommand(sqlText, connection)
                cmd.Transaction = Transaction
                cmd.CommandType = commandType
                ' A Nothing array adds nothing; each pair becomes a parameter named by its key,
                ' e.g. "@tableName".
                If params IsNot Nothing Then
                    For Each param As KeyValuePair(Of String, Object) In params
                        cmd.Parameters.AddWithValue(param.Key, param.Value)
                    Next
                End If

                ' Without a transaction the connection must be closed on entry, since opening an
                ' open SqlConnection throws.
                If Transaction Is Nothing Then connection.Open()
                Return cmd.ExecuteScalar()
            End Using
        Catch
            Throw
        Finally
            If Transaction Is Nothing Then connection.Close()
        End Try
    End Function

    Public Shared Sub ExecuteNonQuery(connection As SqlClient.SqlConnection,
                                      sqlText As String,
                                      commandType As CommandType,
                                      ParamArray params() As KeyValuePair(Of String, Object))
        Try
            Using cmd As New SqlClient.SqlCommand(sqlText, connection)
                cmd.Transaction = Transaction
                cmd.CommandType = commandType
                If params IsNot Nothing Then
                    For Each param As KeyValuePair(Of String, Object) In params
                        cmd.Parameters.AddWithValue(param.Key, param.Value)
                    Next
                End If

                ' Same open and close rule as in ExecuteScalar.
                If Transaction Is Nothing Then connection.Open()
                cmd.ExecuteNonQuery()
            End Using
        Catch
            Throw
        Finally
            If Transaction Is Nothing Then connection.Close()
        End Try
    End Sub

    Public Shared Function ExistTable(connection As SqlClient.SqlConnection, tableName As String) As Boolean
        Try
            Dim sql As String = "IF EXISTS (SELECT 1 FROM sys.tables WHERE [name]=@tableName) SELECT 1 ELSE SELECT 0"
            ' A Nothing tableName is sent as an empty string, which matches no table, so the
            ' result is False. The query yields 1 or 0, which CBool maps to True or False.
            Return CBool(ExecuteScalar(connection, sql, Text, New KeyValuePair(Of String, Object)("@tableName", If(tableName, String.Empty))))
        Catch
            Throw
        Finally
            If Transaction Is Nothing Then connection.Close()
        End Try
    End Function

    Public Shared Sub DropTable(connection As SqlClient.SqlConnection, tableName As String)
        Try
            If Not ExistTable(connection, tableName) Then Return
            ' Doubling each ']' keeps the name inside its brackets, e.g. a]b becomes [a]]b]. A
            ' missing table returns early without an error.
            ExecuteNonQuery(connection, "drop table " + "[" + tableName.Replace("]", "]]") + "]", Text)
        Catch
            Throw
        End Try
    End Sub
End Class
