''' <summary>
''' Declares a cursor over an assignable IList(Of T). It exposes a read-only Position, and each
''' move, whether relative, by index or by predicate, returns an item of type T.
''' </summary>
Public Interface IListNavigator(Of T)
    Property List As IList(Of T)
    ReadOnly Property Position As Integer

    Function CurrentItem() As T
    Function MoveFirst() As T
    Function MovePrev() As T
    Function MoveNext() As T
    Function MoveLast() As T
    Function MoveTo(ByVal position As Integer) As T
    Function MoveTo(ByVal predicate As Func(Of T, Boolean)) As T
End Interface
