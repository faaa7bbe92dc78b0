' RTF-backed ITextFull: the text is loaded into a RichTextBox, characters are overwritten through
' the control's selection, and Results returns the updated RTF markup, while Length counts the
' plain text shown by the control.
Imports System.Windows.Forms

Public Class TextFullRTF
    Inherits TextBase
    Implements PrileTix.Import.Contracts.ITextFull

Public Sub New(ByVal text As String)
   MyBase.New(text)
   _rtf = New RichTextBox
   ' Reset does the actual loading, so construction and later refills follow the same choice
   ' between RTF and plain text.
   Reset(text)
End Sub

Public Sub Reset(ByVal newText As String) Implements ITextFull.Reset
   ' Text that cannot be loaded as markup is loaded as plain text, so no earlier text is kept;
   ' the error is not reported to the caller.
   Try
       Select Case PrileTix.Import.Contracts.TextType.GetTypeOfText(newText)
           Case PrileTix.Import.Contracts.TextType.TextTypes.RTF
               _rtf.Rtf = newText
           Case Else
               _rtf.Text = newText
       End Select
   Catch
       _rtf.Text = newText
   End Try
End Sub

Public ReadOnly Property Length As Integer Implements ITextFull.Length
   Get
       Return Me.Text.Length
   End Get
End Property

''' <summary>
''' Works on the control's plain-text positions: each pass selects one character, skips it if it is
''' CR or LF, and otherwise replaces it with the next character of newText.
''' </summary>
Public Function ChangeText(ByVal startPos As Integer, ByVal newText As String) As Integer Implements PrileTix.Import.Contracts.ITextFull.ChangeText

   Dim currentPosition_Text = 0
   Dim newTextLength = newText.Length

   Do While currentPosition_Text < newTextLength
       _rtf.SelectionStart = startPos
       _rtf.SelectionLength = 1
       Select Case _rtf.SelectedText
           Case vbCr, vbLf
           Case Else
               _rtf.SelectedText = newText.Substring(currentPosition_Text, 1)
               currentPosition_Text += 1
       End Select

       startPos += 1
       If currentPosition_Text >= newTextLength Then Exit Do

   Loop
   ' Returns the position after the last character visited, counted in the control's plain text.
   Return startPos
End Function

Public ReadOnly Property Results As String Implements PrileTix.Import.Contracts.ITextFull.Results
   Get
       Return _rtf.Rtf
   End Get
End Property
End Class
