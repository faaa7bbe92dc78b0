''' <summary>
''' Contract for a conversion result that reports readiness, returns itself and resets.
''' </summary>
Friend Interface IConversionOutput
    Function IsReady() As Boolean
    Function GetResult() As Object
    Sub Reset()
End Interface
