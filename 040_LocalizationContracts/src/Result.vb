''' <summary>
''' Extends LangDBElement with a Conformity score that stays NaN unless one is given. Its
''' constructors deep-copy the source element's lists. Text returns the first message's text, or an
''' empty string when there are no messages, and it ignores assignments. clone copies both the lists
''' and the score.
''' </summary>
Public Class Result
    Inherits LangDBElement
    Public Sub New(ByVal DBElem As LangDBElement, ByVal Conformity As Double)
        MyBase.New(DBElem.KeyList, DBElem.MsgList, False)
        Me._Conformity = Conformity
    End Sub

    Public Sub New(ByVal DBElem As LangDBElement)
        MyBase.New(DBElem.KeyList, DBElem.MsgList, False)
    End Sub

    Public Sub New()
    End Sub

    Private _Conformity As Double = Double.NaN

    Public Property Conformity As Double
        Get
            Return Me._Conformity
        End Get
        Set(ByVal value As Double)
            Me._Conformity = value
        End Set
    End Property

    Public Property Text As String
        Get
            If (MyBase.MsgList.Count > 0) Then
                Return MyBase.MsgList(0).Msg
            End If

            Return String.Empty
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Function clone() As Result
        Return New Result(Me, Me._Conformity)
    End Function

End Class
