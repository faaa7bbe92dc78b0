''' <summary>
''' The program's own objects under the names the files call them by: the application (its Info),
''' the forms and the computer (its Keyboard), as VB's My gives them.
''' </summary>
Friend Module ApplicationHost

    Friend Function GetApplicationInfo() As My.MyApplication
        Return My.Application
    End Function

    Friend Function GetForms() As My.MyProject.MyForms
        Return My.Forms
    End Function

    Friend Function GetSettings() As Microsoft.VisualBasic.Devices.Computer
        Return My.Computer
    End Function

End Module

Namespace My
    Partial Friend Module MyProject
        Partial Friend NotInheritable Class MyForms
            ''' <summary>The splash, which closes itself once DurationVisibleInfo (ms) has passed.</summary>
            Friend Function GetTimeoutDialog() As SplashForm2
                Return DirectCast(Program.InitTracer, SplashForm2)
            End Function
        End Class
    End Module
End Namespace
