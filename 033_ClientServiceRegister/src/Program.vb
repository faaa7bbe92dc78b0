' Registers or unregisters an application with a locally running service over TCP. Main parses the
' switches, then GetPort finds the service's install folder and reads the port from its XML
' config. GetPort stores that config file in module state, and Main later uses it to locate the
' uninstaller. An empty reply to the request leads to an optional confirmation and then starts the
' uninstaller.
Imports System.IO
Module Program

    Private _ConfigFile As FileInfo = Nothing
    Private _Options As Options = Nothing
    Private _Port As Integer = Nothing

    Private Function GetPort() As Integer
        Try
            ' Tries the ProgramFiles folder first, then falls back to ProgramFilesX86.
            Dim appDir As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "ClientService"))
            If Not appDir.Exists Then
                appDir = New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "ClientService"))
            End If
            If appDir.Exists Then
                _ConfigFile = New FileInfo(Path.Combine(appDir.FullName, "ClientServiceCore.xml"))
                If _ConfigFile.Exists Then
                    Dim reader As ConfigReader.Contracts.IConfigReader = New ConfigReader.Reader(_ConfigFile)
                    ' A missing key yields "0", and an unparsable value leaves _Port at 0, so Main
                    ' then skips the connection.
                    Integer.TryParse(reader.GetValue("System", "ServicePort", "0"), _Port)
                End If
            End If
            Return _Port
        Catch ex As Exception
            Throw
        End Try
    End Function

    <STAThread>
    Sub Main(ByVal args As String())
        Try
            _Options = New Options
            If Not CommandLine.Parser.Default.ParseArguments(args, _Options) Then Return
            _Port = GetPort()
            ' Zero means no folder, no config or no valid port was found, so nothing is sent.
            If _Port > 0 Then
                Using _Client As New TCPIPConnector.Client
                    _Client.Connect(_Port, "", 0, -1)
                    ' The Boolean is joined as its text, so "-u -n App" sends "True:App".
                    Dim rc As String = _Client.SendRequest(0, _Options.UnReg & ":" & _Options.Name)
                    ' An empty or null reply is taken as the signal to offer uninstalling.
                    If String.IsNullOrEmpty(rc) Then
                        Dim confirmUninstall As Boolean = True
                        If Not _Options.Silent Then
                            confirmUninstall = MsgBox("ELVATOR LicenseService deinstallieren ?", vbOKCancel, "ELVATOR LicenseService") = MsgBoxResult.Ok
                        End If
                        If confirmUninstall Then
                            ' _ConfigFile is not Nothing here, because a positive port comes only
                            ' from GetPort after it found the config file.
                            Dim uninstaller As New FileInfo(Path.Combine(Path.GetDirectoryName(_ConfigFile.FullName), "Uninstall.exe"))
                            Dim info As New ProcessStartInfo
                            Dim uninstallProcess As New Process
                            info.FileName = uninstaller.FullName
                            info.UseShellExecute = True
                            info.WindowStyle = ProcessWindowStyle.Hidden
                            uninstallProcess.StartInfo = info
                            uninstallProcess.Start()
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            ' _Options is created before parsing, so it is set here even if parsing or the
            ' connection failed.
            If Not _Options.Silent Then MsgBox(ex.Message, vbCritical, "ClientService-Register")
        End Try
    End Sub

End Module
