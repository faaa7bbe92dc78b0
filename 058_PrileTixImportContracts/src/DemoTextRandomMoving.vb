Public Class DemoTextRandomMoving
    Inherits DemoTextBase
    Implements IDemoText

    Private ReadOnly _randomizer As IRandomizer
    Private _TextFullFactory As TextFullFactory = Nothing

    Public Sub New(randomizer As IRandomizer)
        _randomizer = randomizer
        _TextFullFactory = New TextFullFactory
    End Sub

    Public Function Make(ByVal text As String) As String Implements IDemoText.Make

        Dim textFull As ITextFull = _TextFullFactory.TextFullObjectSingleton(text)

        Dim länge As Integer = textFull.Length
        ' Keine Überdeckung vornehmen, wenn der Text komplett leer ist
        If (länge = 0) Then Return textFull.Results

        ' Zähler für Array
        Dim i As Integer
        ' Array für Abgleich der ersetzten Texte und verfügbaren Zeichen
        Dim isCovered() As Byte
        ' Aufwärtszähler für Platzierung immer neuer Texte
        Dim c As Integer
        ' Temp Wert für Zufallszahl
        Dim selectPos As Integer
        ' Aufwärtszähler für Positionierung des neuen Textes
        Dim e As Integer
        ' Temp Wert
        Dim numberIterations As Integer
        ' Endposition des platzierten Textes
        Dim lenghtToFill As Integer

        ' Überdeckungslänge pro Text
        ' Hier ist der DEMO-Text enthalten
        Dim demoTxtLen As Integer = DemoText.Length
        ' Example: länge 200 with Percent 25 gives 50 characters to cover. With the 20-character
        ' default text, i2 = CInt(2.5) = 2 placements, because CInt rounds to even.
        Dim percOfTextToCover As Integer = CInt(länge * _randomizer.Percent / 100)

        ' i2 ist die Überdeckelänge
        Dim i2 As Integer = CInt(percOfTextToCover / DemoText.Count())
        ' Sonderfall
        If (i2 = 0) Then
            ' i2 is 0 when the cover share is under half the demo text length, e.g. länge 30 gives
            ' CInt(7.5) = 8 and 8/20 rounds to 0. Then a single demo text goes at the start, cut
            ' to the text length if it is longer.
            If (DemoText.Length > textFull.Length) Then
                ' Der DEMO-Text ist länger als der Text
                textFull.ChangeText(0, DemoText.Substring(0, textFull.Length))
                Return textFull.Results
            End If
            textFull.ChangeText(0, DemoText)
            Return textFull.Results
        End If

        ' Überdeckelängen
        Dim i22 As Integer = CInt(länge / i2)

        ' Anzahl der maximal erlaubten Iterationen.
        Dim maxIterations As Integer = CInt(länge / i22)
        ' Seeded with the text length, so texts of equal length get the same placements.
        Dim zufall As New Random(länge)

        ' liste aller freizugebenden Schnitte
        ReDim isCovered(länge)

        lenghtToFill = 0
        ' Marks the last demoTxtLen slots as covered, so a start whose demo text would overlap
        ' them is rejected.
        For i = länge To länge - (demoTxtLen - 1) Step -1
            isCovered(i) = 1
        Next

        numberIterations = 0
        ' Each placement gets at most 10 random draws, and once a placement runs out of draws, no
        ' further placements are made.
        For c = 1 To i2
            ' Die Schleife dient dazu, eine freie Lücke im Text zu finden.
            Do
                selectPos = zufall.Next(länge)
                numberIterations += 1
            Loop While numberIterations <= 10 AndAlso _isPositionOccupied(isCovered, selectPos, demoTxtLen)

            If (numberIterations > 10) Then Exit For

            numberIterations = 0
            ' Hier wird der DemoText platziert und erhält eine längenmodifizierte Position
            lenghtToFill = textFull.ChangeText(selectPos, DemoText)
            ' Die Schnitte setzen und alle als überdeckt markieren.
            For e = selectPos To lenghtToFill - 1
                ' ChangeText's return value is taken as the end position (exclusive) of the placed
                ' text. The placed range is marked so later placements cannot overlap it.
                isCovered(e) = 1
            Next
        Next

        Return textFull.Results
    End Function

    ''' <summary>
    ''' An index outside the array ends the check with False.
    ''' </summary>
    Private Function _isPositionOccupied(ByVal isCovered() As Byte,
                                         ByVal pos As Integer,
                                         ByVal länge As Integer) As Boolean
        Try
            For i As Integer = pos To pos + länge - 1
                If (isCovered(i) = 1) Then
                    Return True
                End If
            Next
        Catch
        End Try
        Return False
    End Function
End Class
