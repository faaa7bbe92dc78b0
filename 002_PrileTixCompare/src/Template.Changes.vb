Partial Public Class Template

    ''' <summary>
    ''' Sets a backing field between PropertyChanging and PropertyChanged, so that a change tracker
    ''' reads the old value on PropertyChanging and can restore it on Undo.
    ''' </summary>
    Private Sub ChangeProperty(Of T)(ByRef field As T, ByVal name As String, ByVal value As T)
        RaisePropertyChanging(name)
        field = value
        RaisePropertyChanged(name)
    End Sub

End Class
