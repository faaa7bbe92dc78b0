Imports System.Xml.Linq
Imports log4net

''' <summary>
''' Hilfsklasse für die DEMO-Version. Eine Satzart wird hier verarbeitet.
''' </summary>
''' <remarks></remarks>
Public Class Demo
    Private _log As ILog = Nothing

    Private _rndGenerator As Random = Nothing
    Private _rnd As IRandomizer = New Randomizer
    Private _rndText As IRandomizer = New Randomizer
    Private _DemoText As IDemoText = Nothing

    ''' <summary>
    ''' Defaults are 50 percent of positions marked and 25 percent of each marked text covered.
    ''' </summary>
    Private _PercentageAccepts As Integer = 50

    Private _PercOfCoveredText As Integer = 25

    Private _demoType As DemoTextFactory.DemoTextType = DemoTextFactory.DemoTextType.RandomMoving   ' Hard coded!

    ''' <summary>
    ''' Der Konstruktor erzeugt neue Instanzen des Zufallsgenerators und des Textes
    ''' </summary>
    ''' <param name="log"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal log As ILog, ByVal seed As Integer)
        _log = log
        Try

            ' Both randomizers and _rndGenerator get the same seed.
            _rndGenerator = New Random(seed)

            ' Hier sind zwei Randomizer vorhanden für 
            '     * die Entscheidung der Positionsschnitte (Randomizer)
            '     * die Position des Schnittes im zu verdeckenden Text (_rndText)
            _rnd.Percent = getPercentageAccepts()
            _rnd.Seed = seed
            ' The text randomizer always covers 25 percent, which DemoTextRandomMoving reads as
            ' the share of each text to overlay.
            _rndText.Percent = 25
            _rndText.Seed = seed

            ' The factory is always called with RandomMoving, whatever _demoType holds.
            _DemoText = DemoTextFactory.GetText(DemoTextFactory.DemoTextType.RandomMoving, _rndText)
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    Public Sub SetSettings(ByVal PercOfDemoPositions As Integer, ByVal PercOfCoveredText As Integer, ByVal demoType As DemoTextFactory.DemoTextType)
        _PercentageAccepts = PercOfDemoPositions
        _PercOfCoveredText = 25
        _demoType = demoType
    End Sub

    ''' <summary>
    ''' Holt den Wert, wieviel Texte überdeckt werden sollen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getPercentageAccepts() As Integer
        ' A negative value falls back to 50, while values above 100 are passed on unchanged.
        If (_PercentageAccepts < 0) Then
            Return 50
        End If
        Return _PercentageAccepts
    End Function

    ''' <summary>
    ''' Holt den Wert, wie groß die Überdeckung ist.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getPercOfCoveredText() As Integer
        If (_PercOfCoveredText < 0) Then
            Return 25
        End If
        Return _PercOfCoveredText
    End Function

    ''' <summary>
    ''' Holt den Wert wie die Demo ablaufen soll
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getDemoTextType() As DemoTextFactory.DemoTextType
        Return _demoType
    End Function

    ''' <summary>
    ''' Diese Methode löst für eine gegebene Position aus, ob diese verändert werden darf. 
    ''' </summary>
    ''' <param name="LVPos"></param>
    ''' <remarks></remarks>
    Public Sub NextPosition(LVPos As XElement)
        Try
            ' Each call draws once from _rnd, so which positions get marked depends on the order
            ' they are processed in.
            Dim inRangeToChange As Boolean = _rnd.InRange()

            If (inRangeToChange) Then

                ' CtlDP records whether this position is a demo position ("newDP") or left as it
                ' is ("standardDP").
                LVPos.SetAttributeValue("CtlDP", "newDP")

                ' hier wird überprüft, ob und wie die Kurztexte kurz sind.
                ' Welche Zeichenanzahl gilt es zu löschen?
                ' Können Kurztexte kürzer als 8 Zeichen sein?
                setTextValue(LVPos.Element("Description"))
                ' A missing Description or LongText element passes Nothing, and setTextValue
                ' catches and logs that at debug level.
                setTextValue(LVPos.Element("LongText"))
            Else
                LVPos.SetAttributeValue("CtlDP", "standardDP")
            End If
        Catch ex As Exception
            _log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Diese Methode ändert den angegebenen Text. Der Text darf nicht nuller Länge sein.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub setTextValue(e As XElement)
        Try

            e.Value = _DemoText.Make(e.Value)
        Catch ex As Exception
            ' Can be invalid for Stammdatenaustauschformat from ITB
            _log.Debug(ex)
        End Try
    End Sub

End Class
