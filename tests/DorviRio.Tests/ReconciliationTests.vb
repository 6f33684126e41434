' Tests recipe reconciliation across two stations that differ in their Recipes table. A second
' station is started with edited recipes, and both systems are cached and joined to one Charging
' process. A recipe group is then built through the form's menus and analyzed, with checks on the
' model lists, the difference text and the details view. The second station's process is held in a
' field so TearDown can kill it whatever the outcome.
Imports BeltadorNeighborhood

<TestFixture>
Public Class ReconciliationTests
    Inherits DashboardTest

    Private second As Diagnostics.Process

    <TearDown>
    Public Sub StopSecondStation()
        ' Kills the second station only if it was started and is still running.
        If second IsNot Nothing AndAlso Not second.HasExited Then second.Kill()
    End Sub

    ''' <summary>Right-clicks a node of a tree, as the user does before a context menu item.</summary>
    Private Sub RightClick(node As TreeNode)
        ' OnNodeMouseClick is protected, so it is invoked by reflection with the right button, as
        ' a real right-click would raise it.
        node.TreeView.GetType.GetMethod("OnNodeMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(node.TreeView, {New TreeNodeMouseClickEventArgs(node, MouseButtons.Right, 1, 0, 0)})
    End Sub

    <Test>
    Public Sub GroupsOfTwoStationsAreAnalyzedAndTheirDifferencesShown()
        Dim port2 As Integer
        ' Charger 2 drops AC-100, keeps AC-200 with TargetWeight 1.90 and no MinWeight, and adds
        ' AC-300 with a MinWeight.
        second = StartStation(port2, StationData(Sub(d) File.WriteAllText(Path.Combine(d, "Tables", "Recipes.xml"),
            "<DocumentElement><Recipes><Model>AC-200</Model><TargetWeight>1.90</TargetWeight></Recipes>" &
            "<Recipes><Model>AC-300</Model><TargetWeight>2.50</TargetWeight><MinWeight>2.40</MinWeight></Recipes></DocumentElement>")))
        Dim form = Start(Tuple.Create("Charger 2", port2))
        Dim charging As New BeltadorNeighborhood.Process("Charging", 0)
        ' Each system needs both tables and a cache before it joins the process, which compares
        ' Recipes by Model.
        For Each sys In GetInstance.Systems
            Assert.That(WaitFor(Function() sys.Tables.Count = 2))
            sys.CacheOutputData()
            charging.ProcessSystems.Add(New ProcessSystem("Recipes", "Model", "FinalData", sys.GUID))
        Next
        GetInstance.Processes.Add(charging)
        MenuItem(form, "Systems", "Recipe Reconciliation").PerformClick()
        Dim rr = form.MdiChildren.OfType(Of Global.DorviRio.RecipeReconciliation).Single
        Dim groups = Member(Of ListView)(rr, "lvGroups")
        Dim members = Member(Of ListView)(rr, "lvGroupMembers")
        Dim kept = Function() XDocument.Load(folder & "RecipeGroups.xml").Root.Elements("GROUP").Select(Function(g) g.Element("NAME").Value & " " & g.Elements("MEMBER").Count).ToList

        ' A name of a single space counts as blank and is refused with a message.
        AnswerInput("Create New Group", " ")
        Dim refused = AnswerMessage()
        Member(Of ToolStripMenuItem)(rr, "mnuNewGroup").PerformClick()
        Assert.That(refused(), [Is].EqualTo("Group name cannot be blank."))
        AnswerInput("Create New Group", "Chargers")
        Member(Of ToolStripMenuItem)(rr, "mnuNewGroup").PerformClick()
        groups.Items(0).Selected = True
        AnswerInput("Change Group Name", "Charge Line")
        Member(Of ToolStripMenuItem)(rr, "mnuRenameGroup").PerformClick()
        ' Each station node's first child is right-clicked before Add to Group, so the menu acts
        ' on that node.
        For Each stationNode As TreeNode In Member(Of TreeView)(rr, "tvProcesses").Nodes(0).Nodes
            RightClick(stationNode.Nodes(0))
            Member(Of ToolStripMenuItem)(rr, "mnuAddToGroup").PerformClick()
        Next
        Assert.That(members.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(1).Text), [Is].EqualTo({"Charger 1 Charging", "Charger 2 Charging"}))
        Assert.That(kept(), [Is].EqualTo({"Charge Line 2"}))

        Click(rr, "Analyze This Group")
        Dim shown = Function(name As String) Member(Of ListView)(rr, name).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList
        Assert.That(shown("lvAllModels"), [Is].EqualTo({"AC-100", "AC-200", "AC-300"}), "the models of every station")
        Assert.That(shown("lvMismatchedModels"), [Is].EqualTo({"AC-100", "AC-200", "AC-300"}))
        ' One row per model, one column per station. An empty cell means the model is missing
        ' there: AC-100 only in Charger 1, AC-300 only in Charger 2.
        Assert.That(Member(Of ListView)(rr, "lvModelsByStation").Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text))), [Is].EqualTo({"AC-100|", "AC-200|AC-200", "|AC-300"}))
        Dim differences = Member(Of TextBox)(rr, "txtDifferences").Text
        Assert.That(differences, Does.Contain("AC-100 Exists in Charger 1 and not in Charger 2"))
        Assert.That(differences, Does.Contain("Field: TargetWeight is different between Charger 1 and Charger 2"))
        Assert.That(differences, Does.Contain("Field: MinWeight is different between Charger 1 and Charger 2"), "a value against none")

        ' Index 1 is AC-200, the one model both stations share, so its details compare field
        ' values.
        Member(Of ListView)(rr, "lvMismatchedModels").Items(1).Selected = True
        Member(Of ToolStripMenuItem)(rr, "mnuDetails").PerformClick()
        Dim details = Member(Of ListView)(form.MdiChildren.OfType(Of Global.DorviRio.RecipeReconciliationDetails).Single, "lvDifferences")
        Dim target = details.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "TargetWeight")
        ' Charger 2's 1.90 is shown as 1.9.
        Assert.That(target.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(c) c.Text), [Is].EqualTo({"1.95", "1.9"}))
        Dim cells = Function(field As String) details.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = field).SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(c) c.Text)
        ' AC-200 in Charger 2 has no MinWeight element, and its table has no MaxWeight field at
        ' all; both show as empty cells.
        Assert.That(cells("MinWeight"), [Is].EqualTo({"1.85", ""}), "no value")
        Assert.That(cells("MaxWeight"), [Is].EqualTo({"2.05", ""}), "no such field")

        ' Deleting the group must also remove it from RecipeGroups.xml.
        Member(Of ToolStripMenuItem)(rr, "mnuDeleteGroup").PerformClick()
        Assert.That(kept(), [Is].Empty)
    End Sub
End Class
