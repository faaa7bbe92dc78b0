''' <summary>
''' Holds one text: ChangeText edits it from a start position and returns an Integer, Reset replaces
''' it, and Length and Results report it.
''' </summary>
Public Interface ITextFull

#Region "Methodes"
  Overloads Function ChangeText(ByVal startPos As Integer, ByVal newText As String) As Integer
#End Region

#Region "Properties"
  ReadOnly Property Length() As Integer
  ReadOnly Property Results() As String
#End Region

#Region "Konstruktoren"
  Overloads Sub Reset(ByVal newText As String)
#End Region

End Interface
