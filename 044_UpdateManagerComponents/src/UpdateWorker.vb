Imports System.Diagnostics

''' <summary>
''' Контроллер обновления.
''' </summary>
Public Class UpdateWorker

    ''' <summary>
    ''' Run install the product.
    ''' </summary>
    Public Shared Function Start(commands As CommandBuilder) As Integer

        Try

            Dim updater As Process
            ' The file name comes quoted; Process quotes it itself (Mono finds no file with the quotes).
            Dim updaterInfo As New ProcessStartInfo(commands.FileName().Trim(Chr(34)), commands.ToString())

            ' RedirectStandardOutput requires UseShellExecute to be False.
            updaterInfo.UseShellExecute = False
            updaterInfo.RedirectStandardOutput = True
            updaterInfo.WindowStyle = ProcessWindowStyle.Normal

            updater = Process.Start(updaterInfo)
            Using updater
                updater.StandardOutput.ReadToEnd()
                ' Blocks the caller until the installer exits, then returns its exit code
                ' unchanged.
                updater.WaitForExit()

                Return updater.ExitCode
            End Using

        Catch exc As Exception

            Throw

        End Try

    End Function

End Class
