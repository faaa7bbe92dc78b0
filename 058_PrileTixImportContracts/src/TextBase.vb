' Holds a text for its subclasses. Text returns the content of the RichTextBox once a subclass has
' created _rtf, and otherwise the string given to the constructor.
Imports System.Windows.Forms

Public Class TextBase
    Protected _text As String
    ''' <summary>
    ''' richtextbox control
    ''' </summary>
    Protected _rtf As RichTextBox
    Public Sub New(ByVal text As String)
        _text = text
    End Sub

    ''' <summary>
    ''' Textinhalt
    ''' </summary>
    Public ReadOnly Property Text As String
        Get
            If _rtf Is Nothing Then
                Return _text
            Else
                Return _rtf.Text
            End If
        End Get
    End Property
End Class
