' Keeps serialized objects as rows of a SQL Server Settings table, each addressed by a key and a
' partition name, and reads and writes them through a LINQ to SQL data context. Setup runs in
' either connection constructor or in Initialize: it opens the connection, creates the table and
' its index when they are missing, builds the context on that connection and closes it again. The
' single-argument overloads work in the root partition, and the extended ones join the root and a
' sub-partition through BuildPartitionName. Every write calls SubmitChanges before returning. Some
' lookups compare with ToLower on both sides, others compare exactly.
#Region "Used imports"
Imports EntityStore.Contracts
Imports System.Data.SqlClient
Imports System.Linq.Expressions
#End Region

Public Class Entities
    Implements IEntityStore
    Implements IEntityStoreExtended

#Region "Fields"
    ''' <summary>
    ''' Holds the same connection object that is handed to the data context, and it is left closed
    ''' once setup ends.
    ''' </summary>
    Private _innerConnection As SqlConnection = Nothing
    ''' <summary>
    ''' Stays Nothing after the parameterless constructor, so Initialize must run before any other
    ''' member is used.
    ''' </summary>
    Private _innerContext As EntityStoreSQLDataContext = Nothing
#End Region

#Region "Ctor"
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Root partition becomes the empty string, so keys are stored under sub-partition names with
    ''' no prefix.
    ''' </summary>
    Sub New(connection As SqlClient.SqlConnection)
        Try
            Me._innerConnection = connection
            Me._innerConnection.Open()
            ' Runs while the connection is open, because the command needs an open connection.
            EnsureLinqToSqlDataContextDBBuild(Me._innerConnection)
            Me._innerContext = New EntityStoreSQLDataContext(Me._innerConnection)
            Me._innerConnection.Close()
            Me._rootPartition = String.Empty
        Catch
            ' Closes the connection on any failure so it is not left open, then rethrows the
            ' original exception.
            If Me._innerConnection IsNot Nothing Then Me._innerConnection.Close()
            Throw
        End Try
    End Sub

    Sub New(connection As SqlClient.SqlConnection, rootPartition As String)
        Try
            Me._innerConnection = connection
            Me._innerConnection.Open()
            EnsureLinqToSqlDataContextDBBuild(Me._innerConnection)
            Me._innerContext = New EntityStoreSQLDataContext(Me._innerConnection)
            Me._innerConnection.Close()
            Me._rootPartition = rootPartition
        Catch
            If Me._innerConnection IsNot Nothing Then Me._innerConnection.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ExecuteScalar returns Nothing when sys.tables has no matching row, and only then are the
    ''' table and the index on (Key, Partition) created.
    ''' </summary>
    Private Sub EnsureLinqToSqlDataContextDBBuild(connection As SqlConnection)
        Using sqlCommand As New SqlCommand("Select * From sys.tables Where Name In ('settings')", connection)
            Dim tableName = sqlCommand.ExecuteScalar()
            If tableName Is Nothing Then
                sqlCommand.CommandText = "CREATE TABLE Settings (Id bigint IDENTITY NOT NULL PRIMARY KEY, Kind nvarchar(250) NULL, Description nvarchar(250) NULL, Partition nvarchar(128) NULL, StoreTime datetime, AccessTime datetime, [Key] nvarchar(128)  NULL, [Value] nvarchar(max) NULL)"
                sqlCommand.ExecuteNonQuery()
                sqlCommand.CommandText = "CREATE NONCLUSTERED INDEX IDX_Key_Partition ON Settings ([Key], Partition)"
                sqlCommand.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Does the same setup as the connection constructors, for an instance made with the
    ''' parameterless one, and builds its own connection from the string.
    ''' </summary>
    Public Sub Initialize(connectionString As String, Optional rootPartition As String = "")
        Try
            Me._innerConnection = New SqlClient.SqlConnection(connectionString)
            Me._innerConnection.Open()
            EnsureLinqToSqlDataContextDBBuild(Me._innerConnection)
            Me._innerContext = New EntityStoreSQLDataContext(Me._innerConnection)
            Me._innerConnection.Close()
            Me._rootPartition = rootPartition
        Catch
            If Me._innerConnection IsNot Nothing Then Me._innerConnection.Close()
            Throw
        End Try
    End Sub
