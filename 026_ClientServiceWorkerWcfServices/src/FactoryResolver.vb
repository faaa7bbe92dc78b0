Imports System.Reflection
Imports System.Security
Imports ObjectFactory.Contracts

Friend NotInheritable Class FactoryResolver
    '''<summary>Object factory instance used to resolve the requested types</summary>
    Private Shared _obt As IObjectFactory

    Public Shared Function ToSecureString(pwd As String) As SecureString
        Try
            Dim ss As SecureString = New SecureString()
            For x As Integer = 0 To pwd.Length - 1
                ss.AppendChar(pwd.Substring(x, 1))
            Next

            ss.MakeReadOnly()
            Return ss
        Catch
            Throw
        End Try
    End Function

    ''' <summary>Sets the object factory instance used to resolve the requested types.</summary>
    ''' <param name="factory">The object factory instance</param>
    Public Shared Sub SetObjectFactory(factory As IObjectFactory)
        Try
            _obt = factory
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>Gets an Object instance which is cast to the passed type.</summary>
    ''' <typeparam name="T">The type to cast the instance to.</typeparam>
    ''' <param name="objectName">Name of the type to cast the instance to.</param>
    ''' <returns>An object of either type T</returns>
    ''' <remarks>The instance will be returned ase an objectinstance or null if not successfull</remarks>
    Public Shared Function ResolveType(Of T)(objectName As String, arguments As Object()) As T
        Return ResolveWithLoaders(Of T)(Nothing, objectName, arguments)
    End Function

    ''' <summary>Gets an Object instance which is cast to the passed type.</summary>
    ''' <typeparam name="T">The type to cast the instance to.</typeparam>
    ''' <param name="log">The current Logger instance</param>
    ''' <param name="objectName">Name of the type to cast the instance to.</param>
    ''' <param name="arguments">Collection of arguments (Object[]) which need to be passed to the constructor of the object to instantiate</param>
    ''' <returns>An object of either type T</returns>
    ''' <remarks>The instance will be returned ase an objectinstance or null if not successfull</remarks>
    Public Shared Function ResolveWithLoaders(Of T)(log As log4net.ILog, objectName As String, arguments As Object()) As T
        Try

            Dim objs As List(Of Object) = New List(Of Object)
            objs.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly))
            For Each Item As Object In arguments
                objs.Add(Item)
            Next

            Return _obt.[Resolve](Of T)(objectName, objs.ToArray())
        Catch
            Throw
        End Try
    End Function

#Region "Private Functions"

    ''' <summary>
    ''' Creates an HashCode from a specific file
    ''' </summary>
    ''' <param name="fullPath"></param>
    ''' <returns></returns>
    Private Shared Function CreateHashCodeFromFile(fullPath As String) As Byte()
        Using inString As System.IO.FileStream = System.IO.File.OpenRead(fullPath)
            Return System.Security.Cryptography.MD5.Create().ComputeHash(inString)
        End Using
    End Function

    ''' <summary>
    ''' Checks if the assembly has a valid strong name and loads it
    ''' </summary>
    ''' <param name="asmPath"></param>
    Friend Shared Function LoadVerifiedAssembly(asmPath As String) As System.[Reflection].Assembly
        Try
            Dim strongNameSignatureVerified As Int32, verificationForced As Boolean
            Dim clrStrongName As IClrStrongName = New ClrStrongName()

            strongNameSignatureVerified = clrStrongName.StrongNameSignatureVerificationEx(asmPath, True, verificationForced)

            If strongNameSignatureVerified = 0 Then
                Dim hash() As Byte = CreateHashCodeFromFile(asmPath)
                Return System.Reflection.Assembly.LoadFrom(asmPath)
            End If
            Return Nothing
        Catch
            Throw
        End Try
    End Function

#End Region
End Class
