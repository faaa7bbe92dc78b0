Imports System.Reflection

Friend Module PropertyAccess

    Public Function GetPropertyValueOrDefault(ByVal instance As Object, ByVal propertyName As String, ByVal defaultValue As Object) As Object
        Try
            If instance IsNot Nothing Then
                ' Names match case-insensitively by comparing lowercased names, and FirstOrDefault
                ' keeps the first match in GetProperties order when two properties differ only by
                ' case.
                Dim prop As PropertyInfo = (From p In instance.GetType().GetProperties() Where p.Name.ToLower() = propertyName.ToLower() Select p).FirstOrDefault()
                If prop IsNot Nothing Then
                    Dim value As Object = prop.GetValue(instance, Nothing)
                    ' A property that returns Nothing counts as missing, so the caller gets
                    ' defaultValue instead.
                    If value IsNot Nothing Then
                        Return value
                    End If
                End If
            End If
            ' Reached when instance is Nothing, no property matches, or the property value is
            ' Nothing.
            Return defaultValue
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Sub SetPropertyValue(ByVal instance As Object, ByVal propertyName As String, ByVal value As Object)
        Try
            If instance IsNot Nothing Then
                ' Same case-insensitive lookup as the getter; with no match the instance is left
                ' unchanged.
                Dim prop As PropertyInfo = (From p In instance.GetType().GetProperties() Where p.Name.ToLower() = propertyName.ToLower() Select p).FirstOrDefault()
                If prop IsNot Nothing Then
                    prop.SetValue(instance, value, Nothing)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
