Option Explicit On
Option Strict On
Imports System.ComponentModel

''' <summary>
''' An interface for basic state tracking.
''' </summary>
Public Interface IChangeTracker
    Inherits IChangeTracking, INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' Keyed by string, so each key holds one value.
    ''' </summary>
    Function OrigValues() As IDictionary(Of String, Object)

    ''' <summary>
    ''' A list of pairs, so order is kept and keys may repeat.
    ''' </summary>
    Function Buffer() As IList(Of KeyValuePair(Of String, Object))

    ' Starts tracking state of an object. Must be called before {BeginEdit, EndEdit, RollbackEdit} can be used.
    Sub BeginEdit()

    ' Ends tracking of all subsequent changes.
    Sub EndEdit()

    ' Reverts the current state to the initial state.
    Sub RollbackChanges()

    ' Restores the previous state.
    Function Undo() As Boolean

    ' Restores the previously reverted state
    Function Redo() As Boolean

    ' Resets the starting state to the current state.
    Sub AcceptChanges()

    ''' <summary>
    ''' Redeclares IsChanged from the inherited IChangeTracking.
    ''' </summary>
    ReadOnly Property IsChanged() As Boolean

End Interface
