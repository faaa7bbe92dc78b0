Imports System.Reflection

''' <summary>
''' Reads and writes properties of a tracked object by name, through reflection.
''' </summary>
Friend Module PropertyAccessor

    ''' <summary>
    ''' Separates the parts of a list key in the form "Property.Position.Property".
    ''' </summary>
    Public Const SplitToken As String = "."

    Private Function FindProperty(this As Object, propertyName As String) As PropertyInfo
        Return (From p In this.GetType.GetProperties() Where p.Name = propertyName Select p).FirstOrDefault
    End Function

    Public Function GetPropertyValue(this As Object, propertyName As String) As Object
        Return FindProperty(this, propertyName).GetValue(this, Nothing)
    End Function

    Public Sub SetPropertyValue(this As Object, propertyName As String, value As Object)
        FindProperty(this, propertyName).SetValue(this, value, Nothing)
    End Sub

    Public Function GetProperty(this As Object, propertyName As String) As Object
        Return GetPropertyValue(this, propertyName)
    End Function

End Module
