Imports System.ComponentModel

''' <summary>
''' Provides notification when a tracked object is modified.
''' </summary>
Public Interface ITrackingList

    Inherits INotifyPropertyChanged

    ''' <summary>
    ''' Read-only; this interface offers no way to clear it.
    ''' </summary>
    ReadOnly Property IsModified() As Boolean

End Interface
