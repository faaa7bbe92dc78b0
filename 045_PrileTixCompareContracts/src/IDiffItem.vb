''' <summary>
''' Marks a span by its Integer start position and its length.
''' </summary>
Public Interface IDiffItem
  Property Pos() As Integer
  Property Length() As Integer
End Interface
