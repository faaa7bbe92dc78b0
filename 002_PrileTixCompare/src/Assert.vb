''' <summary>
''' Argument checks used by the constructors of this part.
''' </summary>
Friend NotInheritable Class Assert
    Public Shared Sub NotNull(ByVal value As Object)
        If value Is Nothing Then Throw New ArgumentNullException()
    End Sub
End Class
