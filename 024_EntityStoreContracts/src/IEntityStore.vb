Imports System.Collections

''' <summary>
''' A key/value store of serializable entities. Each entity is held under an identifier, either
''' in the store's root partition or in a named partition below it.
''' </summary>
Public Interface IEntityStore
    Inherits IDisposable

    Property RootPartition As String

    Sub Store(entity As Object, ident As String)
    Sub Store(entity As Object, ident As String, partition As String)

    Function Load(ident As String) As Object
    Function Load(ident As String, partition As String) As Object

    ''' <summary>
    ''' Loads the entity, or stores the default and returns it when none is stored.
    ''' </summary>
    Function LoadOrDefault(Of T)(ident As String, [default] As T) As T
    Function LoadOrDefault(Of T)(ident As String, [default] As T, partition As String) As T

    Function Contains(ident As String) As Boolean
    Function Contains(ident As String, partition As String) As Boolean

    Sub Delete(ident As String)
    Sub Delete(ident As String, partition As String)

    Function KeyList(Optional recursive As Boolean = False) As IList
    Function KeyList(partition As String, Optional recursive As Boolean = False) As IList

    Sub ClearAll(Optional recursive As Boolean = False)
    Sub ClearAll(partition As String, Optional recursive As Boolean = False)

End Interface
