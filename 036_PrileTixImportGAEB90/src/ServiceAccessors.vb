''' <summary>
''' The project and settings information that GAEB90's debug dump path reads (missing from the
''' repo): the running assembly's name and the application's folder.
''' </summary>
Friend Module ServiceAccessors
    Friend Function GetProjectState() As System.Reflection.AssemblyName
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName()
    End Function

    Friend Function GetImportSettings() As Microsoft.VisualBasic.ApplicationServices.ApplicationBase
        Return My.Application
    End Function
End Module
