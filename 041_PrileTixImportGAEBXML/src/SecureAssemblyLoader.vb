' Resolves services through an object factory and hands it a loader that loads an assembly only
' when its strong-name check returns 0. SetObjectFactory must run before ResolveService, because
' the factory is kept in one shared field used by all callers. LoadStrongNamedAssembly reaches the
' factory as a delegate and pins each load to an MD5 hash of the file. ToSecureString is a
' standalone conversion helper.
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Configuration.Assemblies

Imports ObjectFactory.Contracts
Imports log4net

Friend NotInheritable Class SecureAssemblyLoader
    Private Shared _objectFactory As IObjectFactory

#Region "Helper functions and subs"

    Public Shared Function ToSecureString(value As String) As SecureString
        Try
            Dim str As New SecureString()

            ' Characters are appended one at a time. An empty string gives an empty read-only
            ' SecureString, and Nothing throws on value.Length.
            For i As Integer = 0 To value.Length - 1
                str.AppendChar(CChar(value.Substring(i, 1)))
            Next
            str.MakeReadOnly()
            Return str
        Catch
            Throw
        End Try
    End Function

    Public Shared Sub SetObjectFactory(ObjectFactory As IObjectFactory)
        Try
            _objectFactory = ObjectFactory
        Catch
            Throw
        End Try
    End Sub

    Public Shared Function ResolveService(Of T)(log As ILog, resolveString As String, ByVal args As Object()) As T
        Dim ret As T

        Try
            Dim resolveArgs As New List(Of Object)

            ' The loader delegate always goes first, so the factory sees it at index 0 and the
            ' caller's args shifted up by one. args must not be Nothing, because For Each would
            ' throw.
            resolveArgs.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadStrongNamedAssembly))
            For Each arg As Object In args
                resolveArgs.Add(arg)
            Next
            ret = _objectFactory.Resolve(Of T)(resolveString, resolveArgs.ToArray)
        Catch
            Throw
        End Try
        Return ret
    End Function

    Private Shared Function GetMd5Hash(filename As String) As Byte()
        ' The Using block closes the file once the whole stream has been hashed.
        Using stream As FileStream = File.OpenRead(filename)
            Return MD5.Create().ComputeHash(stream)
        End Using
    End Function

    Friend Shared Function LoadStrongNamedAssembly(filename As String) As Assembly
        Dim signatureVerificationResultCode As Integer
        Dim bypassed As Boolean
        Dim ret As Assembly

        Try
            ' The strong-name service (stubs/ClrStrongName) verifies the signature for real.
            Dim ver As IClrStrongName = New ClrStrongName
            signatureVerificationResultCode = ver.StrongNameSignatureVerificationEx(filename, True, bypassed)
            ' Any nonzero result skips loading and returns Nothing instead of throwing, so callers
            ' must check for Nothing.
            If (signatureVerificationResultCode = 0) Then
                Dim md5Hash As Byte() = GetMd5Hash(filename)

                ret = System.Reflection.Assembly.LoadFrom(filename, md5Hash, AssemblyHashAlgorithm.MD5)
            Else
                ret = Nothing
            End If
        Catch
            Throw
        End Try
        Return ret
    End Function

#End Region
End Class
