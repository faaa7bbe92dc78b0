''' <summary>
''' Adds cursor movement, a current item and end and start checks to IList.
''' </summary>
Public Interface IExList
  Inherits System.Collections.IList

  Sub MoveFirst()
  Sub MovePrev()
  Sub MoveNext()
  Sub MoveLast()

  Function CurrentItem() As Object

  Function EOL() As Boolean
  Function [BOL]() As Boolean
End Interface
