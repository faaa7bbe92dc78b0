Imports System.Data
Imports System.Data.SqlClient
Imports ttActivator.Contracts

''' <summary>
''' Connection of the licence server to its SQL Server database: each call runs the stored procedure
''' from the settings (LSConfig Procedure) over the connection string from the settings
''' (LSConfig Connection_String) and returns the first value the procedure selects.
''' </summary>
Public Class ActivatorConnection
    Implements IDisposable

    Private tConnection As SqlConnection = Nothing
    Private tProcedure As String = String.Empty
    Private tTimeOutSeconds As Integer = 2

    ''' <param name="timeOut">connection and command timeout in milliseconds (LSConfig Connection_Timeout)</param>
    ''' <param name="crypter">the server's activator; not used on the SQL path</param>
    ''' <param name="socketPort">port of the DB's TCP service; not used on the SQL path</param>
    Public Sub New(ByVal crypter As IActivator, ByVal timeOut As Integer, ByVal connectionString As String, ByVal procedure As String, ByVal socketPort As Integer)
        tTimeOutSeconds = Math.Max(1, CInt(Math.Ceiling(timeOut / 1000)))
        Dim builder As New SqlConnectionStringBuilder(connectionString) With {.ConnectTimeout = tTimeOutSeconds}
        tConnection = New SqlConnection(builder.ConnectionString)
        tProcedure = procedure
    End Sub

    ''' <summary>
    ''' Hands a request to the database.
    ''' </summary>
    ''' <returns>ID of the request</returns>
    Public Function SendCommand(ByVal Type As String, ByVal TargetID As String, ByVal ClientAddress As String, ByVal Data As String, ByVal WMIData As String) As String
        Return Execute(New SqlParameter("@Type", Type), New SqlParameter("@TargetID", TargetID), New SqlParameter("@ClientAddress", ClientAddress),
                       New SqlParameter("@Data", Data), New SqlParameter("@WMIData", WMIData))
    End Function

    ''' <summary>
    ''' Fetches the response document of a request.
    ''' </summary>
    Public Function FetchDocument(ByVal RequestID As String, ByVal ClientAddress As String) As String
        Return Execute(New SqlParameter("@RequestID", RequestID), New SqlParameter("@ClientAddress", ClientAddress))
    End Function

    Private Function Execute(ByVal ParamArray parameters As SqlParameter()) As String
        Using command As New SqlCommand(tProcedure, tConnection) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = tTimeOutSeconds}
            command.Parameters.AddRange(parameters)
            If tConnection.State <> ConnectionState.Open Then tConnection.Open()
            Dim result As Object = command.ExecuteScalar()
            If result Is Nothing OrElse IsDBNull(result) Then Return String.Empty
            Return CStr(result)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tConnection.Dispose()
    End Sub

End Class
