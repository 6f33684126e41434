Imports BeltadorNeighborhood

<TestFixture>
Public Class AnalysisTests
    Inherits DashboardTest

    <Test>
    Public Sub StationMonitorCachesTheOnlineStationsAndShowsTheSystems()
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        Dim sys = GetInstance.Systems(0)
        Assert.That(WaitFor(Function() sys.Online AndAlso sys.TablesReady))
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
