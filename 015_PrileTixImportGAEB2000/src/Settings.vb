    '''<summary xml:lang="en">Contains the settings for GAEB 2000 files</summary>
    '''<summary xml:lang="de">Beinhaltet die Einstellungen für GAEB 2000 Dateien</summary>
Public Class Settings
	Inherits Contracts.SettingsBase


    ''' <summary>
    ''' Encoding is taken from a fixed code page when the object is created, and nothing in this
    ''' class reassigns it.
    ''' </summary>
    Private mobjEncoding As Text.Encoding = Text.Encoding.GetEncoding(850)

    Private mintStrukturType As PrileTix.Import.Contracts.IDocumentStructure.StructureType = Contracts.IDocumentStructure.StructureType.eUNDEFINED

    Public Sub New(ByVal factory As ObjectFactory.Contracts.IObjectFactory)
        MyBase.New(factory)
    End Sub

    ''' <summary>
    ''' Stores and returns the value unchanged, with no check, so it stays eUNDEFINED until a caller
    ''' sets it.
    ''' </summary>
    Public Overrides Property StructureType As Contracts.IDocumentStructure.StructureType
        Get
            Return mintStrukturType
        End Get
        Set
            mintStrukturType = Value
        End Set
    End Property
End Class
