Imports ObjectFactory.Contracts
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.IO
Imports log4net

''' <summary>
''' Holds one factory shared by every caller. SetResolver must run before Resolve, or Resolve fails
''' on a Nothing factory.
''' </summary>
Friend NotInheritable Class ComponentHost

#Region "Variables"

    Private Shared m_ObjectFactory As ObjectFactory.Contracts.IObjectFactory
#End Region

#Region "Constructor"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Helper Method for VB.Net Projects to Create the GenericParameter for ScipeObject
    ''' </summary>
    ''' <param name="value">String for the GenericParameter</param>
    ''' <returns>SecureString for ScipeObject</returns>
    ''' <remarks>copy of Method in MainHelper.vb Project PrileTix to avoid dependency cycle</remarks>
    Public Shared Function ToSecureString(ByVal value As String) As SecureString
        Try
            Dim result As SecureString = New SecureString()

            ' A Nothing value throws here. An empty string gives an empty read-only SecureString.
            For index As Integer = 0 To value.Length - 1
                result.AppendChar(CType(value.Substring(index, 1), Char))
            Next
            ' After this call, AppendChar on the result throws, so callers get a value they cannot
            ' extend.
            result.MakeReadOnly()
            Return result
        Catch
            Throw
        End Try
    End Function

    '' <summary>
    '' Sets the object factory to provide objects to use
    '' </summary>
    '' <param name="objectFactory">The object factory</param>
    Public Shared Sub SetResolver(ByVal objectFactory As IObjectFactory)
        Try

            m_ObjectFactory = objectFactory

        Catch
            Throw
        End Try
    End Sub

    '' <summary>
    '' Resolves an object that implements the provided contract.
    '' </summary>
    '' <typeparam name="T">The contract type to resolve</typeparam>
    '' <param name="context">The logger to use.</param>
    '' <param name="moduleName">An optional module for filtering the object which should be resolved.</param>    
    '' <param name="scopeObjects">Optional parameter to provide additional objects to the reflection chain</param>
    '' <returns>The best matching instance that can be resolved based on the provided filters</returns>
    ''' <exception cref="ObjectFactory.Contracts.UnresolvableDependencyException">Throws this exception if the contract cannot be resolved based on the provided filters.</exception>
    '' <exception cref="ObjectFactory.Contracts.AmbiguousDependencyException">Throws this exception if to many instance that fit the filters can be resolved, so the framework is not able to decide which instance to return.</exception>
    Public Shared Function Resolve(Of T)(ByVal context As ILog, ByVal moduleName As String, ByVal scopeObjects As Object()) As T
        Try

            Dim objects As List(Of Object) = New List(Of Object)()
            ' The verifying loader always goes first in the array, ahead of the caller's objects.
            ' A Nothing scopeObjects throws in the loop below.
            objects.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly))

            For Each scopeObject As Object In scopeObjects
                objects.Add(scopeObject)
            Next

            Return m_ObjectFactory.Resolve(Of T)(moduleName, objects.ToArray())

        Catch
            Throw
        End Try
    End Function

    '' <summary>
    '' Used for Calculation of File Checksum
    '' </summary>
    Private Shared Function ComputeFileHash(ByVal path As String) As Byte()
        Try

            Using stream As FileStream = File.OpenRead(path)
                ' This hashes the whole file content. LoadFrom below receives that hash and is
                ' told it is MD5.
                Return MD5.Create().ComputeHash(stream)
            End Using


        Catch
            Throw
        End Try
    End Function

    '' <summary>
    '' Used as Handler for IObjectFactory.Resolve(Of T)
    '' </summary>
    Friend Shared Function LoadVerifiedAssembly(ByVal path As String) As Assembly
        Try
            Dim wasVerified As Boolean

            ' The strong-name service (stubs/ClrStrongName) verifies the signature for real.
            Dim strongName As IClrStrongName = New ClrStrongName


            ' Passing True forces verification of the signature in the file at path.
            Dim verificationResult As Integer = strongName.StrongNameSignatureVerificationEx(path, True, wasVerified)

            ' Only a zero result leads to loading. Any other result returns Nothing instead of
            ' throwing.
            If verificationResult = 0 Then
                Dim hash As Byte() = ComputeFileHash(path)

                Return Assembly.LoadFrom(path, hash, Configuration.Assemblies.AssemblyHashAlgorithm.MD5)
            Else
                Return Nothing
            End If

        Catch
            Throw
        End Try
    End Function

#End Region

End Class
