''' <summary>
''' Pairs a left and a right Integer id with a Double conformity value.
''' </summary>
Public Interface IComparedPos
  Property IdLeft() As Integer
  Property IdRight() As Integer
  Property Conformity() As Double
End Interface
