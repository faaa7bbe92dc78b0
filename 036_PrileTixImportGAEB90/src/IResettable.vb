''' <summary>
''' Declares one parameterless Reset operation for implementing types to provide.
''' </summary>
Friend Interface IResettable

    Sub Reset()

End Interface
