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

    ''' <summary>A system's recipes and output for one of its processes.</summary>
    Public Class SPCProcessEvaluation_StationProcess
        Public Property RecipeDataSet As DataSet
        Public Property OutputDataSet As DataSet
        Public Property RecipeModelField As String
        Public Property OutputModelField As String
        Public Function GetFieldDescriptionByTableAndField(table As String, field As String) As String
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Function
    End Class

    Public Class SPCProcessEvaluationData
        Public ReadOnly Property System As BeltadorSystem
        Public ReadOnly Property Processes As NotifiableCollection(Of Process)
        Public Sub New(sys As BeltadorSystem, processes As NotifiableCollection(Of Process))
            System = sys
            Me.Processes = processes
        End Sub
        Public Function ProcessData(processName As String) As SPCProcessEvaluation_StationProcess
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Function
    End Class

    Public Class MonitorDisplayObject
        Public Enum MonitorDisplayTypes
            Station
        End Enum
        Public ReadOnly Property Systems As Dictionary(Of String, BeltadorSystem)
        Public ReadOnly Property Process As Process
        Public ReadOnly Property TimeFrame As Object
        Public ReadOnly Property SkipTime As Object
        Public ReadOnly Property DisplayType As MonitorDisplayTypes
        Public ReadOnly Property Title As String
        Public Sub New(systems As Dictionary(Of String, BeltadorSystem), process As Process, timeFrame As Object, skipTime As Object, displayType As MonitorDisplayTypes, title As String)
            Me.Systems = systems
            Me.Process = process
            Me.TimeFrame = timeFrame
            Me.SkipTime = skipTime
            Me.DisplayType = displayType
            Me.Title = title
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

    Public Class XbarR
        Public ReadOnly Property SubGroups As New List(Of SubGroup)
        Public Function UCL(mode As XBarRBar.XBarRBarMode) As Double
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Function
        Public Function LCL(mode As XBarRBar.XBarRBarMode) As Double
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Function
        Public Function MaxGraphValue(mode As XBarRBar.XBarRBarMode) As Double
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Function
        Public Function MinGraphValue(mode As XBarRBar.XBarRBarMode) As Double
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Function
    End Class

    ''' <summary>The SPC figures of an output field of a process's station over a date range.</summary>
    Public Class SPCEvaluationDataPoints
        Public ReadOnly Property System As BeltadorSystem
        Public ReadOnly Property Process As Process
        Public ReadOnly Property ProcessData As SPCProcessEvaluation_StationProcess
        Public Property Recipe As DataRow
        Public Property RecipeOutputRowInformation As RecipeToOutputField
        Public Property DateGroup As String
        Public Property StartDate As Date
        Public Property StopDate As Date
        Public ReadOnly Property LastOutputData As DataTable
        Public ReadOnly Property XbarR As New XbarR
        Public ReadOnly Property ModelNumber As String
        Public ReadOnly Property Average As String
        Public ReadOnly Property Cp As String
        Public ReadOnly Property Cpk As String
        Public ReadOnly Property StandardDeviation As String
        Public ReadOnly Property Variance As String
        Public ReadOnly Property USL As String
        Public ReadOnly Property LSL As String
        Public ReadOnly Property UCL As String
        Public ReadOnly Property LCL As String
        Public ReadOnly Property Records As String
        Public Sub New(sys As BeltadorSystem, process As Process, group As Object, timeFrame As Object, processData As SPCProcessEvaluation_StationProcess)
            System = sys
            Me.Process = process
            Me.ProcessData = processData
        End Sub
        Public Sub GetDataByRange()
            Throw New NotImplementedException("Capability analysis comes with the data analysis jobs.")
        End Sub
    End Class

End Namespace
