''' <summary>
''' Exposes a settable Seed and Percent and a parameterless Boolean InRange check.
''' </summary>
Public Interface IRandomizer

#Region "Properties"
  Property Seed() As Integer
  Property Percent() As Integer
#End Region

#Region "Methodes"
  Overloads Function InRange() As Boolean
#End Region

End Interface
