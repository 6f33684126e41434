Imports BeltadorEngine3
Imports BeltadorSecurity
Imports BeltadorNeighborhood

<TestFixture>
Public Class AdministrationTests
    Inherits DashboardTest

    Private Function StationMenu(form As Form, ParamArray path As String()) As ToolStripMenuItem
        Return MenuItem(form, {"Systems", "Groupings", "Charger 1"}.Concat(path).ToArray)
    End Function

    <Test>
    Public Sub SignInIsAskedRefusedAndRemembered()
        Dim form = Start()
        Dim plc = StationMenu(form, "Admin Tools", "Administration", "PLC Administration")
        Dim opened = Function() form.MdiChildren.OfType(Of AdministrationPLC).Count

        Assert.That(SignIn(Nothing) IsNot Nothing)
        plc.PerformClick()
        Assert.That(opened(), [Is].EqualTo(0), "Cancel")

        SignIn("admin", "wrong")
        Dim told = AnswerMessage()
        plc.PerformClick()
        Assert.That(told(), Does.Contain("wrong password"))
        Assert.That(opened(), [Is].EqualTo(0))

        SignIn("operator")
        told = AnswerMessage()
        plc.PerformClick()
        Assert.That(told(), Does.Contain("may not AdministerPLC"))
        Assert.That(opened(), [Is].EqualTo(0))

        Dim asked = SignIn("admin")
        plc.PerformClick()
        Assert.That(asked() AndAlso opened() = 1)
        asked = SignIn("admin")
        plc.PerformClick()
        Assert.That(Not asked() AndAlso opened() = 2, "not asked again while signed in")

        SecurityManager.getInstance.LogoutTime = 0
        plc.PerformClick()
        Assert.That(asked() AndAlso opened() = 3, "asked again once the sign-in ran out")
    End Sub

    <Test>
    Public Sub EveryAdministrationItemOpensItsStationFile()
        Dim form = Start()
        SignIn("admin")
        Dim forms As New Dictionary(Of String, Type) From {
            {"PLC Administration", GetType(AdministrationPLC)}, {"Tag Administration", GetType(AdministrationTag)},
            {"Table Administration", GetType(AdministrationTable)}, {"ID Lookup Administration", GetType(AdministrationIDLookups)},
            {"Circuit Administration", GetType(AdministrationCircuit)}, {"Cycle Administration", GetType(AdministrationCycle)},
            {"Recipe Administration", GetType(AdministrationRecipe)}, {"Output Mapping Administration", GetType(AdministrationOutputMapping)},
            {"Scan Item Administration", GetType(AdministrationScannerConfiguration)}, {"Manual Operation Administration", GetType(AdministrationManualOperation)},
            {"Stream Sampling Administration", GetType(AdministrationStreamSample)}, {"Modbus Administration", GetType(AdministrationModbus)},
            {"Analog Calibration", GetType(AdministrationAnalogCalibration)}, {"Printing/Print Layout Administration", GetType(AdministrationPrintLayout)},
            {"Printing/Print Mapping Administration", GetType(AdministrationPrintMapping)}, {"Printing/Print Link Administration", GetType(AdministrationPrintLink)},
            {"Watchdog Administration", GetType(AdministrationWatchdog)}, {"Leak Prompts", GetType(AdministrationLeakPrompts)},
            {"Periodic Backups", GetType(AdministrationPeriodicBackups)}}
        Dim messages = CollectMessages()
        For Each item In forms
            StationMenu(form, {"Admin Tools", "Administration"}.Concat(item.Key.Split("/"c)).ToArray).PerformClick()
            Dim child = form.MdiChildren.SingleOrDefault(Function(f) f.GetType Is item.Value)
            Assert.That(child, [Is].Not.Null, item.Key & ": " & String.Join(" ", messages))
            Assert.That(ShownRows(child), [Is].GreaterThan(0), item.Key & " shows the station's file")
        Next
        StationMenu(form, "Admin Tools", "Mail").PerformClick()
        Assert.That(ShownRows(form.MdiChildren.OfType(Of BeltadorNotification.MailConfigForm).Single), [Is].GreaterThan(0))
    End Sub

    <Test>
    Public Sub AStationFileThatIsMissingGivesTheLoadFailureMessage()
        Dim form = StartOn(StationData(Sub(d) File.Delete(Path.Combine(d, "Configuration", "PLC.xml"))))
        SignIn("admin")
        Dim told = AnswerMessage()
        StationMenu(form, "Admin Tools", "Administration", "PLC Administration").PerformClick()
        Assert.That(told(), Does.StartWith("Failed to load remote PLC file"))
        Assert.That(form.MdiChildren, [Is].Empty)
    End Sub
