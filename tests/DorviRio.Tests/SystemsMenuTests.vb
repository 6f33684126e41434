Imports DorviRio.Controls
Imports BeltadorNeighborhood

<TestFixture>
Public Class SystemsMenuTests
    Inherits DashboardTest

    ''' <summary>
    ''' Collects the Display name of each SystemDockPanel's system in the order Descendants returns
    ''' them, so the assertions check both which tiles exist and their order.
    ''' </summary>
    Private Function Tiles(form As Form) As List(Of String)
        Return Descendants(Of SystemDockPanel)(form).Select(Function(t) t.system.Display).ToList
    End Function

    <Test>
    Public Sub ManualEntryAddsAKeptWatchedSystemAndCancelAddsNothing()
        Dim form = Start()
        ' The dialog answer is registered before the click because PerformClick does not return
        ' until the menu handler ends; answered() then confirms the form was really shown. The new
        ' system points at the fixture's port on loopback.
        Dim answered = AnswerSystemForm("OK", "Display", "Added", "IP", "127.0.0.1", "ListenPort", port.ToString)
        MenuItem(form, "Systems", "Add System...", "Manual Entry").PerformClick()
        Assert.That(answered())
        Assert.That(Tiles(form), [Is].EqualTo({"Charger 1", "Added"}))
        Assert.That(SavedSystems, [Is].EqualTo({"Charger 1", "Added"}))
        Dim added = MenuItem(form, "Systems", "Groupings", "Added")
        ' The green dot may appear some time after the click, so WaitFor polls for it. `Is`
        ' compares the image by reference with the shared imgGreenDot.
        Assert.That(WaitFor(Function() added.Image Is Mod_DashboardMain.imgGreenDot), "the added system is watched")

        ' The returned check is not kept here; the unchanged tile and saved lists are the evidence
        ' that Cancel added nothing.
        AnswerSystemForm("Cancel")
        MenuItem(form, "Systems", "Add System...", "Manual Entry").PerformClick()
        Assert.That(Tiles(form), [Is].EqualTo({"Charger 1", "Added"}))
        Assert.That(SavedSystems, [Is].EqualTo({"Charger 1", "Added"}))
    End Sub

    <Test>
    Public Sub SystemDetailsEditsTheSystemAndCancelKeepsItsName()
        Dim form = Start()
        ' Putting "Charger 1" into a new group gives it its own submenu under Groupings, which
        ' holds the System Details item clicked below.
        JoinGroup(form, "Line A", "Charger 1", addGroup:=True)
        AnswerSystemForm("Cancel")
        MenuItem(form, "Systems", "Groupings", "Charger 1", "System Details").PerformClick()
        Assert.That(GetInstance.Systems(0).Display, [Is].EqualTo("Charger 1"))

        AnswerSystemForm("OK", "Display", "Renamed")
        MenuItem(form, "Systems", "Groupings", "Charger 1", "System Details").PerformClick()
        Assert.That(SavedSystems, [Is].EqualTo({"Renamed"}))
        ' The Systems menu is opened before its Groupings texts are read, so the check sees the
        ' entries as shown after the rename.
        MenuItem(form, "Systems").ShowDropDown()
        Assert.That(GroupingsTexts(form), Has.Member("Renamed").And.No.Member("Charger 1"), "the group's item is renamed")
    End Sub

    <Test>
    Public Sub AutoDiscoveryListsTheAnsweringStationsAndAddsTheChosenOne()
        station = StartStation(port)
        folder = NewNeighborhood()
        ' The first address uses a free port where nothing listens; only the second, the started
        ' station's port, can answer. The list should therefore end up with the station alone.
        GetInstance.EnvironmentItems("AutoDiscoveryAddresses").Value = "127.0.0.1:" & FreePort() & ",127.0.0.1:" & port
        Dim form = MainForm()
        ' When the probe form appears, the handler waits up to 5 for its single ListBox to fill,
        ' selects the first entry and presses Add.
        Dim chosen = WhenShown(Function(f) TypeOf f Is BeltadorAutoDiscovery.ProbeForm, Sub(f)
                                                                                           Dim found = Descendants(Of ListBox)(f).Single
                                                                                           WaitFor(Function() found.Items.Count > 0, 5)
                                                                                           found.SelectedIndex = 0
                                                                                           Click(f, "Add")
                                                                                       End Sub)
        Dim accepted = AnswerSystemForm("OK")
        MenuItem(form, "Systems", "Add System...", "Auto Discovery").PerformClick()
        Assert.That(chosen() AndAlso accepted())
        Assert.That(Tiles(form), [Is].EqualTo({"Charger 1"}))
        ' ListenPort is held as a string, hence port.ToString in the comparison.
        Assert.That(GetInstance.Systems.Single.ListenPort, [Is].EqualTo(port.ToString))
        Assert.That(SavedSystems, [Is].EqualTo({"Charger 1"}))
    End Sub

    <Test>
    Public Sub GroupingsAreAddedRenamedFilledEmptiedAndDeletedAndKept()
        Dim form = Start()
        AnswerInput("Add New Group", "")
        MenuItem(form, "Systems", "Groupings", "Add Grouping...").PerformClick()
        Assert.That(GetInstance.SystemGroups, [Is].Empty, "an empty name is refused")

        AnswerInput("Add New Group", "Line A")
        MenuItem(form, "Systems", "Groupings", "Add Grouping...").PerformClick()
        AnswerInput("Group Name Change", "Line B")
        MenuItem(form, "Systems", "Groupings", "Line A", "Change Group Name").PerformClick()
        JoinGroup(form, "Line B", "Charger 1")
        ' Reloading from the folder makes the group assertions check what was saved rather than
        ' only what is held in memory.
        GetInstance.ReloadNeighborhood(folder)
        Assert.That(GetInstance.SystemGroups.Single.GroupName, [Is].EqualTo("Line B"))
        Assert.That(GetInstance.SystemGroups.Single.Systems.Single.Display, [Is].EqualTo("Charger 1"))

        JoinGroup(form, "Line C", "Charger 1", addGroup:=True)
        ' Disposing and rebuilding the form checks startup while "Charger 1" belongs to both Line
        ' B and Line C. It must still yield exactly one tile.
        form.Dispose()
        form = MainForm()
        Assert.That(Descendants(Of Global.DorviRio.Controls.SystemDockPanel)(form).Count, [Is].EqualTo(1), "a system in two groups still starts")
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Remove from this Grouping").PerformClick()
        Assert.That(GroupingsTexts(form).Count(Function(t) t = "Charger 1"), [Is].EqualTo(1), "under the other group only, not under Ungrouped Systems")
        JoinGroup(form, "Line B", "Charger 1")
        ' Line B is rejoined before Line C is deleted, so Line B stays the only group, holding
        ' "Charger 1".
        MenuItem(form, "Systems", "Groupings", "Line C", "Delete This Group").PerformClick()

        form.Dispose()
        form = MainForm()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Remove from this Grouping").PerformClick()
        Assert.That(GetInstance.SystemGroups.Single.Systems, [Is].Empty)
        MenuItem(form, "Systems", "Groupings", "Line B", "Delete This Group").PerformClick()
        GetInstance.ReloadNeighborhood(folder)
        Assert.That(GetInstance.SystemGroups, [Is].Empty)
    End Sub
