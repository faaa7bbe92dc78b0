''' <summary>
''' Contract for a unit of work that is run by one parameterless Execute call.
''' </summary>
Friend Interface IWorker
    Sub Execute()
End Interface