#End Region


#Region "Properties"
    ''' <summary>
    ''' VB names are not case-sensitive, so the _rootPartition used throughout is this
    ''' auto-property's backing field, and setting RootPartition changes which partition every root
    ''' overload uses.
    ''' </summary>
    Public Property RootPartition As String Implements IEntityStore.RootPartition
#End Region


#Region "Methods"
    ''' <summary>
    ''' Upserts in the root partition with an exact key and partition match, and SingleOrDefault
    ''' throws if two rows match.
    ''' </summary>
    Public Sub Store(entity As Object, id As String) Implements IEntityStore.Store
        Dim setting As Settings

        Try
            Dim block = _
                From item In Me._innerContext.Settings
                Where (item.Key = id) And (item.Partition = _rootPartition)

            setting = block.SingleOrDefault()

            If Not (setting Is Nothing) Then
                ' The existing row is tracked by the context, so changing Value is enough for
                ' SubmitChanges to issue an update.
                setting.Value = Utility.Serialize(entity)
            Else
                setting = New Settings() With
                    {
                     .Key = id,
                     .Partition = _rootPartition,
                     .Value = Utility.Serialize(entity)
                    }

                Me._innerContext.Settings.InsertOnSubmit(setting)
            End If
            Me._innerContext.SubmitChanges()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The lookup ignores case, but a new row keeps id and the built partition name exactly as
    ''' passed.
    ''' </summary>
    Public Sub Store(entity As Object, id As String, partition As String) Implements IEntityStoreExtended.Store
        Dim setting As Settings

        Try
            ' With root "App" and partition "Ui" this gives "App", the separator, then "Ui";
            ' passing "app" gives just "App".
            Dim ip = BuildPartitionName(partition)

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key.ToLower() = id.ToLower() _
                                                        And item.Partition.ToLower() = ip.ToLower())

            setting = block.SingleOrDefault()

            If Not (setting Is Nothing) Then
                setting.Value = Utility.Serialize(entity)
            Else
                setting = New Settings() With
                    {
                     .Key = id,
                     .Partition = ip,
                     .Value = Utility.Serialize(entity)
                    }

                Me._innerContext.Settings.InsertOnSubmit(setting)
            End If
            Me._innerContext.SubmitChanges()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes at most one row in the root partition and makes no database call when the key is
    ''' absent.
    ''' </summary>
    Public Sub Delete(id As String) Implements IEntityStore.Delete

        Dim setting As Settings

        Try
            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Partition = _rootPartition _
                                                        And item.Key = id)

            setting = block.SingleOrDefault

            If Not (setting Is Nothing) Then
                Me._innerContext.Settings.DeleteOnSubmit(setting)

                Me._innerContext.SubmitChanges()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' FirstOrDefault removes only the first matching row when duplicates exist, whereas the root
    ''' overload's SingleOrDefault would throw.
    ''' </summary>
    Public Sub Delete(id As String, partition As String) Implements IEntityStoreExtended.Delete

        Dim setting As Settings

        Try
            Dim dp = BuildPartitionName(partition)

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Partition = dp _
                                                        And item.Key = id)

            setting = block.FirstOrDefault

            If Not (setting Is Nothing) Then
                Me._innerContext.Settings.DeleteOnSubmit(setting)

                Me._innerContext.SubmitChanges()
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' BuildPartitionName returns the root unchanged when given the root itself, so this clears the
    ''' root partition and, if recursive, its sub-partitions.
    ''' </summary>
    Public Sub ClearAll(Optional recursive As Boolean = False) Implements IEntityStore.ClearAll
        Try
            ClearAll(_rootPartition, recursive)
        Catch
            Throw
        End Try
    End Sub

    Public Sub ClearAll(partition As String, Optional recursive As Boolean = False) Implements IEntityStoreExtended.ClearAll
        Dim settingList As IList(Of Settings)

        Try
            ' Builds the name once here, so the filters below compare against the full stored
            ' partition name.
            partition = BuildPartitionName(partition)

            settingList = Nothing

            ' Recursive removes the rows of the built name itself and of every name that begins
            ' with it plus the separator, so "App" does not take "App2". With an empty root and an
            ' empty partition the prefix is "", which matches every row that has a partition name.
            If recursive Then
                Dim subPrefix = If(String.IsNullOrEmpty(partition), String.Empty, partition & partitionSeparator)
                settingList = Me._innerContext.Settings.Where(Function(item) _
                                                                   item.Partition.ToLower() = partition.ToLower() _
                                                                   OrElse item.Partition.ToLower().StartsWith(subPrefix.ToLower())).ToList()
            Else
                settingList = Me._innerContext.Settings.Where(Function(item) _
                                                                      item.Partition.ToLower() = partition.ToLower()).ToList()
            End If

            ' ToList returns an empty list rather than Nothing, so with no match SubmitChanges
            ' runs with no pending deletes.
            If Not (settingList Is Nothing) Then
                For Each setting In settingList
                    Me._innerContext.Settings.DeleteOnSubmit(setting)
                Next

                Me._innerContext.SubmitChanges()
            End If
        Catch
            Throw
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' Uses exact key and partition equality, and throws rather than returning True when duplicate
    ''' rows exist.
    ''' </summary>
    Public Function Contains(ident As String) As Boolean Implements IEntityStore.Contains
        Dim setting As Settings

        Try
            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key = ident _
                                                        And item.Partition = _rootPartition)

            setting = block.SingleOrDefault()

            Return Not (setting Is Nothing)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Compares exactly, unlike Load with a partition, so a key stored in a different case is not
    ''' found here.
    ''' </summary>
    Public Function Contains(ident As String, partition As String) As Boolean Implements IEntityStoreExtended.Contains
        Dim setting As Settings

        Try
            partition = BuildPartitionName(partition)

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key = ident _
                                                        And item.Partition = partition)

            setting = block.SingleOrDefault()

            Return Not (setting Is Nothing)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing both for a missing key and for whatever Utility.Deserialize yields for the
    ''' stored text.
    ''' </summary>
    Public Function Load(ident As String) As Object Implements IEntityStore.Load
        Dim setting As Settings

        Try
            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key = ident _
                                                        And item.Partition = _rootPartition)

            setting = block.SingleOrDefault()

            If Not (setting Is Nothing) Then
                Return Utility.Deserialize(setting.Value)
            End If

            Return Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Matches key and partition ignoring case, and SingleOrDefault throws when more than one row
    ''' matches that way.
    ''' </summary>
    Public Function Load(ident As String, partition As String) As Object Implements IEntityStoreExtended.Load
        Dim setting As Settings

        Try
            partition = BuildPartitionName(partition)

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key.ToLower() = ident.ToLower() _
                                                        And item.Partition.ToLower() = partition.ToLower())

            setting = block.SingleOrDefault()

            If Not (setting Is Nothing) Then
                Return Utility.Deserialize(setting.Value)
            End If

            Return Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A missing key is written back with the default, so the next call finds the stored row.
    ''' </summary>
    Public Function LoadOrDefault(Of T)(ident As String, [default] As T) As T Implements IEntityStore.LoadOrDefault
        Dim value As Object
        Dim setting As Settings

        Try
            value = Nothing

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key.ToLower() = ident.ToLower() _
                                                        And item.Partition.ToLower() = _rootPartition.ToLower())

            setting = block.SingleOrDefault()

            If Not (setting Is Nothing) Then
                ' DirectCast throws InvalidCastException when the stored object is not a T.
                value = DirectCast(Utility.Deserialize(setting.Value), T)
            Else
                value = [default]

                ' Calls the partition overload with the root itself, and BuildPartitionName maps
                ' the root to itself, so the default lands in the root partition.
                Store(value, ident, _rootPartition)
            End If

            Return value
        Catch
            Throw
        End Try
    End Function

    Public Function LoadOrDefault(Of T)(ident As String, [default] As T, partition As String) As T Implements IEntityStoreExtended.LoadOrDefault
        Dim value As Object
        Dim setting As Settings
        Dim p As String

        Try
            value = Nothing

            p = BuildPartitionName(partition)

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Key.ToLower() = ident.ToLower() _
                                                        And item.Partition.ToLower() = p.ToLower())

            setting = block.SingleOrDefault()

            If Not (setting Is Nothing) Then
                value = DirectCast(Utility.Deserialize(setting.Value), T)
            Else
                value = [default]

                ' Passes the raw partition, not p, because Store builds the name again: with root
                ' "App" and partition "Ui", passing p would store under "App", separator, "App",
                ' separator, "Ui".
                Store(value, ident, partition)
            End If

            Return value
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns anonymous objects with Partition and Ident, typed only as a non-generic IList, so
    ''' callers read the members late-bound.
    ''' </summary>
    Public Function KeyList(partition As String, Optional recursive As Boolean = False) As IList Implements IEntityStoreExtended.KeyList
        Try
            Dim prefix = BuildPartitionName(partition)

            If recursive Then
                ' Adds the separator so that a partition "App" takes in "App" followed by the
                ' separator and more, but not "App2". An empty prefix matches every name.
                Dim subPrefix = If(String.IsNullOrEmpty(prefix), String.Empty, prefix & partitionSeparator)
                Return (From item In Me._innerContext.Settings
                        Select key = New With {.Partition = item.Partition, .Ident = item.Key}
                        Where key.Partition.ToLower() = prefix.ToLower() OrElse key.Partition.StartsWith(subPrefix.ToLower())).ToList()
            Else
                ' Exact equality, so the non-recursive list leaves out names that differ only in
                ' case.
                Return (From item In Me._innerContext.Settings
                        Select key = New With {.Partition = item.Partition, .Ident = item.Key}
                        Where key.Partition = prefix).ToList()
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Lists keys in the root partition, or in it and every partition below it when recursive is
    ''' True.
    ''' </summary>
    Public Function KeyList(Optional recursive As Boolean = False) As IList Implements IEntityStore.KeyList
        Try
            Return KeyList(_rootPartition, recursive)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads only the one partition, not its descendants. Dictionary.Add throws if two matched rows
    ''' share a key, which can happen when stored partition names differ only in case.
    ''' </summary>
    Public Function LoadPartition(subPartition As String) As IDictionary(Of String, Object) Implements IEntityStoreExtended.LoadPartition
        Dim settingList As IEnumerable(Of Settings)

        Try
            Dim p = BuildPartitionName(subPartition)

            Dim block = Me._innerContext.Settings.Where(Function(item) _
                                                        item.Partition.ToLower() = p.ToLower())

            ' The query stays deferred until the loop, so rows are fetched while the dictionary is
            ' filled.
            settingList = block.Select(Function(x) x)

            If Not settingList Is Nothing Then
                Dim _list = New Generic.Dictionary(Of String, Object)

                For Each setting In settingList
                    _list.Add(setting.Key, Utility.Deserialize(setting.Value))
                Next

                Return _list
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Groups every entry below mainPartition into one dictionary per sub-partition, keyed by the
    ''' text GetPartitionList takes after the main name.
    ''' </summary>
    Public Function LoadAll(mainPartition As String) As IDictionary(Of String, IDictionary(Of String, Object)) Implements IEntityStoreExtended.LoadAll
        Dim keys As IList
        Dim mPartition As String

        Try
            Dim values = New Generic.Dictionary(Of String, IDictionary(Of String, Object))

            keys = GetPartitionsAsKeyValueList(mainPartition)

            If (Not keys Is Nothing) Then
                If keys.Count > 0 Then
                    mPartition = BuildPartitionName(mainPartition)

                    ' With main "App" and rows in "App", separator, "Ui", the list holds the
                    ' separator followed by "Ui", and rows stored directly in "App" add no entry.
                    Dim partitions = GetPartitionList(keys, mPartition)

                    For Each partition As String In partitions
                        Dim value = New Generic.Dictionary(Of String, Object)

                        For Each k In keys
                            ' StartsWith also takes in deeper partitions, so a sub-partition's
                            ' dictionary holds its descendants' entries as well, and the first
                            ' value read for a key wins.
                            If k.MainPartition.StartsWith(mPartition & partition) Then
                                If Not value.ContainsKey(k.Key) Then
                                    value.Add(k.Key, Utility.Deserialize(CStr(k.Value)))
                                End If
                            End If
                        Next

                        If Not values.ContainsKey(partition) Then
                            values.Add(partition, value)
                        End If
                    Next
                End If
            End If
            Return values
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns Key, Value and MainPartition for the partition and everything below it, all read in
    ''' one query.
    ''' </summary>
    Private Function GetPartitionsAsKeyValueList(mainPartition As String) As IList
        Dim p As String
        Try
            p = BuildPartitionName(mainPartition)
            Dim subPrefix = If(String.IsNullOrEmpty(p), String.Empty, p & partitionSeparator)

            Dim keyvalueList = From item In Me._innerContext.Settings
               Select key = New With {.Key = item.Key, .Value = item.Value, .MainPartition = item.Partition}
               Where key.MainPartition.ToLower() = p.ToLower() OrElse key.MainPartition.StartsWith(subPrefix.ToLower())

            Return keyvalueList.ToList()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Collects the distinct, non-empty pieces that follow the main partition name in each row's
    ''' partition.
    ''' </summary>
    Private Function GetPartitionList(list As IList, mainPartition As String) As IList(Of String)
        Dim res As IList(Of String)
        Dim partitionName As String

        Try
            res = New Generic.List(Of String)
            If Not list Is Nothing Then
                If list.Count > 0 Then

                    For Each k In list
                        ' An empty main partition would make Split fall back to white space, so the
                        ' whole name is then taken as the sub-partition.
                        Dim r As String() = If(String.IsNullOrEmpty(mainPartition), New String() {String.Empty, CStr(k.MainPartition)}, k.MainPartition.ToString().Split(New String() {mainPartition}, StringSplitOptions.None))
                        If r IsNot Nothing Then
                            If r.Count > 1 Then
                                ' Split cuts at every occurrence of the main name, so r(1) is only
                                ' the text between its first and second occurrence, and a row in
                                ' the main partition itself gives an empty piece that is skipped.
                                partitionName = r(1)
                                If partitionName IsNot Nothing Then
                                    If (Not String.IsNullOrEmpty(partitionName)) Then
                                        If Not res.Contains(partitionName) Then
                                            res.Add(partitionName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            Return res
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the root when the partition equals it ignoring case, and otherwise the root, a
    ''' separator when both are non-empty, then the partition. Root "" with "Ui" gives "Ui", and
    ''' root "App" with "" gives "App".
    ''' </summary>
    Private Function BuildPartitionName(partition As String) As String
        Dim res As String
        Try
            res = Me._rootPartition
            ' A Nothing partition or root makes ToLower throw NullReferenceException, and the
            ' Catch rethrows it.
            If Not (partition.ToLower() = Me._rootPartition.ToLower()) Then
                res &= BuildPartitionNameSeperator(partition) & partition
            End If
            Return res
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' No separator is added when either side is empty, so names never start or end with one.
    ''' </summary>
    Private Function BuildPartitionNameSeperator(partition As String) As String
        Try
            If String.IsNullOrEmpty(Me._rootPartition) OrElse String.IsNullOrEmpty(partition) Then
                Return String.Empty
            Else
                Return partitionSeparator
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
End Class
