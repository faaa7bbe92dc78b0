' Keeps one shared object factory and resolves named objects through it, handing the factory an
' assembly loader that loads a file only after its strong-name signature check succeeds.
' SetObjectFactory must run before Resolve, since Resolve calls the shared factory directly.
' ToSecureString separately converts plain text to a read-only SecureString.
Option Compare Text

Imports System.Configuration.Assemblies
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports log4net
Imports ObjectFactory.Contracts

Friend NotInheritable Class ServiceLocator

#Region "Fields"
    Private Shared m_objFactory As IObjectFactory
#End Region

#Region "Methods"
    Public Shared Function ToSecureString(pstrValue As String) As SecureString
        Try
            Dim objSecure As New SecureString()

            ' Each character is appended in order, so "ab" yields a two-character string; an empty
            ' input gives an empty one, and Nothing throws on Length.
            For intIndex As Integer = 0 To pstrValue.Length - 1
                objSecure.AppendChar(CChar(pstrValue.Substring(intIndex, 1)))
            Next

            objSecure.MakeReadOnly()

            Return objSecure
        Catch
            Throw
        End Try
    End Function

    Public Shared Sub SetObjectFactory(objFactory As IObjectFactory)
        Try
            m_objFactory = objFactory
        Catch
            Throw
        End Try
    End Sub

    Public Shared Function Resolve(Of T)(objLog As ILog, strName As String, ParamArray cargs() As Object) As T
        Try
            Dim lstArgs As New List(Of Object)
            ' The loader delegate is always the first argument, ahead of the caller's arguments in
            ' their given order.
            lstArgs.Add(New IObjectFactory.AssemblyLoader(AddressOf LoadVerifiedAssembly))

            For Each objArg As Object In cargs
                lstArgs.Add(objArg)
            Next

            Return m_objFactory.Resolve(Of T)(strName, lstArgs.ToArray())
        Catch
            Throw
        End Try
    End Function

    Private Shared Function ComputeFileHash(strPath As String) As Byte()
        Using objStream As FileStream = File.OpenRead(strPath)
            Return MD5.Create().ComputeHash(objStream)
        End Using
    End Function

    Friend Shared Function LoadVerifiedAssembly(strPath As String) As Assembly
        Dim bolWasVerified As Boolean
        Try
            Dim objStrongName As IClrStrongName
            Dim intResult As Integer
            Dim arrHash As Byte()

            objStrongName = New ClrStrongName()
            intResult = objStrongName.StrongNameSignatureVerificationEx(strPath, True, bolWasVerified)

            ' Only a zero result from the verification call loads the assembly; any other result
            ' returns Nothing instead of throwing.
            If intResult = 0 Then
                arrHash = ComputeFileHash(strPath)
                Return Assembly.LoadFrom(strPath)
            End If

            Return Nothing
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
