Imports System.ComponentModel
Imports System.Reflection

Public Class ChangeTracker

    Implements System.ComponentModel.IChangeTracking, INotifyPropertyChanged,
    IDisposable, Contracts.IChangeTracker

    Friend _changeBuffer As IList(Of KeyValuePair(Of String, Object)) = Nothing
    Friend _trackingLists As IDictionary(Of String, Contracts.ITrackingList) = Nothing
    Friend _isTracking As Boolean = False
    Friend _isUndoing As Boolean
    ''' <summary>
    ''' -1 means there is nothing to undo. Otherwise it points at the last applied buffer entry, and
    ''' entries after it can be redone.
    ''' </summary>
    Friend _currentIndex As Integer = -1
    Private _origValues As IDictionary(Of String, Object) = Nothing
    Private sender As INotifyPropertyChanging
    Private disposedValue As Boolean

    ''' <summary>
    ''' Creates a new instance of ChangeTracker
    ''' </summary>
    ''' <param name="target">An instance of INotifyPropertyChanging to track</param>
    Public Sub New(ByVal target As INotifyPropertyChanging)
        Try
            sender = target
            Me._origValues = New Dictionary(Of String, Object)
            Me._trackingLists = New Dictionary(Of String, Contracts.ITrackingList)()
            ' The target must not be Nothing, or subscribing throws.
            AddHandler sender.PropertyChanging, AddressOf sender_PropertyChanging
            _changeBuffer = New List(Of KeyValuePair(Of String, Object))()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fires when a property is changing on a tracked object.
    ''' </summary>
    ''' <param name="sender">The tracked item which triggered the event.</param>
    ''' <param name="e">The event arguments. Note that for IList properties, the name of the property and 
    ''' any changes made to it MUST follow the format "Property.Position.Property"</param>
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    ''' <summary>
    ''' Fires when a property is changed on the tracked item.
    ''' </summary>
    ''' <param name="sender">The tracked item which triggered the event</param>
    ''' <param name="e">The event arguments. Note that for IList properties, the name of the property and 
    ''' any changes made to it MUST follow the format "Property.Position.Property"</param>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the PropertyChanged event on behalf of the tracked item.
    ''' </summary>
    ''' <param name="sender">The source of the change.</param>
    ''' <param name="e">The event arguments.</param>
    Friend Sub RaisePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' The tracked object is always reported as the source, whatever sender argument is passed.
        RaiseEvent PropertyChanged(Me.sender, e)
    End Sub

    ''' <summary>
    ''' Gets a collection of original values for tracked properties.
    ''' When <see cref="ChangeTracker.ChangeTracker.AcceptChanges" /> is called,
    ''' this collection is updated to reflect the new changes.
    ''' </summary>
    Public Function OrigValues() As IDictionary(Of String, Object) Implements Contracts.IChangeTracker.OrigValues
        Return _origValues
    End Function

    ''' <summary>
    ''' Pushes a KeyValuePair represent a tracked property and original value to the Buffer
    ''' </summary>
    ''' <param name="PropertyName">The name of the tracked property.</param>
    ''' <param name="PropertyValue">The original value of the tracked property.</param>
    Friend Sub RecordChange(ByVal PropertyName As String, ByVal PropertyValue As Object)
        Try
            ' Entries after the current index can no longer be redone once a new change is recorded.
            Do While Me._changeBuffer.Count - 1 > Me._currentIndex
                Me._changeBuffer.RemoveAt(Me._changeBuffer.Count - 1)
            Loop
            Me._changeBuffer.Add(New KeyValuePair(Of String, Object)(PropertyName, PropertyValue))
            ' The index moves forward by one with each recorded change.
            Me._currentIndex += 1
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the PropertyChanging event of the tracked object.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="PropertyChangingEventArgs" /> instance containing the event data.</param>
    Private Sub sender_PropertyChanging(
        ByVal sender As Object,
        ByVal e As PropertyChangingEventArgs)
        Try
            ' PropertyChanging fires before the setter runs, so the value read here is the old
            ' value, and that is what Undo restores. Nothing is recorded before BeginEdit, or
            ' while Undo, Redo or rollback are calling setters themselves.
            If _isTracking And Not _isUndoing Then RecordChange(e.PropertyName,
                PropertyAccessor.GetPropertyValue(sender,
                e.PropertyName))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gets the name of the tracked object.
    ''' </summary>
    ''' <param name="o">The object to query.</param>
    ''' <returns>The name of the object</returns>
    Private Function GetTrackingObjectName(ByVal o As Object, ByVal sDefault As String) As String
        If o IsNot Nothing Then
            Return o.ToString()
        Else
            Return sDefault
        End If
    End Function

    ''' <summary>
    ''' Gets all public properties of the tracked object for which the CanWrite property is true.
    ''' </summary>
    ''' <param name="o">The object to query</param>
    ''' <returns>An IDictionary(Of String, Object) of the current values of all public properties to track</returns>
    Private Shared Function GetPropertiesToTrack(ByVal o As Object) As IDictionary(Of String, Object)
        Try
            Dim infos As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
            For Each info As System.Reflection.PropertyInfo In o.GetType().GetProperties()
                ' GetProperties can return the same name more than once, for example when a
                ' property is shadowed. Only the first is kept, so Add does not throw on a
                ' duplicate key.
                If info.CanWrite AndAlso Not infos.ContainsKey(info.Name) Then infos.Add(
                    info.Name,
                    info.GetValue(o, Nothing))
            Next info
            Return infos
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A collection of KeyValuePair objects to tracked
    ''' </summary>
    Function Buffer() As IList(Of KeyValuePair(Of String, Object)) Implements Contracts.IChangeTracker.Buffer
        Return Me._changeBuffer
    End Function

    ''' <summary>
    ''' Begins editing the object.
    ''' </summary>
    Public Sub BeginEdit() Implements Contracts.IChangeTracker.BeginEdit
        Me.BeginTracking()
    End Sub

    ''' <summary>
    ''' Begins to track the object.
    ''' </summary>
    Private Sub BeginTracking()
        Try
            ' The originals are snapshotted before the flag is set, so changes made earlier are
            ' never buffered.
            Me._origValues = GetPropertiesToTrack(Me.sender)
            Me._isTracking = True
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Accepts the current changes to the tracked object and clears the internal buffer. 
    ''' This method also updates the OrigValues dictionary.
    ''' </summary>
    Public Sub AcceptChanges() Implements System.ComponentModel.IChangeTracking.AcceptChanges,
        Contracts.IChangeTracker.AcceptChanges
        Me.AcceptChangesCore()
    End Sub

    ''' <summary>
    ''' Commit changes for the tracked object
    ''' </summary>
    Private Sub AcceptChangesCore()
        Try
            Me._origValues = GetPropertiesToTrack(Me.sender)
            Me._changeBuffer.Clear()
            ' Back to -1 so Undo returns False until a new change is recorded.
            Me._currentIndex = -1
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Undoes changes made since the last call to AcceptChanges. Undo() will call the 
    ''' corresponding setter and achieve a state identical to the one existing before the change. Undo also makes use of 
    ''' the internal buffer to track changes.
    ''' </summary>
    ''' <returns>True when a change is undone, false when the buffer is empty.</returns>
    Function Undo() As Boolean Implements Contracts.IChangeTracker.Undo
        Return Me.UndoCore()
    End Function

    ''' <summary>
    ''' Undoes changes made since the last call to AcceptChanges. Undo() will call the 
    ''' corresponding setter and achieve a state identical to the one existing before the change. Undo also makes use of 
    ''' the internal buffer to track changes.
    ''' </summary>
    ''' <returns>True when a change is undone, false when the buffer is empty.</returns>
    Private Function UndoCore() As Boolean
        Dim sKey As String = String.Empty
        Dim oVal As Object = Nothing
        Try
            If Me._isTracking AndAlso Me._currentIndex >= 0 Then
                ' This flag stops the setter call below from recording a new buffer entry through
                ' sender_PropertyChanging.
                Me._isUndoing = True
                Dim c As KeyValuePair(Of String, Object) = Me._changeBuffer(Me._currentIndex)
                sKey = c.Key
                c = Me._changeBuffer(Me._currentIndex)
                oVal = c.Value
                ' Keys that contain the split token are list paths in the form
                ' "Property.Position.Property". Any other key is a plain property of the tracked
                ' object.
                If InStr(sKey, PropertyAccessor.SplitToken) = 0 Then
                    ' Property is a basic type, and NOT a member of IList(Of T). Insert and undo
                    Me._changeBuffer.Insert(
                        Me._currentIndex,
                        New KeyValuePair(Of String, Object)(sKey, PropertyAccessor.GetPropertyValue(Me.sender, sKey)))
                    ' The insert shifted the old entry up by one, so it is removed at index + 1.
                    Me._changeBuffer.RemoveAt(Me._currentIndex + 1)
                    PropertyAccessor.SetPropertyValue(Me.sender, sKey, oVal)
                Else
                    ' Property is a complex type IList(Of T). Locate the indexes and undo
                    Dim sIsList() As String = sKey.Split("."c)
                    Dim listTracker As IList = CType(Me._trackingLists(sIsList(0)), IList)
                    Dim i As Integer = -1
                    Int32.TryParse(sIsList(1), i)
                    ' A negative position changes nothing, but the index is still moved back.
                    If i >= 0 Then
                        Me._changeBuffer(Me._currentIndex) = New KeyValuePair(Of String, Object)(sKey, PropertyAccessor.GetPropertyValue(listTracker(i), sIsList(2)))
                        PropertyAccessor.SetPropertyValue(listTracker(i), sIsList(2), oVal)
                    End If
                End If
                Me._currentIndex -= 1
                Me._isUndoing = False
                Return True
            Else
                Return False
            End If
        Catch
            Throw
        Finally
            Me._isUndoing = False
        End Try

    End Function

    ''' <summary>
    ''' Redoes changes that were previously undone.
    ''' </summary>
    ''' <returns>True when a change is redone, false when the buffer is empty.</returns>
    Function Redo() As Boolean Implements Contracts.IChangeTracker.Redo
        Return Me.RedoCore()
    End Function

    ''' <summary>
    ''' Redoes changes that were previously undone.
    ''' </summary>
    ''' <returns>True when a change is redone, false when the buffer is empty.</returns>
    Private Function RedoCore() As Boolean
        Try
            ' Redo is possible only while entries exist after the current index. It reapplies the
            ' value that Undo stored in that slot.
            If Me._isTracking AndAlso _currentIndex < Me._changeBuffer.Count - 1 Then
                Me._isUndoing = True
                Dim sKey As String = _changeBuffer(_currentIndex + 1).Key
                Dim oVal As Object = _changeBuffer(_currentIndex + 1).Value
                If InStr(sKey, PropertyAccessor.SplitToken) = 0 Then
                    PropertyAccessor.SetPropertyValue(Me.sender, sKey, oVal)
                Else
                    ' Property is a complex type IList(Of T). Locate the indexes and redo
                    Dim sIsList() As String = sKey.Split("."c)
                    Dim listTracker As IList = CType(Me._trackingLists(sIsList(0)), IList)
                    Dim i As Integer = -1
                    Int32.TryParse(sIsList(1), i)
                    If i >= 0 Then
                        PropertyAccessor.SetPropertyValue(listTracker(i), sIsList(2), oVal)
                    End If
                End If
                Me._currentIndex += 1
                Me._isUndoing = False
                Return True
            Else
                Return False
            End If
        Catch
            Throw
        Finally
            Me._isUndoing = False
        End Try
    End Function

    ''' <summary>
    ''' Rolls back changes made since the last call to AcceptChanges. 
    ''' To undo a change call <see cref="ChangeTracker.ChangeTracker.Undo" /> instead. 
    ''' </summary>
    Public Sub RollbackChanges() Implements Contracts.IChangeTracker.RollbackChanges
        Me.RollBackChangesCore()
    End Sub

    ''' <summary>
    ''' Rolls back changes made since the last call to AcceptChanges. 
    ''' To undo a change call <see cref="ChangeTracker.ChangeTracker.Undo" /> instead. 
    ''' </summary>
    Private Sub RollBackChangesCore()

        Try
            ' Keeps the setter calls made during the rollback out of the buffer.
            Me._isUndoing = True
            'Rollback Property Changes
            Dim item As KeyValuePair(Of String, Object)
            For Each item In Me._changeBuffer
                If InStr(item.Key, PropertyAccessor.SplitToken) <> 0 Then Continue For
                'rollback
                Dim oOrig As Object = Me._origValues(item.Key)
                Dim oCur As Object = PropertyAccessor.GetPropertyValue(Me.sender, item.Key)
                ' Values are compared by their ToString text, with Nothing treated as an empty
                ' string. Two values with the same text count as unchanged, and the setter is only
                ' called when the texts differ.
                If Not Me.GetTrackingObjectName(oCur, String.Empty) = Me.GetTrackingObjectName(oOrig, String.Empty) Then
                    PropertyAccessor.SetPropertyValue(Me.sender, item.Key, oOrig)
                End If
            Next item
            'Do not rollback list changes
            Me.AcceptChanges()
            Me._isUndoing = False
        Catch
            Throw
        Finally
            Me._isUndoing = False
        End Try

    End Sub

    ''' <summary>
    ''' Ends the current edit and internally calls the <see cref="ChangeTracker.ChangeTracker.AcceptChanges" />
    ''' </summary>
    Public Sub EndEdit() Implements Contracts.IChangeTracker.EndEdit
        Me.EndTracking()
    End Sub

    ''' <summary>
    ''' End tracking the object. This method calls the AcceptChanges and stops 
    ''' tracking
    ''' </summary>
    Private Sub EndTracking()
        Try
            Me.AcceptChanges()
            ' Changes are accepted first. After this, Undo and Redo return False and edits are no
            ' longer recorded.
            Me._isTracking = False
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gets a value that determines whether changes have been made
    ''' since the last call to <see cref="ChangeTracker.ChangeTracker.BeginEdit()" />.
    ''' </summary>
    Public ReadOnly Property IsChanged() As Boolean Implements System.ComponentModel.IChangeTracking.IsChanged,
        Contracts.IChangeTracker.IsChanged
        Get
            Return Me.IsChangedCore()
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that determines whether changes have been made
    ''' since the last call to <see cref="ChangeTracker.ChangeTracker.BeginEdit()" />.
    ''' </summary>
    Private Function IsChangedCore() As Boolean
        Try
            ' With no tracked object, only the tracking lists are checked.
            If Me.sender IsNot Nothing Then
                For Each item As KeyValuePair(Of String, Object) In Me._origValues
                    'Properties
                    Dim oOrig As Object = Me._origValues(item.Key)
                    Dim oCur As Object = PropertyAccessor.GetPropertyValue(sender, item.Key)
                    ' This uses the same ToString comparison as rollback and returns at the first
                    ' property that differs.
                    If Not Me.GetTrackingObjectName(oCur, String.Empty) =
                        Me.GetTrackingObjectName(oOrig, String.Empty) Then Return True
                Next item
            End If
            'ITrackingLists
            For Each item2 As KeyValuePair(Of String, Contracts.ITrackingList) In Me._trackingLists
                ' A list counts as changed whenever it reports IsModified, whatever the property
                ' values are.
                If item2.Value.IsModified Then Return True
            Next item2
            Return False
        Catch
            Throw
        End Try
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Dispose of the object and clear the internal buffers.
    ''' </summary>
    ''' <param name="disposing">true when the object is disposing, false when open.</param>
    Protected Overridable Sub Dispose(
        ByVal disposing As Boolean)
        ' A second call does nothing. After disposing, the buffer is Nothing, so methods that use
        ' it will throw.
        If Not Me.disposedValue Then
            If disposing Then
                RemoveHandler sender.PropertyChanging, AddressOf sender_PropertyChanging
                Me._changeBuffer.Clear()
                Me._changeBuffer = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Dispose of the object and clear the internal buffers.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector it has no finalizer work to do for this instance.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
