Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Turns entities into text and back for stores that keep them in text columns: the
''' BinaryFormatter bytes as Base64.
''' </summary>
Public NotInheritable Class Utility

    Private Sub New()
    End Sub

    Public Shared Function Serialize(entity As Object) As String
        Using stream As New MemoryStream()
            Call New BinaryFormatter().Serialize(stream, entity)
            Return Convert.ToBase64String(stream.ToArray())
        End Using
    End Function

    Public Shared Function Deserialize(value As String) As Object
        Using stream As New MemoryStream(Convert.FromBase64String(value))
            Return New BinaryFormatter().Deserialize(stream)
        End Using
    End Function

End Class
