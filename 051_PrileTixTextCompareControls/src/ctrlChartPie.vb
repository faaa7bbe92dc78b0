' Builds a three-slice pie chart from a text comparison's workspace, shows a right-docked legend,
' and saves the chart as a PNG under a configured directory. Initialize stores the comparison, and
' then either the Load handler or CreateChart runs CreatePie, CreateLegend and SaveChartImgae in
' that order. Legend texts go through MsgText, which asks the stored plugin for a translation and
' falls back to the given default. Series and area names, label formats, custom properties and
' file paths all come from My.Settings.
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Imports PrileTix.TextCompare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Compare.Contracts
Imports System.IO
Imports log4net


''' <summary>
'''  User control for creating a pie chart.
''' </summary>
Public Class ctrlChartPie

    Private textCompare As ITextCompare = Nothing
    ''' <summary>
    ''' Holds the same object as textCompare, seen as IPlugin, so MsgText can translate legend
    ''' texts; while it is Nothing the defaults are used.
    ''' </summary>
    Private pluginValue As IPlugin = Nothing

    ''' <summary>
    '''  Initializes the control with the text comparison.
    ''' </summary>
    Public Sub Initialize(ByVal textCompare As ITextCompare)

        Try
            ' Both fields reference the one object passed in. This must run before the control
            ' loads, or the Load handler draws nothing.
            Me.pluginValue = textCompare
            Me.textCompare = textCompare
        Catch

            Throw
        End Try
    End Sub

    ''' <summary>
    '''  Returns the translated message text for the given key.
    ''' </summary>
    Private Function MsgText(ByVal key As String, ByVal defaultText As String, ByVal ParamArray args() As Object) As String
        Try
            If Not Me.pluginValue Is Nothing Then
                ' The control's Name is passed with the key, so translations are looked up per
                ' control.
                defaultText = Me.pluginValue.MsgText(Me.Name, key, defaultText, args)
            End If
        Catch
            Throw
        End Try
        Return defaultText
    End Function

    ''' <summary>
    '''  Shows a pie chart
    ''' </summary>
    Private Sub ctrlChartPie_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Without a prior Initialize, the chart stays empty until CreateChart is called.
            If Not Me.textCompare Is Nothing AndAlso Not Me.chtPie Is Nothing Then
                Me.chtPie = CreatePie(Me.chtPie, Me.textCompare)
                Me.chtPie = CreateLegend(Me.chtPie)
                SaveChartImgae(Me.chtPie)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    '''  Create the pie chart based on the comparison result. 
    ''' </summary>
    Public Sub CreateChart(ByVal textCompare As ITextCompare)
        Try
            If Not textCompare Is Nothing AndAlso Not Me.chtPie Is Nothing Then
                ' Draws from the argument but leaves the stored field unchanged, so MsgText still
                ' translates through the plugin stored by Initialize.
                Me.chtPie = CreatePie(Me.chtPie, textCompare)
                Me.chtPie = CreateLegend(Me.chtPie)
                SaveChartImgae(Me.chtPie)
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    '''  Save the chart image.
    ''' </summary>
    Private Sub SaveChartImgae(ByVal chart As Chart)
        Try
            Dim imgDirPath As String = My.Settings.ImgDirPath
            ' An empty ImgDirPath setting turns saving off entirely; the chart is still drawn.
            If Not String.IsNullOrEmpty(imgDirPath) Then
                Dim diImgDir As DirectoryInfo
                diImgDir = New DirectoryInfo(System.IO.Path.Combine(imgDirPath, My.Settings.ChartImgDir))
                If diImgDir.Exists Then

                Else
                    ' Creates the missing chart subdirectory so SaveImage has a target.
                    diImgDir.Create()
                End If

                If Not diImgDir Is Nothing AndAlso Not chart Is Nothing Then
                    ' The image name is appended straight to the directory path with no separator
                    ' added, so the ChartImage setting decides whether the file ends up inside
                    ' that directory.
                    chart.SaveImage(diImgDir.ToString & My.Settings.ChartImage, System.Drawing.Imaging.ImageFormat.Png)
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    '''  Create the legend.
    ''' </summary>
    Private Function CreateLegend(ByRef chart As Chart) As Chart
        Try
            If Not chart.Legends Is Nothing Then
                ' Clearing first keeps repeated calls from stacking legends, so Legends(0) below
                ' is always the one just added.
                chart.Legends.Clear()
            End If

            chart.Legends.Add(My.Settings.ChartLegend)
            chart.Legends(0).Enabled = True
            chart.Legends(0).Docking = Docking.Right
            chart.Legends(0).Alignment = System.Drawing.StringAlignment.Near
            chart.Legends(0).BackColor = System.Drawing.Color.Transparent

            Return chart
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    '''  Create the pie chart based on the comparison result. 
    ''' </summary>
    Private Function CreatePie(ByRef chart As Chart, ByRef textCompare As ITextCompare) As Chart
        Try
            If Not chart.Series Is Nothing Then
                ' Clearing keeps repeated calls from adding more series and points, so the three
                ' points added below sit at indexes 0, 1 and 2 in that order.
                chart.Series.Clear()
            End If

            chart.Series.Add(My.Settings.ChartSeries1)
            chart.Series(My.Settings.ChartSeries1).ChartType = DataVisualization.Charting.SeriesChartType.Pie
            chart.Series(My.Settings.ChartSeries1).ChartArea = My.Settings.ChartArea
            chart.BackColor = System.Drawing.Color.White
            chart.Series(My.Settings.ChartSeries1).BackImageTransparentColor = System.Drawing.Color.Transparent
            If Not textCompare.WorkSpace Is Nothing Then
                'Gleiche Positionen im Kompartiment:
                chart.Series(My.Settings.ChartSeries1).Points.AddY(textCompare.WorkSpace.EqualPosList.Count)
                ' The same setting serves as both lookup key and fallback text.
                chart.Series(My.Settings.ChartSeries1).Points(0).LegendText = MsgText(My.Settings.ChartPointEaqul, My.Settings.ChartPointEaqul)

                'Ungleiche Positionen im Kompartiment:
                If textCompare.WorkSpace.DiffComparedList Is Nothing Then
                    ' Replaces a missing list with an empty one on the workspace itself, so the
                    ' count below and the label check later read 0 instead of failing.
                    textCompare.WorkSpace.DiffComparedList = New List(Of IComparedPos)
                End If


                chart.Series(My.Settings.ChartSeries1).Points.AddY(textCompare.WorkSpace.DiffComparedList.Count)
                chart.Series(My.Settings.ChartSeries1).Points(1).LegendText = MsgText(My.Settings.ChartPointUnequal, My.Settings.ChartPointUnequal)
                'Nicht verglichene Positionen im Kompartiment:
                chart.Series(My.Settings.ChartSeries1).Points.AddY(textCompare.WorkSpace.NotComparedCount)
                ' In trial mode the third slice is given a different legend text than in normal
                ' mode.
                If Not textCompare.WorkSpace.CompareUnit.Settings.TrialMode Then
                    chart.Series(My.Settings.ChartSeries1).Points(2).LegendText = MsgText(My.Settings.ChartPointNotCompare, My.Settings.ChartPointNotComparePhrase)
                Else
                    chart.Series(My.Settings.ChartSeries1).Points(2).LegendText = MsgText(My.Settings.ChartPointPaidVersion, My.Settings.ChartPointPaidVersionPhrase)
                End If

                ' Only slices with a nonzero count get a label; for example, with 0 equal
                ' positions the first slice shows no label.
                If textCompare.WorkSpace.EqualPosList.Count > 0 Then
                    chart.Series(My.Settings.ChartSeries1).Points(0).Label = My.Settings.ChartPointYLabelFormat
                End If
                If textCompare.WorkSpace.DiffComparedList.Count > 0 Then
                    chart.Series(My.Settings.ChartSeries1).Points(1).Label = My.Settings.ChartPointYLabelFormat
                End If
                Dim nNotCompared As Integer = textCompare.WorkSpace.NotComparedCount
                If nNotCompared > 0 Then
                    chart.Series(My.Settings.ChartSeries1).Points(2).Label = My.Settings.ChartPointYLabelFormat
                End If

                ' Series(0) is the ChartSeries1 series, since it is the only one left after the
                ' clear above.
                chart.Series(0).BackSecondaryColor = Color.Transparent

                ' Custom chart properties are set through the series indexer, using names and
                ' values taken from settings.
                chart.Series(0)(My.Settings.ChartPieDrawingStyle) = My.Settings.ChartPieDrawingStyleValue

                ' Set the pie to be drawn in 3D.
                chart.Series(0)(My.Settings.ChartPie3D) = My.Settings.ChartPie3D_Val

            End If

            Return chart
        Catch
            Throw
        End Try
    End Function

End Class
