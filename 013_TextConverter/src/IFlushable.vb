''' <summary>
''' Contract for a type that exposes a single Flush operation.
''' </summary>
Friend Interface IFlushable
    Sub Flush()
End Interface
