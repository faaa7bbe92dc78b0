''' <summary>
''' Declares a disposable SQL Server connector: connect from a string or builder, manage
''' transactions, run commands with name-value parameters, and check or drop tables.
''' </summary>
Public Interface ISqlConnector
    Inherits IDisposable
    Sub Connect(connection As String)
    Sub Connect(connection As SqlClient.SqlConnectionStringBuilder)
    ReadOnly Property Connection As SqlClient.SqlConnection
    Sub BeginTransaction()
    Sub CommitTransaction()
    Sub RollbackTransaction()
    ''' <summary>
    ''' Parameters are passed as trailing name-value pairs, and the scalar result returns untyped as
    ''' Object.
    ''' </summary>
    Function ExecuteScalar(commandText As String, commandType As CommandType, ParamArray params As KeyValuePair(Of String, Object)()) As Object
    Sub ExecuteNonQuery(commandText As String, commandType As CommandType, ParamArray params As KeyValuePair(Of String, Object)())
    Function ExistTable(tableName As String) As Boolean
    Sub DropTable(tableName As String)
End Interface
