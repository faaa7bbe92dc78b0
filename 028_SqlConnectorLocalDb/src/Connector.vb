Imports System.Data.SqlClient
Imports System.Data.SqlLocalDb
Imports System.IO
Imports SqlConnector.Contracts

''' <summary>
''' Class to execute SQL actions against LocalDB instances
''' </summary>
Public Class Connector
    Implements ISqlConnector, IDisposable

#Region "Fields"

    ''' <summary>
    ''' Database connection
    ''' </summary>
    Private _connection As SqlConnection = Nothing

    ''' <summary>
    ''' Connection string of current database
    ''' </summary>
    Private _connectionString As String = String.Empty

    ''' <summary>
    ''' Completed dispose
    ''' </summary>
    Private disposed As Boolean

    ''' <summary>
    ''' List of local database instances
    ''' </summary>
    Private Shared m_instances As New List(Of InstanceInfo)

#End Region

#Region "Connection"
    ''' <summary>
    ''' Create new SqlConnection
    ''' </summary>
    Private Shared Function CreateConnection(ByVal dataSource As String,
                                             ByVal attachDBFilename As String,
                                             ByVal integratedSecurity As Boolean,
                                             ByVal userId As String,
                                             ByVal password As String) As SqlConnection

        Dim result As SqlConnection = Nothing
        Try
            'Create connection
            Dim m_connectionStringBuilder As New SqlConnectionStringBuilder
            'Data source
            m_connectionStringBuilder.DataSource = If(dataSource.StartsWith("(localdb)\", StringComparison.OrdinalIgnoreCase), dataSource, "(localdb)\" + dataSource)
            'Database file path
            m_connectionStringBuilder.AttachDBFilename = attachDBFilename
            'Windows integrated security
            m_connectionStringBuilder.IntegratedSecurity = integratedSecurity
            'User ID
            m_connectionStringBuilder.UserID = userId
            'Password
            m_connectionStringBuilder.Password = password

            ' The "(localdb)\" prefix is added above where dataSource lacks it, so "MSSQLLocalDB"
            ' and "(localdb)\MSSQLLocalDB" both become "(localdb)\MSSQLLocalDB".
            result = New SqlConnection(m_connectionStringBuilder.ConnectionString)
            'Open connection
            result.Open()

            Return result

        Catch
            Throw
        Finally
            'Close connection
            If result IsNot Nothing Then
                ' The Finally block runs even after the Return above, so the connection handed
                ' back is always closed. Open only proves that the settings work, and
                ' BeginTransaction opens it again.
                If result.State = ConnectionState.Open Then
                    result.Close()
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Create connection to specified database
    ''' </summary>
    ''' <param name="connection">Connection string</param>
    Public Sub Connect(ByVal connection As String) Implements ISqlConnector.Connect
        ' Only data source, file, security mode, user and password are carried over. Any other key
        ' in the string, such as the initial catalog, is dropped.
        Try
            'Load connection settings in builder
            Dim connectionBuilder As New SqlConnectionStringBuilder(connection)

            'Create connection
            _connection = CreateConnection(
                connectionBuilder.DataSource,
                connectionBuilder.AttachDBFilename,
                connectionBuilder.IntegratedSecurity,
                connectionBuilder.UserID,
                connectionBuilder.Password
            )

            'Dispose builder
            connectionBuilder = Nothing
        Catch
            'Reset instance on error
            _connection = Nothing
            ' A failed Connect leaves no connection at all, even if an earlier Connect had set
            ' one.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Create connection to specified database
    ''' </summary>
    ''' <param name="connection">Connection settings</param>
    Public Sub Connect(ByVal connection As SqlConnectionStringBuilder) Implements ISqlConnector.Connect
        Try
            With connection
                'Create connection
                _connection = CreateConnection(
                    .DataSource,
                    .AttachDBFilename,
                    .IntegratedSecurity,
                    .UserID,
                    .Password
                )
            End With
        Catch
            'Reset instance on error
            _connection = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' This is Nothing before Connect and after a failed Connect.
    ''' </summary>
    Public ReadOnly Property Connection As SqlClient.SqlConnection Implements ISqlConnector.Connection
        Get
            Return _connection
        End Get
    End Property

    Public Sub BeginTransaction() Implements ISqlConnector.BeginTransaction
        Try
            ' The running transaction is held on SqlHelper rather than on this object. A second
            ' call throws before the connection is touched. Before Connect, _connection is Nothing
            ' and Open fails.
            If SqlHelper.Transaction Is Nothing Then
                'Open connection
                _connection.Open()
                'Start new transaction
                SqlHelper.Transaction = _connection.BeginTransaction()
            Else
                Throw New Exception("Transaction already running.")
            End If
        Catch
            Throw

        End Try
    End Sub

    Public Sub CommitTransaction() Implements ISqlConnector.CommitTransaction
        Try
            ' When no transaction is running, nothing happens. If Commit throws, the transaction
            ' is cleared and the connection closed as well, which rolls back what was left open.
            If SqlHelper.Transaction IsNot Nothing Then
                'Commit transaction
                SqlHelper.Transaction.Commit()
                'Release transaction
                SqlHelper.Transaction = Nothing
                'Close connection
                _connection.Close()
            End If
        Catch
            SqlHelper.Transaction = Nothing
            _connection.Close()
            Throw
        End Try
    End Sub

    Public Sub RollbackTransaction() Implements ISqlConnector.RollbackTransaction
        Try
            ' When no transaction is running, nothing happens. The transaction is cleared before
            ' Close, so a failing Close does not leave a finished transaction behind.
            If SqlHelper.Transaction IsNot Nothing Then
                'Rollback transaction
                SqlHelper.Transaction.Rollback()
                'Release transaction
                SqlHelper.Transaction = Nothing
                'Close connection
                _connection.Close()
            End If
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "SQL commands"
    ''' <summary>
    ''' Execute scalar to return info from first column in first row
    ''' </summary>
    Public Function ExecuteScalar(commandText As String, commandType As CommandType, ParamArray params() As KeyValuePair(Of String, Object)) As Object Implements ISqlConnector.ExecuteScalar
        Try
            Return SqlHelper.ExecuteScalar(_connection, commandText, commandType, params)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Execute SQL command without expecting any result (such as INSERT, UPDATE or CREATE TABLE)
    ''' </summary>
    Public Sub ExecuteNonQuery(commandText As String, commandType As CommandType, ParamArray params() As KeyValuePair(Of String, Object)) Implements ISqlConnector.ExecuteNonQuery
        Try
            SqlHelper.ExecuteNonQuery(_connection, commandText, commandType, params)
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Table actions"
    ''' <summary>
    ''' Check if table exist
    ''' </summary>
    ''' <param name="tableName">Table to look for</param>
    Public Function ExistTable(ByVal tableName As String) As Boolean Implements ISqlConnector.ExistTable
        Try
            Return SqlHelper.ExistTable(_connection, tableName)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Delete table
    ''' </summary>
    ''' <param name="tableName">Table to delete</param>
    Public Sub DropTable(ByVal tableName As String) Implements ISqlConnector.DropTable
        Try
            SqlHelper.DropTable(_connection, tableName)
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "Local instance management"
    Public Shared Function Instances() As IList(Of InstanceInfo)
        ' The cache is filled only when it is empty, and the methods that change instances clear
        ' it. If no instance can be read, the API is queried again on the next call. The shared
        ' list itself is returned, so changes made by callers alter the cache.
        If m_instances.Count = 0 Then
            For Each instanceName As String In SqlLocalDbApi.GetInstanceNames
                Dim info As ISqlLocalDbInstanceInfo = Nothing
                ' An instance whose info cannot be read is left out, so the list can be shorter
                ' than the list of instance names.
                Try
                    'Load instance informations
                    info = SqlLocalDbApi.GetInstanceInfo(instanceName)
                    'Add to list
                    m_instances.Add(
                        New InstanceInfo(instanceName,
                             New Version(info.LocalDbVersion.ToString))
                    )
                Catch
                    'Skip on error
                End Try
            Next
        End If

        Return m_instances
    End Function

    Public Shared Function FindInstance(instance As String) As InstanceInfo
        Try
            'Look in instances
            For Each i In Instances()
                ' The comparison ignores case. A Nothing argument throws here once any instance
                ' exists.
                If i.Name.ToLower = instance.ToLower Then
                    'Match
                    Return i
                End If
            Next

            'No match
            Return Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Create new database with schema in different location
    ''' </summary>
    Public Shared Sub CreateDatabase(ByVal initialCatalog As String,
                                     ByVal location As DirectoryInfo)
        Try
            ' The catalog name is looked up as an instance name, so the database and its instance
            ' must share a name.
            Dim instanceInfo = FindInstance(initialCatalog)

            If instanceInfo IsNot Nothing Then
                'Destroy existing instance
                StopInstance(instanceInfo.Name)
                ' The instance is stopped first so the delete does not hit a running instance.
                DeleteInstance(instanceInfo.Name)

                'Create new instance
                CreateInstance(instanceInfo.Name, SqlLocalDbApi.LatestVersion)

                'Database files in specified location
                Dim mdf As String = location.FullName + "\" + initialCatalog + ".mdf"
                ' For location C:\Data and catalog "Sales", this gives C:\Data\Sales.mdf and
                ' C:\Data\Sales_log.ldf.
                Dim ldf As String = Path.Combine(location.FullName, Path.GetFileNameWithoutExtension(mdf) + "_log.ldf")
                ' Old files are removed so CREATE DATABASE writes new ones in their place.
                If File.Exists(mdf) Then File.Delete(mdf)
                If File.Exists(ldf) Then File.Delete(ldf)

                'Attach MDF to localdb instance
                Dim connection = New SqlConnectionStringBuilder With {
                        .DataSource = "(localdb)\" + instanceInfo.Name,
                        .InitialCatalog = "master",
                        .IntegratedSecurity = True
                    }

                Using dbconnection = New SqlConnection(connection.ConnectionString)
                    dbconnection.Open()
                    Using command As SqlCommand = dbconnection.CreateCommand()
                        ' Closing brackets are doubled so the name stays one bracketed identifier;
                        ' "a]b" becomes [a]]b].
                        command.CommandText = String.Format(
                            "IF DB_ID(@name) IS NOT NULL DROP DATABASE [{0}]", instanceInfo.Name.Replace("]", "]]")
                        )
                        command.Parameters.AddWithValue("@name", instanceInfo.Name)
                        'Deattach database
                        command.ExecuteNonQuery()

                        ' Single quotes in the path are doubled, so C:\It's\Sales.mdf becomes
                        ' 'C:\It''s\Sales.mdf'.
                        command.CommandText = String.Format(
                            "CREATE DATABASE [{0}] ON (FILENAME = '{1}')", instanceInfo.Name.Replace("]", "]]"), mdf.Replace("'", "''")
                        )

                        'Attach database
                        command.ExecuteNonQuery()
                    End Using
                End Using
            Else
                ' When no instance matches, an instance with this fixed name is created instead
                ' and no files are touched.
                CreateInstance("MSSQLLocalDB", SqlLocalDbApi.LatestVersion)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Create new instance
    ''' </summary>
    Public Shared Sub CreateInstance(ByVal instance As String, ByVal version As String)
        Try
            ' The cache is cleared only after the create succeeds; on failure the old list stays.
            SqlLocalDbApi.CreateInstance(instance, version)
            'Reset instance cache
            m_instances.Clear()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unregister all user instances
    ''' </summary>
    Public Shared Sub DeleteUserInstances()
        Try
            SqlLocalDbApi.DeleteUserInstances()
            'Reset instance cache
            m_instances.Clear()
        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Return name of default instance
    ''' </summary>
    Public Shared Function DefaultInstanceName() As String
        Try
            Return SqlLocalDbApi.DefaultInstanceName
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Return list of installed providers
    ''' </summary>
    Public Shared Function Versions() As IList(Of String)
        Try
            Return SqlLocalDbApi.Versions
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Start instance
    ''' </summary>
    Public Shared Sub StartInstance(ByVal instance As String)
        Try
            SqlLocalDbApi.StartInstance(instance)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stop instance
    ''' </summary>
    Public Shared Sub StopInstance(ByVal instance As String)
        Try
            SqlLocalDbApi.StopInstance(instance)
        Catch
            Throw
        End Try
    End Sub

    Public Shared Sub DeleteInstance(instance As String)
        Try
            SqlLocalDbApi.DeleteInstance(instance)
            'Reset instance cache
            m_instances.Clear()
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Dispose methods"
    ''' <summary>
    ''' Dispose class and inherited classes
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Managed cleanup runs only when disposing is True, but the object is marked disposed
        ' either way. A second call does nothing.
        If Not Me.disposed Then
            If disposing Then
                'Close connection
                If _connection IsNot Nothing Then
                    If _connection.State = ConnectionState.Open Then
                        _connection.Close()
                    End If
                    'Destroy connection
                    _connection.Dispose()
                End If
                _connectionString = String.Empty
            End If
        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Public dispose call
    ''' </summary>
    Public Sub Dispose() Implements ISqlConnector.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
