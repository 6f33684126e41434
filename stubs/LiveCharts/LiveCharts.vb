' Stand-in for the charting library LiveCharts 0.9, which is not served here. It draws nothing: it
' keeps what a chart is given (axes, series, values, mappers) and holds the WPF brushes it is handed.

Namespace LiveCharts
    Public Enum SeriesOrientation
        All
    End Enum

    Public Class ChartValues(Of T)
        Inherits List(Of T)
    End Class

    Public Class SeriesCollection
        Inherits List(Of Object)
    End Class

    ''' <summary>Told the mappers that say how a type of value is charted; the stand-in draws nothing.</summary>
    Public Class Charting
        ''' <summary>
        ''' Does nothing with the mapper; LiveCharts registers it globally for T, so that series
        ''' holding T values are plotted through it.
        ''' </summary>
        Public Shared Sub [For](Of T)(config As Object, Optional orientation As SeriesOrientation = SeriesOrientation.All)
        End Sub
    End Class
End Namespace

Namespace LiveCharts.Configurations
    Public Class CartesianMapper(Of T)
        ''' <summary>
        ''' Ignores f and returns the mapper unchanged; in LiveCharts, X keeps f to take each
        ''' value's X coordinate, and Y does the same for Y.
        ''' </summary>
        Public Function X(f As Func(Of T, Double)) As CartesianMapper(Of T)
            Return Me
        End Function
        Public Function Y(f As Func(Of T, Double)) As CartesianMapper(Of T)
            Return Me
        End Function
    End Class

    Public Class Mappers
        Public Shared Function Xy(Of T)() As CartesianMapper(Of T)
            Return New CartesianMapper(Of T)
        End Function
    End Class
End Namespace

Namespace LiveCharts.Defaults
    Public Class ObservablePoint
        Public Property X As Double
        Public Property Y As Double
    End Class
End Namespace

Namespace LiveCharts.Wpf
    Public Class Separator
        Public Property [Step] As Long
    End Class

    Public Class Axis
        Private _foreground As Object
        Public Property DisableAnimations As Boolean
        Public Property LabelFormatter As Func(Of Double, String)
        Public Property MaxRange As Integer
        Public Property MinRange As Integer
        Public Property MaxValue As Double = Double.NaN
        Public Property MinValue As Double = Double.NaN
        Public Property Separator As Separator
        Public Property Title As String
        Public Property Foreground As System.Windows.Media.Brush
            Get
                Return _foreground
            End Get
            Set(value As System.Windows.Media.Brush)
                _foreground = value
            End Set
        End Property
    End Class

    Public Class AxesCollection
        Inherits List(Of Axis)
    End Class

    Public Class LineSeries
        Private _fill As Object, _stroke As Object
        Public Property Title As String
        Public Property LineSmoothness As Double
        Public Property PointGeometrySize As Decimal
        Public Property StrokeThickness As Decimal
        Public Property Values As Collections.IList
        Public Property Fill As System.Windows.Media.Brush
            Get
                Return _fill
            End Get
            Set(value As System.Windows.Media.Brush)
                _fill = value
            End Set
        End Property
        Public Property Stroke As System.Windows.Media.Brush
            Get
                Return _stroke
            End Get
            Set(value As System.Windows.Media.Brush)
                _stroke = value
            End Set
        End Property
    End Class

    Public Class ColumnSeries
        Private _stroke As Object
        Public Property Values As Collections.IList
        Public Property Stroke As System.Windows.Media.Brush
            Get
                Return _stroke
            End Get
            Set(value As System.Windows.Media.Brush)
                _stroke = value
            End Set
        End Property
    End Class
End Namespace

Namespace LiveCharts.WinForms
    ''' <summary>A chart of its series against its axes.</summary>
    Public Class CartesianChart
        Inherits System.Windows.Forms.UserControl
        Private _background As Object
        Public Property AxisX As New Wpf.AxesCollection
        Public Property AxisY As New Wpf.AxesCollection
        Public Property Series As New SeriesCollection
        Public Property Background As System.Windows.Media.Brush
            Get
                Return _background
            End Get
            Set(value As System.Windows.Media.Brush)
                _background = value
            End Set
        End Property
    End Class
End Namespace
