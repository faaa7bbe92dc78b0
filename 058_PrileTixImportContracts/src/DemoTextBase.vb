''' <summary>
''' Holds the overwrite text, which defaults to "*** DEMO-VERSION ***". The setter ignores empty
''' strings, so the text can never become empty.
''' </summary>
Public Class DemoTextBase
    Protected Const DEMO_TEXT As String = "*** DEMO-VERSION ***"
    Private _demoText As String = DEMO_TEXT
    Public Property DemoText As String
        Get
            Return _demoText
        End Get
        Set(value As String)
            If (value.Length = 0) Then
                Return
            End If
            _demoText = value
        End Set
    End Property
End Class
