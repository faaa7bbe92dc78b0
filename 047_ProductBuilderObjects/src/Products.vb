' Wraps a non-generic IList so it can serve as the IProducts collection of IProduct items, and
' passes every call straight to _InnerList. Nothing in the class assigns _InnerList, so it has to
' be set before any member is used; otherwise each call fails with a NullReferenceException.
Imports ProductBuilder.Contracts

Public Class Products
    Implements IProducts

    ''' <summary>
    ''' Holds the items as Object, and typed access converts them on the way out.
    ''' </summary>
    Protected _InnerList As IList

    Public Sub Add(item As IProduct) Implements IProducts.Add
        _InnerList.Add(item)
    End Sub

    Public Sub Clear() Implements IProducts.Clear
        _InnerList.Clear()
    End Sub

    Public Function Contains(item As IProduct) As Boolean Implements IProducts.Contains
        Return _InnerList.Contains(item)
    End Function

    Public Sub CopyTo(array() As IProduct, arrayIndex As Integer) Implements IProducts.CopyTo
        _InnerList.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count As Integer Implements IProducts.Count
        Get
            Return _InnerList.Count
        End Get
    End Property

    ''' <summary>
    ''' Reports False whatever the inner list allows.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean Implements IProducts.IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Membership is checked first, so an absent item returns False without calling Remove. A
    ''' NotSupportedException from a read-only or fixed-size inner list also returns False.
    ''' </summary>
    Public Function Remove(item As IProduct) As Boolean Implements IProducts.Remove
        If _InnerList.Contains(item) Then
            Try
                _InnerList.Remove(item)
                Return True
            Catch ex As NotSupportedException
                Return False
            End Try
        End If
        Return False
    End Function

    Public Function GetEnumerator() As IEnumerator(Of IProduct) Implements IProducts.GetEnumerator
        ' Cast converts lazily, so an element that is not an IProduct throws InvalidCastException
        ' only when enumeration reaches it.
        Return _InnerList.Cast(Of IProduct)().GetEnumerator
    End Function

    Public Function IndexOf(item As IProduct) As Integer Implements IProducts.IndexOf
        Return _InnerList.IndexOf(item)
    End Function

    Public Sub Insert(index As Integer, item As IProduct) Implements IProducts.Insert
        _InnerList.Insert(index, item)
    End Sub

    Default Public Property Item(index As Integer) As IProduct Implements IProducts.Item
        Get
            ' The Object taken from the inner list is converted to IProduct implicitly on return.
            Return _InnerList(index)
        End Get
        Set(value As IProduct)
            _InnerList(index) = value
        End Set
    End Property

    Public Sub RemoveAt(index As Integer) Implements IProducts.RemoveAt
        _InnerList.RemoveAt(index)
    End Sub

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _InnerList.GetEnumerator
    End Function

End Class
