''' <summary>
''' Tatsächlich erreichbare Ergebnisse des Versuchs den Import anzulegen
''' </summary>
Public Enum CreateImportResult
    ''' <summary>
    ''' Only OK makes ImportObject usable, per the Create contract in IImport.
    ''' </summary>
    OK
    NotImplemented
    UnknownFormat
    UnexpectedError
End Enum
