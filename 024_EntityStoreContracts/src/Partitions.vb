''' <summary>
''' Names shared by the entity stores.
''' </summary>
Public Module Partitions

    ''' <summary>
    ''' Joins a root partition and a partition below it, as in "root.sub".
    ''' </summary>
    Public Const partitionSeparator As String = "."

End Module
