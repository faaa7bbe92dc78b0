Imports System.IO
Imports EntityStore.Contracts
Imports EntityStore.FileRepository
Imports Xunit

Public Class EntitiesTests
    Implements IDisposable

    Private ReadOnly _dir As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "esf-" & Guid.NewGuid().ToString("N")))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(_dir.FullName) Then _dir.Delete(True)
    End Sub

    Private Shared Function Idents(list As IList) As List(Of String)
        Return (From p As Pair(Of String, String) In list Select p.Value2).ToList()
    End Function

    <Fact>
    Public Sub StoresLoadsListsAndDeletes_WithAndWithoutPartition()
        Using store As IEntityStore = New Entities(_dir)
            store.Store("first", "k1")
            store.Store(42, "k2", "part")
            Assert.Equal("first", store.Load("k1"))
            Assert.Equal(42, store.Load("k2", "part"))
            Assert.Null(store.Load("k2"))
            Assert.True(store.Contains("k2", "part"))

            Assert.Equal({"k1"}, Idents(store.KeyList()))
            Assert.Equal({"k2"}, Idents(store.KeyList("part")))

            store.Delete("k1")
            store.Delete("k2", "part")
            Assert.False(store.Contains("k1"))
            Assert.False(store.Contains("k2", "part"))
        End Using
        ' A second store over the same folder reads what was stored.
        Using store As IEntityStore = New Entities(_dir)
            Assert.Equal(7, store.LoadOrDefault("k3", 7, "part"))
        End Using
        Using store As IEntityStore = New Entities(_dir)
            Assert.Equal(7, store.LoadOrDefault("k3", 9, "part"))
        End Using
    End Sub

    <Fact>
    Public Sub RootPartitionHoldsEntriesWithoutPartition_AndListsAndClearsThem()
        Using store As IEntityStore = New Entities(_dir, "Workflow")
            store.Store(Date.Now, "msg")
            Assert.True(File.Exists(Path.Combine(_dir.FullName, "Workflow", "msg.tns")))
            Assert.Equal({"msg"}, Idents(store.KeyList()))
            store.ClearAll()
            Assert.False(store.Contains("msg"))
        End Using
    End Sub

    <Fact>
    Public Sub IdentifierOutsideTheStoreFolderIsRefused()
        Using store As IEntityStore = New Entities(_dir)
            Assert.Throws(Of ArgumentException)(Sub() store.Store("x", "..\..\outside"))
        End Using
    End Sub

End Class
