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
    Public Sub ATilesPerformanceClientCollectsItsStationsCpuAndMemoryForTheCentrePanelOfVersion308AndLater()
        Dim oldPort As Integer
        Dim old = StartStation(oldPort, StationData(Sub(d) File.WriteAllText(Path.Combine(d, "Station.xml"), "<STATION><Name>Old</Name><Version>3.0.7</Version></STATION>")))
        Try
            Dim form = Start(Tuple.Create("Old", oldPort))
            Dim tiles = Descendants(Of Global.DorviRio.Controls.SystemDockPanel)(form)
            Dim tile = tiles.Single(Function(t) t.system.Display = "Charger 1")
            Assert.That(WaitFor(Function() tile.PerformanceClient.MemoryData.Count >= 2 AndAlso tiles.All(Function(t) t.system.Online)))
            Assert.That(CDbl(tile.PerformanceClient.MemoryData.Last.MemoryValue), [Is].GreaterThan(0))
            Assert.That(CDbl(tile.PerformanceClient.CpuData.Last.Value), [Is].GreaterThanOrEqualTo(0))

            Global.DorviRio.DorviRio.DisableCenterPanel = False
            Dim centre = Global.DorviRio.DorviRio.CenterPanel
            Mouse(tile, "Down", MouseButtons.Left, 20, 40)
            Assert.That(centre.Visible AndAlso centre.SelectedDock Is tile)
            Threading.Thread.Sleep(1100)
            Mouse(tiles.Single(Function(t) t.system.Display = "Old"), "Down", MouseButtons.Left, 20, 40)
            Assert.That(WaitFor(Function() Not centre.Visible), "a station before 3.0.8 has no performance figures")
        Finally
            old.Kill()
        End Try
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
