' Extends a list node with position data: sync value, field list, category, trial flag and text.
' Clone returns an ILVPos.
Imports UIControls.Contracts

Public Interface ILVPos
  Inherits IListNode

  Property SyncFieldValue As String
  Property Art As String
  Property OZ As String
  Property PosFieldList As IList(Of ILVPosField)
  Property PosType As ISettings.enPosCategory
  Property Trial As Boolean
  Property PosText As String
  Function Clone() As ILVPos

End Interface
