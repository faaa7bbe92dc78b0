Imports System
Imports System.Collections.Generic

''' <summary>
''' Implementers must also satisfy every IEntityStore member.
''' </summary>
Public Interface IEntityStoreExtended
    Inherits IEntityStore

    'not thread safe, should normally be used in single entity store scenarios, in constructor.
    'note that with the pessemistic approach this should be thread safe - object should be locked / unlocked when edit initated / cancelled / saved.

    Function LoadPartition(subPartition As String) As IDictionary(Of String, Object)
    ''' <summary>
    ''' Outer keys are sub-partitions; each inner dictionary has the same shape that LoadPartition
    ''' returns.
    ''' </summary>
    Function LoadAll(mainPartition As String) As IDictionary(Of String, IDictionary(Of String, Object))


End Interface
