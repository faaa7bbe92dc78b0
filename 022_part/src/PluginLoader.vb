Imports System.Configuration
Imports System.Runtime.InteropServices
Imports log4net
Imports ObjectFactory.Contracts

Friend NotInheritable Class PluginLoader

    Private Shared _resolver As IObjectFactory

    Public Shared Function ToSecureString(value As String) As System.Security.SecureString
        Try
            Dim secure As New System.Security.SecureString()
            For index As Integer = 0 To value.Length - 1
                secure.AppendChar(CChar(value.Substring(index, 1)))
            Next
            secure.MakeReadOnly()
            Return secure
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets Object Factory
    ''' </summary>
    ''' <param name="resolver">Value of IOjectFactory</param>
    Public Shared Sub SetObjectFactory(resolver As IObjectFactory)
        Try
            ' if object factory is being initialized just once by application,
            ' then it should be prepared to accept association from new assembly
            _resolver = resolver


        Catch
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Resolves association from Catalog
    ''' </summary>
    ''' <param name="assemblyQualifiedName">Assembly qualified name (separator used: ',')</param>
    Public Shared Function ResolveObject(Of T)(assemblyQualifiedName As String, parameters As [Object]()) As T
        Return ResolveWithLoader(Of T)(Nothing, assemblyQualifiedName, parameters)
    End Function

    ''' <summary>
    ''' Resolves association from Catalog
    ''' </summary>
    ''' <typeparam name="T">Association Type</typeparam>
    ''' <param name="log4netLogger">log4net.ILog</param>
    ''' <param name="assemblyQualifiedName">Assembly qualified name (separator used: ',')</param>
    ''' <remarks>Instantiates object from assembly <paramref name="assemblyQualifiedName"/></remarks>
    ''' <returns>Object of type specified at <typeparamref name="T" /></returns>
    Public Shared Function ResolveWithLoader(Of T)(log4netLogger As ILog, assemblyQualifiedName As String, parameters As [Object]()) As T
        Try

            Dim paramList = New List(Of Object)()
            paramList.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly))
            For Each param As [Object] In parameters
                paramList.Add(param)
            Next

            ' Resolve Object based on AssembyQualified name
            Return _resolver.Resolve(Of T)(assemblyQualifiedName, paramList.ToArray())
        Catch
            Throw
        End Try
    End Function

    Private Shared Function GetChecksum(filename As String) As Byte()
        Using stream = System.IO.File.OpenRead(filename)
            Return (System.Security.Cryptography.MD5.Create().ComputeHash(stream))
        End Using
    End Function

    ''' <summary>
    ''' Loads assembly provided by Object Factory
    ''' </summary>
    ''' <param name="filePath">Assembly to be loaded</param>
    ''' <returns>Assembly object</returns>
    Friend Shared Function LoadVerifiedAssembly(filePath As String) As System.Reflection.Assembly
        Try
            ' It is expected that factory should make sure
            ' loaded assembly meet security expectations
            ' before loading.
            Dim iStrongName As IClrStrongName = New ClrStrongName()

            'Verify The Signature Of .NET
            Dim verified As Boolean
            If iStrongName.StrongNameSignatureVerificationEx(filePath, True, verified) = 0 Then
                ' Get Check Sum Of Plugin
                Dim checkSum = GetChecksum(filePath)
                Return Reflection.Assembly.LoadFrom(filePath, checkSum,
                                                    System.Configuration.Assemblies.AssemblyHashAlgorithm.MD5)
            Else
                Return Nothing
            End If
        Catch
            Throw
        End Try
    End Function
End Class
