Imports BeltadorNeighborhood

<TestFixture>
Public Class DataConfigurationTests
    Inherits DashboardTest

    ''' <summary>
    ''' Three processes are added, with Leak Test, Charging and Packing at indexes 0, 1 and 2; index
    ''' 1 (Charging) gets a member system and is moved up, giving Charging, Leak Test, Packing;
    ''' index 1 is then Leak Test, which is deleted, so the saved order is 0 Charging, 1 Packing.
    ''' </summary>
    <Test>
    Public Sub ProcessesAreAddedOrderedDeletedAndSaved()
        Dim form = Start()
        Dim sys = GetInstance.Systems(0)
        ' The station's two tables must be loaded so that the picker can offer them.
        Assert.That(WaitFor(Function() sys.Tables.Count = 2))
        MenuItem(form, "Data Analysis", "Configuration", "Processes").PerformClick()
        Dim processes = form.MdiChildren.OfType(Of Global.DorviRio.ProcessForm).Single
        For Each name In {"Leak Test", "Charging", "Packing"}
            AnswerInput("New Process", name)
            Member(Of ToolStripMenuItem)(processes, "AddProcessToolStripMenuItem").PerformClick()
        Next
        Dim list = Member(Of ListBox)(processes, "lstProcesses")
        list.SelectedIndex = 1
        Dim isPicker = Function(f As Form) TypeOf f Is Global.DorviRio.ProcessSystemPicker
        ' Fills the picker with the first system, the FinalData output table, the Recipes table
        ' and its first field as the model field, and then accepts it.
        Dim pick = Sub(f As Form)
                       Member(Of ComboBox)(f, "cboSystems").SelectedIndex = 0
                       Member(Of TextBox)(f, "txtOutputTable").Text = "FinalData"
                       Member(Of TextBox)(f, "txtRecipeTable").Text = "Recipes"
                       Member(Of ComboBox)(f, "cboRecipeModel").SelectedIndex = 0
                       Click(f, "Accept Changes")
                   End Sub
        Dim picked = WhenShown(isPicker, pick)
        Member(Of ToolStripMenuItem)(processes, "NewToolStripMenuItem").PerformClick()
        Assert.That(picked())
        Dim members = Member(Of ListView)(processes, "lvMemberSystems")
        Dim row = members.Items.Cast(Of ListViewItem).Single
        Assert.That(row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text), [Is].EqualTo({"Charger 1", "Recipes", "FinalData"}))

        ' Moving up must keep the moved process selected, which the next edit and the final delete
        ' by index rely on.
        Member(Of ToolStripMenuItem)(processes, "MoveUpToolStripMenuItem").PerformClick()
        Assert.That(CType(list.SelectedItem, ListViewItem).Text, [Is].EqualTo("Charging"), "the moved process stays selected")
        Dim fields = 0
        Dim refused = AnswerMessage()
        ' The handler records how many fields the model list offers, clears the model and names
        ' the recipe table as the output; the accept must be refused.
        WhenShown(isPicker, Sub(f)
                                Dim model = Member(Of ComboBox)(f, "cboRecipeModel")
                                fields = model.Items.Count
                                model.SelectedIndex = -1
                                Member(Of TextBox)(f, "txtOutputTable").Text = "Recipes"
                                Click(f, "Accept Changes")
                            End Sub)
        members.Items(0).Selected = True
        Member(Of ToolStripMenuItem)(processes, "EditToolStripMenuItem").PerformClick()
        ' All four fields of the recipe table must be offered, not just those up to the model
        ' field.
        Assert.That(fields, [Is].EqualTo(4), "every field of the recipe table, not those up to the model field")
        Assert.That(refused(), [Is].EqualTo("Invalid value(s)!"))
        Assert.That(members.Items(0).SubItems(2).Text, [Is].EqualTo("FinalData"), "a refused edit changes nothing")
        members.Items(0).Selected = True
        Member(Of ToolStripMenuItem)(processes, "DeleteToolStripMenuItem").PerformClick()
        Assert.That(members.Items, [Is].Empty)
        ' The member system is added again after the delete, so the saved process keeps one.
        WhenShown(isPicker, pick)
        Member(Of ToolStripMenuItem)(processes, "NewToolStripMenuItem").PerformClick()
        list.SelectedIndex = 1
        Member(Of ToolStripMenuItem)(processes, "DeleteProcessToolStripMenuItem").PerformClick()
        Click(processes, "Save Processes")

        GetInstance.ReloadNeighborhood(folder)
        Assert.That(GetInstance.Processes.OrderBy(Function(p) p.Position).Select(Function(p) p.Position & " " & p.Name), [Is].EqualTo({"0 Charging", "1 Packing"}))
        Dim kept = GetInstance.Processes.Single(Function(p) p.Name = "Charging")
        Dim ps = kept.ProcessSystems.Single
        ' The saved member carries the station's GUID and the picker's choices; Model is the field
        ' at index 0 of the model list.
        Assert.That({ps.GUID, ps.RecipeTable, ps.RecipeModelField, ps.OutputTable}, [Is].EqualTo({sys.GUID, "Recipes", "Model", "FinalData"}))
    End Sub

    ''' <summary>A process with the station's FinalData as its output, kept as Save Processes keeps it.</summary>
    Private Sub ChargingProcess(sys As BeltadorSystem)
        ' Writes a Charging process at position 0 straight to the process file, so Unit Trace has
        ' a process that reads the station's FinalData.
        Dim p As New BeltadorNeighborhood.Process("Charging", 0)
        p.ProcessSystems.Add(New ProcessSystem("Recipes", "Model", "FinalData", sys.GUID))
        GetInstance.Processes.Add(p)
        GetInstance.WriteProcessXml()
    End Sub

    <Test>
    Public Sub UnitTraceListsTheUnitsRunsAndOpensTheDetailedRecord()
        Dim form = Start()
        Dim sys = GetInstance.Systems(0)
        Assert.That(WaitFor(Function() sys.Online AndAlso sys.Tables.Count = 2))
        ChargingProcess(sys)
        MenuItem(form, "Data Analysis", "Unit Trace").PerformClick()
        Dim trace = form.MdiChildren.OfType(Of Global.DorviRio.UnitTrace).Single
        ' The private AllBeltadorStations field is read by reflection; the trace waits until it
        ' holds one station.
        Dim loaded = trace.GetType.GetField("AllBeltadorStations", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Assert.That(WaitFor(Function() CType(loaded.GetValue(trace), ICollection).Count = 1))
        Dim results = Member(Of ListView)(trace, "lvResults")

        Member(Of TextBox)(trace, "txtSerial").Text = "1000000043"
        Click(trace, "Trace This Unit")
        Dim found = results.Items.Cast(Of ListViewItem).Single
        ' A run's row holds its time, process, station and result.
        Assert.That(found.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text), [Is].EqualTo({New Date(2026, 12, 14, 9, 20, 3).ToString, "Charging", "Charger 1", "Fail"}))

        found.Selected = True
        Member(Of ToolStripMenuItem)(trace, "DetailedRecordToolStripMenuItem").PerformClick()
        ' The detailed record opens an Output form showing the selected run alone.
        Assert.That(ShownRows(form.MdiChildren.OfType(Of BeltadorHybridUI.Output).Single), [Is].EqualTo(1))

        ' Each trace replaces the earlier results, so the next serial's single run must show Pass,
        ' and an unknown serial must leave the list empty.
        Member(Of TextBox)(trace, "txtSerial").Text = "1000000042"
        Click(trace, "Trace This Unit")
        Assert.That(results.Items.Cast(Of ListViewItem).Single.SubItems(3).Text, [Is].EqualTo("Pass"), "the next serial's runs only")
        Member(Of TextBox)(trace, "txtSerial").Text = "999"
        Click(trace, "Trace This Unit")
        Assert.That(results.Items, [Is].Empty, "an unknown serial has no runs")
    End Sub

    <Test>
    Public Sub RecipeToOutputMappingsAreAddedCheckedUpdatedDeletedAndKept()
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        MenuItem(form, "Data Analysis", "Configuration", "Recipe / Final Data Relationships").PerformClick()
        Dim r = form.MdiChildren.OfType(Of Global.DorviRio.RecipeToOutputForm).Single
        Dim stations = Member(Of ListView)(r, "lvStations")
        Dim circuits = Member(Of ListBox)(r, "lstCircuits")
        Dim recipe = Member(Of ListBox)(r, "lstRecipe")
        Dim output = Member(Of ListBox)(r, "lstOutput")
        Dim relationships = Member(Of ListView)(r, "lvRelationships")
        Dim pick = Sub(list As ListBox, index As Integer, menu As String)
                       list.SelectedIndex = index
                       Member(Of ToolStripMenuItem)(r, menu).PerformClick()
                   End Sub
        ' Reads the mappings file afresh on each call, giving each FIELD as its TYPE, MAXRECIPE
        ' and OUTPUT, so each change must be written at once.
        Dim kept = Function() XDocument.Load(folder & "RecipeToOutputMappings.xml").Descendants("FIELD").Select(Function(f) f.Element("TYPE").Value & " " & f.Element("MAXRECIPE").Value & " " & f.Element("OUTPUT").Value).ToList

        stations.Items(0).Selected = True
        ' The circuits load after the station is selected, so the test waits for them.
        Assert.That(WaitFor(Function() circuits.Items.Count = 1), "the station's circuits are listed")
        circuits.SelectedIndex = 0
        ' Recipe field 0 and output field 2 make a target mapping, saved as "TARGET TargetWeight
        ' ChargeWeight".
        pick(recipe, 0, "mnuRecipeField")
        pick(output, 2, "mnuSelectOutput")
        Click(r, "Add Mapping")
        Assert.That(kept(), [Is].EqualTo({"TARGET TargetWeight ChargeWeight"}))

        ' A range from recipe field 1 to field 2 may overlap the target mapping; answering No must
        ' leave one mapping.
        Member(Of RadioButton)(r, "radRange").Checked = True
        pick(recipe, 2, "mnuRecipeField")
        pick(recipe, 1, "mnuMinRecipeField")
        Dim question = AnswerMessage("No")
        Click(r, "Add Mapping")
        Assert.That(question(), Does.Contain("possible overlaps"))
        Assert.That(relationships.Items.Count, [Is].EqualTo(1), "an overlapping mapping that the user refuses is not added")

        relationships.Items(0).Selected = True
        ' Updating the selected mapping's output to field 1 rewrites the file with Model.
        pick(output, 1, "mnuUpdateOutput")
        Assert.That(kept(), [Is].EqualTo({"TARGET TargetWeight Model"}))

        Dim refused = AnswerMessage()
        ' Switching to the offline station must report that its information could not be loaded;
        ' switching back must enable the relationships again.
        circuits.SelectedIndex = -1
        stations.Items(0).Selected = False
        stations.Items(1).Selected = True
        Assert.That(WaitFor(Function() refused() IsNot Nothing), "a station that does not answer is told")
        Assert.That(refused(), Does.Contain("Could not load station information"))
        stations.Items(1).Selected = False
        stations.Items(0).Selected = True
        circuits.SelectedIndex = 0
        Assert.That(Member(Of GroupBox)(r, "gbRelations").Enabled, "the relationships can be edited again after switching station")
        relationships.Items(0).Selected = True
        Member(Of ToolStripMenuItem)(r, "mnuDeleteMapping").PerformClick()
        Assert.That(kept(), [Is].Empty)

        ' With the station stopped, a new form must still list its circuits from the local cache
        ' and say so in the group box title.
        station.Kill()
        MenuItem(form, "Data Analysis", "Configuration", "Recipe / Final Data Relationships").PerformClick()
        r = form.MdiChildren.OfType(Of Global.DorviRio.RecipeToOutputForm).Last
        circuits = Member(Of ListBox)(r, "lstCircuits")
        Member(Of ListView)(r, "lvStations").Items(0).Selected = True
        Assert.That(WaitFor(Function() circuits.Items.Count = 1), "the circuits come from the local cache")
        Assert.That(Member(Of GroupBox)(r, "gbCircuits").Text, [Is].EqualTo("*Circuits (From Local Cache)"))
    End Sub
End Class
