''' <summary>
''' Descriptive data for an extension: a description plus the optional and GUI flags also found in
''' PluginExtensions, and IsLoaded.
''' </summary>
Public Interface IMappingExtensions


    Property Description As String
    Property IsOptional As Boolean
    Property HasGUI As Boolean
    Property IsLoaded As Boolean

End Interface
