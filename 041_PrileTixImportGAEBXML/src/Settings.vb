' Import settings object; StructureType is a plain stored value that starts as gaebXML31. GAEBXML
' reads it in its constructor as its format name and security label.
Imports PrileTix.Import.Contracts
Imports ObjectFactory.Contracts

Public Class Settings : Inherits SettingsBase

    Private _Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Settings))
    Sub New(ByVal factory As IObjectFactory)
        MyBase.New(factory)
        _Log.Debug(StringTable.GetString(-1602949577))
    End Sub

    Dim myStructureType As IDocumentStructure.StructureType = IDocumentStructure.StructureType.gaebXML31

    Public Overrides Property StructureType As IDocumentStructure.StructureType
        Get
            Return myStructureType
        End Get
        Set(ByVal value As IDocumentStructure.StructureType)
            myStructureType = value
        End Set
    End Property

End Class
