' File helpers for Core: one finds the first existing path in a list, the other reads an encoded
' file by sending its path over the core's TCP client, Base64-decoding the reply and decrypting it
' with the core's security service. Failures are logged at debug level and turn into an empty
' string.
Option Compare Text

Imports System
Imports System.Text
Imports System.IO
Imports log4net

Partial Public Class Core
    Partial Public Class CoreFiles
        Implements PrileTix.Contracts.ICore.IFiles

        Private _core As PrileTix.Contracts.ICore = Nothing
        Private _log As ILog = LogManager.GetLogger("Core")

        Public Sub New(ByVal core As PrileTix.Contracts.ICore)
            _core = core
        End Sub

        Public Function FindFirstExistingFile(ByVal files() As String) As String Implements PrileTix.Contracts.ICore.IFiles.FindFirstExistingFile
            Return FirstExistingFile(files)
        End Function

        ''' <summary>
        ''' Checks the paths in order and returns the first that exists; no hit, an empty array or a
        ''' Nothing array gives String.Empty, the last because the exception is swallowed.
        ''' </summary>
        Public Shared Function FirstExistingFile(ByVal files() As String) As String
            Try
                For Each fileName As String In files
                    If File.Exists(fileName) Then
                        Return fileName
                    End If
                Next
            Catch ex As Exception
                'wird geschluckt und geht weiter zum String.Empty
            End Try

            Return String.Empty
        End Function

        Public Function ReadEncodedFile(ByVal encodedFile As FileInfo) As String Implements PrileTix.Contracts.ICore.IFiles.ReadEncodedFile
            Try
                Return ReadEncodedFilePriv(encodedFile)
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return String.Empty
        End Function

        Private Function ReadEncodedFilePriv(ByVal file As FileInfo) As String
            If file Is Nothing Then Return String.Empty

            Const sFunktionsname As String = "ReadEncodedFile"
            Dim sc = _core.Security
            Try
                Dim NodeClient As TCPIPConnector.Contracts.IClient = _core.IPClient
                Dim Ergebnis As String
                Dim ErgList As String
                Dim sPath As String
                Dim aOriginalValue() As Byte
                Dim BinErgebnis() As Byte

                ' The full path is Base64-encoded from its bytes in the system default code page
                ' before being sent with request code 5520.
                sPath = Base64Encode(file.FullName)
                ErgList = NodeClient.SendRequest(5520, sPath)
                ' A reply starting with TCPIP_ERROR counts as failure; otherwise it is decoded,
                ' decrypted together with the constant function name and converted to a string. A
                ' Nothing IPClient raises an exception that also ends in String.Empty.
                If ErgList.StartsWith("TCPIP_ERROR") = False Then
                    aOriginalValue = Convert.FromBase64String(ErgList)
                    BinErgebnis = sc.DecryptData(aOriginalValue, sFunktionsname)
                    Return sc.GetString(BinErgebnis)
                End If
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return String.Empty
        End Function

        Private Function ReadEncodedFilePriv(ByVal encoded As String) As String
            Try
                Dim enc As System.Text.Encoding = System.Text.Encoding.Default
                Return enc.GetString(Convert.FromBase64String(encoded))
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return String.Empty
        End Function

        Private Function Base64Encode(ByVal text As String) As String
            Try
                Dim enc As System.Text.Encoding = System.Text.Encoding.Default
                Return Convert.ToBase64String(enc.GetBytes(text))
            Catch ex As Exception
                _log.Debug(ex)
            End Try
            Return String.Empty
        End Function
    End Class
End Class
