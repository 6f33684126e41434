' Stand-in for the maker's BeltadorWPFInterfaces library, which can't be had: time frames, the
' capability analysis (SPC) figures and the WPF controls of the analysis window.
Imports System.Collections.ObjectModel
Imports BeltadorNeighborhood
Imports BeltadorGraphics

Namespace BeltadorWPFInterfaces

    ''' <summary>A named span of time, its dates worked out from today.</summary>
    Public Class SPCTimeFrame
        Public Enum SPCTimeFrameTypes
            ThisShift
            Today
            ThisWeek
            ThisMonth
            Last30Days
            ThisFiscalQuarter
            ThisYear
            ThisFiscalYear
            Custom
        End Enum
        Public ReadOnly Property Name As String
        Public ReadOnly Property TimeFrameType As SPCTimeFrameTypes
        Public Property StartDate As Date
        Public Property StopDate As Date
        Public Sub New(name As String, type As SPCTimeFrameTypes)
            Me.Name = name
            TimeFrameType = type
            RefreshDates()
        End Sub
        Public Sub RefreshDates()
            StopDate = Now
            Select Case TimeFrameType
                Case SPCTimeFrameTypes.ThisShift, SPCTimeFrameTypes.Today : StartDate = Today
                Case SPCTimeFrameTypes.ThisWeek : StartDate = Today.AddDays(-CInt(Today.DayOfWeek))
                Case SPCTimeFrameTypes.ThisMonth : StartDate = New Date(Today.Year, Today.Month, 1)
                Case SPCTimeFrameTypes.Last30Days : StartDate = Today.AddDays(-30)
                Case SPCTimeFrameTypes.ThisFiscalQuarter : StartDate = New Date(Today.Year, ((Today.Month - 1) \ 3) * 3 + 1, 1)
                Case SPCTimeFrameTypes.ThisYear, SPCTimeFrameTypes.ThisFiscalYear : StartDate = New Date(Today.Year, 1, 1)
            End Select
        End Sub
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>A system's recipes and output for one of its processes, from the system's cached data.</summary>
    Public Class SPCProcessEvaluation_StationProcess
        Public Property RecipeDataSet As DataSet
        Public Property OutputDataSet As DataSet
        Public Property RecipeModelField As String
        Public Property OutputModelField As String
        Friend Property System As BeltadorSystem
        Friend Property OutputTable As BeltadorEngine3.BeltadorData.Table
        ''' <summary>The display name of a field of one of the system's tables (the field's own name when it has none).</summary>
        Public Function GetFieldDescriptionByTableAndField(table As String, field As String) As String
            Dim f = System.Tables(table)?.Fields(field)
            Return If(f Is Nothing OrElse f.Display = "", field, f.Display)
        End Function
    End Class

    Public Class SPCProcessEvaluationData
        Public ReadOnly Property System As BeltadorSystem
        Public ReadOnly Property Processes As NotifiableCollection(Of Process)
        Public Sub New(sys As BeltadorSystem, processes As NotifiableCollection(Of Process))
            System = sys
            Me.Processes = processes
        End Sub
        ''' <summary>The system's part in the process of that name: its recipe and output tables as cached, and their model fields.</summary>
        Public Function ProcessData(processName As String) As SPCProcessEvaluation_StationProcess
            Dim ps = Processes.First(Function(p) p.Name = processName).ProcessSystems(System.GUID)
            Dim output = System.Tables(ps.OutputTable)
            Return New SPCProcessEvaluation_StationProcess With {.System = System, .OutputTable = output,
                .RecipeDataSet = System.SystemData(ps.RecipeTable).DataSet, .OutputDataSet = System.SystemData(ps.OutputTable).DataSet,
                .RecipeModelField = ps.RecipeModelField, .OutputModelField = output.ModelField}
        End Function
    End Class

    Public Class MonitorDisplayObject
        Public Enum MonitorDisplayTypes
            Station
        End Enum
        Public Sub New(systems As Dictionary(Of String, BeltadorSystem), process As Process, timeFrame As Object, skipTime As Object, displayType As MonitorDisplayTypes, title As String)
        End Sub
    End Class

    ''' <summary>A WPF control; Mono here has no WPF.</summary>
    Public Class TimeFrameDropdown
        Inherits System.Windows.Controls.UserControl
        Public Event DateSelectionChanged(sender As Object, dtStart As Date, dtStop As Date)
        Public ReadOnly Property SelectedItem As SPCTimeFrame
    End Class

    ''' <summary>A WPF control; Mono here has no WPF.</summary>
    Public Class WPF_SystemMonitor
        Inherits System.Windows.Controls.UserControl
        Public Sub SetData(items As ObservableCollection(Of MonitorDisplayObject))
            DataContext = items
        End Sub
    End Class

End Namespace

Namespace BeltadorWPFInterfaces.BeltadorSPC

    ''' <summary>X-bar and R chart figures of subgroups: control limits from the average range and the usual constants
    ''' for the subgroups' mean size (2 to 10).</summary>
    Public Class XbarR
        Private Shared ReadOnly A2 As Double() = {0, 0, 1.88, 1.023, 0.729, 0.577, 0.483, 0.419, 0.373, 0.337, 0.308}
        Private Shared ReadOnly D3 As Double() = {0, 0, 0, 0, 0, 0, 0, 0.076, 0.136, 0.184, 0.223}
        Private Shared ReadOnly D4 As Double() = {0, 0, 3.267, 2.574, 2.282, 2.114, 2.004, 1.924, 1.864, 1.816, 1.777}
        Public ReadOnly Property SubGroups As New List(Of SubGroup)
        Friend Property Sizes As New List(Of Integer)

        Private ReadOnly Property Size As Integer
            Get
                Return Math.Max(2, Math.Min(10, CInt(Math.Round(If(Sizes.Count = 0, 2, Sizes.Average)))))
            End Get
        End Property
        Private ReadOnly Property GrandAverage As Double
            Get
                Return If(SubGroups.Count = 0, 0, SubGroups.Average(Function(g) CDbl(g.Average)))
            End Get
        End Property
        Private ReadOnly Property AverageRange As Double
            Get
                Return If(SubGroups.Count = 0, 0, SubGroups.Average(Function(g) CDbl(g.Range)))
            End Get
        End Property
        Private Function Values(mode As XBarRBar.XBarRBarMode) As IEnumerable(Of Double)
            Return SubGroups.Select(Function(g) CDbl(If(mode = XBarRBar.XBarRBarMode.XBar, g.Average, g.Range)))
        End Function

        Public Function UCL(mode As XBarRBar.XBarRBarMode) As Double
            If mode = XBarRBar.XBarRBarMode.XBar Then Return Math.Round(GrandAverage + A2(Size) * AverageRange, 4)
            Return Math.Round(D4(Size) * AverageRange, 4)
        End Function
        Public Function LCL(mode As XBarRBar.XBarRBarMode) As Double
            If mode = XBarRBar.XBarRBarMode.XBar Then Return Math.Round(GrandAverage - A2(Size) * AverageRange, 4)
            Return Math.Round(D3(Size) * AverageRange, 4)
        End Function
        ''' <summary>The top of the chart: the highest of the points and the upper limit.</summary>
        Public Function MaxGraphValue(mode As XBarRBar.XBarRBarMode) As Double
            Return Values(mode).Concat({UCL(mode)}).Max
        End Function
        ''' <summary>The bottom of the chart: the lowest of the points and the lower limit.</summary>
        Public Function MinGraphValue(mode As XBarRBar.XBarRBarMode) As Double
            Return Values(mode).Concat({LCL(mode)}).Min
        End Function
    End Class

    ''' <summary>The SPC figures of a recipe's output field on a process's station over a date range: the passed units of the
    ''' recipe's model, their average, deviation, Cp and Cpk against the recipe's limits, control limits and X-bar/R subgroups
    ''' (by Day, Hour or Minute). The figures follow the recipe, mapping and grouping chosen; GetDataByRange takes the dates.</summary>
    Public Class SPCEvaluationDataPoints
        Private _recipe As DataRow
        Private _recipeOutputRowInformation As RecipeToOutputField
        Private _dateGroup As String = "Day"
        Public ReadOnly Property ProcessData As SPCProcessEvaluation_StationProcess
        Public Property StartDate As Date
        Public Property StopDate As Date
        Public ReadOnly Property LastOutputData As DataTable
        Public ReadOnly Property XbarR As New XbarR
        Public ReadOnly Property ModelNumber As String = ""
        Public ReadOnly Property Average As String = ""
        Public ReadOnly Property Cp As String = ""
        Public ReadOnly Property Cpk As String = ""
        Public ReadOnly Property StandardDeviation As String = ""
        Public ReadOnly Property Variance As String = ""
        Public ReadOnly Property USL As String = ""
        Public ReadOnly Property LSL As String = ""
        Public ReadOnly Property UCL As String = ""
        Public ReadOnly Property LCL As String = ""
        Public ReadOnly Property Records As String = "0"
        Public Sub New(sys As BeltadorSystem, process As Process, group As Object, timeFrame As Object, processData As SPCProcessEvaluation_StationProcess)
            Me.ProcessData = processData
        End Sub

        Public Property Recipe As DataRow
            Get
                Return _recipe
            End Get
            Set(value As DataRow)
                _recipe = value
                Calculate()
            End Set
        End Property
        Public Property RecipeOutputRowInformation As RecipeToOutputField
            Get
                Return _recipeOutputRowInformation
            End Get
            Set(value As RecipeToOutputField)
                _recipeOutputRowInformation = value
                Calculate()
            End Set
        End Property
        Public Property DateGroup As String
            Get
                Return _dateGroup
            End Get
            Set(value As String)
                _dateGroup = value
                Calculate()
            End Set
        End Property

        ''' <summary>Takes the units between StartDate and StopDate.</summary>
        Public Sub GetDataByRange()
            Calculate()
        End Sub

        Private Shared Function Figure(value As Double) As String
            Return If(Double.IsNaN(value) OrElse Double.IsInfinity(value), "", value.ToString("0.####"))
        End Function

        Private Sub Calculate()
            _LastOutputData = Nothing
            XbarR.SubGroups.Clear()
            XbarR.Sizes.Clear()
            _ModelNumber = ""
            _Average = ""
            _Cp = ""
            _Cpk = ""
            _StandardDeviation = ""
            _Variance = ""
            _USL = ""
            _LSL = ""
            _UCL = ""
            _LCL = ""
            _Records = "0"
            Dim mapping = RecipeOutputRowInformation
            If Recipe Is Nothing OrElse mapping Is Nothing OrElse ProcessData?.OutputTable Is Nothing Then Return
            Dim table = ProcessData.OutputTable
            Dim data = ProcessData.OutputDataSet.Tables(0)
            _ModelNumber = Convert.ToString(Recipe(ProcessData.RecipeModelField))
            If Not data.Columns.Contains(mapping.OutputField) OrElse Not data.Columns.Contains(table.DateField) Then Return
            Dim rows = data.Rows.Cast(Of DataRow).Where(Function(r) String.Equals(Convert.ToString(r(ProcessData.OutputModelField)), ModelNumber, StringComparison.OrdinalIgnoreCase) AndAlso
                Not IsDBNull(r(mapping.OutputField)) AndAlso CDate(r(table.DateField)) >= StartDate AndAlso CDate(r(table.DateField)) <= StopDate AndAlso
                (table.CodeField = "" OrElse Not data.Columns.Contains(table.CodeField) OrElse Convert.ToString(r(table.CodeField)) = "1")).OrderBy(Function(r) CDate(r(table.DateField))).ToList
            _Records = rows.Count.ToString
            ' A TARGET mapping has one recipe field, which is then both limits.
            _USL = Convert.ToString(Recipe(mapping.MaxRecipeField))
            _LSL = If(mapping.Type = "RANGE", Convert.ToString(Recipe(mapping.MinRecipeField)), USL)
            If rows.Count = 0 Then Return
            _LastOutputData = data.Clone
            rows.ForEach(Sub(r) LastOutputData.ImportRow(r))
            Dim values = rows.Select(Function(r) CDbl(r(mapping.OutputField))).ToList
            Dim mean = values.Average
            Dim deviation = If(values.Count > 1, Math.Sqrt(values.Sum(Function(v) (v - mean) ^ 2) / (values.Count - 1)), 0)
            _Average = Figure(mean)
            _StandardDeviation = Figure(deviation)
            _Variance = Figure(deviation ^ 2)
            _UCL = Figure(mean + 3 * deviation)
            _LCL = Figure(mean - 3 * deviation)
            If deviation > 0 AndAlso IsNumeric(USL) AndAlso IsNumeric(LSL) Then
                _Cp = Figure((CDbl(USL) - CDbl(LSL)) / (6 * deviation))
                _Cpk = Figure(Math.Min(CDbl(USL) - mean, mean - CDbl(LSL)) / (3 * deviation))
            End If
            Dim format = If(DateGroup = "Minute", "yyyy-MM-dd HH:mm", If(DateGroup = "Hour", "yyyy-MM-dd HH:00", "yyyy-MM-dd"))
            For Each g In rows.GroupBy(Function(r) CDate(r(table.DateField)).ToString(format))
                Dim v = g.Select(Function(r) CDbl(r(mapping.OutputField))).ToList
                XbarR.SubGroups.Add(New SubGroup With {.Symbol = g.Key, .Average = Math.Round(v.Average, 4), .Range = Math.Round(v.Max - v.Min, 4)})
                XbarR.Sizes.Add(v.Count)
            Next
        End Sub
    End Class

End Namespace
