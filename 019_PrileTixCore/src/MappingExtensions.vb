''' <summary>
''' Holds a plugin's description and its GUI, optional and loaded flags; the plugin loader attaches
''' one to each factory mapping as its Tag.
''' </summary>
Public Class MappingExtensions
    Implements Contracts.IMappingExtensions

    Public Property Description As String Implements Contracts.IMappingExtensions.Description
    Public Property HasGUI As Boolean Implements Contracts.IMappingExtensions.HasGUI
    ''' <summary>
    ''' The loader sets this False when it attaches the object, and True only after the plugin
    ''' resolves without an exception.
    ''' </summary>
    Public Property IsLoaded As Boolean Implements Contracts.IMappingExtensions.IsLoaded
    Public Property IsOptional As Boolean Implements Contracts.IMappingExtensions.IsOptional
End Class
