' Declares a list of positions tied to FileName, with a root node and full, trial and non-trial
' node lists. Its progress events pass cancel ByRef, so a handler can set it.
Imports UIControls.Contracts

Public Interface ILV
  ''' <summary>
  ''' LV and LV_Left equal Left (1); OZ and LV_Right equal Right (2).
  ''' </summary>
  Enum enTextView
    Left = 1
    Right
    LV = Left
    OZ = Right
    LV_Left = Left
    LV_Right = Right
  End Enum

  Event StartProgress(sender As Object, count As Integer)
  Event SuccProgress(sender As Object, ByRef cancel As Boolean)
  Event ClearProgress()

  Sub LoadPosList()

  Property FileName As String
  Property LVTextType As IText.enTextType
  Property PosList As IList(Of IListNode)
  Property NotTrialList As IList(Of IListNode)
  Property TrialList As IList(Of IListNode)

  Function RootNode() As IListNode
End Interface
