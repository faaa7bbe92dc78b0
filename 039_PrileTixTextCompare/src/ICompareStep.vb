''' <summary>
''' Declares an assembly-internal contract requiring a single parameterless Finish method.
''' </summary>
Friend Interface ICompareStep

    Sub Finish()

End Interface