End Class

<TestFixture>
Public Class StationToolsTests
    Inherits DashboardTest

    Private Function StationMenu(form As Form, ParamArray path As String()) As ToolStripMenuItem
        Return MenuItem(form, {"Systems", "Groupings", "Charger 1"}.Concat(path).ToArray)
    End Function

    <Test>
    Public Sub EnvironmentSettingsAreFetchedKeptAndShown()
        Dim form = Start()
        SignIn("admin")
        StationMenu(form, "Environment Settings").PerformClick()
        Dim shown = form.MdiChildren.OfType(Of BeltadorHybridUI.Environment).Single
        Assert.That(Descendants(Of ListView)(shown).Single.Items.Cast(Of ListViewItem).Select(Function(i) i.Text), Has.Member("LineName"))
        Dim kept = Path.Combine(folder, "localhost_" & port, "ENVIRONMENT_INFO.XML")
        Assert.That(File.ReadAllText(kept), Does.Contain("<ResponseStatus>1</ResponseStatus>"))
    End Sub

    <Test>
    Public Sub RecipesAreEditedAndTheirRevisionsAndFixturesShownForOnlineSystems()
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        SignIn("operator")
        StationMenu(form, "Recipes", "Edit Recipes").PerformClick()
        Dim recipe = form.MdiChildren.OfType(Of BeltadorHybridUI.Recipe).Single
        Assert.That(recipe.Text, Does.Contain("R100").And.Contain("operator"))
        StationMenu(form, "Recipes", "View Revisions").PerformClick()
        Assert.That(ShownRows(Application.OpenForms.OfType(Of BeltadorHybridUI.RecipeRevisionViewer).Single), [Is].EqualTo(2))
        StationMenu(form, "Recipes", "Northwind Fixture Creator").PerformClick()
        Assert.That(form.MdiChildren.OfType(Of BeltadorCustomizations.Bard_Fixture_Creator.BardFixtureCreatorForm).Count, [Is].EqualTo(1))

        Dim told = AnswerMessage()
        MenuItem(form, "Systems", "Groupings", "Dead Station", "Recipes", "Northwind Fixture Creator").PerformClick()
        Assert.That(told(), Does.Contain("Only Be Run While Actively Connected"))
        Assert.That(form.MdiChildren.OfType(Of BeltadorCustomizations.Bard_Fixture_Creator.BardFixtureCreatorForm).Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub SecurityOpensOnceDocumentationAndReprintsOpen()
        Dim form = Start()
        SignIn("admin")
        StationMenu(form, "Open Security").PerformClick()
        Dim security = form.MdiChildren.OfType(Of BeltadorSecurity.SecurityConfigForm).Single
        Assert.That(security.Visible AndAlso security.Text.EndsWith("Charger 1"))
        Dim told = AnswerMessage()
        StationMenu(form, "Open Security").PerformClick()
        Assert.That(told(), Does.StartWith("You can not have multiple security config forms open"))

        StationMenu(form, "Open Documentation").PerformClick()
        Assert.That(Descendants(Of TextBox)(form.MdiChildren.OfType(Of BeltadorHybridUI.Documentation).Single).Single.Text, Does.Contain("Charger 1"))

        Dim reprints = WhenShown(Function(f) TypeOf f Is BeltadorHybridUI.frmReprints, Sub(f)
                                                                                           Assert.That(ShownRows(f), [Is].GreaterThan(0))
                                                                                           f.Close()
                                                                                       End Sub)
        StationMenu(form, "Output Data", "Reprint Labels").PerformClick()
        Assert.That(reprints())
    End Sub
End Class
