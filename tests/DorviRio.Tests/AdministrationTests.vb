Imports BeltadorEngine3
Imports BeltadorSecurity
Imports BeltadorNeighborhood

''' <summary>
''' Drives the main form's menu under the Charger 1 grouping to check that station tools sit behind
''' a sign-in and open the right forms. The first fixture takes the sign-in through a cancel, a
''' wrong password, a user lacking the right, a good sign-in and its lapse. It then opens each
''' administration form on a copied station data folder, edits a few cells, and matches each Save
''' against the request lines the station logs; a deleted station file must give the load failure
''' instead. The second fixture covers environment settings, recipes, security, documentation and
''' label reprints. Each answer helper is armed before the click that raises its dialog, and its
''' result is read after that click.
''' </summary>
<TestFixture>
Public Class AdministrationTests
    Inherits DashboardTest

    ''' <summary>
    ''' Puts the Systems, Groupings and Charger 1 levels in front of the given items, so ("Admin
    ''' Tools", "Administration", "PLC Administration") becomes a six-level menu path.
    ''' </summary>
    Private Function StationMenu(form As Form, ParamArray path As String()) As ToolStripMenuItem
        Return MenuItem(form, {"Systems", "Groupings", "Charger 1"}.Concat(path).ToArray)
    End Function

    ''' <summary>
    ''' The sign-in cases run in order on one form, so each expected count of open PLC forms is the
    ''' one left by the step before it.
    ''' </summary>
    <Test>
    Public Sub SignInIsAskedRefusedAndRemembered()
        Dim form = Start()
        Dim plc = StationMenu(form, "Admin Tools", "Administration", "PLC Administration")
        ' Re-evaluated on each call, so it gives the number of PLC forms open at that moment.
        Dim opened = Function() form.MdiChildren.OfType(Of AdministrationPLC).Count

        ' A Nothing user cancels the dialog; the returned function reports that it was asked, and
        ' no form may open.
        Dim cancelled = SignIn(Nothing)
        plc.PerformClick()
        Assert.That(cancelled() AndAlso opened() = 0, "Cancel")

        SignIn("admin", "wrong")
        Dim told = AnswerMessage()
        plc.PerformClick()
        Assert.That(told(), Does.Contain("wrong password"))
        Assert.That(opened(), [Is].EqualTo(0))

        ' This user signs in but lacks the AdministerPLC right, which the message must name.
        SignIn("operator")
        told = AnswerMessage()
        plc.PerformClick()
        Assert.That(told(), Does.Contain("may not AdministerPLC"))
        Assert.That(opened(), [Is].EqualTo(0))

        Dim asked = SignIn("admin")
        plc.PerformClick()
        Assert.That(asked() AndAlso opened() = 1)
        ' Armed again, but the sign-in from the step before is still valid, so no dialog may
        ' appear while a second form opens.
        asked = SignIn("admin")
        plc.PerformClick()
        Assert.That(Not asked() AndAlso opened() = 2, "not asked again while signed in")

        ' A zero LogoutTime on the security singleton makes the current sign-in lapse, so the next
        ' click must ask again.
        SecurityManager.getInstance.LogoutTime = 0
        plc.PerformClick()
        Assert.That(asked() AndAlso opened() = 3, "asked again once the sign-in ran out")
    End Sub

    <Test>
    Public Sub EveryAdministrationItemOpensItsStationFileAndSavesIt()
        Dim data = StationData()
        Dim form = StartOn(data)
        SignIn("admin")
        ' Each entry holds the menu path below Administration (a slash marks a submenu), the form
        ' type it must open, and the space-separated files that its Save must request in that
        ' order; Watchdog, for one, saves three files.
        Dim forms = {
            ("PLC Administration", GetType(AdministrationPLC), "PLC.xml"), ("Tag Administration", GetType(AdministrationTag), "TagGroup.xml Tag.xml"),
            ("Table Administration", GetType(AdministrationTable), "Table.xml"), ("ID Lookup Administration", GetType(AdministrationIDLookups), "IDLookups.xml"),
            ("Circuit Administration", GetType(AdministrationCircuit), "Circuit.xml"), ("Cycle Administration", GetType(AdministrationCycle), "Cycle.xml"),
            ("Recipe Administration", GetType(AdministrationRecipe), "Recipe.xml"), ("Output Mapping Administration", GetType(AdministrationOutputMapping), "OutputMapping.xml"),
            ("Scan Item Administration", GetType(AdministrationScannerConfiguration), "ScannerConfig.xml"), ("Manual Operation Administration", GetType(AdministrationManualOperation), "ManualOperation.xml"),
            ("Stream Sampling Administration", GetType(AdministrationStreamSample), "StreamSampling.xml"), ("Modbus Administration", GetType(AdministrationModbus), "Modbus.xml"),
            ("Analog Calibration", GetType(AdministrationAnalogCalibration), "AnalogCalibration.xml"), ("Printing/Print Layout Administration", GetType(AdministrationPrintLayout), "PrintLayout.xml"),
            ("Printing/Print Mapping Administration", GetType(AdministrationPrintMapping), "PrintMapping.xml"), ("Printing/Print Link Administration", GetType(AdministrationPrintLink), "PrintLink.xml"),
            ("Watchdog Administration", GetType(AdministrationWatchdog), "Watchdog.xml ScannerConfig.xml Table.xml"), ("Leak Prompts", GetType(AdministrationLeakPrompts), "LeakPrompt.xml"),
            ("Periodic Backups", GetType(AdministrationPeriodicBackups), "Backup.xml")}
        ' The collected messages go into the failure text, so a form that does not open shows why.
        Dim messages = CollectMessages()
        Dim log = Path.Combine(data, "Requests.log")
        ' Reads the station's request log afresh on each call and keeps the text after " Save " (6
        ' characters), so a line ending "Save PLC.xml" gives "PLC.xml"; a missing log counts as no
        ' saves.
        Dim saves = Function() If(File.Exists(log), File.ReadAllLines(log), {}).Where(Function(l) l.Contains(" Save ")).Select(Function(l) l.Substring(l.IndexOf(" Save ") + 6)).ToList
        For Each item In forms
            ' Splitting on "/" turns "Printing/Print Layout Administration" into two menu levels.
            StationMenu(form, {"Admin Tools", "Administration"}.Concat(item.Item1.Split("/"c)).ToArray).PerformClick()
            Dim child = form.MdiChildren.SingleOrDefault(Function(f) f.GetType Is item.Item2)
            Assert.That(child, [Is].Not.Null, item.Item1 & ": " & String.Join(" ", messages))
            Assert.That(ShownRows(child), [Is].GreaterThan(0), item.Item1 & " shows the station's file")
            Dim grid = Descendants(Of DataGridView)(child).First
            ' Equal counts mean the grid adds no blank row for new entries.
            Assert.That(grid.Rows.Count, [Is].EqualTo(CType(grid.DataSource, DataTable).Rows.Count), item.Item1 & " offers no new row")
            ' These edits are left open in the editing control, so Save must commit a pending cell
            ' edit for them to reach the file.
            If item.Item1 = "PLC Administration" Then TypeInto(child, "PLC", "IP", "10.0.0.9")
            ' The Modbus edits are values the form must reject: a non-number baud rate and an
            ' address out of range, both checked against the saved file below.
            If item.Item1 = "Modbus Administration" Then TypeInto(child, "Device", "BaudRate", "fast")
            If item.Item1 = "Modbus Administration" Then TypeInto(child, "Register", "Address", "70000")
            ' The Watchdog edit goes straight into the ScanItem table and is checked later in
            ' ScannerConfig.xml.
            If item.Item1 = "Watchdog Administration" Then CType(Descendants(Of DataGridView)(child).Single(Function(g) g.Name = "ScanItem").DataSource, DataTable).Rows(0)("Display") = "Watched Serial"
            ' Counting first lets Skip keep only the Save lines written by this click.
            Dim before = saves().Count
            Click(child, "Save")
            Assert.That(saves().Skip(before), [Is].EqualTo(item.Item3.Split(" "c)), item.Item1 & " saves its files")
        Next
        ' The forms from the loop are still open here, so their layout can be checked after every
        ' save.
        Assert.That(Descendants(Of TabControl)(form.MdiChildren.OfType(Of AdministrationPeriodicBackups).Single).Single.TabPages(0).Text, [Is].EqualTo("BACKUP"))
        Assert.That(Descendants(Of TreeView)(form.MdiChildren.OfType(Of AdministrationModbus).Single).Single.Nodes(0).Nodes.Count, [Is].EqualTo(2), "Modbus keeps its device tree")
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "PLC.xml")), Does.Contain("<IP>10.0.0.9</IP>"))
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "ScannerConfig.xml")), Does.Contain("<Display>Watched Serial</Display>"))
        ' The rejected Modbus edits must leave 9600 and 40001 in the saved file instead of the
        ' typed text.
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "Modbus.xml")), Does.Contain("<BaudRate>9600</BaudRate>"), "a non-number is not saved")
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "Modbus.xml")), Does.Contain("<Address>40001</Address>"), "nor an address the program can't read")
        StationMenu(form, "Admin Tools", "Administration", "Modbus Administration").PerformClick()
        ' A second Modbus form shows that Save leaves the menu item able to open another.
        Assert.That(form.MdiChildren.OfType(Of AdministrationModbus).Count, [Is].EqualTo(2), "Modbus Administration opens again after its Save")
        StationMenu(form, "Admin Tools", "Administration", "PLC Administration").PerformClick()
        ' Last is the PLC form just opened, which reloads the file and must show the saved IP.
        Assert.That(CType(Descendants(Of DataGridView)(form.MdiChildren.OfType(Of AdministrationPLC).Last).Single.DataSource, DataTable).Rows(0)("IP"), [Is].EqualTo("10.0.0.9"))
        ' Mail sits under Admin Tools, not under Administration.
        StationMenu(form, "Admin Tools", "Mail").PerformClick()
        Assert.That(ShownRows(form.MdiChildren.OfType(Of BeltadorNotification.MailConfigForm).Single), [Is].GreaterThan(0))
    End Sub

    ''' <summary>Types a text into the first row's cell of a column in the form's grid of a table, on its tab, leaving the edit under way.</summary>
    Private Sub TypeInto(f As Form, table As String, column As String, text As String)
        Dim grid = Descendants(Of DataGridView)(f).Single(Function(g) g.Name = table)
        ' The grid's parent is a TabPage inside a TabControl; the page is selected so the edit is
        ' made on the tab that shows it.
        CType(grid.Parent.Parent, TabControl).SelectedTab = CType(grid.Parent, TabPage)
        grid.CurrentCell = grid.Rows(0).Cells(column)
        ' EditingControl exists only once an edit has begun; True selects the cell's text so the
        ' typed text replaces it.
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
    End Sub

    ''' <summary>
    ''' PLC.xml is deleted from the copy before the station starts, so opening PLC Administration
    ''' must report the load failure and leave no child form open.
    ''' </summary>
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

    ''' <summary>
    ''' The same prefix as in AdministrationTests; each fixture has its own private copy.
    ''' </summary>
    Private Function StationMenu(form As Form, ParamArray path As String()) As ToolStripMenuItem
        Return MenuItem(form, {"Systems", "Groupings", "Charger 1"}.Concat(path).ToArray)
    End Function

    ''' <summary>
    ''' The settings come from the station; the response is also written to a cache folder named
    ''' after the host and port, and an edit made to the shown table must show up when the form is
    ''' opened again.
    ''' </summary>
    <Test>
    Public Sub EnvironmentSettingsAreFetchedKeptShownAndEdited()
        Dim form = StartOn(StationData())
        SignIn("admin")
        StationMenu(form, "Environment Settings").PerformClick()
        Dim items = Function() CType(Descendants(Of DataGridView)(form.MdiChildren.OfType(Of BeltadorHybridUI.Environment).Last).Single.DataSource, DataTable)
        Dim line = items().Rows.Cast(Of DataRow).Single(Function(r) CStr(r("Name")) = "LineName")
        Assert.That(line("Value"), [Is].EqualTo("Line 1"))
        Dim grid = Descendants(Of DataGridView)(form.MdiChildren.OfType(Of BeltadorHybridUI.Environment).Last).Single
        Assert.That(grid.Rows.Count, [Is].EqualTo(items().Rows.Count), "no new row")
        ' The cache file sits in the neighbourhood folder under "localhost_" and the station's
        ' port.
        Dim kept = Path.Combine(folder, "localhost_" & port, "ENVIRONMENT_INFO.XML")
        Assert.That(File.ReadAllText(kept), Does.Contain("<ResponseStatus>1</ResponseStatus>"))

        ' The bound row is changed directly, with no Save, so the new value must come back when
        ' the form is reopened.
        line("Value") = "Line 2"
        StationMenu(form, "Environment Settings").PerformClick()
        Assert.That(items().Select("Name = 'LineName'")(0)("Value"), [Is].EqualTo("Line 2"), "kept by the station")
    End Sub

    <Test>
    Public Sub RecipesAreEditedAndTheirRevisionsAndFixturesShownForOnlineSystems()
        ' The second system listens on a free port that nothing serves, so it stays offline; the
        ' test waits only for Charger 1 to come online.
        Dim form = StartOn(StationData(), Tuple.Create("Dead Station", FreePort()))
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        SignIn("operator")
        StationMenu(form, "Recipes", "Edit Recipes").PerformClick()
        Dim recipe = form.MdiChildren.OfType(Of BeltadorHybridUI.Recipe).Single
        Assert.That(recipe.Text, Does.Contain("R100").And.Contain("operator"))
        Dim values = CType(Descendants(Of DataGridView)(recipe).Single.DataSource, DataTable)
        Assert.That(values.Rows(0).ItemArray, [Is].EqualTo({"AC-100", "1.25", "1.20", "1.30"}))
        Assert.That(Descendants(Of DataGridView)(recipe).Single.Rows.Count, [Is].EqualTo(values.Rows.Count), "no new row")
        ' Only the MaxWeight column of the second row changes; the other three values must come
        ' back unchanged after the reopen.
        values.Rows(1)("MaxWeight") = "2.10"
        Click(recipe, "Save")
        StationMenu(form, "Recipes", "Edit Recipes").PerformClick()
        values = CType(Descendants(Of DataGridView)(form.MdiChildren.OfType(Of BeltadorHybridUI.Recipe).Last).Single.DataSource, DataTable)
        Assert.That(values.Rows(1).ItemArray, [Is].EqualTo({"AC-200", "1.95", "1.85", "2.10"}), "kept by the station")
        StationMenu(form, "Recipes", "View Revisions").PerformClick()
        ' The revision viewer is looked up among all open forms, not among the MDI children.
        Assert.That(ShownRows(Application.OpenForms.OfType(Of BeltadorHybridUI.RecipeRevisionViewer).Single), [Is].EqualTo(2))
        StationMenu(form, "Recipes", "Northwind Fixture Creator").PerformClick()
        Assert.That(form.MdiChildren.OfType(Of BeltadorCustomizations.Bard_Fixture_Creator.BardFixtureCreatorForm).Count, [Is].EqualTo(1))

        Dim told = AnswerMessage()
        ' The same menu under the offline station must refuse with a message, leaving the count of
        ' fixture forms at one.
        MenuItem(form, "Systems", "Groupings", "Dead Station", "Recipes", "Northwind Fixture Creator").PerformClick()
        Assert.That(told(), Does.Contain("Only Be Run While Actively Connected"))
        Assert.That(form.MdiChildren.OfType(Of BeltadorCustomizations.Bard_Fixture_Creator.BardFixtureCreatorForm).Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub SecurityOpensOnceAndAgainDocumentationOpensAndLabelsAreReprinted()
        Dim data = StationData()
        Dim form = StartOn(data)
        SignIn("admin")
        ' A second open must be refused while the first is shown; once it is closed, the same form
        ' object must report Visible again.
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
        ' The handler selects a serial and the Label printer in the two lists, arms the message
        ' answer, clicks Reprint, keeps the message and closes the form; the returned function
        ' tells whether the handler ran.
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
        ' The station logs the reprint request with the serial that was selected.
        Assert.That(File.ReadAllText(Path.Combine(data, "Requests.log")), Does.Contain("Reprint Label 1000000042"))
    End Sub
End Class
