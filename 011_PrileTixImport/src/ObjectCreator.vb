Imports log4net
Imports ObjectFactory.Contracts

''' <summary>
''' Creates the plug-in's objects through the factory handed to the plug-in (missing from the repo;
''' written from its callers in Import). A failure is logged to the caller's log and passed on.
''' </summary>
Public NotInheritable Class ObjectCreator
    Private Shared _factory As IObjectFactory

    Public Shared Sub SetFactory(factory As IObjectFactory)
        _factory = factory
    End Sub

    Public Shared Function GetInstance(Of T)(log As ILog, key As String, ParamArray params() As Object) As T
        Try
            Return _factory.Resolve(Of T)(key, params)
        Catch ex As Exception
            log.Error(String.Format("{0}: {1}", key, ex.Message))
            Throw
        End Try
    End Function
End Class
