' Abstract base for model objects that raise PropertyChanging and PropertyChanged and expose
' change tracking. The constructor creates a ChangeTracker bound to this object, and every
' IChangeTracker member delegates to it. Edit, undo, redo, accept and rollback therefore all act
' on one tracker. A property setter must call OnChangeProperty before assigning and
' OnPropertyChanged after, which is the order TrackingList needs to capture old values.
Imports ChangeTracker.Contracts
Imports System.ComponentModel
Public MustInherit Class TrackingObject
    Implements INotifyPropertyChanging
    Implements INotifyPropertyChanged
    Implements IChangeTracker


    Private _ChangeTracker As IChangeTracker = Nothing


    Sub New()
        ' Passing Me binds the tracker to its owner for the object's whole lifetime; the field is
        ' never reassigned.
        _ChangeTracker = New ChangeTracker(Me)
    End Sub

    Public Event PropertyChanging(sender As Object, e As System.ComponentModel.PropertyChangingEventArgs) Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub RelayEvent(sender As Object, e As PropertyChangingEventArgs)
        RaiseEvent PropertyChanging(sender, e)
    End Sub

    Private Sub RelayEvent(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    Protected Sub OnChangeProperty(propertyName As String)
        ' Must run while the backing field still holds the old value, because a TrackingList
        ' handler reads the property at this moment and records it.
        RaiseEvent PropertyChanging(Me, New ComponentModel.PropertyChangingEventArgs(propertyName))
    End Sub

    Protected Sub OnPropertyChanged(propertyName As String)
        ' Runs after assignment; a TrackingList containing this object marks itself modified and
        ' re-raises this event.
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Public Function OrigValues() As System.Collections.Generic.IDictionary(Of String, Object) Implements IChangeTracker.OrigValues
        Return _ChangeTracker.OrigValues
    End Function


    ''' <summary>
    ''' Also satisfies IChangeTracking, so code that only knows that framework interface reaches the
    ''' same tracker; IsChanged below does the same.
    ''' </summary>
    Public Sub AcceptChanges() Implements IChangeTracker.AcceptChanges, IChangeTracking.AcceptChanges
        _ChangeTracker.AcceptChanges()
    End Sub

    Public Sub BeginEdit() Implements IChangeTracker.BeginEdit
        _ChangeTracker.BeginEdit()
    End Sub

    Public Function Buffer() As System.Collections.Generic.IList(Of System.Collections.Generic.KeyValuePair(Of String, Object)) Implements IChangeTracker.Buffer
        Return _ChangeTracker.Buffer()
    End Function

    Public Sub EndEdit() Implements IChangeTracker.EndEdit
        _ChangeTracker.EndEdit()
    End Sub

    Public ReadOnly Property IsChanged As Boolean Implements IChangeTracker.IsChanged, IChangeTracking.IsChanged
        Get
            Return _ChangeTracker.IsChanged
        End Get

    End Property

    Public Function Redo() As Boolean Implements IChangeTracker.Redo
        Return _ChangeTracker.Redo
    End Function

    Public Sub RollbackChanges() Implements IChangeTracker.RollbackChanges
        _ChangeTracker.RollbackChanges()
    End Sub

    Public Function Undo() As Boolean Implements IChangeTracker.Undo
        Return _ChangeTracker.Undo()
    End Function
End Class
