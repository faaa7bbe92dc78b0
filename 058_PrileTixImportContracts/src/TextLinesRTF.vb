' RTF line editor. The markup is loaded into a RichTextBox, ChangeLineText overwrites characters
' of one line through the control's selection, and Results returns the updated markup.
' CalculateStartPos caches where the current line starts, so editing lines in ascending order, one
' after another, avoids summing all earlier lines on every call.
Imports System.Windows.Forms

Public Class TextLinesRTF
    Inherits TextBase
    Implements PrileTix.Import.Contracts.ITextLines

    Public Sub New(ByVal text As String)
        MyBase.New(text)
        _rtf = New System.Windows.Forms.RichTextBox
        _rtf.Rtf = text
    End Sub

    Private _CurrentLineNumber As Integer = -1
    Private _CurrentLineStartIndex As Integer

    ''' <summary>
    ''' berechnen
    ''' </summary>
    Private Function CalculateStartPos(ByVal lineIndex As Integer) As Integer

        If lineIndex = _CurrentLineNumber + 1 Then
            _CurrentLineNumber = lineIndex ' only when one line process forwarding
        Else
            _CurrentLineNumber = lineIndex
            _CurrentLineStartIndex = 0
            Dim allLines = _rtf.Lines
            ' Each earlier line adds its length plus one for the break, and Math.Min keeps an
            ' index past the last line from reading outside Lines. Example: lines "ab" and "cde"
            ' with index 2 give 3 + 4 = 7.
            For lineNumber = 0 To Math.Min(lineIndex, allLines.Length) - 1
                _CurrentLineStartIndex += (allLines(lineNumber).Length + 1) ' current line plus crlf
            Next
        End If

        Return _CurrentLineStartIndex
    End Function

    Public Function ChangeLineText(ByVal lineIndex As Integer,
                                   ByVal startPos As Integer,
                                   ByVal newText As String) As String Implements ITextLines.ChangeLineText

        _rtf.SelectionStart = CalculateStartPos(lineIndex) + startPos ' skip over lines before
        Dim length_Of_Line = _rtf.Lines(lineIndex).Length
        ' Cuts newText to the room left in the line: with a line length of 5 and startPos 3, "XYZ"
        ' becomes "XY".
        If newText.Length > length_Of_Line - startPos Then
            newText = newText.Substring(0, length_Of_Line - startPos)
        End If
        _rtf.SelectionLength = newText.Length
        _rtf.SelectedText = newText
        ' Moves the cached start past this line, so a following call for lineIndex + 1 takes the
        ' fast path.
        _CurrentLineStartIndex += (_rtf.Lines(lineIndex).Length + 1) ' current line plus crlf

        Return _rtf.Lines(lineIndex)
    End Function

    ''' <summary>
    ''' Anzahl Zeilen
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements ITextLines.Count
        Get
            Return _rtf.Lines.Count
        End Get
    End Property

    Public ReadOnly Property Results As String Implements PrileTix.Import.Contracts.ITextLines.Results
        Get
            Return _rtf.Rtf
        End Get
    End Property
End Class
