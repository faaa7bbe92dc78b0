' Display state of one tree node: parent link and order, colors, icon index, label, font,
' selection and level.
Imports System.Drawing

Public Interface ITreeNodeItem

  Enum enColor
    Green
    Red
    Yellow
    Black
  End Enum

  Property ParentId As Integer
  Property ParentOrder As Integer
  Property BackgroundColor As Color
  Property NodeIcon As Integer
  Property NodeLabel As String
  Property NodeFont As Font
  Property IsSelected As Boolean
  Property Level As Integer

End Interface
