Imports PrileTix.Import.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports System.Text

''' <summary>
''' Holds the import settings behind ISettings: the text encoding, the import structure's root name
''' (defaulting to "GAEB") and the structure type, with IUserSettings load, reset and save entry
''' points. The object factory given at construction is kept for the instance's lifetime, and each
''' instance gets a log4net logger named after this class.
''' </summary>
Public Class Settings
    Implements ISettings

    ''' <summary>
    ''' The logger is looked up by the Settings type, so log4net configuration for that type's name
    ''' controls its output.
    ''' </summary>
    Private _log As ILog = LogManager.GetLogger(GetType(Settings))
    '================================================================================================

    Private _factory As IObjectFactory = Nothing
    '================================================================================================

    Public Sub New(ByVal factory As IObjectFactory)
        ' A Nothing factory is accepted and stored as is.
        _factory = factory
    End Sub
    '================================================================================================

    Public Sub Load() Implements IUserSettings.Load
        Try

        Catch
            ' A bare Throw rethrows the caught exception with its original stack trace.
            Throw

        End Try
    End Sub
    '================================================================================================

    Public Sub ResetToDefaults() Implements IUserSettings.ResetToDefaults
        Try

        Catch
            Throw

        End Try
    End Sub
    '================================================================================================

    Public Sub Save() Implements IUserSettings.Save
        Try

        Catch
            Throw

        End Try
    End Sub
    '================================================================================================
#Region "Properties"
    ''' <summary>
    ''' There is no default, so this stays Nothing until a caller assigns it.
    ''' </summary>
    Public Property Encoding As Encoding Implements ISettings.Encoding
    '================================================================================================

    Public Property ImportStructureRootName As String = "GAEB" Implements ISettings.ImportStructureRootName

    '================================================================================================

    Public Property StructureType As IDocumentStructure.StructureType Implements ISettings.StructureType

#End Region
End Class
