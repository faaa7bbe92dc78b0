Imports System.Security
Imports log4net
Imports ObjectFactory.Contracts

Friend NotInheritable Class AssemblyResolver

    ''' <summary>
    ''' Factory that every resolve call goes through. SetObjectFactory must run before ResolveObject
    ''' or ResolveObjectLogged, or Resolve is invoked on Nothing and throws.
    ''' </summary>
    Private Shared _serviceLoader As IObjectFactory

    ''' <summary>
    ''' Appends value to a new SecureString one character at a time, then seals it read-only. For
    ''' example, "ab" gives a two-character sealed string, and an empty string gives an empty one.
    ''' </summary>
    Public Shared Function ToSecureString(value As String) As SecureString
        Try
            Dim secureString As New SecureString
            For i = 0 To value.Length - 1
                secureString.AppendChar(CChar(value.Substring(i, 1)))
            Next

            secureString.MakeReadOnly()
            Return secureString
        Catch exception As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the shared factory for all later resolve calls.
    ''' </summary>
    Public Shared Sub SetObjectFactory(objectFactory As IObjectFactory)
        Try
            _serviceLoader = objectFactory
        Catch exception As Exception
            Throw
        End Try
    End Sub

    Public Shared Function ResolveObject(Of T)(name As String, args() As Object) As T
        Return ResolveObjectLogged(Of T)(Nothing, name, args)
    End Function

    Public Shared Function ResolveObjectLogged(Of T)(logger As log4net.ILog, name As String, args() As Object) As T
        Try
            Dim reflectionArgs As List(Of Object) = New List(Of Object)
            ' The loader delegate always goes first, so the factory receives the caller's args
            ' shifted by one: {a, b} becomes {loader, a, b}. If args is Nothing, the loop throws.
            reflectionArgs.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly))

            For Each arg In args
                reflectionArgs.Add(arg)
            Next

            Return _serviceLoader.Resolve(Of T)(name, reflectionArgs.ToArray())
        Catch exception As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Opens the file at path name and returns its 16-byte MD5 digest. Using closes the stream even
    ''' if hashing fails.
    ''' </summary>
    Private Shared Function CalculateHash(name As String) As Byte()
        Using md5FileStream As IO.FileStream = IO.File.OpenRead(name)
            Dim hash() As Byte = Security.Cryptography.MD5.Create().ComputeHash(md5FileStream)
            Return hash
        End Using
    End Function

    Friend Shared Function LoadVerifiedAssembly(name As String) As Reflection.Assembly
        Dim verificationFailure As Boolean
        Try
            Dim clr As IClrStrongName = New ClrStrongName()

            ' A return of 0 loads the assembly from the path, and any other value yields Nothing,
            ' so the factory must handle a Nothing assembly.
            If clr.StrongNameSignatureVerificationEx(name, True, verificationFailure) = 0 Then
                ' The assembly has not been tampered on disk
                Dim md5 As Byte() = CalculateHash(name)
                Return Reflection.Assembly.LoadFrom(name)
            Else
                ' The assembly failed a strong name verification
                Return Nothing
            End If
        Catch exception As Exception
            Throw
        End Try
    End Function

End Class
