' Extends List(Of T) with a cursor over its own items, where -1 means end of list or no current
' item. Every Move method sets _currentPosition and then returns Current, which gives Nothing at
' -1. MoveNext and MovePrev step off either end to -1, which IsEndOfList reports.
Imports NavigationList.Contracts

Public Class NavigationList(Of T)
    Inherits System.Collections.Generic.List(Of T)
    Implements INavigationList(Of T)

    Private _currentPosition As Integer = -1

    Public Sub New()
        _currentPosition = -1
    End Sub

    Public Function Current() As T Implements INavigationList(Of T).Current
        If _currentPosition >= 0 Then
            Return Me(_currentPosition)
        Else
            Return Nothing
        End If
    End Function

    Public Function IsEndOfList() As Boolean Implements INavigationList(Of T).eol
        Return _currentPosition = -1
    End Function

    Public Function MoveFirst() As T Implements INavigationList(Of T).MoveFirst
        If Me.Count > 0 Then
            _currentPosition = 0
        Else
            _currentPosition = -1
        End If
        Return Current()
    End Function

    Public Function MoveLast() As T Implements INavigationList(Of T).MoveLast
        If Me.Count > 0 Then
            _currentPosition = Count - 1
        Else
            _currentPosition = -1
        End If
        Return Current()
    End Function

    Public Function MoveNext() As T Implements INavigationList(Of T).MoveNext
        ' Stepping past the last item sets the cursor to -1, and the next MoveNext restarts at 0,
        ' so on a two-item list the positions go 0, 1, -1, 0.
        If _currentPosition < Count - 1 Then
            _currentPosition += 1
        Else
            _currentPosition = -1
        End If
        Return Current()
    End Function

    Public Function MovePrev() As T Implements INavigationList(Of T).MovePrev
        ' From 0 or -1 the cursor goes to -1, and further MovePrev calls leave it there.
        If _currentPosition > 0 Then
            _currentPosition -= 1
        Else
            _currentPosition = -1
        End If
        Return Current()
    End Function

    Public Function MoveTo(ByVal index As Integer) As T Implements INavigationList(Of T).MoveTo
        ' An invalid index returns Nothing and leaves the cursor where it was.
        If index >= 0 AndAlso index < Count Then
            _currentPosition = index
            Return Current()
        Else
            Return Nothing
        End If
    End Function

    Public Function MoveTo(ByVal ListNode As T) As T Implements INavigationList(Of T).MoveTo
        Try
            ' IndexOf gives -1 when the item is absent, which puts the cursor at end of list and
            ' makes Current return Nothing.
            _currentPosition = IndexOf(ListNode)
            Return Current()
        Catch
            Throw
        End Try
    End Function

    Public Function Pos() As Integer Implements INavigationList(Of T).Pos
        Return _currentPosition
    End Function

    ''' <summary>
    ''' Resets the cursor, also when the call is made through INavigationList.
    ''' </summary>
    Public Shadows Sub Clear() Implements ICollection(Of T).Clear
        MyBase.Clear()
        ' Resetting the cursor to -1 after the items are gone keeps Current from indexing the
        ' emptied list.
        _currentPosition = -1
    End Sub

End Class
