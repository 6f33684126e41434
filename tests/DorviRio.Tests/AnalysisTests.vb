Imports BeltadorNeighborhood

<TestFixture>
Public Class AnalysisTests
    Inherits DashboardTest

    ''' <summary>
    ''' One station answers and the other does not; the monitor must cache the online station's
    ''' output and list a row per station, with zeros and an empty last column for the offline one.
    ''' </summary>
    <Test>
    Public Sub StationMonitorCachesTheOnlineStationsAndShowsTheirFigures()
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        Dim sys = GetInstance.Systems(0)
        ' Waits for the station to come online and for both of its tables to load before the
        ' monitor is opened.
        Assert.That(WaitFor(Function() sys.Online AndAlso sys.Tables.Count = 2))
        MenuItem(form, "Data Analysis", "Station Monitor").PerformClick()
        Assert.That(sys.SystemData("FinalData").DataSet.Tables(0).Rows.Count, [Is].EqualTo(3), "the online station's output is cached")
        Dim monitor = Application.OpenForms.OfType(Of BeltadorHybridUI.SystemMonitor).Single
        ' Each row is turned into its sub-item texts joined by spaces, so the whole row is
        ' compared as one string.
        Dim rows = Descendants(Of ListView)(monitor).Single.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text)))
        Assert.That(rows, [Is].EqualTo({"Charger 1 Online 3 2 1 1000000043", "Dead Station Offline 0 0 0 "}))
    End Sub

    ''' <summary>
    ''' Only the online station's two meters are listed, and the Total meter shows its value in the
    ''' third column.
    ''' </summary>
    <Test>
    Public Sub FlowmetersShowTheOnlineStationsFlowmeterValues()
        Dim form = Start(Tuple.Create("Second", FreePort()))
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        MenuItem(form, "Flowmeters").PerformClick()
        Dim meters = Descendants(Of ListView)(form.MdiChildren.OfType(Of BeltadorHybridUI.FlowmeterStats).Single).Single.Items.Cast(Of ListViewItem)
        Assert.That(meters.Select(Function(i) i.Text & " " & i.SubItems(1).Text), [Is].EqualTo({"Charger 1 Flow Rate", "Charger 1 Total"}))
        Assert.That(meters.Last.SubItems(2).Text, [Is].EqualTo("152.4"))
    End Sub
End Class

<TestFixture>
Public Class ShiftTests
    Inherits DashboardTest

    ''' <summary>
    ''' Each input answer is armed before the menu click that asks for a name; a line is selected
    ''' before its shift is added, and the start time is set through the picker.
    ''' </summary>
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
        ' Only the time of day is kept, so the reloaded start reads 06:30:00; the end time of
        ' 16:00:00 is not set by the test.
        Member(Of DateTimePicker)(shifts, "tpStart").Value = New Date(2000, 1, 1, 6, 30, 0)

        ' Reloading from the data folder shows that each change was written at once, with no Save
        ' click.
        GetInstance.ReloadNeighborhood(folder)
        Dim kept = GetInstance.Lines.Single
        Assert.That(kept.Name, [Is].EqualTo("Line A"))
        Assert.That(kept.Shifts.Single.Name & " " & kept.Shifts.Single.StartTime & "-" & kept.Shifts.Single.EndTime, [Is].EqualTo("Day 06:30:00-16:00:00"))
    End Sub
End Class
