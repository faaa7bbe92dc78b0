''' <summary>
''' Edits text by line: ChangeLineText changes one indexed line from a start position, and Count and
''' Results report the whole.
''' </summary>
Public Interface ITextLines
#Region "Methodes"
  Function ChangeLineText(ByVal lineIndex As Integer, ByVal startPos As Integer, ByVal newText As String) As String
#End Region

#Region "Properties"
  ReadOnly Property Count() As Integer
  ReadOnly Property Results() As String
#End Region

End Interface
