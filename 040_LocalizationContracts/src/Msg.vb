Imports System
Imports System.ComponentModel

Public Class Msg
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Msg is set before Lng, so the given language number stays even when it is empty and Msg
    ''' resets Lng to 0.
    ''' </summary>
    Public Sub New(ByVal Msg As String, ByVal Lng As Integer)
        Me.Msg = Msg
        Me.Lng = Lng
    End Sub

    Public Sub New()
    End Sub

    Private _Text As String
    Private _Lng As Integer

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Msg must not be Nothing, since String.Copy throws on a null string.
    ''' </summary>
    Public Function clone() As Msg
        Return New Msg(String.Copy(Me.Msg), Me.Lng)
    End Function

    Public Property Msg As String
        Get
            Return Me._Text
        End Get
        Set(ByVal value As String)
            ' An empty or missing text resets Lng to 0. Its change notification fires before the
            ' one for Text.
            If String.IsNullOrEmpty(value) Then
                Me.Lng = 0
            End If

            Me._Text = value
            Me.NotifyPropertyChanged(StringLookup.GetString(1850115076))
        End Set
    End Property

    Public Property Lng As Integer
        Get
            Return Me._Lng
        End Get
        Set(ByVal value As Integer)
            Me._Lng = value
            Me.NotifyPropertyChanged(StringLookup.GetString(1850115090))
        End Set
    End Property

End Class
