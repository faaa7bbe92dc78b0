' Wraps another IEntityStore and scopes reads and writes to the current user by putting the user
' name in front of the partition. Settings sets CurrentUser through a cast, and from then on Load,
' LoadOrDefault and Store target that user's partitions, while ClearAll, Contains, Delete, KeyList
' and RootPartition pass straight to the inner store. Disposing this wrapper disposes the inner
' store.
Option Compare Text
Imports EntityStore.Contracts

''' <summary>
''' Kapselung des AllUserSettings in einem EntityStore unter den Partition ".usrPath\settings.
''' </summary>
Public Class UserSettings
    Implements IEntityStore

    ''' <summary>
    ''' The wrapper takes over the inner store: Dispose on this object also disposes it, so callers
    ''' should not keep using the store after that.
    ''' </summary>
    Public Sub New(ByVal store As IEntityStore)
        Me.innerStore = store
    End Sub

    Dim innerStore As IEntityStore = Nothing

    Dim currentUserName As String = String.Empty

    ''' <summary>
    ''' When set from Settings, this holds the already prefixed key, such as App.U, not a bare user
    ''' name.
    ''' </summary>
    Public Property CurrentUser As String
        Set(value As String)
            currentUserName = value
        End Set
        Get
            Return currentUserName
        End Get
    End Property

    Public Sub ClearAll(Optional ByVal recursive As Boolean = False) Implements IEntityStore.ClearAll
        Try
            innerStore.ClearAll(recursive)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub ClearAll(ByVal partition As String, Optional ByVal recursive As Boolean = False) Implements IEntityStore.ClearAll
        Try
            innerStore.ClearAll(partition, recursive)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Contains and Delete use the partition as given, so to find or remove what Store(e, id, P)
    ''' wrote, pass the current user name, a dot and P.
    ''' </summary>
    Public Function Contains(ByVal Ident As String) As Boolean Implements IEntityStore.Contains
        Try
            Return innerStore.Contains(Ident)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Contains(ByVal Ident As String, ByVal Partition As String) As Boolean Implements IEntityStore.Contains
        Try
            Return innerStore.Contains(Ident, Partition)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Sub Delete(ByVal Ident As String) Implements IEntityStore.Delete
        Try
            innerStore.Delete(Ident)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Delete(ByVal Ident As String, ByVal Partition As String) Implements IEntityStore.Delete
        Try
            innerStore.Delete(Ident, Partition)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Keys are listed from the raw partition; listing one user's keys needs the prefixed name, for
    ''' example App.U.Files for partition Files.
    ''' </summary>
    Public Function KeyList(Optional ByVal recursive As Boolean = False) As System.Collections.IList Implements IEntityStore.KeyList
        Try
            Return innerStore.KeyList(recursive)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function KeyList(ByVal partition As String, Optional ByVal recursive As Boolean = False) As System.Collections.IList Implements IEntityStore.KeyList
        Try
            Return innerStore.KeyList(partition, recursive)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Load(ByVal Ident As String) As Object Implements IEntityStore.Load
        Try
            Return innerStore.Load(Ident, currentUserName)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Load(ByVal Ident As String, ByVal Partition As String) As Object Implements IEntityStore.Load
        Try
            ' Only the Load overloads and the user LoadOrDefault and Store overloads add the
            ' prefix. User U with partition P reads from partition U.P.
            Return innerStore.Load(Ident, currentUserName + "." + Partition)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function LoadOrDefault(Of T)(Ident As String, [Default] As T) As T Implements IEntityStore.LoadOrDefault
        Try
            ' Without a partition, the user name itself is the partition. Load(Ident) uses it as
            ' well.
            Return innerStore.LoadOrDefault(Ident, [Default], currentUserName)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function LoadOrDefault(Of T)(Ident As String, [Default] As T, Partition As String) As T Implements IEntityStore.LoadOrDefault
        Try
            ' With user key App.U and partition Recent, the value is looked up in partition
            ' App.U.Recent.
            Return innerStore.LoadOrDefault(Ident, [Default], currentUserName + "." + Partition)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through, so setting it here changes the inner store for every other holder
    ''' of that same store.
    ''' </summary>
    Public Property RootPartition As String Implements IEntityStore.RootPartition
        Get
            Return innerStore.RootPartition
        End Get
        Set(value As String)
            innerStore.RootPartition = value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with Load(Ident) and the LoadOrDefault overload without a partition, since all three
    ''' use the user key alone as the partition.
    ''' </summary>
    Public Sub Store(ByVal Entity As Object, ByVal Ident As String) Implements IEntityStore.Store
        Try
            innerStore.Store(Entity, Ident, currentUserName)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Store(ByVal Entity As Object, ByVal Ident As String, ByVal Partition As String) Implements IEntityStore.Store
        Try
            innerStore.Store(Entity, Ident, currentUserName + "." + Partition)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                innerStore.Dispose()
            End If
        End If
        ' Set even when disposing is False, so a later Dispose() will not dispose the inner store.
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Entwurfsmuster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Überschreibung Dispose(ByVal disposing As Boolean) ein.
        Dispose(True)
        ' Runs after Dispose(True), so finalization is not requested for an object already cleaned
        ' up.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
