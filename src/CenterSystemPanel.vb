' Shows live CPU and memory line charts for the system of the selected SystemDockPanel, and hides
' itself when that system is offline or reports an assembly version below 3.0.8. Setting
' SelectedDock tears down the previous dock's handler and charts. A worker task then checks the
' system and marshals back to the UI thread to drain the client's buffered samples, subscribe
' OnDataAdded and rebuild the controls. OnDataAdded keeps each chart to a sliding window of ten
' samples and re-fits the time axis through SetAxisLimits, which relies on GetOldest and
' GetNewest.
Imports System
Imports System.Windows.Forms
Imports DorviRio.Controls
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.WinForms
Imports LiveCharts.Defaults
Imports LiveCharts.Configurations
Imports System.Windows.Media
Imports BeltadorComponents.Performance
Imports BeltadorHMI
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Threading.Tasks

Public Class CenterSystemPanel
    Inherits Panel

    ''' <summary>
    ''' The dock whose PerformanceClient feeds the charts; the background task and AddControls read
    ''' it after the setter assigns it.
    ''' </summary>
    Private currentDock As SystemDockPanel

    ''' <summary>
    ''' Point collections bound as series values; selecting a dock replaces them with new instances,
    ''' so AddControls must run after that replacement for the charts to show them.
    ''' </summary>
    Private cpuValues As New ChartValues(Of PerformanceData)
    Private ramValues As New ChartValues(Of PerformanceData)

    Private cpuChart As LiveCharts.WinForms.CartesianChart
    Private ramChart As LiveCharts.WinForms.CartesianChart

    Private nameLabel As AntiAliasedLabel

    ''' <summary>
    ''' Time of the last accepted dock change, used by the one-second throttle in the setter.
    ''' </summary>
    Private LastSet As DateTime = DateTime.Now

    Public Property SelectedDock As SystemDockPanel
        Get
            Return currentDock
        End Get
        Set(value As SystemDockPanel)
            If Not currentDock Is value Then
                ' A change arriving less than a second after the last one returns here.
                If Date.Now.Subtract(LastSet).TotalSeconds < 1 Then
                    Return
                End If
                LastSet = Now
                ' Only a previous dock with a client is torn down here; the version check below
                ' runs only in the other branch, so switching from one such dock to another relies
                ' on the background check instead.
                If Not currentDock Is Nothing AndAlso Not currentDock.PerformanceClient Is Nothing Then
                    currentDock.PerformanceClient.ResetHandler()
                    cpuValues?.Clear()
                    ramValues?.Clear()
                    cpuChart?.Dispose()
                    ramChart?.Dispose()
                Else
                    ' The whole version is compared with 3.0.8. "3.0.7" hides the panel,
                    ' "3.0.12" and "4.0.0" pass, and "3.0" hides it.
                    If Not value Is Nothing AndAlso value.system.Online Then
                        Dim versionText = value.system.AssemblyVersion
                        If String.IsNullOrEmpty(versionText) OrElse New Version(versionText) < New Version(3, 0, 8) Then
                            Console.WriteLine("Less than 3.0.8 not supported for CPU/MEM performance.")
                            Me.Visible = False
                            Return
                        End If
                    End If
                    If Not DorviRio.DisableCenterPanel Then
                        Me.Visible = True
                    End If

                End If
                currentDock = value


                ' The online and version check repeats off the UI thread, so every change to
                ' Visible or to the controls goes through Invoke.
                Task.Run(
                    Sub()
                        If currentDock.system.Online Then
                            Dim versionText = currentDock.system.AssemblyVersion
                            If String.IsNullOrEmpty(versionText) OrElse New Version(versionText) < New Version(3, 0, 8) Then
                                Console.WriteLine("Less than 3.0.8 not supported for CPU/MEM performance.")
                                Invoke(Sub()
                                           Me.Visible = False
                                       End Sub)
                                Return
                            End If
                        Else
                            Invoke(Sub()
                                       Me.Visible = False
                                   End Sub)
                            Return
                        End If

                        Me.Invoke(Sub()
                                      If Not DorviRio.DisableCenterPanel Then
                                          Me.Visible = True
                                      End If

                                      ' QueueToValues empties the client's queues, so samples
                                      ' buffered before selection are moved into the chart once;
                                      ' later ones arrive through OnDataAdded.
                                      cpuValues = QueueToValues(currentDock.PerformanceClient.CpuData)
                                      ramValues = QueueToValues(currentDock.PerformanceClient.MemoryData)
                                      AddHandler currentDock.PerformanceClient.OnDataAdded, AddressOf OnDataAdded
                                      ' Removes the previous label, close mark and charts before
                                      ' AddControls creates fresh ones bound to the new value
                                      ' collections.
                                      Me.Controls.Clear()
                                      AddControls()
                                  End Sub)

                    End Sub)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Moves every queued sample, in dequeue order, into a new collection and leaves the queue
    ''' empty; an empty queue yields an empty collection.
    ''' </summary>
    Private Function QueueToValues(ByVal queue As Queue(Of PerformanceData)) As ChartValues(Of PerformanceData)
        Dim cache = New ChartValues(Of PerformanceData)
        While queue.Count > 0
            cache.Add(queue.Dequeue())
        End While
        Return cache
    End Function

    ''' <summary>
    ''' Samples whose Source is "Processor" go to the CPU chart and all others to the memory chart;
    ''' a sample is dropped while its chart is missing or has no window handle, since Invoke needs a
    ''' handle.
    ''' </summary>
    Private Sub OnDataAdded(ByVal sender As Object, ByVal e As DataAddedArgs)
        If e.Data.Source = "Processor" AndAlso Not cpuChart Is Nothing AndAlso cpuChart.IsHandleCreated Then

            ' Keeps a window of ten points: with ten present, the point with the earliest Time is
            ' removed before the new one is added, so the count stays at ten.
            If cpuValues.Count >= 10 Then
                Dim oldest = GetOldest(cpuChart)
                If Not oldest Is Nothing Then
                    cpuValues.Remove(oldest)
                End If

            End If
            ' The value collection changes on the calling thread; only the axis update is
            ' marshalled to the UI thread.
            cpuValues.Add(e.Data)

            cpuChart.Invoke(Sub()
                                SetAxisLimits(cpuChart, Date.Now)

                            End Sub)
            Return
        End If

        If Not ramChart Is Nothing AndAlso ramChart.IsHandleCreated Then
            If ramValues.Count >= 10 Then
                Dim oldest = GetOldest(ramChart)

                If Not oldest Is Nothing Then
                    ramValues.Remove(oldest)
                End If
            End If
            ramValues.Add(e.Data)
            ramChart.Invoke(Sub()
                                SetAxisLimits(ramChart, Date.Now)

                            End Sub)
        End If

    End Sub

    ''' <summary>
    ''' Builds the name label, a close mark and the two charts from the panel's current Width and
    ''' Height; Resized repeats the same layout math later.
    ''' </summary>
    Private Sub AddControls()

        nameLabel = New AntiAliasedLabel()
        nameLabel.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
        nameLabel.Font = New Font("Arial", 24)
        nameLabel.Text = currentDock.system.Display
        nameLabel.TextAlign = ContentAlignment.MiddleCenter
        nameLabel.Size = New Size(Width, 30)
        nameLabel.Location = New Size(0, 25)
        Me.Controls.Add(nameLabel)

        Dim x = New AntiAliasedLabel()
        x.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
        x.Font = New Font("Tahoma", 18)
        x.Text = "x"
        x.TextAlign = ContentAlignment.TopCenter

        x.Width = 50
        x.Height = 80
        ' The close mark sits in the top-right 50 pixels; clicking it only hides the panel, while
        ' the dock stays selected and samples keep arriving.
        x.Location = New Point(Me.Width - 50, 0)
        AddHandler x.MouseClick, Sub()
                                     Invoke(Sub()
                                                Me.Visible = False
                                            End Sub)
                                 End Sub
        Me.Controls.Add(x)


        cpuChart = New LiveCharts.WinForms.CartesianChart()
        ' Example: a 600 by 500 panel gives charts of 400 by 200 with the left edge at 100, the
        ' CPU chart at y 75 and the memory chart at y 300.
        cpuChart.Size = New Size(Me.Width * 2 / 3, Me.Height * 0.4)
        cpuChart.Location = New Point((Me.Width / 2) - (cpuChart.Size.Width / 2), Me.Height * 0.15)
        cpuChart.Background = New SolidColorBrush(Colors.Gainsboro)
        ' Registers a global mapper for PerformanceData, shared by both charts and re-registered
        ' on each call: X is the sample time in ticks, Y is Value for "Processor" samples and
        ' MemoryValue otherwise.
        Charting.For(Of PerformanceData)(Mappers.Xy(Of PerformanceData)().X(Function(model) CDbl(model.Time.Ticks)).Y(Function(model) CDbl(IIf(model.Source = "Processor", model.Value, model.MemoryValue))), SeriesOrientation.All)
        Dim series As New LineSeries With {
            .Title = "CPU Usage",
            .PointGeometrySize = 0D,
            .Stroke = New SolidColorBrush(Colors.DodgerBlue),
            .Fill = New SolidColorBrush(GetTransparentColor(Colors.DodgerBlue)),
            .StrokeThickness = 5D,
            .Values = cpuValues,
            .LineSmoothness = 0.2
        }
        Dim x_axis = New Axis()
        x_axis.DisableAnimations = True
        x_axis.Separator = New Separator()
        x_axis.Title = "Time"
        x_axis.Foreground = New SolidColorBrush(Colors.DarkSlateGray)
        ' X values are ticks, so one second is 10,000,000 units and separators fall one second
        ' apart.
        x_axis.Separator.Step = TimeSpan.FromSeconds(1).Ticks
        x_axis.LabelFormatter = AddressOf FormatVal
        cpuChart.AxisX = New AxesCollection()
        cpuChart.AxisX.Add(x_axis)

        ' The series is added only further down, so here the chart has no series, GetOldest
        ' returns Nothing and the axis gets the fallback window around now.
        SetAxisLimits(cpuChart, Date.Now)

        cpuChart.AxisY = New AxesCollection()
        Dim y_axis = New Axis()
        y_axis.MinValue = 0D
        y_axis.Foreground = New SolidColorBrush(Colors.DarkSlateGray)
        y_axis.LabelFormatter = AddressOf FormatCpu
        y_axis.Title = "CPU Usage"
        cpuChart.AxisY.Add(y_axis)
        cpuChart.Series = New SeriesCollection()
        cpuChart.Series.Add(series)


        Me.Controls.Add(cpuChart)

        ramChart = New LiveCharts.WinForms.CartesianChart()
        ramChart.Size = New Size(Me.Width * 2 / 3, Me.Height * 0.4)
        ramChart.Location = New Point((Me.Width / 2) - (ramChart.Size.Width / 2), Me.Height * 0.6)
        ramChart.Background = New SolidColorBrush(Colors.Gainsboro)
        Dim series2 As New LineSeries With {
            .Title = "Memory Usage",
            .PointGeometrySize = 0D,
            .Stroke = New SolidColorBrush(Colors.Tomato),
            .Fill = New SolidColorBrush(GetTransparentColor(Colors.Tomato)),
            .StrokeThickness = 5D,
            .Values = ramValues,
            .LineSmoothness = 0.2
        }
        Dim x_axis2 = New Axis()
        x_axis2.DisableAnimations = True
        x_axis2.Separator = New Separator()
        x_axis2.Title = "Time"
        x_axis2.Foreground = New SolidColorBrush(Colors.DarkSlateGray)
        x_axis2.Separator.Step = TimeSpan.FromSeconds(1).Ticks
        x_axis2.LabelFormatter = AddressOf FormatVal
        ramChart.AxisX = New AxesCollection()
        ramChart.AxisX.Add(x_axis2)

        SetAxisLimits(ramChart, Date.Now)

        ramChart.AxisY = New AxesCollection()
        Dim y_axis2 = New Axis()
        y_axis2.Foreground = New SolidColorBrush(Colors.DarkSlateGray)
        y_axis2.LabelFormatter = AddressOf FormatRam
        y_axis2.Title = "Memory Usage"
        y_axis2.MinValue = 0D
        ramChart.AxisY.Add(y_axis2)
        ramChart.Series = New SeriesCollection()
        ramChart.Series.Add(series2)

        Me.Controls.Add(ramChart)

    End Sub

    Private Function FormatCpu(ByVal arg As Double) As String
        ' The number uses the default conversion plus a unit suffix, so 42.5 becomes "42.5%".
        Return arg & "%"
    End Function

    Private Function FormatRam(ByVal arg As Double) As String
        Return arg & "MB"
    End Function

    ''' <summary>
    ''' Treats the axis value as ticks; a sample at 14:01:30 is labelled "01:30", dropping the hour.
    ''' </summary>
    Private Function FormatVal(ByVal arg As Double) As String
        Return (New Date(arg)).ToString("mm:ss")
    End Function
    Private Function GetTransparentColor(ByVal color As System.Windows.Media.Color) As System.Windows.Media.Color
        ' Alpha 170 of 255 leaves the fill about two-thirds opaque in the line's own hue.
        Return Windows.Media.Color.FromArgb(170, color.R, color.G, color.B)
    End Function

    ''' <summary>
    ''' Linear scan of the first series by Time that returns Nothing when the chart has no series;
    ''' the first series must hold at least one point because the scan starts at its first element.
    ''' </summary>
    Private Function GetOldest(ByVal chart As LiveCharts.WinForms.CartesianChart) As PerformanceData
        If chart Is Nothing OrElse chart.Series Is Nothing OrElse chart.Series.Count = 0 Then
            Return Nothing
        End If

        Dim cache = DirectCast(chart.Series(0).Values, ChartValues(Of PerformanceData))
        Dim oldest = cache(0)
        For Each element In cache
            If element.Time < oldest.Time Then
                oldest = element
            End If
        Next
        Return oldest
    End Function

    Private Function GetNewest(ByVal chart As LiveCharts.WinForms.CartesianChart) As PerformanceData
        If chart Is Nothing OrElse chart.Series Is Nothing OrElse chart.Series.Count = 0 Then
            Return Nothing
        End If
        Dim cache = DirectCast(chart.Series(0).Values, ChartValues(Of PerformanceData))
        Dim newest = cache(0)
        For Each element In cache
            If element.Time > newest.Time Then
                newest = element
            End If
        Next
        Return newest
    End Function

    ''' <summary>
    ''' Fits the X axis to the plotted samples: with samples at ticks 100 and 500 the axis runs from
    ''' 100 to 500; with one sample at 100, oldest and newest are the same object, so the maximum
    ''' becomes 101 to keep the range non-zero.
    ''' </summary>
    Private Sub SetAxisLimits(ByVal chart As LiveCharts.WinForms.CartesianChart, ByVal now As DateTime)
        If chart Is Nothing OrElse chart.AxisX Is Nothing OrElse chart.AxisX.Count = 0 Then
            Return
        End If
        Dim oldest = GetOldest(chart)
        Dim newest = GetNewest(chart)


        If Not oldest Is Nothing AndAlso Not newest Is Nothing Then
            chart.AxisX(0).MinValue = oldest.Time.Ticks
            chart.AxisX(0).MaxValue = If(oldest Is newest, newest.Time.Ticks + 1, newest.Time.Ticks)
        Else
            ' With no samples to measure, the axis spans seven seconds: six before now and one
            ' after.
            chart.AxisX(0).MinValue = now.Ticks - TimeSpan.FromSeconds(6).Ticks
            chart.AxisX(0).MaxValue = now.Ticks + TimeSpan.FromSeconds(1).Ticks
        End If

    End Sub

    ''' <summary>
    ''' The size argument is unused; layout comes from the panel's own Width and Height, and nothing
    ''' happens until AddControls has created the label and both charts.
    ''' </summary>
    Public Sub Resized(size As Size)
        If nameLabel Is Nothing OrElse cpuChart Is Nothing OrElse ramChart Is Nothing Then
            Return
        End If

        nameLabel.Size = New Size(Me.Width, 30)
        nameLabel.Location = New Size(0, 25)
        cpuChart.Size = New Size(Me.Width * 2 / 3, Me.Height * 0.4)
        cpuChart.Location = New Point((Me.Width / 2) - (cpuChart.Size.Width / 2), Me.Height * 0.15)
        ramChart.Size = New Size(Me.Width * 2 / 3, Me.Height * 0.4)
        ramChart.Location = New Point((Me.Width / 2) - (ramChart.Size.Width / 2), Me.Height * 0.6)
    End Sub

End Class
