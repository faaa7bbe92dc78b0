''' <summary>
''' Name and version of a SQL Server or LocalDB instance, as the connectors list them.
''' </summary>
Public Class InstanceInfo

    Public Sub New(ByVal name As String, ByVal version As Version)
        Me.Name = name
        Me.Version = version
    End Sub

    Public ReadOnly Property Name As String

    Public ReadOnly Property Version As Version

End Class
