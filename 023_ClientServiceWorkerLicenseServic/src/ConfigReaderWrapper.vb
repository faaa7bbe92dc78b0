''' <summary>
''' Holds the reader of the worker's own configuration file (container key "Ini").
''' </summary>
Friend Class ConfigReaderWrapper
    Private ReadOnly _Reader As ConfigReader.Contracts.IConfigReader

    Friend Sub New(reader As ConfigReader.Contracts.IConfigReader)
        _Reader = reader
    End Sub
End Class
