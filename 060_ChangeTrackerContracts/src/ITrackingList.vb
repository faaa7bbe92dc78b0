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

    ''' <summary>
    ''' Reads a property of an item by name.
    ''' </summary>
    Function GetProperty(this As Object, propertyName As String) As Object

End Interface
