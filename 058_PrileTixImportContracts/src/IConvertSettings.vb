''' <summary>
''' setzt die geänderten Konvertierungseinstellungen am Exekutiven Objekt
''' </summary>
Public Interface IConvertSettings
    ''' <summary>
    ''' Both take no arguments; implementers must already hold the settings they apply.
    ''' </summary>
    Sub SetSettings()
    Sub DeleteSettings()
End Interface
