Imports ObjectFactory.Contracts

''' <summary>
''' Creates the worker's components by their container key from the factory the core hands in.
''' </summary>
Friend NotInheritable Class ComponentResolver
    Private Shared _Factory As IObjectFactory

    Friend Shared Sub Initialize(factory As IObjectFactory)
        _Factory = factory
    End Sub

    ''' <summary>Throws when the key cannot be resolved.</summary>
    Friend Shared Function CreateObject(Of T)(name As String, arguments As Object()) As T
        Return _Factory.Resolve(Of T)(name, arguments)
    End Function

    ''' <summary>Logs a key that cannot be resolved to log and gives Nothing.</summary>
    Friend Shared Function CreateObject(Of T)(log As log4net.ILog, name As String, arguments As Object()) As T
        Try
            Return CreateObject(Of T)(name, arguments)
        Catch ex As Exception
            log.Error("Component '" & name & "' could not be created: " & ex.Message, ex)
            Return Nothing
        End Try
    End Function
End Class
