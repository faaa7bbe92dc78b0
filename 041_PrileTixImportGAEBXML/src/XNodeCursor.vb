' Pairs an XML node with a numeric position so callers can step through nodes while counting them.
' The node and the position are set independently, and GetElement returns Nothing when the current
' node is not an element.
Imports System.Xml.Linq

Friend NotInheritable Class XNodeCursor

    Private _node As XNode
    Private _position As Long

    Public Sub New(node As XNode)
        ' The field still holds its default of 0 here, so every new cursor starts at position 0.
        SetPosition(_position)
        SetNode(node)
    End Sub

    Public Function GetNode() As XNode
        Return _node
    End Function

    Public Sub SetNode(node As XNode)
        _node = node
    End Sub

    Public Function GetPosition() As Long
        Return _position
    End Function

    Public Sub SetPosition(position As Long)
        _position = position
    End Sub

    ''' <summary>
    ''' The increment happens before the return, so the first call on a new cursor returns 1.
    ''' </summary>
    Public Function Advance() As Long
        _position += 1
        Return GetPosition()
    End Function

    Public Function GetElement() As XElement
        Return TryCast(GetNode(), XElement)
    End Function
End Class
