''' <summary>
''' Splits plain text at CrLf into lines and overwrites characters within one line without changing
''' that line's length. ChangeLineText cuts newText to the room between startPos and the line end,
''' removes that many characters, inserts the replacement and stores the line back. For example,
''' line "abcdef" with startPos 4 and "XYZ" keeps "XY" and gives "abcdXY". Results joins the lines
''' with CrLf again, so a lone CR or LF stays inside its line.
''' </summary>
Public Class TextLinesANSI
    Inherits TextBase
    Implements PrileTix.Import.Contracts.ITextLines

    Private _lines() As String
    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Dim Seperator() As String = {vbCrLf}
        _lines = text.Split(Seperator, System.StringSplitOptions.None)
    End Sub

    Public Function ChangeLineText(ByVal lineIndex As Integer,
                                   ByVal startPos As Integer,
                                   ByVal newText As String) As String Implements ITextLines.ChangeLineText
        Dim sbLine As New System.Text.StringBuilder(_lines(lineIndex))

        Dim moechte_einsetzten_anzahl_von_zeichen = newText.Length
        Dim ersetzenText = newText
        Dim einsetzemoeglichzeichenanzahl_ausgehend_startPos = sbLine.Length - startPos
        If einsetzemoeglichzeichenanzahl_ausgehend_startPos < moechte_einsetzten_anzahl_von_zeichen Then
            Dim cutat = einsetzemoeglichzeichenanzahl_ausgehend_startPos
            ersetzenText = ersetzenText.Substring(0, cutat)
        End If
        sbLine.Remove(startPos, ersetzenText.Length)
        sbLine.Insert(startPos, ersetzenText)
        ' wieder zurückschreiben ist nicht korrekt, kein copy by reference
        _lines(lineIndex) = sbLine.ToString
        Return _lines(lineIndex)
    End Function

    ''' <summary>
    ''' Anzahl Zeilen
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements ITextLines.Count
        Get
            Return _lines.Count
        End Get
    End Property

    Public ReadOnly Property Results As String Implements PrileTix.Import.Contracts.ITextLines.Results
        Get
            Return String.Join(vbCrLf, _lines)
        End Get
    End Property
End Class
