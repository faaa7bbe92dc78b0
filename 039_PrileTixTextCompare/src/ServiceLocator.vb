Imports log4net
Imports System.Security
Imports System.Reflection
Imports ObjectFactory.Contracts
Imports PrileTix.TextCompare.Contracts

''' <summary>
''' SetFactory must run before Resolve or ResolveWithLog, since both use the shared factory
''' directly.
''' </summary>
Friend NotInheritable Class ServiceLocator

    ''' <summary>
    ''' One factory shared by all callers; each SetFactory call replaces it.
    ''' </summary>
    Private Shared _Factory As IObjectFactory

    Public Shared Function ToSecureString(ByVal Value As String) As SecureString

        Try
            Dim Ret As New SecureString
            ' An empty Value yields an empty read-only SecureString; Nothing fails at Value.Length
            ' with NullReferenceException.
            For i = 0 To Value.Length - 1
                Ret.AppendChar(Value.Substring(i, 1))
            Next
            ' After this, any further AppendChar on the result throws.
            Ret.MakeReadOnly()
            Return Ret
        Catch
            Throw
        End Try
    End Function

    Public Shared Sub SetFactory(value As IObjectFactory)
        Try
            _Factory = value
        Catch
            Throw
        End Try
    End Sub

    Public Shared Function Resolve(Of T)(ByVal Contract As String, ByVal Param() As Object) As T
        ' Same as ResolveWithLog with Nothing for the log.
        Return ResolveWithLog(Of T)(Nothing, Contract, Param)
    End Function

    Public Shared Function ResolveWithLog(Of T)(ByVal Log As ILog, ByVal Contract As String, ByVal Param() As Object) As T
        Try


            ' The loader delegate always goes first, then the caller's values in order, so Param
            ' {a, b} reaches the factory as {loader, a, b}; Param as Nothing fails in the loop.
            Dim ListParams As New List(Of Object)

            'Add AssemblyLoader to Paramslist
            ListParams.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly))

            For Each Para In Param
                ListParams.Add(Para)
            Next

            Dim Ret = _Factory.Resolve(Of T)(Contract, ListParams.ToArray)


            Return Ret
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Passed to the factory as its AssemblyLoader; Name is used as a file path both for the
    ''' strong-name call and for Assembly.LoadFrom.
    ''' </summary>
    Friend Shared Function LoadVerifiedAssembly(Name As String) As Assembly
        Try

            Dim StrongName = New ObjectFactory.Contracts.ClrStrongName
            StrongName.StrongNameSignatureVerificationEx(Name, True, False)
            Return Assembly.LoadFrom(Name)
        Catch
            Throw
        End Try

    End Function

End Class
