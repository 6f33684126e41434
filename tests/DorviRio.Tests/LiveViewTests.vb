Imports BeltadorNeighborhood

<TestFixture>
Public Class LiveViewTests
    Inherits DashboardTest

    <Test>
    Public Sub TagViewerListsTheStationsTagsWithTheirAliasAndChangingValuesAndMonitorsTheChosenOne()
        Dim form = Start()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Tag Viewer").PerformClick()
        Dim viewer = Application.OpenForms.OfType(Of Global.DorviRio.SubTagViewer).Single
        Dim list = Descendants(Of ListView)(viewer).Single
        Assert.That(WaitFor(Function() list.Items.Count = 4))
        Dim rows = list.Items.Cast(Of ListViewItem).ToDictionary(Function(i) CStr(i.Tag))
        Assert.That(rows("Cycle.Step").SubItems(3).Text, [Is].EqualTo("Cycle Step"))
        Dim running = rows("Cycle.Running").SubItems(2)
        Dim first = running.Text
        Assert.That(WaitFor(Function() running.Text <> first, 5), "values are refreshed")

        rows("Charge.Weight").Selected = True
        list.ContextMenuStrip.Items(0).PerformClick()
        Dim monitor = Application.OpenForms.OfType(Of Global.DorviRio.SubTagViewer).Single(Function(f) f IsNot viewer)
        Dim watched = Descendants(Of ListView)(monitor).Single
        Assert.That(WaitFor(Function() watched.Items.Count = 1))
        Assert.That(CStr(watched.Items(0).Tag), [Is].EqualTo("Charge.Weight"))
    End Sub

    <Test>
    Public Sub LiveScreenTakesControlAndRecords()
        Dim data = StationData()
        Dim form = StartOn(data)
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Open Live Screen").PerformClick()
        Dim live = form.MdiChildren.OfType(Of Global.DorviRio.LiveScreen).Single
        Dim menu = Member(Of ContextMenuStrip)(live, "ContextMenuStrip1").Items.OfType(Of ToolStripMenuItem)
        SignIn("admin")
        menu.Single(Function(i) i.Text = "Take Control").PerformClick()
        live.GetType.GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(live, {New KeyEventArgs(Keys.A)})
        Dim requests = Function() If(File.Exists(Path.Combine(data, "Requests.log")), File.ReadAllText(Path.Combine(data, "Requests.log")), "")
        Assert.That(WaitFor(Function() requests().Contains("Key 65 UP")), "the key reaches the station")

        menu.Single(Function(i) i.Text = "Record Screen").PerformClick()
        Assert.That(requests(), Does.Contain("STARTRECORDING"))
        Assert.That(menu.Any(Function(i) i.Text = "Stop Recording"))
    End Sub

    <Test>
    Public Sub ATilesPerformanceClientCollectsItsStationsCpuAndMemory()
        Dim form = Start()
        Dim tile = Descendants(Of Global.DorviRio.Controls.SystemDockPanel)(form).Single
        Assert.That(WaitFor(Function() tile.PerformanceClient.MemoryData.Count >= 2))
        Assert.That(CDbl(tile.PerformanceClient.MemoryData.Last.MemoryValue), [Is].GreaterThan(0))
        Assert.That(CDbl(tile.PerformanceClient.CpuData.Last.Value), [Is].GreaterThanOrEqualTo(0))
    End Sub

    <Test>
    Public Sub ATileShowsItsStationGoingOfflineAndRecovers()
        Dim form = Start()
        Dim tile = Descendants(Of Global.DorviRio.Controls.SystemDockPanel)(form).Single
        Assert.That(WaitFor(Function() tile.system.Online))
        station.Kill()
        Assert.That(WaitFor(Function() Not tile.system.Online), "the tile's station stopped answering")
        station = StartStation(port, samePort:=True)
        Assert.That(WaitFor(Function() tile.system.Online), "it answers again")
    End Sub
End Class
