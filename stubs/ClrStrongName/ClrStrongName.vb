' Stand-in for the CLR strong-name COM service of Windows (coclass CLRStrongName, interface
' ICLRStrongName), which the program reaches through RuntimeEnvironment.GetRuntimeInterfaceAsObject
' and which Mono lacks. Called members only. The check stays in force: the signature of the file is
' verified for real against the public key in its manifest, through Mono.Security.StrongName.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace ObjectFactory.Contracts

    ''' <summary>The strong-name interface, as far as the loaders call it.</summary>
    <Guid("9FD93CCF-3280-4391-B3A9-96E1CDE77C8D")>
    Public Interface IClrStrongName
        ''' <summary>Returns 0 when the file carries a valid strong-name signature, else an error code.</summary>
        Function StrongNameSignatureVerificationEx(wszFilePath As String, fForceVerification As Boolean, ByRef pfWasVerified As Boolean) As Integer
    End Interface

    <Guid("B79B0ACD-F5CD-409b-B5A5-A16244610B92")>
    Public Class ClrStrongName
        Implements IClrStrongName

        Private Const E_FAIL As Integer = &H80004005

        ''' <summary>
        ''' Verifies the file against the public key of its own manifest. An unsigned or altered
        ''' file, or one that is no assembly, gives a non-zero result.
        ''' </summary>
        Public Function StrongNameSignatureVerificationEx(wszFilePath As String, fForceVerification As Boolean, ByRef pfWasVerified As Boolean) As Integer Implements IClrStrongName.StrongNameSignatureVerificationEx
            pfWasVerified = False
            Dim publicKey As Byte()
            Try
                publicKey = AssemblyName.GetAssemblyName(wszFilePath).GetPublicKey()
            Catch ex As Exception
                Return Marshal.GetHRForException(ex)
            End Try
            If publicKey Is Nothing OrElse publicKey.Length = 0 Then Return E_FAIL
            If Not New Mono.Security.StrongName(publicKey).Verify(wszFilePath) Then Return E_FAIL
            pfWasVerified = True
            Return 0
        End Function

    End Class

End Namespace
