' Stand-in for the event arguments of the FastTree controls (namespace FastTree): the node events of
' FastTree and the item events of FastList. Called members only.
Imports System.Drawing

Namespace FastTree

    Public Class NodeEventArgs
        Inherits EventArgs
        Public Sub New(node As Object)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As Object
    End Class

    Public Class BoolNodeEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object, result As Boolean)
            MyBase.New(node)
            Me.Result = result
        End Sub
        Public Property Result As Boolean
    End Class

    Public Class IntNodeEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object, result As Integer)
            MyBase.New(node)
            Me.Result = result
        End Sub
        Public Property Result As Integer
    End Class

    Public Class StringNodeEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object)
            MyBase.New(node)
        End Sub
        Public Property Result As String
    End Class

    Public Class ColorNodeEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object, result As Color)
            MyBase.New(node)
            Me.Result = result
        End Sub
        Public Property Result As Color
    End Class

    Public Class ImageNodeEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object)
            MyBase.New(node)
        End Sub
        Public Property Result As Image
    End Class

    Public Class NodeChildrenNeededEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object)
            MyBase.New(node)
        End Sub
        Public Property Children As IEnumerable
    End Class

    Public Class NodeCheckedStateChangedEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object, checked As Boolean)
            MyBase.New(node)
            Me.Checked = checked
        End Sub
        Public ReadOnly Property Checked As Boolean
    End Class

    Public Class NodeSelectedStateChangedEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object, selected As Boolean)
            MyBase.New(node)
            Me.Selected = selected
        End Sub
        Public ReadOnly Property Selected As Boolean
    End Class

    Public Class NodeExpandedStateChangedEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object, expanded As Boolean)
            MyBase.New(node)
            Me.Expanded = expanded
        End Sub
        Public ReadOnly Property Expanded As Boolean
    End Class

    Public Class NodeDragEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As Object)
            MyBase.New(node)
        End Sub
    End Class

    Public Class ItemEventArgs
        Inherits EventArgs
        Public Sub New(itemIndex As Integer)
            Me.ItemIndex = itemIndex
        End Sub
        Public ReadOnly Property ItemIndex As Integer
    End Class

    Public Class BoolItemEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer, result As Boolean)
            MyBase.New(itemIndex)
            Me.Result = result
        End Sub
        Public Property Result As Boolean
    End Class

    Public Class IntItemEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer, result As Integer)
            MyBase.New(itemIndex)
            Me.Result = result
        End Sub
        Public Property Result As Integer
    End Class

    Public Class StringItemEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer)
            MyBase.New(itemIndex)
        End Sub
        Public Property Result As String
    End Class

    Public Class ColorItemEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer, result As Color)
            MyBase.New(itemIndex)
            Me.Result = result
        End Sub
        Public Property Result As Color
    End Class

    Public Class ImageItemEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer)
            MyBase.New(itemIndex)
        End Sub
        Public Property Result As Image
    End Class

    Public Class ItemCheckedStateChangedEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer, checked As Boolean)
            MyBase.New(itemIndex)
            Me.Checked = checked
        End Sub
        Public ReadOnly Property Checked As Boolean
    End Class

    Public Class ItemSelectedStateChangedEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer, selected As Boolean)
            MyBase.New(itemIndex)
            Me.Selected = selected
        End Sub
        Public ReadOnly Property Selected As Boolean
    End Class

    Public Class ItemExpandedStateChangedEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer, expanded As Boolean)
            MyBase.New(itemIndex)
            Me.Expanded = expanded
        End Sub
        Public ReadOnly Property Expanded As Boolean
    End Class

    Public Class ItemDragEventArgs
        Inherits ItemEventArgs
        Public Sub New(itemIndex As Integer)
            MyBase.New(itemIndex)
        End Sub
    End Class

End Namespace
