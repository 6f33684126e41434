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

        Dim cancelled = SignIn(Nothing)
        plc.PerformClick()
        Assert.That(cancelled() AndAlso opened() = 0, "Cancel")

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
    Public Sub EveryAdministrationItemOpensItsStationFileAndSavesIt()
        Dim data = StationData()
        Dim form = StartOn(data)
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
            If item.Key = "PLC Administration" Then
                Dim grid = Descendants(Of DataGridView)(child).Single
                grid.CurrentCell = grid.Rows(0).Cells("IP")
                grid.BeginEdit(True)
                grid.EditingControl.Text = "10.0.0.9"
            End If
            If TypeOf child Is AdministrationForm Then Click(child, "Save")
        Next
        Assert.That(Descendants(Of TabControl)(form.MdiChildren.OfType(Of AdministrationPeriodicBackups).Single).Single.TabPages(0).Text, [Is].EqualTo("BACKUP"))
        Dim saved = File.ReadAllLines(Path.Combine(data, "Requests.log")).Where(Function(l) l.Contains(" Save ")).ToList
        Assert.That(saved.Count, [Is].EqualTo(forms.Count), "each file once, Tag's two and Modbus's none")
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "PLC.xml")), Does.Contain("<IP>10.0.0.9</IP>"))
        StationMenu(form, "Admin Tools", "Administration", "PLC Administration").PerformClick()
        Assert.That(CType(Descendants(Of DataGridView)(form.MdiChildren.OfType(Of AdministrationPLC).Last).Single.DataSource, DataTable).Rows(0)("IP"), [Is].EqualTo("10.0.0.9"))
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
    Public Sub EnvironmentSettingsAreFetchedKeptShownAndEdited()
        Dim form = StartOn(StationData())
        SignIn("admin")
        StationMenu(form, "Environment Settings").PerformClick()
        Dim items = Function() CType(Descendants(Of DataGridView)(form.MdiChildren.OfType(Of BeltadorHybridUI.Environment).Last).Single.DataSource, DataTable)
        Dim line = items().Rows.Cast(Of DataRow).Single(Function(r) CStr(r("Name")) = "LineName")
        Assert.That(line("Value"), [Is].EqualTo("Line 1"))
        Dim kept = Path.Combine(folder, "localhost_" & port, "ENVIRONMENT_INFO.XML")
        Assert.That(File.ReadAllText(kept), Does.Contain("<ResponseStatus>1</ResponseStatus>"))

        line("Value") = "Line 2"
        StationMenu(form, "Environment Settings").PerformClick()
        Assert.That(items().Select("Name = 'LineName'")(0)("Value"), [Is].EqualTo("Line 2"), "kept by the station")
    End Sub

    <Test>
    Public Sub RecipesAreEditedAndTheirRevisionsAndFixturesShownForOnlineSystems()
        Dim form = StartOn(StationData(), Tuple.Create("Dead Station", FreePort()))
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        SignIn("operator")
        StationMenu(form, "Recipes", "Edit Recipes").PerformClick()
        Dim recipe = form.MdiChildren.OfType(Of BeltadorHybridUI.Recipe).Single
        Assert.That(recipe.Text, Does.Contain("R100").And.Contain("operator"))
        Dim values = CType(Descendants(Of DataGridView)(recipe).Single.DataSource, DataTable)
        Assert.That(values.Rows(0).ItemArray, [Is].EqualTo({"AC-100", "1.25", "1.20", "1.30"}))
        values.Rows(1)("MaxWeight") = "2.10"
        Click(recipe, "Save")
        StationMenu(form, "Recipes", "Edit Recipes").PerformClick()
        values = CType(Descendants(Of DataGridView)(form.MdiChildren.OfType(Of BeltadorHybridUI.Recipe).Last).Single.DataSource, DataTable)
        Assert.That(values.Rows(1).ItemArray, [Is].EqualTo({"AC-200", "1.95", "1.85", "2.10"}), "kept by the station")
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
    Public Sub SecurityOpensOnceAndAgainDocumentationOpensAndLabelsAreReprinted()
        Dim data = StationData()
        Dim form = StartOn(data)
        SignIn("admin")
        StationMenu(form, "Open Security").PerformClick()
        Dim security = form.MdiChildren.OfType(Of BeltadorSecurity.SecurityConfigForm).Single
        Assert.That(security.Visible AndAlso security.Text.EndsWith("Charger 1"))
        Dim told = AnswerMessage()
        StationMenu(form, "Open Security").PerformClick()
        Assert.That(told(), Does.StartWith("You can not have multiple security config forms open"))
        security.Close()
        StationMenu(form, "Open Security").PerformClick()
        Assert.That(security.Visible, "shown again once closed")

        StationMenu(form, "Open Documentation").PerformClick()
        Assert.That(Descendants(Of TextBox)(form.MdiChildren.OfType(Of BeltadorHybridUI.Documentation).Single).Single.Text, Does.Contain("Charger 1"))

        Dim printed As String = Nothing
        Dim reprints = WhenShown(Function(f) TypeOf f Is BeltadorHybridUI.frmReprints, Sub(f)
                                                                                           Dim lists = Descendants(Of ListBox)(f)
                                                                                           lists(0).SelectedItem = "1000000042"
                                                                                           lists(1).SelectedItem = "Label"
                                                                                           told = AnswerMessage()
                                                                                           Click(f, "Reprint")
                                                                                           printed = told()
                                                                                           f.Close()
                                                                                       End Sub)
        StationMenu(form, "Output Data", "Reprint Labels").PerformClick()
        Assert.That(reprints())
        Assert.That(printed, Does.Contain("sent to Label Printer"))
        Assert.That(File.ReadAllText(Path.Combine(data, "Requests.log")), Does.Contain("Reprint Label 1000000042"))
    End Sub
End Class
