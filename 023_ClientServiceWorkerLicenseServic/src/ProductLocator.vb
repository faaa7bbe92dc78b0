''' <summary>
''' Locates the running program, whose Info gives the folder it was started from.
''' </summary>
Friend Module ProductLocator
    Friend Function GetCurrent() As Microsoft.VisualBasic.ApplicationServices.ApplicationBase
        Return My.Application
    End Function
End Module
