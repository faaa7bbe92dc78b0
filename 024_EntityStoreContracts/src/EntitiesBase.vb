Imports System.Collections

''' <summary>
''' Base of the entity stores: every IEntityStore member is left to the store, and partition
''' names are brought into one form.
''' </summary>
Public MustInherit Class EntitiesBase
    Implements IEntityStore

    Public MustOverride Property RootPartition As String Implements IEntityStore.RootPartition

    Public MustOverride Sub Store(entity As Object, ident As String) Implements IEntityStore.Store
    Public MustOverride Sub Store(entity As Object, ident As String, partition As String) Implements IEntityStore.Store

    Public MustOverride Function Load(ident As String) As Object Implements IEntityStore.Load
    Public MustOverride Function Load(ident As String, partition As String) As Object Implements IEntityStore.Load

    Public MustOverride Function LoadOrDefault(Of T)(ident As String, [default] As T) As T Implements IEntityStore.LoadOrDefault
    Public MustOverride Function LoadOrDefault(Of T)(ident As String, [default] As T, partition As String) As T Implements IEntityStore.LoadOrDefault

    Public MustOverride Function Contains(ident As String) As Boolean Implements IEntityStore.Contains
    Public MustOverride Function Contains(ident As String, partition As String) As Boolean Implements IEntityStore.Contains

    Public MustOverride Sub Delete(ident As String) Implements IEntityStore.Delete
    Public MustOverride Sub Delete(ident As String, partition As String) Implements IEntityStore.Delete

    Public MustOverride Function KeyList(Optional recursive As Boolean = False) As IList Implements IEntityStore.KeyList
    Public MustOverride Function KeyList(partition As String, Optional recursive As Boolean = False) As IList Implements IEntityStore.KeyList

    Public MustOverride Sub ClearAll(Optional recursive As Boolean = False) Implements IEntityStore.ClearAll
    Public MustOverride Sub ClearAll(partition As String, Optional recursive As Boolean = False) Implements IEntityStore.ClearAll

    Public MustOverride Sub Dispose() Implements IDisposable.Dispose

    ''' <summary>
    ''' A partition name without surrounding blanks and dots; Nothing gives an empty name. For
    ''' example, ".user.P " gives "user.P".
    ''' </summary>
    Protected Function Normalize(partition As String) As String
        If partition Is Nothing Then Return String.Empty
        Return partition.Trim().Trim("."c)
    End Function

End Class
