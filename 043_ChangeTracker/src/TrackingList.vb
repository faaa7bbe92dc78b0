' Observable collection of T that connects each added element's property events to a shared
' ChangeTracker. On add or replace, OnCollectionChanged attaches two handler sets. One set records
' the old value under a type, index and property key before each change, and marks the list
' modified after it. The other re-raises the element's PropertyChanged through the list's own
' event. Removal, replacement and clearing detach the same handlers.
Imports ChangeTracker.Contracts
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized


Public Class TrackingList(Of T)
    Inherits ObservableCollection(Of T)
    Implements ITrackingList

    Dim _T As Type = GetType(T)
    Dim _ChangeTracker As ChangeTracker = Nothing
    Dim _IsModified As Boolean = False


    ''' <summary>
    ''' The argument must be an actual ChangeTracker instance. DirectCast throws
    ''' InvalidCastException for any other IChangeTracker, including a TrackingObject.
    ''' </summary>
    Public Sub New(changeTracker As IChangeTracker)
        _ChangeTracker = DirectCast(changeTracker, ChangeTracker)
        ' Registers the list under T's simple name, which is also the first segment of every key
        ' this list passes to RecordChange.
        _ChangeTracker._trackingLists.Add(GetType(T).Name, DirectCast(Me, ITrackingList))
    End Sub


    ''' <summary>
    ''' Carries element property changes relayed with the element as sender, not collection changes.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

    ''' <summary>
    ''' Only set to True when an element raises PropertyChanged; nothing in this class clears it.
    ''' </summary>
    Public ReadOnly Property IsModified As Boolean Implements ITrackingList.IsModified
        Get
            Return _IsModified
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides the base Add only from callers holding a TrackingList(Of T) reference. Either
    ''' way the item passes through InsertItem, so OnCollectionChanged still connects it.
    ''' </summary>
    Shadows Sub Add(item As T)
        Try
            MyBase.Add(item)
        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Handlers are attached before MyBase raises CollectionChanged, so listeners see an element
    ''' that is already connected. Elements must implement both INotifyPropertyChanging and
    ''' INotifyPropertyChanged, or DirectCast throws. Move and Reset actions change no handlers.
    ''' </summary>
    Protected Overrides Sub OnCollectionChanged(e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If e.Action = NotifyCollectionChangedAction.Add Then
            Track(e.NewItems())
            ' Only NewItems(0) gets the recording handlers, which covers the single-item events
            ' that Add, Insert and the indexer raise.
            AddHandler DirectCast(e.NewItems(0), INotifyPropertyChanging).PropertyChanging, AddressOf Me.Track
            AddHandler DirectCast(e.NewItems(0), INotifyPropertyChanged).PropertyChanged, AddressOf Me.Track
        ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
            Untrack(e.OldItems())
            RemoveHandler DirectCast(e.OldItems(0), INotifyPropertyChanging).PropertyChanging, AddressOf Me.Track
            RemoveHandler DirectCast(e.OldItems(0), INotifyPropertyChanged).PropertyChanged, AddressOf Me.Track
        ElseIf e.Action = NotifyCollectionChangedAction.Replace Then
            Untrack(e.OldItems())
            RemoveHandler DirectCast(e.OldItems(0), INotifyPropertyChanging).PropertyChanging, AddressOf Me.Track
            RemoveHandler DirectCast(e.OldItems(0), INotifyPropertyChanged).PropertyChanged, AddressOf Me.Track
            Track(e.NewItems())
            AddHandler DirectCast(e.NewItems(0), INotifyPropertyChanging).PropertyChanging, AddressOf Me.Track
            AddHandler DirectCast(e.NewItems(0), INotifyPropertyChanged).PropertyChanged, AddressOf Me.Track
        End If
        MyBase.OnCollectionChanged(e)
    End Sub

    Protected Overrides Sub ClearItems()
        ' Runs before MyBase.ClearItems because Items is empty afterwards. The list itself serves
        ' as the IList of elements.
        Untrack(DirectCast(Me, Collections.IList))
        For Each listItem In Items
            RemoveHandler DirectCast(listItem, INotifyPropertyChanging).PropertyChanging, AddressOf Me.Track
            RemoveHandler DirectCast(listItem, INotifyPropertyChanged).PropertyChanged, AddressOf Me.Track
        Next
        MyBase.ClearItems()
    End Sub

    ''' <summary>
    ''' Elements lacking an interface are skipped for that event rather than causing an error.
    ''' </summary>
    Private Sub Track(e As IList)
        For Each item As Object In e
            If TypeOf item Is INotifyPropertyChanging Then AddHandler DirectCast(item, INotifyPropertyChanging).PropertyChanging, AddressOf Me.Untrack
            If TypeOf item Is INotifyPropertyChanged Then AddHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf Me.Untrack
        Next
    End Sub

    Private Sub Untrack(e As IList)
        For Each item As Object In e
            If TypeOf item Is INotifyPropertyChanging Then RemoveHandler DirectCast(item, INotifyPropertyChanging).PropertyChanging, AddressOf Me.Untrack
            If item IsNot Nothing Then RemoveHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf Me.Untrack
        Next
    End Sub

    ''' <summary>
    ''' Runs before the setter assigns, so the value read is the one being replaced. The first index
    ''' whose element has the same hash code is used. With T named Order, index 3 and property
    ''' Total, the key is "Order.3.Total".
    ''' </summary>
    Private Sub Track(e As Object, propEvent As PropertyChangingEventArgs)
        Try
            ' A late-bound conversion from Object. The index is then found by matching hash code,
            ' not by reference identity.
            Dim item As T = e
            For index = 0 To Items.Count - 1
                If item.GetHashCode = Items(index).GetHashCode Then
                    Dim value = PropertyAccessor.GetProperty(e, propEvent.PropertyName)
                    Dim key = String.Concat(GetType(T).Name, PropertyAccessor.SplitToken, index.ToString, PropertyAccessor.SplitToken, propEvent.PropertyName)
                    _ChangeTracker.RecordChange(key, value)
                    Exit Sub
                End If
            Next

        Catch
            Throw
        End Try
    End Sub

    Private Sub Track(e As Object, propEvent As PropertyChangedEventArgs)
        ' Marks the list as modified without recording the new value.
        _IsModified = True
    End Sub

    Private Sub Untrack(e As Object, propEvent As PropertyChangingEventArgs)
        Try

        Catch
            Throw
        End Try
    End Sub

    Private Sub Untrack(e As Object, propEvent As PropertyChangedEventArgs)
        Try
            Dim item As T = e
            IndexOf(item)
            ' Keeps the original event args, so listeners receive the element's own property name.
            RaiseEvent PropertyChanged(item, propEvent)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when this is Nothing, when no public property matches, or when the value is
    ''' Nothing. Names match case-insensitively, so "total" finds Total.
    ''' </summary>
    Public Function GetProperty(this As Object, propertyName As String) As Object Implements ITrackingList.GetProperty
        Try
            If this IsNot Nothing Then
                Dim propInfo = (From p In this.GetType.GetProperties() Where p.Name.ToLower = propertyName.ToLower Select p).FirstOrDefault

                If propInfo IsNot Nothing Then
                    Dim value = propInfo.GetValue(this, Nothing)
                    If value IsNot Nothing Then Return value
                End If
            End If
            Return Nothing
        Catch
            Throw
        End Try
    End Function

End Class