End Class

<TestFixture>
Public Class SystemsMenuFolderTests
    Inherits DashboardTest

    <Test>
    Public Sub ClearAllCachedDataAndClearCacheDeleteTheCacheFolders()
        Dim form = Start(Tuple.Create("Second", FreePort()))
        ' Each system's cache folder is Files\HostName_ListenPort under the test directory. For
        ' example, HostName h with ListenPort 5000 maps to Files\h_5000.
        Dim caches = GetInstance.Systems.Select(Function(s) Path.Combine(TestContext.CurrentContext.TestDirectory, "Files", s.HostName & "_" & s.ListenPort)).ToList
        caches.ForEach(Sub(c) Directory.CreateDirectory(c))
        MenuItem(form, "Systems", "Groupings", "Second", "Clear Cache").PerformClick()
        ' Results follow the order of Systems: Clear Cache on "Second" removes only the second
        ' folder, giving {True, False}.
        Assert.That(caches.Select(AddressOf Directory.Exists), [Is].EqualTo({True, False}))
        ' Both folders are recreated so Clear All Cached Data must remove each of them.
        caches.ForEach(Sub(c) Directory.CreateDirectory(c))
        MenuItem(form, "Systems", "Clear All Cached Data").PerformClick()
        Assert.That(caches.Select(AddressOf Directory.Exists), [Is].EqualTo({False, False}))
    End Sub

    <Test>
    Public Sub LoadConfigurationFolderShowsThatFoldersSystemsAndGroups()
        Dim form = Start()
        Dim other = NewNeighborhood(Tuple.Create("Elsewhere", FreePort()), Tuple.Create("Grouped", FreePort()))
        Dim hood = GetInstance()
        hood.SystemGroups.Add(New BeltadorSystemGroup("Line C"))
        hood.SystemGroups(0).Systems.Add(hood.Systems.Last)
        hood.ReloadNeighborhood(folder)

        ' A trailing slash is trimmed from the folder path NewNeighborhood returned before it is
        ' offered as the chosen folder.
        Dim answered = ChooseFolder(other.TrimEnd("/"c))
        MenuItem(form, "Systems", "Load Configuration Folder").PerformClick()
        Assert.That(answered())
        ' After loading, the tiles must be exactly the other folder's two systems in order, and
        ' the Groupings menu must offer Line C, "Grouped" and Add Grouping.
        Assert.That(Descendants(Of SystemDockPanel)(form).Select(Function(t) t.system.Display), [Is].EqualTo({"Elsewhere", "Grouped"}))
        Assert.That(MenuItem(form, "Systems", "Groupings", "Line C", "Edit Group Members"), [Is].Not.Null)
        Assert.That(MenuItem(form, "Systems", "Groupings", "Grouped"), [Is].Not.Null)
        Assert.That(MenuItem(form, "Systems", "Groupings", "Add Grouping..."), [Is].Not.Null)
    End Sub
End Class
