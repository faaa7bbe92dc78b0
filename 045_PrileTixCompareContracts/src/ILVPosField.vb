''' <summary>
''' One field of a position: content, position id, threshold, type, combined text.
''' </summary>
Public Interface ILVPosField
  Property Content() As String
  Property PosId() As Integer
  Property Threshold() As Double
  Property FieldType() As IPosFieldSetting.enFieldType
  Property CombinedText() As String
End Interface
