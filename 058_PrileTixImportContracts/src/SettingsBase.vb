' Base for ISettings implementations. It stores the factory, an Encoding and the import structure
' root name, while subclasses supply StructureType. The root name defaults to Import and is the
' name ImportBase passes when it resolves its document structure.
Imports System.Text

Public MustInherit Class SettingsBase
    Implements ISettings

    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PrileTix.Import.Contracts.SettingsBase))
    Private _factory As ObjectFactory.Contracts.IObjectFactory = Nothing

    Public MustOverride Property StructureType As IDocumentStructure.StructureType Implements ISettings.StructureType
    Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory)
        MyBase.New()
        _factory = factory
    End Sub
    Public Sub Load() Implements ISettings.Load
        Try
        Catch
            Throw
        End Try
    End Sub
    Public Sub ResetToDefaults() Implements ISettings.ResetToDefaults
        Try
        Catch
            Throw
        End Try
    End Sub

    Public Sub Save() Implements ISettings.Save
        Try
        Catch
            Throw
        End Try
    End Sub
    Public Property Encoding As Encoding Implements ISettings.Encoding

    ''' <summary>
    ''' Used as the root name until a caller sets ImportStructureRootName.
    ''' </summary>
    Private _importstructureroot As String = "Import"

    Public Property ImportStructureRootName As String Implements ISettings.ImportStructureRootName
        Get
            Return _importstructureroot
        End Get
        Set
            _importstructureroot = Value
        End Set
    End Property
End Class
