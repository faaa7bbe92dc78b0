' Stand-in for System.Windows.Forms.DataVisualization.Charting (Chart and the types it holds), whose
' Chart.BeginInit/EndInit, ChartAreas.Add, Series.Add, Points.AddY and SaveImage Mono leaves
' unimplemented. Called members only: a chart of series and points that draws its first series as a
' pie, in the custom palette's colours, with point labels (#VAL, #PERCENT) and a legend on the right.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartColorPalette
        None
    End Enum

    Public Enum SeriesChartType
        Pie = 17
    End Enum

    Public Enum Docking
        Top
        Right
        Bottom
        Left
    End Enum

    Public Class Area3DStyle
        Public Property Enable3D As Boolean
    End Class

    Public Class ChartArea
        Public Property Name As String
        Public ReadOnly Property Area3DStyle As New Area3DStyle
    End Class

    Public Class Legend
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Property Name As String
        Public Property Enabled As Boolean = True
        Public Property Docking As Docking = Docking.Right
        Public Property Alignment As StringAlignment = StringAlignment.Near
        Public Property BackColor As Color = Color.Transparent
    End Class

    Public Class DataPoint
        Public Property YValues As Double() = {0}
        Public Property LegendText As String
        Public Property Label As String
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Public Function AddY(yValue As Object) As Integer
            Add(New DataPoint With {.YValues = {Convert.ToDouble(yValue)}})
            Return Count - 1
        End Function
        Default Public Overloads ReadOnly Property Item(index As Integer) As DataPoint
            Get
                Return MyBase.Item(index)
            End Get
        End Property
    End Class

    Public Class Series
        Private ReadOnly m_Custom As New Dictionary(Of String, String)
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public Property Name As String
        Public Property ChartType As SeriesChartType
        Public Property ChartArea As String
        Public Property BackImageTransparentColor As Color
        Public Property BackSecondaryColor As Color
        Public ReadOnly Property Points As New DataPointCollection
        ''' <summary>Custom properties by name (empty when unset).</summary>
        Default Public Property Item(name As String) As String
            Get
                Dim value As String = Nothing
                Return If(m_Custom.TryGetValue(name, value), value, "")
            End Get
            Set(value As String)
                m_Custom(name) = value
            End Set
        End Property
    End Class

    Public Class NamedCollection(Of T)
        Inherits Collection(Of T)
        Private ReadOnly m_Create As Func(Of String, T)
        Private ReadOnly m_Name As Func(Of T, String)
        Friend Sub New(create As Func(Of String, T), name As Func(Of T, String))
            m_Create = create
            m_Name = name
        End Sub
        Public Overloads Function Add(name As String) As T
            Dim item = m_Create(name)
            Add(item)
            Return item
        End Function
        Default Public Overloads ReadOnly Property Item(index As Integer) As T
            Get
                Return MyBase.Item(index)
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each i In Me
                    If m_Name(i) = name Then Return i
                Next
                Throw New ArgumentException("No element named '" & name & "'.")
            End Get
        End Property
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint, True)
            BackColor = Color.White
        End Sub

        Public ReadOnly Property ChartAreas As New NamedCollection(Of ChartArea)(Function(n) New ChartArea With {.Name = n}, Function(a) a.Name)
        Public ReadOnly Property Series As New NamedCollection(Of Series)(Function(n) New Series(n), Function(s) s.Name)
        Public ReadOnly Property Legends As New NamedCollection(Of Legend)(Function(n) New Legend(n), Function(l) l.Name)
        Public Property Palette As ChartColorPalette
        Public Property PaletteCustomColors As Color() = {}
        Public Property BackImageTransparentColor As Color
        Public Property BackSecondaryColor As Color

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        ''' <summary>Draws the chart at its current size into an image file.</summary>
        Public Sub SaveImage(imageFileName As String, format As ImageFormat)
            Using bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
                Using g = Graphics.FromImage(bmp)
                    Draw(g, New Rectangle(0, 0, bmp.Width, bmp.Height))
                End Using
                bmp.Save(imageFileName, format)
            End Using
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Draw(e.Graphics, ClientRectangle)
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>The label of a point: #VAL gives its value, #PERCENT its share of the total.</summary>
        Private Shared Function FormatLabel(label As String, value As Double, total As Double) As String
            If String.IsNullOrEmpty(label) Then Return ""
            Dim share = If(total > 0, value / total, 0)
            Return label.Replace("#PERCENT", share.ToString("P0")).Replace("#VAL", value.ToString())
        End Function

        Private Sub Draw(g As Graphics, bounds As Rectangle)
            g.Clear(BackColor)
            If Series.Count = 0 Then Return
            Dim points = Series(0).Points
            Dim total = points.Sum(Function(p) p.YValues(0))
            Dim legend = Legends.FirstOrDefault(Function(l) l.Enabled)
            Dim legendWidth = If(legend Is Nothing, 0, bounds.Width \ 3)
            Dim size = Math.Max(1, Math.Min(bounds.Width - legendWidth, bounds.Height) - 10)
            Dim pie As New Rectangle(bounds.X + 5, bounds.Y + (bounds.Height - size) \ 2, size, size)
            Dim angle As Single = -90
            For i = 0 To points.Count - 1
                Dim value = points(i).YValues(0)
                Dim sweep = If(total > 0, CSng(360 * value / total), 0)
                Using brush As New SolidBrush(ColorOf(i))
                    If sweep > 0 Then g.FillPie(brush, pie, angle, sweep)
                    If legend IsNot Nothing Then
                        Dim y = bounds.Y + 10 + i * (Font.Height + 4)
                        g.FillRectangle(brush, bounds.Right - legendWidth, y, Font.Height, Font.Height)
                        g.DrawString(points(i).LegendText, Font, Brushes.Black, bounds.Right - legendWidth + Font.Height + 4, y)
                    End If
                End Using
                Dim text = FormatLabel(points(i).Label, value, total)
                If text <> "" Then
                    Dim mid = (angle + sweep / 2) * Math.PI / 180
                    Dim r = size / 3
                    Dim s = g.MeasureString(text, Font)
                    g.DrawString(text, Font, Brushes.Black, CSng(pie.X + size / 2 + r * Math.Cos(mid) - s.Width / 2), CSng(pie.Y + size / 2 + r * Math.Sin(mid) - s.Height / 2))
                End If
                angle += sweep
            Next
        End Sub

        Private Function ColorOf(index As Integer) As Color
            If PaletteCustomColors IsNot Nothing AndAlso PaletteCustomColors.Length > 0 Then Return PaletteCustomColors(index Mod PaletteCustomColors.Length)
            Return {Color.SteelBlue, Color.Orange, Color.Gray}(index Mod 3)
        End Function

    End Class

End Namespace
