Imports System.Reflection
Imports log4net
Imports ObjectFactory.Contracts

''' <summary>
''' The container calls of the service: the factory it hands on, resolving by key, and loading the
''' factory assembly.
''' </summary>
Friend Module FactoryAccess

    ''' <summary>Makes the factory the one that Resolve reads from.</summary>
    Friend Sub SetFactory(factory As IObjectFactory)
        ObjectFactory.Factory.CurrentFactory(factory)
    End Sub

    Friend Function Resolve(Of T)(key As String, args() As Object) As T
        Return ObjectFactory.Factory.GetObject(Of T)(key, args)
    End Function

    ''' <summary>Logs a failed resolve on log before it is passed on.</summary>
    Friend Function Resolve(Of T)(log As ILog, key As String, args() As Object) As T
        Return ObjectFactory.Factory.GetObject(Of T)(log, key, args)
    End Function

    Friend Function LoadAssemblyFrom(path As String) As Assembly
        Return Assembly.LoadFrom(path)
    End Function

End Module
