Imports log4net
Imports ObjectFactory.Contracts

''' <summary>
''' The resolver Core calls: Resolve(factory) hands the factory over, and Resolve(Of T) resolves a
''' key through it with the strong-name loader of PluginLoader put in front of the arguments.
''' </summary>
Friend NotInheritable Class ObjectResolver

    Public Shared Sub Resolve(factory As IObjectFactory)
        PluginLoader.SetObjectFactory(factory)
    End Sub

    Public Shared Function Resolve(Of T)(log As ILog, key As String, ParamArray args() As Object) As T
        Return PluginLoader.ResolveWithLoader(Of T)(log, key, args)
    End Function

End Class
