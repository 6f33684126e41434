' Checks the per-system tile and menu actions: version and last-cache queries, working offline,
' removing a system from the dashboard and its groups, and the reduced menu of a generation 2
' system. Each test starts the dashboard, triggers the menu item, and asserts on the answered
' message, the saved system list, the groupings tree or the system type.
Imports DorviRio.Controls
Imports BeltadorNeighborhood

<TestFixture>
Public Class PerSystemMenuTests
    Inherits DashboardTest

    <Test>
    Public Sub WorkOfflineVersionAndLastCacheTellAboutTheSystem()
        Dim form = Start()
        Dim sys = GetInstance.Systems.Single
        Assert.That(WaitFor(Function() sys.Online))
        Dim version = AnswerMessage()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "System Version").PerformClick()
        Assert.That(version(), Does.Contain("3.0.8"))

        ' A downloaded Mail.xml in the files folder must still report Never; only CacheOutputData
        ' sets the cache time.
        Directory.CreateDirectory(FilesFolder(sys))
        File.WriteAllText(Path.Combine(FilesFolder(sys), "Mail.xml"), "<MAIL><SERVER>smtp</SERVER></MAIL>")
        Dim lastCache = AnswerMessage()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Last Cache Date/Time").PerformClick()
        Assert.That(lastCache(), [Is].EqualTo("Last data cache at: Never"), "a downloaded file is no cache")
        sys.CacheOutputData()
        lastCache = AnswerMessage()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Last Cache Date/Time").PerformClick()
        ' "Last data cache at: " is 20 characters long, so Substring(20) leaves just the date and
        ' time to parse.
        Assert.That(CDate(lastCache().Substring(20)), [Is].EqualTo(Now).Within(1).Minutes)

        MenuItem(form, "Systems", "Groupings", "Charger 1", "Work Offline").PerformClick()
        Assert.That(sys.WorkingOffline)
    End Sub

    <Test>
    Public Sub RemoveFromDashboardDropsTheTileAndTheSystem()
        Dim form = Start(Tuple.Create("Second", FreePort()))
        ' Second belongs to two groups, so removal must clear it from both, and from
        ' SystemGroups.xml by its GUID.
        JoinGroup(form, "Line A", "Second", addGroup:=True)
        JoinGroup(form, "Line B", "Second", addGroup:=True)
        Dim second = GetInstance.Systems.Single(Function(s) s.Display = "Second").GUID
        Descendants(Of SystemDockPanel)(form).Single(Function(t) t.system.Display = "Second").ContextMenuStrip.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Remove from Dashboard").PerformClick()
        Assert.That(Descendants(Of SystemDockPanel)(form).Select(Function(t) t.system.Display), [Is].EqualTo({"Charger 1"}))
        Assert.That(SavedSystems, [Is].EqualTo({"Charger 1"}))
        Assert.That(GroupingsTexts(form), Has.No.Member("Second"), "nor under either group")
        ' Editing Line A's members afterwards must not bring the removed system back.
        JoinGroup(form, "Line A", "Charger 1")
        Assert.That(GroupingsTexts(form), Has.Member("Charger 1").And.No.Member("Second"), "another Edit Group Members leaves it out")
        Assert.That(File.ReadAllText(folder & "SystemGroups.xml"), Does.Not.Contain(second))
    End Sub

    <Test>
    Public Sub LegacySystemGetsTheShortMenuAndItsDetailsAreEdited()
        ' Station and folder are set directly so that System.xml can be edited before the
        ' neighborhood loads.
        station = StartStation(port)
        folder = NewNeighborhood(Tuple.Create("Old Station", FreePort()))
        Dim doc = XDocument.Load(folder & "System.xml")
        ' Generation 2 marks the system as legacy, which limits its tile menu to three items.
        doc.Root.Element("SYSTEM").Element("Generation").Value = "2"
        doc.Save(folder & "System.xml")
        GetInstance.ReloadNeighborhood(folder)
        Dim form = MainForm()
        Dim tileMenu = Descendants(Of SystemDockPanel)(form).Single.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)
        Assert.That(tileMenu.Select(Function(i) i.Text), [Is].EqualTo({"Configuration Utility", "System Details", "Remove from Dashboard"}))

        ' The System Details dialog is answered with a new Display and OK, and the renamed system
        ' must be saved and stay a legacy 2.5 instance.
        AnswerSystemForm("OK", "Display", "Old Station 2.5")
        tileMenu.Single(Function(i) i.Text = "System Details").PerformClick()
        Assert.That(SavedSystems, [Is].EqualTo({"Old Station 2.5"}))
        Assert.That(GetInstance.Systems.Single, [Is].InstanceOf(Of BeltadorSystem_Legacy_2_5))
    End Sub
End Class
