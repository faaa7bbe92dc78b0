' Pairs a list of keys with a list of messages as one entry. Constructors either adopt the given
' lists or deep-copy every Key and Msg through their clone methods. clone always takes the copying
' path, so the copy shares no list or item with its source.
Imports System.Collections.Generic

Public Class LangDBElement
    Public Sub New(ByVal KeyList As List(Of Key), ByVal MsgList As List(Of Msg))
        Me.New(KeyList, MsgList, True)
    End Sub

    Public Sub New(ByVal KeyList As List(Of Key), ByVal MsgList As List(Of Msg), ByVal NoClone As Boolean)
        ' With NoClone set, the caller's lists are kept by reference, so edits on either side show
        ' in both. The two-argument constructor chooses this path.
        If NoClone Then
            Me._KeyList = KeyList
            Me._MsgList = MsgList
        Else
            ' The copying path throws if either list is Nothing or any item's text is Nothing.
            Me._KeyList = New List(Of Key)
            Me._MsgList = New List(Of Msg)
            For Each keyItem As Key In KeyList
                Me._KeyList.Add(keyItem.clone())
            Next
            For Each msgItem As Msg In MsgList
                Me._MsgList.Add(msgItem.clone())
            Next
        End If
    End Sub

    Public Sub New()
        Me._KeyList = New List(Of Key)
        Me._MsgList = New List(Of Msg)
    End Sub

    Private _KeyList As List(Of Key) = New List(Of Key)

    Private _MsgList As List(Of Msg) = New List(Of Msg)

    Public Property KeyList As List(Of Key)
        Get
            Return Me._KeyList
        End Get
        Set(ByVal value As List(Of Key))
            Me._KeyList = value
        End Set
    End Property

    Public Property MsgList As List(Of Msg)
        Get
            Return Me._MsgList
        End Get
        Set(ByVal value As List(Of Msg))
            Me._MsgList = value
        End Set
    End Property

    Public Function clone() As LangDBElement
        Return New LangDBElement(Me._KeyList, Me._MsgList, False)
    End Function

End Class
