' Wraps a single key string as an observable object. Setting Key raises PropertyChanged with a
' property name fetched from StringLookup. clone builds a new Key from a copy of the string.
Imports System
Imports System.ComponentModel

Public Class Key
    Implements INotifyPropertyChanged

    Public Sub New(ByVal Key As String)
        ' Assigns through the property setter, so construction already raises PropertyChanged.
        Me.Key = Key
    End Sub

    Public Sub New()
    End Sub

    Private _KeyName As String

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Key must not be Nothing here, since String.Copy throws on a null string.
    ''' </summary>
    Public Function clone() As Key
        Return New Key(String.Copy(Me.Key))
    End Function

    Public Property Key As String
        Get
            Return Me._KeyName
        End Get
        Set(ByVal value As String)
            Me._KeyName = value
            ' Raised on every assignment, even when the value is unchanged.
            Me.NotifyPropertyChanged(StringLookup.GetString(1850115086))
        End Set
    End Property

End Class
