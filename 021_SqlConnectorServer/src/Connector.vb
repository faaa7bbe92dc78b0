' Wraps a SqlClient connection behind ISqlConnector. Connect builds a connection from its key
' settings and test-opens it. The query methods pass that connection to SqlHelper. The transaction
' methods open the connection for the span of one transaction, which is held in
' SqlHelper.Transaction. Because that transaction is reached through the SqlHelper type rather
' than this instance, BeginTransaction refuses to start while any connector's transaction is
' active. A shared list caches the SQL Server instances found on the network, Connect must succeed
' before the other members are used, and Dispose releases the held connection.
Imports System.Data.SqlClient
Imports SqlConnector
Imports SqlConnector.Contracts

Public Class Connector
    Implements ISqlConnector

#Region "Private Members"
    Private _connection As SqlConnection = Nothing
    ''' <summary>
    ''' Shared by all instances and filled on the first InstanceInfos call. If the enumeration
    ''' returns no rows, the list stays empty and the next call enumerates again.
    ''' </summary>
    Private Shared _instancesinfo As New List(Of InstanceInfo)
    Private _disposed As Boolean = False
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Turns a database cell into text. DBNull, or a value CStr cannot convert, yields String.Empty
    ''' instead of an exception.
    ''' </summary>
    Private Shared Function _databaseString(obj As Object) As String
        Try
            If Not obj Is DBNull.Value Then
                Return CStr(obj)
            End If
            Return String.Empty
        Catch
            Return String.Empty
        End Try
    End Function

    Public Shared Function InstanceInfos() As IList(Of InstanceInfo)
        ' Enumeration runs only while the cache is empty. Later calls return the same list object,
        ' so servers that appear after the first fill are not added.
        If _instancesinfo.Count = 0 Then

            Dim dataSources As DataTable = Sql.SqlDataSourceEnumerator.Instance.GetDataSources()

            For i As Integer = 0 To dataSources.Rows.Count - 1
                Dim row As DataRow = dataSources.Rows(i)

                ' In GetDataSources, columns 0 and 1 are ServerName and InstanceName. A non-empty
                ' instance name is joined to the server name with a backslash.
                Dim instanceName As String = _databaseString(row(1))
                ' Each entry is given a default Version object.
                Dim instance As New InstanceInfo(_databaseString(row(0)) + If(instanceName = String.Empty, String.Empty, "\" + instanceName), New Version())
                Dim value As String = _databaseString(row(3))

                _instancesinfo.Add(instance)
                row = Nothing
            Next i
        End If

        Return _instancesinfo
    End Function

    ''' <summary>
    ''' Builds a connection string from the five given settings and opens it to check that the
    ''' server and credentials work, and an open failure propagates to the caller. The Finally block
    ''' also closes the connection on success, so the returned object is closed and BeginTransaction
    ''' reopens it.
    ''' </summary>
    Private Function CreateVerifiedConnection(dataSource As String, initialCatalog As String, integratedSecurity As Boolean, userId As String, password As String) As SqlConnection
        Dim sqlconn As SqlConnection = Nothing
        Try
            Dim sqlstringbuilder As New SqlConnectionStringBuilder()
            sqlstringbuilder.DataSource = dataSource
            sqlstringbuilder.InitialCatalog = initialCatalog
            sqlstringbuilder.IntegratedSecurity = integratedSecurity
            sqlstringbuilder.UserID = userId
            sqlstringbuilder.Password = password

            sqlconn = New SqlConnection(sqlstringbuilder.ConnectionString)
            sqlconn.Open()
            Return sqlconn
        Catch
            Throw
        Finally
            If Not sqlconn Is Nothing AndAlso sqlconn.State = ConnectionState.Open Then
                sqlconn.Close()
            End If
        End Try
    End Function

#End Region

#Region "Public Methods"

    Public Sub Connect(connection As String) Implements ISqlConnector.Connect
        Try

            ' Parsing throws on a malformed string. Only data source, catalog, security mode, user
            ' and password are carried into the rebuilt connection, so other keywords such as
            ' timeouts are dropped.
            Dim sqlstringbuilder As New SqlConnectionStringBuilder(connection)
            _connection = CreateVerifiedConnection(sqlstringbuilder.DataSource, sqlstringbuilder.InitialCatalog, sqlstringbuilder.IntegratedSecurity, sqlstringbuilder.UserID, sqlstringbuilder.Password)
        Catch
            ' On any failure the field is cleared, so a connection from an earlier Connect is no
            ' longer referenced.
            _connection = Nothing
            Throw
        End Try
    End Sub

    Public Sub Connect(connection As SqlConnectionStringBuilder) Implements ISqlConnector.Connect
        Try

            ' The caller's builder is read as is, and the same five settings are extracted as in
            ' the string overload.
            Dim sqlstringbuilder As SqlConnectionStringBuilder = connection
            _connection = CreateVerifiedConnection(sqlstringbuilder.DataSource, sqlstringbuilder.InitialCatalog, sqlstringbuilder.IntegratedSecurity, sqlstringbuilder.UserID, sqlstringbuilder.Password)

        Catch
            _connection = Nothing
            Throw
        End Try
    End Sub


#End Region

#Region "Public Properties"

    Public ReadOnly Property Connection() As SqlConnection Implements ISqlConnector.Connection
        Get
            Return _connection
        End Get
    End Property

#End Region

#Region "Sql Methods"

    Public Sub ExecuteNonQuery(sqlText As String, commandType As CommandType, ParamArray [params] As KeyValuePair(Of String, Object)()) Implements ISqlConnector.ExecuteNonQuery
        Try
            ' Each SQL method hands the stored connection to SqlHelper and rethrows its exceptions
            ' unchanged. Without a successful Connect, the connection passed is Nothing.
            SqlHelper.ExecuteNonQuery(_connection, sqlText, commandType, [params])
        Catch
            Throw
        End Try
    End Sub

    Public Function ExecuteScalar(sqlText As String, commandType As CommandType, ParamArray [params] As KeyValuePair(Of String, Object)()) As Object Implements ISqlConnector.ExecuteScalar
        Try
            Return SqlHelper.ExecuteScalar(_connection, sqlText, commandType, [params])
        Catch
            Throw
        End Try
    End Function


    Public Sub DropTable(sqlText As String) Implements ISqlConnector.DropTable
        Try
            SqlHelper.DropTable(_connection, sqlText)
        Catch
            Throw
        End Try
    End Sub

    Public Function ExistTable(tableName As String) As Boolean Implements ISqlConnector.ExistTable
        Try
            Return SqlHelper.ExistTable(_connection, tableName)
        Catch
            Throw
        End Try
    End Function



#End Region

#Region "Transaction"
    Public Sub BeginTransaction() Implements ISqlConnector.BeginTransaction
        Try
            ' A second BeginTransaction before Commit or Rollback throws with
            ' Messages.TransactionAlreadyActive.
            If SqlHelper.Transaction Is Nothing Then
                ' The connection was left closed after verification, so it is opened here and
                ' stays open until the transaction is committed or rolled back.
                _connection.Open()
                SqlHelper.Transaction = _connection.BeginTransaction()
            Else
                Throw New Exception(Messages.TransactionAlreadyActive)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' With no active transaction this does nothing. The transaction is cleared before the
    ''' connection is closed, also when Commit fails, so that a later BeginTransaction can start.
    ''' </summary>
    Public Sub CommitTransaction() Implements ISqlConnector.CommitTransaction
        Try
            If Not SqlHelper.Transaction Is Nothing Then
                SqlHelper.Transaction.Commit()
                SqlHelper.Transaction = Nothing
                _connection.Close()
            End If
        Catch
            ' Closing the connection rolls back what the failed Commit left open.
            SqlHelper.Transaction = Nothing
            _connection.Close()
            Throw
        End Try
    End Sub

    Public Sub RollbackTransaction() Implements ISqlConnector.RollbackTransaction
        Try
            If Not SqlHelper.Transaction Is Nothing Then
                ' A failed Rollback leaves the transaction and the open connection in place before
                ' rethrowing, which differs from CommitTransaction.
                SqlHelper.Transaction.Rollback()
                SqlHelper.Transaction = Nothing
                _connection.Close()
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "IDisposable"
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The flag makes repeat Dispose calls do nothing more. The connection is released only on
        ' the path where disposing is True.
        If Not _disposed Then
            If disposing Then
                If Not _connection Is Nothing Then _connection.Dispose()
                _connection = Nothing
            End If

        End If
        _disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
