''' <summary>
''' The load, save and reset methods of a settings object (011 Settings implements them under this
''' name).
''' </summary>
Public Interface IUserSettings
#Region "Methodes"
  Overloads Sub Load()
  Overloads Sub Save()
  Sub ResetToDefaults()
#End Region
End Interface

Public Interface ISettings
  Inherits IUserSettings

#Region "Properties"
  Property Encoding() As System.Text.Encoding
  Property ImportStructureRootName() As String
  ''' <summary>
  ''' The enum type is nested in IDocumentStructure, so that interface must be referenced wherever
  ''' settings are used.
  ''' </summary>
  Property StructureType() As PrileTix.Import.Contracts.IDocumentStructure.StructureType

#End Region

End Interface
