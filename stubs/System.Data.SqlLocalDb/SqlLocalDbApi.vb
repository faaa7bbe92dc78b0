' Stand-in for the SQL Server LocalDB host as the System.Data.SqlLocalDb API manages it (not served;
' LocalDB is a Windows-only host that these machines lack): the members that 028 SqlConnectorLocalDb
' calls. Called members only. A machine without LocalDB has no instances and no versions; whatever
' would change or start an instance fails, as it does where LocalDB is not installed.
Namespace System.Data.SqlLocalDb

    ''' <summary>What is known of one LocalDB instance.</summary>
    Public Interface ISqlLocalDbInstanceInfo
        ReadOnly Property LocalDbVersion As Version
    End Interface

    ''' <summary>The LocalDB host of this machine: none is installed.</summary>
    Public NotInheritable Class SqlLocalDbApi

        Private Const NotInstalled As String = "SQL Server LocalDB is not installed on this machine."

        Private Sub New()
        End Sub

        ''' <summary>The names of the instances on this machine: none.</summary>
        Public Shared Function GetInstanceNames() As IList(Of String)
            Return New List(Of String)()
        End Function

        ''' <summary>Installed LocalDB versions: none.</summary>
        Public Shared ReadOnly Property Versions As IList(Of String)
            Get
                Return New List(Of String)()
            End Get
        End Property

        ''' <summary>The newest installed LocalDB version: none is installed.</summary>
        Public Shared ReadOnly Property LatestVersion As String
            Get
                Throw New InvalidOperationException(NotInstalled)
            End Get
        End Property

        Public Shared ReadOnly Property DefaultInstanceName As String
            Get
                Throw New InvalidOperationException(NotInstalled)
            End Get
        End Property

        Public Shared Function GetInstanceInfo(instanceName As String) As ISqlLocalDbInstanceInfo
            Throw New InvalidOperationException(NotInstalled)
        End Function

        Public Shared Sub CreateInstance(instanceName As String, version As String)
            Throw New InvalidOperationException(NotInstalled)
        End Sub

        Public Shared Sub StartInstance(instanceName As String)
            Throw New InvalidOperationException(NotInstalled)
        End Sub

        Public Shared Sub StopInstance(instanceName As String)
            Throw New InvalidOperationException(NotInstalled)
        End Sub

        Public Shared Sub DeleteInstance(instanceName As String)
            Throw New InvalidOperationException(NotInstalled)
        End Sub

        Public Shared Sub DeleteUserInstances()
            Throw New InvalidOperationException(NotInstalled)
        End Sub

    End Class

End Namespace
