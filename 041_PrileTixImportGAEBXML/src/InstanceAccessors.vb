''' <summary>
''' The instance information that GAEBXML's debug dump reads (missing from the repo): the running
''' assembly's name.
''' </summary>
Friend Module InstanceAccessors
    Friend Function GetAeInstance() As System.Reflection.AssemblyName
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName()
    End Function
End Module
