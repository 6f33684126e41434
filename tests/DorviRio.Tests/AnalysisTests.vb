Imports BeltadorNeighborhood

<TestFixture>
Public Class AnalysisTests
    Inherits DashboardTest

    <Test>
    Public Sub StationMonitorCachesTheOnlineStationsAndShowsTheSystems()
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        Dim sys = GetInstance.Systems(0)
        Assert.That(WaitFor(Function() sys.Online AndAlso sys.Tables.Count = 2))
        MenuItem(form, "Data Analysis", "Station Monitor").PerformClick()
        Assert.That(sys.SystemData("FinalData").DataSet.Tables(0).Rows.Count, [Is].EqualTo(3), "the online station's output is cached")
        Dim monitor = Application.OpenForms.OfType(Of BeltadorHybridUI.SystemMonitor).Single
        Assert.That(Descendants(Of ListBox)(monitor).Single.Items.Count, [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub FlowmetersShowTheSystems()
        Dim form = Start(Tuple.Create("Second", FreePort()))
        MenuItem(form, "Flowmeters").PerformClick()
        Assert.That(Descendants(Of ListBox)(form.MdiChildren.OfType(Of BeltadorHybridUI.FlowmeterStats).Single).Single.Items.Cast(Of String), [Is].EqualTo({"Charger 1", "Second"}))
    End Sub
End Class

<TestFixture>
Public Class ShiftTests
    Inherits DashboardTest

    <Test>
    Public Sub LinesAndShiftsAreAddedTimedAndKept()
        Dim form = Start()
        MenuItem(form, "Data Analysis", "Configuration", "Shifts").PerformClick()
        Dim shifts = form.MdiChildren.OfType(Of Global.DorviRio.ShiftForm).Single
        AnswerInput("New Assembly Line", "Line A")
        Member(Of ToolStripMenuItem)(shifts, "mnuAddLine").PerformClick()
        Member(Of ListBox)(shifts, "lstLines").SelectedIndex = 0
        AnswerInput("New Shift", "Day")
        Member(Of ToolStripMenuItem)(shifts, "mnuAddShift").PerformClick()
        Member(Of ListBox)(shifts, "lstShifts").SelectedIndex = 0
        Member(Of DateTimePicker)(shifts, "tpStart").Value = New Date(2000, 1, 1, 6, 30, 0)

        GetInstance.ReloadNeighborhood(folder)
        Dim kept = GetInstance.Lines.Single
        Assert.That(kept.Name, [Is].EqualTo("Line A"))
        Assert.That(kept.Shifts.Single.Name & " " & kept.Shifts.Single.StartTime & "-" & kept.Shifts.Single.EndTime, [Is].EqualTo("Day 06:30:00-16:00:00"))
    End Sub
End Class
