' Pairs a radio button with an integer index through getter and setter methods that only store and
' return each value.
Imports System.Windows.Forms

Friend Class OptionSelection
    Private radio As RadioButton

    Private index As Integer

    Public Function GetRadioButton() As RadioButton
        Return radio
    End Function

    Public Sub SetRadioButton(ByVal value As RadioButton)
        radio = value
    End Sub

    Public Function GetIndex() As Integer
        Return index
    End Function

    Public Sub SetIndex(ByVal value As Integer)
        index = value
    End Sub

End Class
