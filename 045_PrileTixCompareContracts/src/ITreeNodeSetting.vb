''' <summary>
''' Format setting for a tree node label: format string and type, separator, order and alignment,
''' and it can be cloned.
''' </summary>
Public Interface ITreeNodeSetting

  Enum enAlignment
    left
    middle
    right
  End Enum

  Property NodeLabel As String
  Property IsSelected As Boolean
  Property NodeFormat As String
  Property FormatType As Type
  Property Separator As String
  Property Order As Integer
  Property Alignment As enAlignment
  Property NodeAlignment As String
  Function Clone() As ITreeNodeSetting

End Interface
