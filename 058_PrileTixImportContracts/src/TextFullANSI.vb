' Plain-text ITextFull that overwrites characters of a stored string in place, keeping both its
' length and its line breaks; Results returns the edited string.
Imports System.Text

Public Class TextFullANSI
    Inherits TextBase
    Implements PrileTix.Import.Contracts.ITextFull

    Public Sub New(ByVal text As String)
        MyBase.New(text)
    End Sub
    ''' <summary>
    ''' textinhalt neu setzen
    ''' </summary>
    ''' <param name="newText"></param>
    Public Sub Reset(newText As String) Implements ITextFull.Reset
        _text = newText
    End Sub

    Public ReadOnly Property Length As Integer Implements ITextFull.Length
        Get
            Return _text.Length
        End Get
    End Property

    ''' <summary>
    ''' Overwrites one character per position from startPos on, skipping CR and LF so line breaks
    ''' stay where they are, and stops at the end of the text or of newText; the return value is the
    ''' position after the last step. Example: "ab" CrLf "cd" with startPos 1 and "XYZ" writes X at
    ''' 1, skips 2 and 3, writes Y at 4 and Z at 5, and returns 6; any further characters of newText
    ''' would be dropped.
    ''' </summary>
    Public Function ChangeText(ByVal startPos As Integer, ByVal newText As String) As Integer Implements PrileTix.Import.Contracts.ITextFull.ChangeText
        Dim sbtext As New StringBuilder(_text)
        Dim currentPosition_Text = 0
        Dim newTextLength = newText.Length
        Do While startPos < sbtext.Length AndAlso currentPosition_Text < newTextLength
            Select Case sbtext(startPos)
                Case ControlChars.Cr, ControlChars.Lf
                Case Else
                    sbtext(startPos) = newText.Substring(currentPosition_Text, 1)
                    currentPosition_Text += 1
            End Select

            startPos += 1
        Loop


        _text = sbtext.ToString()
        Return startPos
    End Function

    Public ReadOnly Property Results As String Implements PrileTix.Import.Contracts.ITextFull.Results
        Get
            Return _text
        End Get
    End Property
End Class
