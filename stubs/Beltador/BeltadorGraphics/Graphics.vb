' Stand-in for the maker's BeltadorGraphics library, which can't be had: rounded shapes, screen
' frames and the graphs of the capability analysis.
Imports System.Drawing.Drawing2D

Namespace BeltadorGraphics

    Public Class ExtendedGraphics
        Private Shared Function RoundRectangle(x As Single, y As Single, w As Single, h As Single, radius As Single) As GraphicsPath
            Dim p As New GraphicsPath
            Dim d = Math.Max(1, Math.Min(radius * 2, Math.Min(w, h)))
            p.AddArc(x, y, d, d, 180, 90)
            p.AddArc(x + w - d, y, d, d, 270, 90)
            p.AddArc(x + w - d, y + h - d, d, d, 0, 90)
            p.AddArc(x, y + h - d, d, d, 90, 90)
            p.CloseFigure()
            Return p
        End Function
        Public Shared Sub DrawRoundRectangle(g As Graphics, pen As Pen, x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer)
            Using p = RoundRectangle(x, y, width, height, radius)
                g.DrawPath(pen, p)
            End Using
        End Sub
        Public Shared Sub FillRoundRectangle(g As Graphics, brush As Brush, x As Integer, y As Integer, width As Double, height As Integer, radius As Integer)
            If width < 1 Then Return
            Using p = RoundRectangle(x, y, CSng(width), height, radius)
                g.FillPath(brush, p)
            End Using
        End Sub
    End Class

    ''' <summary>A whole screen frame of a station (older stations).</summary>
    <Serializable>
    Public Class Screenshot
        Public Property CompressedImageBase64 As String
    End Class

    ''' <summary>A changed part of a screen frame.</summary>
    <Serializable>
    Public Class Sector
        Public Property Bounds As Rectangle
        Public Property Image As Image
    End Class

    <Serializable>
    Public Class SectorCollection
        Inherits List(Of Sector)
    End Class

    Public Module mGlobals_Graphing
        Public Enum XAxisType
            Ordinal
        End Enum
        Public Enum YAxisType
            Arithmatic
        End Enum
    End Module

    Public Class XBarRBar
        Public Enum XBarRBarMode
            XBar
            RBar
        End Enum
    End Class

    ''' <summary>A subgroup of an X-bar/R chart.</summary>
    Public Class SubGroup
        Public Property Symbol As Object
        Public Property Average As Object
        Public Property Range As Object
    End Class

    Public Class HorizontalLine
        Public Enum HorizontalLineType
            Solid
            Dashed
        End Enum
        Public ReadOnly Property Value As Double
        Public ReadOnly Property Label As String
        Public Property LineType As HorizontalLineType
        Public Sub New(value As Double, label As String)
            Me.Value = CDbl(value)
            Me.Label = label
        End Sub
    End Class

    ''' <summary>A series of a FlexGraph: the Y column of a table against its X column.</summary>
    Public Class GraphSeries
        Public Property DataSource As DataSet
        Public Property TableName As String
        Public Property XColumn As String
        Public Property YColumn As String
        Public Property YAxisLegend As String
        Public Property YAxisType As YAxisType
        Public Property DrawLines As Boolean = True
        Public Property DrawPoints As Boolean = True
        Public Property PlotYAxis As Boolean = True
        Public Property YLabelStep As Decimal = 1
        Public Property YMaxValue As Double
        Public Property YMinValue As Double
        Public ReadOnly Property HorizontalLines As New List(Of HorizontalLine)

        Public ReadOnly Property YRange As Double
            Get
                Return YMaxValue - YMinValue
            End Get
        End Property

        Friend Function Values() As List(Of Double)
            Dim result As New List(Of Double)
            If DataSource Is Nothing OrElse Not DataSource.Tables.Contains(TableName) Then Return result
            For Each r As DataRow In DataSource.Tables(TableName).Rows
                Dim v As Double
                If Double.TryParse(Convert.ToString(r(YColumn)), v) Then result.Add(v)
            Next
            Return result
        End Function

        ''' <summary>Widens the Y range to hold every value and line.</summary>
        Public Sub CorrectYRange()
            Dim all = Values().Concat(HorizontalLines.Select(Function(l) l.Value)).ToList
            If all.Count = 0 Then Return
            YMinValue = Math.Min(YMinValue, all.Min)
            YMaxValue = Math.Max(YMaxValue, all.Max)
        End Sub
    End Class

    ''' <summary>Draws its series' values in order, with their horizontal lines.</summary>
    Public Class FlexGraph
        Inherits Control
        Public Property Title As String
        Public Property XAxisLegend As String
        Public Property XAxisType As XAxisType
        Public Property PlotOrdinalXLabels As Boolean
        Public Property PlotVerticalLines As Boolean
        Public Property PointSize As Integer = 3
        Public ReadOnly Property Series As New List(Of GraphSeries)

        ''' <summary>A round step that divides a range into about the number of parts given.</summary>
        Public Shared Function GetStepSize(range As Double, parts As Integer) As Decimal
            If range <= 0 OrElse parts <= 0 Then Return 1
            Dim raw = range / parts
            Dim mag = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            Dim n = raw / mag
            Dim nice = If(n <= 1, 1, If(n <= 2, 2, If(n <= 5, 5, 10)))
            Return CDec(nice * mag)
        End Function

        Public Function Plot() As Image
            Dim bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.DrawString(Title, Font, Brushes.Black, 4, 4)
                For Each s In Series
                    Dim vals = s.Values
                    Dim span = If(s.YRange = 0, 1, s.YRange)
                    Dim y = Function(v As Double) CSng(Height - 20 - (v - s.YMinValue) / span * (Height - 40))
                    For Each l In s.HorizontalLines
                        Using p As New Pen(Color.Red) With {.DashStyle = If(l.LineType = HorizontalLine.HorizontalLineType.Dashed, DashStyle.Dash, DashStyle.Solid)}
                            g.DrawLine(p, 0, y(l.Value), Width, y(l.Value))
                        End Using
                        g.DrawString(l.Label, Font, Brushes.Red, 2, y(l.Value) - 14)
                    Next
                    For i = 0 To vals.Count - 1
                        Dim x = CSng(20 + i * (Width - 40) / Math.Max(1, vals.Count - 1))
                        If s.DrawPoints Then g.FillEllipse(Brushes.Blue, x - PointSize / 2.0F, y(vals(i)) - PointSize / 2.0F, PointSize, PointSize)
                        If s.DrawLines AndAlso i > 0 Then g.DrawLine(Pens.Blue, CSng(20 + (i - 1) * (Width - 40) / Math.Max(1, vals.Count - 1)), y(vals(i - 1)), x, y(vals(i)))
                    Next
                Next
            End Using
            Return bmp
        End Function
    End Class

    ''' <summary>A set of X/Y points, and formulas drawn over them.</summary>
    Public Class BeltadorGraphSeries
        Public Property AutoScaleX As Boolean
        Public Property AutoScaleY As Boolean
        Public Property Color As Color = Color.Blue
        Public Property ConnectPoints As Boolean
        Public Property Font As Font
        Public Property XLabelText As String
        Public Property YLabelText As String
        Public Property XScaleMin As Double
        Public Property XScaleMax As Double
        Public Property YScaleMin As Double
        Public Property YScaleMax As Double
        Friend ReadOnly Points As New List(Of PointF)
        Friend ReadOnly Formulas As New List(Of Tuple(Of Func(Of Double, Double), Color, Integer))
        Public Sub Add(x As Double, y As Double)
            Points.Add(New PointF(CSng(x), CSng(y)))
        End Sub
        Public Sub AddFormula(formula As Func(Of Double, Double), color As Color, width As Integer)
            Formulas.Add(Tuple.Create(formula, color, width))
        End Sub
    End Class

    Public Class BeltadorGraphFormula
        ''' <summary>A least-squares line, and the lines a number of standard deviations above and below it.</summary>
        Public Class BestFitResult
            Public Property RegressionFormula As Func(Of Double, Double)
            Public Property PositiveStandardDeviationFormula As Func(Of Double, Double)
            Public Property NegativeStandardDeviationFormula As Func(Of Double, Double)
            Public Property StandardDeviationUsed As Integer
            Public Property xmin As Double
            Public Property xmax As Double
            Public Property ymin As Double
            Public Property ymax As Double
        End Class

        Public Shared Function GenerateFormulaForLinearBestFit(series As BeltadorGraphSeries, deviations As Integer) As BestFitResult
            Dim pts = series.Points
            Dim r As New BestFitResult With {.StandardDeviationUsed = deviations}
            If pts.Count = 0 Then Return r
            Dim n = pts.Count
            Dim mx = pts.Average(Function(p) CDbl(p.X)), my = pts.Average(Function(p) CDbl(p.Y))
            Dim sxx = pts.Sum(Function(p) (p.X - mx) ^ 2)
            Dim slope = If(sxx = 0, 0, pts.Sum(Function(p) (p.X - mx) * (p.Y - my)) / sxx)
            Dim icept = my - slope * mx
            Dim sd = Math.Sqrt(pts.Sum(Function(p) (p.Y - (icept + slope * p.X)) ^ 2) / n)
            r.RegressionFormula = Function(x) icept + slope * x
            r.PositiveStandardDeviationFormula = Function(x) icept + slope * x + deviations * sd
            r.NegativeStandardDeviationFormula = Function(x) icept + slope * x - deviations * sd
            r.xmin = pts.Min(Function(p) p.X) : r.xmax = pts.Max(Function(p) p.X)
            r.ymin = pts.Min(Function(p) p.Y) : r.ymax = pts.Max(Function(p) p.Y)
            Return r
        End Function
    End Class

    ''' <summary>A scatter graph of its series, with their formulas.</summary>
    Public Class BeltadorGraph
        Public Property Size As Size
        Public Property GraphFont As Font
        Public Property ScaleFont As Font
        Public Property GraphBackgroundColor As Color = Color.White
        Public Property GridColor As Color = Color.LightGray
        Public Property GraphLabel As String
        Public Property GraphLabelColor As Color = Color.Black
        Public Property ScalePrecision As Integer
        Private ReadOnly series As New List(Of BeltadorGraphSeries)
        Public Sub AddSeries(s As BeltadorGraphSeries)
            series.Add(s)
        End Sub
        Public Function GetImage(Optional antiAlias As Boolean = True) As Image
            Dim bmp As New Bitmap(Math.Max(1, Size.Width), Math.Max(1, Size.Height))
            Using g = Graphics.FromImage(bmp)
                If antiAlias Then g.SmoothingMode = SmoothingMode.AntiAlias
                g.Clear(GraphBackgroundColor)
                If GraphLabel IsNot Nothing Then g.DrawString(GraphLabel, If(GraphFont, SystemFonts.DefaultFont), New SolidBrush(GraphLabelColor), 4, 4)
                For Each s In series
                    Dim xs = If(s.XScaleMax = s.XScaleMin, 1, s.XScaleMax - s.XScaleMin), ys = If(s.YScaleMax = s.YScaleMin, 1, s.YScaleMax - s.YScaleMin)
                    Dim px = Function(x As Double) CSng((x - s.XScaleMin) / xs * (bmp.Width - 20) + 10)
                    Dim py = Function(y As Double) CSng(bmp.Height - 10 - (y - s.YScaleMin) / ys * (bmp.Height - 20))
                    For Each p In s.Points
                        g.FillEllipse(New SolidBrush(s.Color), px(p.X) - 2, py(p.Y) - 2, 4, 4)
                    Next
                    For Each f In s.Formulas
                        Using pen As New Pen(f.Item2, f.Item3)
                            g.DrawLine(pen, px(s.XScaleMin), py(f.Item1(s.XScaleMin)), px(s.XScaleMax), py(f.Item1(s.XScaleMax)))
                        End Using
                    Next
                Next
            End Using
            Return bmp
        End Function
    End Class

End Namespace
