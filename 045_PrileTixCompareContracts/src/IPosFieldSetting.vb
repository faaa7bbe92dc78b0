''' <summary>
''' Compare setting for one field: selection, name, threshold, type, weight and conformity, and it
''' can be cloned.
''' </summary>
Public Interface IPosFieldSetting
  Enum enFieldType
    ''' <summary>
    ''' Values count from Precise = 0 to BuchstabenkreisL = 9.
    ''' </summary>
    Precise
    OZ
    Fuzzy
    Normal
    Str
    Int
    IntStr
    Text
    Verborgen
    BuchstabenkreisL
  End Enum

  Property SelectedField As Boolean
  Property FieldName As String
  Property FieldThreshold As Double
  Property FieldType As enFieldType
  Property WeightFactor As Integer
  Property Conformity As Double
  Function Clone() As IPosFieldSetting
End Interface
