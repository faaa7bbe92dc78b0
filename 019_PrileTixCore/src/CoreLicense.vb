' Exchanges licence requests with the server behind the core's TCP client: each public method
' logs, sends data with a fixed request code and returns the reply, turning send failures into an
' empty or Nothing result. Most requests send _clientFile, which StartApp loads from the legacy
' licence files together with both paths, or which the ClientFile setter assigns. Replies that
' change the installation are written back through the legacy licence files, and StartApp can stop
' the start with a StartException.
Option Compare Text
Option Explicit On

Imports log4net
Imports System.IO
Partial Public Class Core
    Partial Public Class CoreLicense
        Implements PrileTix.Contracts.ICore.ILicense


        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = LogManager.GetLogger(GetType(CoreLicense))

        Private _c As PrileTix.Contracts.ICore

        ''' <summary>
        ''' _clientFile holds the serialized installation content sent with most requests; StartApp
        ''' and the ClientFile setter fill it.
        ''' </summary>
        Private _clientFile, _productFile, _installationFile, _clientFilePath, _prodcutFilePath As String
        Private _installationID As Guid
        Private _regRequestType, _regNumber As String

        Public Sub New(ByVal core As PrileTix.Contracts.ICore)
            _c = core
        End Sub

        Private Sub InitPaths()
            Try
                _prodcutFilePath = System.IO.Path.Combine(_c.Dirs.Res.FullName, "licence.xml")

                If New FileInfo(_prodcutFilePath).Exists = False Then
                    If _log IsNot Nothing Then
                        _log.Error(String.Format("..licence.xml not found: {0}", _prodcutFilePath))
                    End If
                End If

                _clientFilePath = System.IO.Path.Combine(_c.Dirs.CommonDocuments.FullName, "installation.xml")
                Dim _foundClientFile As Boolean = New IO.FileInfo(_clientFilePath).Exists
                Return

            Catch ex As Exception
                _log.[Error](ex)
            End Try
            Return
        End Sub

        Private Function CopyDebugInstallation() As Boolean
            Try
                If Debugger.IsAttached Then
                    Dim target As String
                    Dim source As String = System.IO.Path.Combine(_c.Dirs.Res.FullName, "installation.xml")
                    target = System.IO.Path.Combine(_c.Dirs.CommonDocuments.FullName, "installation.xml")
                    File.Copy(source, target)
                    Return New FileInfo(target).Exists
                End If
            Catch ex As Exception
                _log.Debug(String.Format("", ex.Message))
            End Try
            Return False
        End Function

        Public Property ClientFile As String Implements Contracts.ICore.ILicense.ClientFile
            Get
                Return _clientFile
            End Get
            Set(ByVal value As String)
                ' Setting ClientFile registers it at once: a non-empty reply from RegisterUser
                ' replaces the legacy client content and is saved, while an empty or Nothing reply
                ' leaves both unchanged.
                _clientFile = value
                Dim resp As String = RegisterUser()
                If String.IsNullOrEmpty(resp) = False Then
                    _c.LicenceLegacy.LicenceFiles.ClientContent = resp
                    _c.LicenceLegacy.LicenceFiles.Save()
                End If
            End Set
        End Property

        Public Property ClientFilePath As String Implements Contracts.ICore.ILicense.ClientFilePath
            Get
                Return _clientFilePath
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public Property ProdcutFilePath As String Implements Contracts.ICore.ILicense.ProdcutFilePath
            Get
                Return _prodcutFilePath
            End Get
            Set(ByVal value As String)
                _prodcutFilePath = value
            End Set
        End Property

        Public Function SetDemo(ByVal Data As String) As String Implements Contracts.ICore.ILicense.SetDemo
            Throw New NotImplementedException()
        End Function

        Public Function HandeCriticalFunctionCall(ByVal data As String) As String Implements Contracts.ICore.ILicense.HandeCriticalFunctionCall
            Try
                _log.Debug("ChangeValidationKey - start")
                ' Request 6609 carries the caller's data rather than the client file; any send
                ' failure, including a Nothing IPClient, gives String.Empty.
                Dim result As String = ChangeValidationKeyPriv(data)
                _log.Debug("ChangeValidationKey - end")
                Return result
            Catch
                Throw
            End Try
        End Function

        Private Function ChangeValidationKeyPriv(ByVal data As String) As String
            Try
                Return _c.IPClient.SendRequest(6609, data)
            Catch
                Return String.Empty
            End Try
        End Function

        Public Function GetBindings(ByVal data As String) As String Implements Contracts.ICore.ILicense.GetBindings
            _log.Debug("GetBindings - start")
            Return GetBindingsPriv(data)
        End Function

        Private Function GetBindingsPriv(ByVal data As String) As String
            Try
                ' Sends the caller's data with code 6610; failures, including a Nothing IPClient,
                ' give String.Empty.
                Return _c.IPClient.SendRequest(6610, data)
            Catch
                Return String.Empty
            End Try
        End Function

        Public Function RegisterUser() As String Implements Contracts.ICore.ILicense.RegisterUser

            _log.Debug("RegisterUser - start")
            Return RegisterUserPriv()
        End Function

        Private Function RegisterUserPriv() As String
            Try
                ' String.Copy throws when _clientFile is Nothing; that and every send failure
                ' return Nothing here, while the other request methods return String.Empty.
                Dim data As String = String.Copy(_clientFile)
                data = _c.IPClient.SendRequest(6585, data)
                Return data
            Catch
                Return Nothing
            End Try
        End Function

        Public Function SendTestRequest() As String Implements Contracts.ICore.ILicense.SendTestRequest
            _log.Debug("SendTestRequest - start")
            Return SendTestRequestPriv()
        End Function

        Private Function SendTestRequestPriv() As String
            Try
                Dim data As String = String.Copy(_clientFile)

                ' The reply is also sent back as a one-way message with the same code, then
                ' returned.
                data = _c.IPClient.SendRequest(6596, data)
                _c.IPClient.SendMessage(6596, data)
                Return data
            Catch
                Return String.Empty
            End Try
        End Function


        Public Function StartApp() As String Implements Contracts.ICore.ILicense.StartApp
            _log.Debug("StartApp - start")
            Return StartAppPriv()
        End Function

        Private Function StartAppPriv() As String
            Try
                ' StartApp overwrites both paths and the client content from the legacy licence
                ' files before validating.
                _prodcutFilePath = _c.LicenceLegacy.LicenceFiles.ProductFilePath
                _clientFilePath = _c.LicenceLegacy.LicenceFiles.ClientFilePath
                _clientFile = _c.LicenceLegacy.LicenceFiles.ClientContent

                Return StartAppPriv1()
            Catch ex As StartException
                Throw
            Catch
                Return "Cannot start App!"
            End Try
        End Function


        Private Function StartAppPriv1() As String

            Try
                ' String.Copy throws when _clientFile is Nothing, which lands in the generic Catch
                ' and returns an empty string; a non-empty reply to request 6592 replaces the
                ' legacy client content.
                Dim data As String = String.Copy(_clientFile)

                '----- Produktvalidierung starten

                ' ----- Client-Nachricht versenden
                data = _c.IPClient.SendRequest(6592, data)

                ' ----- Client-Nachricht empfangen
                If data.Length > 0 Then
                    ' ----- eventuelle Ergaenzungsnachricht setzen
                    _c.LicenceLegacy.LicenceFiles.ClientContent = data

                    ' The check reads the installation just loaded from the reply; DirectCast
                    ' needs the files object to be a Core.LicenceFiles because ValidationKey is
                    ' Friend there.
                    If DirectCast(_c.LicenceLegacy.LicenceFiles, Core.LicenceFiles).ValidationKey("0") = "STOP" Then

                        Dim msg As String = _c.LicenceLegacy.LicenceFiles.ServerMsg()

                        If msg.Length = 0 Then
                            msg = [String].Format("", "")
                        End If

                        ' The message comes from the installationID key via ServerMsg, with a
                        ' formatted fallback when it is empty; both Catch blocks rethrow it up to
                        ' StartApp's caller.
                        Throw New StartException(msg)
                    End If
                End If
                Return data
            Catch ex As StartException
                Throw
            Catch eE As Exception
                _log.Debug("" + eE.Message)
                Return ("")
            End Try
        End Function


        Public Function EndApp() As Boolean Implements Contracts.ICore.ILicense.EndApp
            _log.Debug("EndAP - start")
            Return EndAppPriv()
        End Function

        Private Function EndAppPriv() As Boolean
            Try
                Dim data As String = String.Copy(_clientFile)

                ' A one-way message with code 6081; EndApp returns False whether it succeeds or
                ' fails.
                _c.IPClient.SendMessage(6081, data)
                Return False
            Catch ex As Exception
                'wird geschluckt und gibt FALSE zurück
                _log.Debug("" + ex.Message)
            End Try
            Return False
        End Function
    End Class
End Class
