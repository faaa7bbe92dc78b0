' Keeps a cursor over an IList(Of T) supplied by the caller and moves it, returning the item under
' the cursor after each move. Every Move method updates _Position first and then calls
' CurrentItem, which gives Nothing at -1 and otherwise indexes the list. The list is held by
' reference, so changes the caller makes to it are seen here. The constructor and the List setter
' both reject Nothing, and each starts the cursor on the first item when there is one.
Imports NavigationList.Contracts

Public Class ListNavigator(Of T)
    Implements IListNavigator(Of T), IDisposable
    Private _List As IList(Of T) = Nothing
    ''' <summary>
    ''' -1 means there is no current item; valid values run from 0 to Count - 1.
    ''' </summary>
    Private _Position As Integer = -1

    Public Sub New(ByVal list As IList(Of T))
        Try
            If list IsNot Nothing Then
                _List = list
                ' An empty list leaves the cursor at -1, so CurrentItem returns Nothing until a
                ' Move call lands on an item.
                If _List.Count > 0 Then
                    _Position = 0
                End If
            Else
                Throw New ArgumentException(Message:="ListNavigator: NewList cannot be null.")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Property List As IList(Of T) Implements IListNavigator(Of T).List
        Get
            Return _List
        End Get
        Set(ByVal value As IList(Of T))
            Try
                If value IsNot Nothing Then
                    _List = value
                    ' Replacing the list resets the cursor through MoveFirst, so an old position
                    ' is never used to index the new list.
                    MoveFirst()
                Else
                    Throw New ArgumentException(Message:="ListNavigator: NewList cannot be null.")
                End If
            Catch ex As Exception
                Throw
            End Try
        End Set
    End Property

    Public ReadOnly Property Position As Integer Implements IListNavigator(Of T).Position
        Get
            Return _Position
        End Get
    End Property

    Public Function CurrentItem() As T Implements IListNavigator(Of T).CurrentItem
        Dim returnValue As T = Nothing

        ' Only the lower bound is checked here, because the Move methods keep _Position below
        ' Count at the time they run.
        If Position >= 0 Then
            returnValue = _List(Position)
        End If

        Return returnValue
    End Function

    Public Function MoveFirst() As T Implements IListNavigator(Of T).MoveFirst
        If _List.Count > 0 Then
            _Position = 0
        Else
            _Position = -1
        End If

        Return CurrentItem()
    End Function

    Public Function MovePrev() As T Implements IListNavigator(Of T).MovePrev
        ' The cursor stops at the first item instead of wrapping, and it also stays at -1 if it is
        ' already there.
        If Position > 0 Then
            _Position -= 1
        End If

        Return CurrentItem()
    End Function

    Public Function MoveNext() As T Implements IListNavigator(Of T).MoveNext
        ' On a three-item list, a cursor at -1 moves to 0 because -1 < 2, while a cursor at 2
        ' stays on the last item.
        If Position < (_List.Count - 1) Then
            _Position += 1
        End If

        Return CurrentItem()
    End Function

    Public Function MoveLast() As T Implements IListNavigator(Of T).MoveLast
        If _List.Count > 0 Then
            _Position = _List.Count - 1
        Else
            _Position = -1
        End If

        Return CurrentItem()
    End Function

    Public Function MoveTo(ByVal position As Integer) As T Implements IListNavigator(Of T).MoveTo
        ' An out-of-range index clears the cursor to -1 instead of leaving it where it was, so
        ' MoveTo(5) on a three-item list returns Nothing.
        If position >= 0 And position < _List.Count Then
            _Position = position
        Else
            _Position = -1
        End If

        Return CurrentItem()
    End Function

    Public Function MoveTo(ByVal predicate As Func(Of T, Boolean)) As T Implements IListNavigator(Of T).MoveTo
        Try
            ' Take(1) ends the scan at the first item in list order that the predicate accepts.
            Dim matches As List(Of T) = (From p As T In _List
                             Where predicate(p) Select p).Take(1).ToList()
            Dim item As T = matches.FirstOrDefault()

            If matches.Count > 0 Then
                ' The position comes from IndexOf, which finds the first list element equal to the
                ' matched item.
                Dim foundIndex As Integer = _List.IndexOf(item)
                _Position = foundIndex
            Else
                _Position = -1
                Return Nothing
            End If

            Return item
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' dispose managed state (managed objects).
                _List = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)

        System.GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
