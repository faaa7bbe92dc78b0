''' <summary>
''' Contract for a type that hands out an IConversionOutput instance.
''' </summary>
Friend Interface IOutputProvider
    Function GetOutput() As IConversionOutput
End Interface
