Imports BeltadorNeighborhood

<TestFixture>
Public Class LiveViewTests
    Inherits DashboardTest

    <Test>
    Public Sub TagViewerListsTheStationsTagsWithTheirAliasAndChangingValuesAndMonitorsTheChosenOne()
        Dim form = Start()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Tag Viewer").PerformClick()
        ' The Tag Viewer is found among all open forms, not among the MDI children as the live
        ' screen is.
        Dim viewer = Application.OpenForms.OfType(Of Global.DorviRio.SubTagViewer).Single
        Dim list = Descendants(Of ListView)(viewer).Single
        Assert.That(WaitFor(Function() list.Items.Count = 6))
        ' The rows are keyed by the tag name kept in each item's Tag. ToDictionary throws if two
        ' rows carry the same tag.
        Dim rows = list.Items.Cast(Of ListViewItem).ToDictionary(Function(i) CStr(i.Tag))
        ' Sub-item 3 holds the alias and sub-item 2 the value.
        Assert.That(rows("Cycle.Step").SubItems(3).Text, [Is].EqualTo("Cycle Step"))
        ' The sub-item object is captured, and its text is polled for up to 5 seconds, so the
        ' refresh must update the same item in place.
        Dim running = rows("Cycle.Running").SubItems(2)
        Dim first = running.Text
        Assert.That(WaitFor(Function() running.Text <> first, 5), "values are refreshed")

        rows("Charge.Weight").Selected = True
        list.ContextMenuStrip.Items(0).PerformClick()
        ' The monitor is a second SubTagViewer, told apart from the first by reference.
        Dim monitor = Application.OpenForms.OfType(Of Global.DorviRio.SubTagViewer).Single(Function(f) f IsNot viewer)
        Dim watched = Descendants(Of ListView)(monitor).Single
        Assert.That(WaitFor(Function() watched.Items.Count = 1))
        Assert.That(CStr(watched.Items(0).Tag), [Is].EqualTo("Charge.Weight"))
    End Sub

    <Test>
    Public Sub LiveScreenTakesControlAndRecordsAndTheRecordingIsListed()
        ' StationData writes Station.xml into the station's data folder before StartOn starts on
        ' it. The version 4.0.0 decides what the live screen may do.
        Dim data = StationData(Sub(d) File.WriteAllText(Path.Combine(d, "Station.xml"), "<STATION><Name>Charger 1</Name><Version>4.0.0</Version></STATION>"))
        Dim form = StartOn(data)
        ' GetInstance is the neighbourhood singleton; the station must be online before the live
        ' screen can connect.
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Open Live Screen").PerformClick()
        Dim live = form.MdiChildren.OfType(Of Global.DorviRio.LiveScreen).Single
        ' Member reads the panel through a non-public instance property.
        Dim panel = Member(Of Control)(live, "VNCPanel1")
        Assert.That(WaitFor(Function() panel.BackgroundImage IsNot Nothing), "a 4.0.0 station's screen is shown")
        ' A quarter of the way into the station's screen as it is shown: its blue across the frame's middle row and column, stretched to the panel.
        ' The pointer goes there before Take Control, so that every move the program sends is from there.
        Dim frame = CType(panel.BackgroundImage, Bitmap)
        ' Colours are compared by ToArgb because a pixel read back is not a named colour, so
        ' comparing the Color values directly could fail.
        Dim blue = Function(x As Integer, y As Integer) frame.GetPixel(x, y).ToArgb = Color.FromArgb(30, 60, 90).ToArgb
        Dim across = Enumerable.Range(0, frame.Width).Where(Function(x) blue(x, frame.Height \ 2)).ToList
        Dim down = Enumerable.Range(0, frame.Height).Where(Function(y) blue(frame.Width \ 2, y)).ToList
        ' The formula (first*3 + last)/4 lies a quarter of the way from the first blue pixel to
        ' the last, then is scaled from frame to panel. Example: blue from x=100 to x=500 gives
        ' (300+500)/4 = 200; with a panel of 800 and a frame of 400 that becomes 400.
        Dim quarter As New Point(CInt((across.First * 3 + across.Last) / 4 * panel.Width / frame.Width), CInt((down.First * 3 + down.Last) / 4 * panel.Height / frame.Height))
        Cursor.Position = panel.PointToScreen(quarter)
        Dim menu = Member(Of ContextMenuStrip)(live, "ContextMenuStrip1").Items.OfType(Of ToolStripMenuItem)
        ' The sign-in answer is set up before Take Control opens the modal login. Without a
        ' password, the user name is used as the password.
        SignIn("admin")
        menu.Single(Function(i) i.Text = "Take Control").PerformClick()
        ' Keys.A is key code 65, the number the request log must show.
        live.GetType.GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(live, {New KeyEventArgs(Keys.A)})
        ' Before the station logs anything, the file may not exist, and the text counts as empty.
        Dim requests = Function() If(File.Exists(Path.Combine(data, "Requests.log")), File.ReadAllText(Path.Combine(data, "Requests.log")), "")
        Assert.That(WaitFor(Function() requests().Contains("Key 65 UP")), "the key reaches the station")
        ' The move comes before the press, so the press is sent from the quarter point.
        Mouse(panel, "Move", MouseButtons.None, quarter.X, quarter.Y)
        Mouse(panel, "Down", MouseButtons.Left, quarter.X, quarter.Y)
        Dim landed = Function() Text.RegularExpressions.Regex.Match(requests(), "LEFT DOWN at (\d+),(\d+)")
        Assert.That(WaitFor(Function() landed().Success))
        ' A tolerance of 2 allows for rounding in the scaling both ways.
        Assert.That({CInt(landed().Groups(1).Value), CInt(landed().Groups(2).Value)}, [Is].EqualTo({200, 150}).Within(2), "the pointer reaches a quarter of the station's screen")

        menu.Single(Function(i) i.Text = "Record Screen").PerformClick()
        ' Checked at once without WaitFor, so the start request must already be logged when the
        ' click returns.
        Assert.That(requests(), Does.Contain("STARTRECORDING"))
        menu.Single(Function(i) i.Text = "Stop Recording").PerformClick()
        ' Single requires exactly one file in Recordings after stopping.
        Dim recording = Path.GetFileName(Directory.GetFiles(Path.Combine(data, "Recordings")).Single)
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Screen Recordings").PerformClick()
        Dim viewer = form.MdiChildren.OfType(Of BeltadorComponents.Video.RecordingViewer).Single
        Assert.That(Descendants(Of ListBox)(viewer).Single.Items, [Is].EqualTo({recording}))
        ' ShownRows sums the rows of grids, tree nodes and list items besides the list box, and
        ' exactly one is expected.
        Assert.That(ShownRows(viewer), [Is].EqualTo(1), "beside the trigger")
    End Sub

    <Test>
    Public Sub SelectingATileShowsItsStationsCpuAndMemoryInTheCentrePanelFromVersion308()
        Dim oldPort As Integer
        ' StartStation sets oldPort through ByRef to the free port it chose, serving a station
        ' that reports version 3.0.7.
        Dim old = StartStation(oldPort, StationData(Sub(d) File.WriteAllText(Path.Combine(d, "Station.xml"), "<STATION><Name>Old</Name><Version>3.0.7</Version></STATION>")))
        Try
            ' The second system, Old, points at the older station's port, so one tile is on each
            ' side of version 3.0.8.
            Dim form = StartOn(StationData(Sub(d) File.WriteAllText(Path.Combine(d, "Station.xml"), "<STATION><Name>Charger 1</Name><Version>4.0.0</Version></STATION>")), Tuple.Create("Old", oldPort))
            Dim tiles = Descendants(Of Global.DorviRio.Controls.SystemDockPanel)(form)
            Dim tile = tiles.Single(Function(t) t.system.Display = "Charger 1")
            ' At least two memory samples and every tile online are needed before the charts can
            ' be checked.
            Assert.That(WaitFor(Function() tile.PerformanceClient.MemoryData.Count >= 2 AndAlso tiles.All(Function(t) t.system.Online)))
            Assert.That(tile.GetType.GetField("backwardsCompatibility", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(tile), [Is].False, "a 4.0.0 station's screen is shown")

            ' DisableCenterPanel is shared. It is cleared so that selecting a tile may show the
            ' centre panel.
            Global.DorviRio.DorviRio.DisableCenterPanel = False
            Dim centre = Global.DorviRio.DorviRio.CenterPanel
            Mouse(tile, "Down", MouseButtons.Left, 20, 40)
            Assert.That(centre.Visible AndAlso centre.SelectedDock Is tile)
            ' The chart data is read from non-public fields. With ?. the wait sees a null list as
            ' not yet true instead of throwing.
            Dim values = Function(chart As String) CType(centre.GetType.GetField(chart, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(centre), IEnumerable(Of BeltadorComponents.Performance.PerformanceData))
            Assert.That(WaitFor(Function() values("ramValues")?.Count >= 2))
            Assert.That(values("cpuValues"), [Is].Not.Empty)
            ' Samples from the Processor source must go to the CPU chart only, and every other
            ' source to the memory chart.
            Assert.That(values("cpuValues").All(Function(p) p.Source = "Processor" AndAlso CDbl(p.Value) >= 0), "the CPU chart gets the CPU figures")
            Assert.That(values("ramValues").All(Function(p) p.Source <> "Processor" AndAlso CDbl(p.MemoryValue) > 0), "the memory chart the memory figures")
            Threading.Thread.Sleep(1100)
            Mouse(tiles.Single(Function(t) t.system.Display = "Old"), "Down", MouseButtons.Left, 20, 40)
            ' Selecting the older tile must hide the panel rather than keep the previous tile's
            ' figures.
            Assert.That(WaitFor(Function() Not centre.Visible), "a station before 3.0.8 has no performance figures")
        Finally
            ' The extra station process is killed even when an assertion fails.
            old.Kill()
        End Try
    End Sub

    <Test>
    Public Sub TheGroupingsDotShowsTheStationGoingOfflineAndRecovering()
        Dim form = Start()
        ' Joining two groups puts Charger 1 under Groupings twice, once under each group.
        JoinGroup(form, "Line A", "Charger 1", addGroup:=True)
        JoinGroup(form, "Line B", "Charger 1", addGroup:=True)
        Dim items = MenuItem(form, "Systems", "Groupings").DropDownItems.Cast(Of ToolStripItem).Where(Function(i) i.Text.Trim = "Charger 1").ToList
        Assert.That(items.Count, [Is].EqualTo(2), "an item under each group")
        ' Is compares by reference, so each item must carry the shared green-dot image itself.
        Assert.That(WaitFor(Function() items.All(Function(i) i.Image Is Mod_DashboardMain.imgGreenDot)))
        station.Kill()
        Assert.That(WaitFor(Function() items.All(Function(i) i.Image Is Mod_DashboardMain.imgRedDot)), "the station stopped answering")
        ' samePort keeps the port that System.xml names, so the same tile can find the station
        ' again; the new process replaces the stored one.
        station = StartStation(port, samePort:=True)
        Assert.That(WaitFor(Function() items.All(Function(i) i.Image Is Mod_DashboardMain.imgGreenDot)), "it answers again")
    End Sub
End Class
