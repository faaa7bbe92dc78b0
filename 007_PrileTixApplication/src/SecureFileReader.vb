Imports System.IO
Imports log4net
Imports Security.Contracts

Public NotInheritable Class SecureFileReader
    Implements IFileReader

#Region "Properties"

    Dim _log As ILog = LogManager.GetLogger("PrileTix.Alrotec.Plugin")

#End Region

#Region "Functions"

    ''' <summary>
    ''' Any failure in resolving, reading or decrypting is logged and yields an empty string, so
    ''' callers cannot tell it apart from an empty file.
    ''' </summary>
    Public Function ReadText(encryptFile As IO.FileInfo) As String Implements IFileReader.ReadText
        Try
            Dim securityService As ISecurity = Program.ObjectFactory.Resolve(Of ISecurity)("", New Object() {})
            Dim bytFileText = IO.File.ReadAllBytes(encryptFile.FullName)
            Dim bytDecryptedData As Byte() = securityService.DecryptData(bytFileText, "")
            Return securityService.GetString(bytDecryptedData)
        Catch ex As Exception
            _log.Error(ex)
        End Try
        Return String.Empty
    End Function

#End Region

End Class
