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
    ' The names the importer (011) returns and the text compare (039) reads.
    Successful = OK
    NoObject = UnknownFormat
    Unknown = UnknownFormat
    ErrorCreate = UnexpectedError
    Failed = UnexpectedError
    isGaebOrXML
    FileNotFound
End Enum
