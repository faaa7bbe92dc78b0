''' <summary>
''' Declares an IList(Of T) that carries its own cursor. The cursor is moved relative to its place,
''' by index or by item, and Current and Pos read its state.
''' </summary>
Public Interface INavigationList(Of T)
    Inherits IList(Of T)

    Function MoveFirst() As T
    Function MovePrev() As T
    Function MoveNext() As T
    Function MoveLast() As T
    Function MoveTo(ByVal index As Integer) As T
    Function MoveTo(ByVal ListNode As T) As T
    Function Current() As T
    Function Pos() As Integer
    Function eol() As Boolean

End Interface
