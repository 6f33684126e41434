' Lets the user build recipe groups, each a set of system and process pairs taken from the shared
' BeltadorNeighborhood instance, and then compare recipe data across a group's members. On load,
' the groups list and a tree of systems with their processes are filled. Right-clicking a process
' node records it, and the context menu then adds it to the group selected in the groups list.
' Each list item's Tag holds the RecipeGroup or RecipeGroupMember object itself, so handlers edit
' the shared collections through those tags. Analyze checks that members are available, compares
' the selected group, keeps the result in tupDiffGram and renders it; Details later passes that
' same stored result to a details form.
Imports BeltadorNeighborhood
Imports BeltadorEngine3.BeltadorData

Public Class RecipeReconciliation


    ''' <summary>
    ''' Set only by right-clicks in SetCurrentNode and read by mnuAddToGroup_Click, so adding uses
    ''' the node right-clicked most recently, not the tree's selected node.
    ''' </summary>
    Private clickedNode As TreeNode = Nothing

    Private Sub RecipeReconciliation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FillControls()
    End Sub

    ''' <summary>
    ''' Adds the groups in collection order, then one "Stations/Systems" root with a child node per
    ''' system keyed by its GUID. Under each system it adds a node for every process whose
    ''' ProcessSystems has an entry for that system's GUID.
    ''' </summary>
    Private Sub FillControls()
        For Each rg As RecipeGroup In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeGroups
            SetGroup(rg)
        Next
        Dim tnSystemNode As TreeNode = tvProcesses.Nodes.Add("MainSystemNode", "Stations/Systems")
        For Each dsys As BeltadorNeighborhood.BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            Dim tnParent As TreeNode = tnSystemNode.Nodes.Add(dsys.GUID, dsys.Display & " (" & dsys.SerialNumber & ")")
            For Each p As Process In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes
                If p.ProcessSystems(dsys.GUID) IsNot Nothing Then
                    Dim tn As TreeNode = tnParent.Nodes.Add("Process: " & p.Name)
                    ' Packs the system GUID and the process Position with "|", for example a GUID
                    ' followed by "|3". mnuAddToGroup_Click splits on that character and finds the
                    ' process again by Position 3, not by its name.
                    tn.Tag = dsys.GUID & "|" & p.Position
                    ' Only process nodes get this menu, so Add To Group is offered only on nodes
                    ' whose Tag has the "GUID|position" form.
                    tn.ContextMenuStrip = mnuTVProcess
                End If
            Next
        Next
    End Sub

    Private Sub SetGroup(ByVal rg As RecipeGroup)
        Dim lv = New ListViewItem(rg.Name)
        ' Keeping the object, not its name, lets selection handlers reach the group directly even
        ' after it has been renamed.
        lv.Tag = rg
        lvGroups.Items.Add(lv)

    End Sub
    ''' <summary>
    ''' Prompts with a default name and rejects a name the shared collection already resolves, or
    ''' one that is blank after trimming. Only then does it add the group to the shared collection
    ''' and to the list.
    ''' </summary>
    Private Sub AddGroup()
        Dim groupName As String = "New Group 1"

        groupName = InputBox("Enter Group Name", "Create New Group", groupName)

        If BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeGroups(groupName) IsNot Nothing Then

            MsgBox("Group names must be unique.", MsgBoxStyle.Exclamation, "'" & groupName & "' already exists")
            Exit Sub

        End If

        If Trim(groupName) = "" Then

            MsgBox("Group name cannot be blank.", MsgBoxStyle.Exclamation, "Invalid Group Name")
            Exit Sub

        End If


        Dim rg As New RecipeGroup(groupName)

        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeGroups.Add(rg)
        SetGroup(rg)

    End Sub

    ''' <summary>
    ''' Clears the list before refilling it, so the members list only ever shows one group's
    ''' members.
    ''' </summary>
    Private Sub FillMembers(ByVal gp As RecipeGroup)

        lvGroupMembers.Items.Clear()

        For Each gm As RecipeGroupMember In gp.Members
            AddMember(gm)
        Next

    End Sub

    Private Sub AddMember(ByVal gm As RecipeGroupMember)

        ' The first column is the system's Display and the second is the process Name, both looked
        ' up by GUID from the member. The member itself goes into Tag for the remove and
        ' set-master handlers.
        Dim lv As New ListViewItem(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(gm.SystemGUID).Display)
        lv.SubItems.Add(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes(gm.ProcessGUID).Name)

        lv.Tag = gm

        lvGroupMembers.Items.Add(lv)

    End Sub

    ''' <summary>
    ''' Members are shown only while exactly one group is selected. The member menu handlers rely on
    ''' this when they read lvGroups.SelectedItems(0) as the group being edited.
    ''' </summary>
    Private Sub lvGroups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvGroups.SelectedIndexChanged

        If lvGroups.SelectedItems.Count = 1 Then
            lvGroupMembers.Enabled = True
            FillMembers(lvGroups.SelectedItems(0).Tag)
        Else
            lvGroupMembers.Items.Clear()
            lvGroupMembers.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Left clicks do not touch clickedNode; only a right-click, which opens the context menu,
    ''' updates it.
    ''' </summary>
    Private Sub SetCurrentNode(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvProcesses.NodeMouseClick

        If e.Button = Windows.Forms.MouseButtons.Right Then

            clickedNode = e.Node

        End If

    End Sub

    ''' <summary>
    ''' Adds the right-clicked process node to the single selected group. It splits the Tag, refuses
    ''' a system already in the group, and takes the first process whose Position matches. It then
    ''' creates the member from the system GUID and that process's GUID, shows it and returns.
    ''' </summary>
    Private Sub mnuAddToGroup_Click(sender As Object, e As EventArgs) Handles mnuAddToGroup.Click

        If lvGroups.SelectedItems.Count = 1 Then

            Dim rg As RecipeGroup = lvGroups.SelectedItems(0).Tag

            Dim strSplit As String() = Split(clickedNode.Tag, "|")
            Dim sysGUID As String = strSplit(0)

            ' The Members lookup is keyed by system GUID, so a group holds a system at most once,
            ' even when a different process is chosen.
            If rg.Members(sysGUID) IsNot Nothing Then

                MsgBox("This system is already in the recipe group.", MsgBoxStyle.Information, "Duplicate Entry Canceled")
                Exit Sub

            End If

            ' With a Tag ending in "|3", position is 3 and the first process with Position 3 is
            ' used. If no process matches, nothing is added and no message is shown.
            Dim position As Integer = Integer.Parse(strSplit(1))
            For Each p As Process In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes

                If p.Position = position Then

                    Dim gm As New RecipeGroupMember(sysGUID, p.GUID)
                    rg.Members.Add(gm)

                    ' A count of 1 after the add means the group was empty, so the first system
                    ' added becomes master. Later additions leave MasterSystem as it is.
                    If rg.Members.Count = 1 Then

                        rg.MasterSystem = gm.SystemGUID

                    End If


                    AddMember(gm)


                    Exit Sub

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Walks from the last index down to 0, so removing an item does not shift the indices of items
    ''' still to be visited. Each selected group is removed from both the shared collection and the
    ''' list.
    ''' </summary>
    Private Sub mnuDeleteGroup_Click(sender As Object, e As EventArgs) Handles mnuDeleteGroup.Click

        If lvGroups.SelectedItems.Count > 0 Then

            For i As Integer = lvGroups.Items.Count - 1 To 0 Step -1

                If lvGroups.Items(i).Selected Then

                    Dim rg As RecipeGroup = lvGroups.Items(i).Tag
                    BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeGroups.Remove(rg)
                    lvGroups.Items(i).Remove()

                End If

            Next

        End If

    End Sub

    Private Sub mnuRemoveGroup_Click(sender As Object, e As EventArgs) Handles mnuRemoveGroup.Click

        If lvGroupMembers.SelectedItems.Count > 0 Then

            ' Uses the same reverse walk as group deletion. Members are removed from the group
            ' selected in lvGroups, which is the group whose members are shown.
            For i As Integer = lvGroupMembers.Items.Count - 1 To 0 Step -1

                If lvGroupMembers.Items(i).Selected Then

                    Dim gm As RecipeGroupMember = lvGroupMembers.Items(i).Tag
                    DirectCast(lvGroups.SelectedItems(0).Tag, RecipeGroup).Members.Remove(gm)
                    lvGroupMembers.Items(i).Remove()

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' MasterSystem stores only the system GUID of the chosen member; the members list is not
    ''' redrawn.
    ''' </summary>
    Private Sub mnuSetAsMaster_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSetAsMaster.Click
        If lvGroupMembers.SelectedItems.Count = 1 Then
            Dim gm As RecipeGroupMember = lvGroupMembers.SelectedItems(0).Tag
            DirectCast(lvGroups.SelectedItems(0).Tag, RecipeGroup).MasterSystem = gm.SystemGUID
        End If
    End Sub

    Private Sub mnuNewGroup_Click(sender As Object, e As EventArgs) Handles mnuNewGroup.Click

        AddGroup()

    End Sub

    ''' <summary>
    ''' Applies the same uniqueness and blank checks as AddGroup before changing rg.Name, and shows
    ''' a message unless exactly one group is selected.
    ''' </summary>
    Private Sub mnuRenameGroup_Click(sender As Object, e As EventArgs) Handles mnuRenameGroup.Click

        If lvGroups.SelectedItems.Count = 1 Then

            Dim rg As RecipeGroup = lvGroups.SelectedItems(0).Tag
            Dim groupName As String = rg.Name

            groupName = InputBox("Enter Group Name", "Change Group Name", groupName)

            If BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeGroups(groupName) IsNot Nothing Then

                MsgBox("Group names must be unique.", MsgBoxStyle.Exclamation, "'" & groupName & "' already exists")
                Exit Sub

            End If

            If Trim(groupName) = "" Then

                MsgBox("Group name cannot be blank.", MsgBoxStyle.Exclamation, "Invalid Group Name")
                Exit Sub

            End If


            rg.Name = groupName
            ' SubItems(0) is the item's own text, so the list row stays in step with rg.Name.
            lvGroups.SelectedItems(0).SubItems(0).Text = groupName

        Else

            MsgBox("Please select only one group to rename.", MsgBoxStyle.Information, "Multiple Groups Selected")

        End If

    End Sub

    Private Sub GetSelectedIDLookups()

    End Sub

    ''' <summary>
    ''' Counts members whose system is offline and members whose tables are not ready, and asks
    ''' whether to go on if either count is non-zero. It then compares the selected group and
    ''' renders the stored result.
    ''' </summary>
    Private Sub cmdAnalyze_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAnalyze.Click
        ''make sure all systems in the group are online and listening

        Dim intNumSystemsOffline As Integer = 0
        ' One member can add to both counters. With 4 members, 1 offline and 2 not loaded, the
        ' prompt joins "1 of 4 ... offline." with "2 of 4 ... not finished loading data." before
        ' the question.
        Dim intNumTablesNotAvailable As Integer = 0

        For Each lvItem As ListViewItem In lvGroupMembers.Items

            If Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(DirectCast(lvItem.Tag, RecipeGroupMember).SystemGUID).Online Then intNumSystemsOffline += 1
            If Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(DirectCast(lvItem.Tag, RecipeGroupMember).SystemGUID).TablesReady Then intNumTablesNotAvailable += 1

        Next

        If intNumSystemsOffline > 0 OrElse intNumTablesNotAvailable > 0 Then

            Dim strNumSystemsOfflineMessage As String = intNumSystemsOffline.ToString & " of " & lvGroupMembers.Items.Count & " Systems in this Recipe Group are currently offline.  "

            Dim strNumSystemsNotLoadedMessage As String = intNumTablesNotAvailable.ToString & " of " & lvGroupMembers.Items.Count & " Systems in this Recipe Group are not finished loading data.  "

            Dim strMessage As String = ""
            If intNumSystemsOffline > 0 Then strMessage = strNumSystemsOfflineMessage
            If intNumTablesNotAvailable <> 0 Then strMessage += strNumSystemsNotLoadedMessage

            ' Any answer but Yes stops before the comparison, so the previous tupDiffGram and the
            ' lists already shown stay as they were.
            If MsgBox(strMessage + "Would you still like to continue?", vbQuestion + vbYesNo, "Some Systems Unavailable") <> vbYes Then
                Exit Sub
            End If
        End If

        'perform any initialization that needs to be done before analyzing

        Threading.ThreadPool.QueueUserWorkItem(AddressOf GetSelectedIDLookups)

        Try
            ' If the comparison throws, or no group is selected, the error is shown and nothing
            ' is displayed.
            tupDiffGram = CompareSchemasAndData(lvGroups.SelectedItems(0).Tag)
        Catch exc As Exception
            MsgBox("Compare Schema Error:" & vbCrLf & exc.Message & vbCrLf & exc.StackTrace)
            Exit Sub
        End Try

        ' Calls the FillControls overload that takes the comparison result, not the parameterless
        ' one used at load.
        FillControls(tupDiffGram)
    End Sub

    ''' <summary>
    ''' Item1 holds all model names and Item2 the mismatched ones. Item3 maps a model to (system
    ''' GUID, system GUID, mismatch) entries, and Item4 holds the process, system, table and DataSet
    ''' per member. It stays Nothing until the first successful analysis, which mnuDetails_Click
    ''' checks.
    ''' </summary>
    Private tupDiffGram As Tuple(Of List(Of String), List(Of String), Dictionary(Of String, List(Of Tuple(Of String, String, BeltadorDataMismatch))), Dictionary(Of String, Tuple(Of ProcessSystem, BeltadorNeighborhood.BeltadorSystem, Table, DataSet)))

    ''' <summary>
    ''' Sort works in place on the lists inside the tuple, so the stored tupDiffGram passed to the
    ''' details form keeps the alphabetical order too.
    ''' </summary>
    Private Sub FillControls(tupDiffGram As Tuple(Of List(Of String), List(Of String), Dictionary(Of String, List(Of Tuple(Of String, String, BeltadorDataMismatch))), Dictionary(Of String, Tuple(Of ProcessSystem, BeltadorNeighborhood.BeltadorSystem, Table, DataSet))))

        Dim lstAllModels As List(Of String) = tupDiffGram.Item1
        Dim lstMismatchedModels As List(Of String) = tupDiffGram.Item2

        'Default Sort alphabetically by model
        lstAllModels.Sort()

        lvAllModels.Items.Clear()

        For Each m As String In lstAllModels
            lvAllModels.Items.Add(m)
            If lstMismatchedModels.Contains(m) Then
                lvAllModels.Items(lvAllModels.Items.Count - 1).BackColor = Color.LightPink
            End If
        Next

        'Default Sort alphabetically by model
        lstMismatchedModels.Sort()

        lvMismatchedModels.Items.Clear()

        For Each m As String In lstMismatchedModels
            lvMismatchedModels.Items.Add(m)
        Next

        'Models By Station
        lvModelsByStation.Items.Clear()
        ' Columns are rebuilt from Item4 while the first model is processed, one per system in the
        ' dictionary's enumeration order. Every pass walks the same dictionary, so subitem N of
        ' each row falls under column N.
        lvModelsByStation.Columns.Clear()

        Dim intSystemCount As Integer = 0
        Dim intModelIndex As Integer = 0

        ' Rows are models and columns are systems. For each model, the first system creates the
        ' row and later systems append subitems. A cell shows the model name when that system's
        ' first table has exactly one row whose RecipeModelField equals it, and is blank
        ' otherwise.
        For Each strModel In lstAllModels

            'reset system counter
            intSystemCount = 0

            For Each tpSys In tupDiffGram.Item4.Values

                Dim sys As BeltadorNeighborhood.BeltadorSystem = tpSys.Item2
                Dim p As ProcessSystem = tpSys.Item1
                Dim dsModelsBySystem As DataSet = tpSys.Item4

                ' Headers are added only on the first model pass, so an empty model list leaves
                ' the grid with no columns. The filter below doubles apostrophes, so a model named
                ' O'Ring is matched as 'O''Ring'.
                If intModelIndex = 0 Then

                    Dim cdh As New ColumnHeader
                    cdh.Text = sys.Display

                    lvModelsByStation.Columns.Add(cdh)


                End If

                'does it exist in this system?
                If dsModelsBySystem.Tables(0).Select(p.RecipeModelField & "='" & Replace(strModel, "'", "''") & "'").Length = 1 Then

                    'If so check to see if the Item is in the first column or not
                    If intSystemCount = 0 Then

                        ' The row is colored maroon for a mismatched model whether or not the
                        ' first system has it; the branch that adds a blank row does the same.
                        lvModelsByStation.Items.Add(strModel)

                        'then check to see if it is mismatched
                        If lstMismatchedModels.Contains(strModel) Then

                            lvModelsByStation.Items(lvModelsByStation.Items.Count - 1).BackColor = Color.Maroon
                            lvModelsByStation.Items(lvModelsByStation.Items.Count - 1).ForeColor = Color.LightYellow

                        End If
                    Else

                        ' intModelIndex is the row index of the current model. The first station
                        ' in each pass adds exactly one row per model, so row N always belongs to
                        ' the Nth model in lstAllModels.
                        lvModelsByStation.Items.Item(intModelIndex).SubItems.Add(strModel)

                    End If

                Else

                    'check to see if the Item is in the first column or not
                    If intSystemCount = 0 Then

                        ' Adding a blank row here keeps one row per model, which the subitem
                        ' branches rely on to reach the row at intModelIndex.
                        lvModelsByStation.Items.Add("")

                        'then check to see if it is mismatched
                        If lstMismatchedModels.Contains(strModel) Then

                            lvModelsByStation.Items(lvModelsByStation.Items.Count - 1).BackColor = Color.Maroon
                            lvModelsByStation.Items(lvModelsByStation.Items.Count - 1).ForeColor = Color.LightYellow
                        End If
                    Else

                        lvModelsByStation.Items.Item(intModelIndex).SubItems.Add("")

                    End If

                End If

                ' Counts every system visited, matched or not, so only the first system in each
                ' pass creates a row.
                intSystemCount += 1

            Next
            intModelIndex += 1
        Next

        For i = 0 To lvModelsByStation.Columns.Count - 1
            ' HeaderSize fits each column to its system name, not to the model names in its cells.
            lvModelsByStation.AutoResizeColumn(i, ColumnHeaderAutoResizeStyle.HeaderSize)
        Next

        ' Collects lines already written across all models, so a line identical to an earlier one
        ' is printed only once, under the first model that produced it.
        Dim lstDifferences As New List(Of String)

        Dim dicDataGram As Dictionary(Of String, List(Of Tuple(Of String, String, BeltadorDataMismatch))) = tupDiffGram.Item3

        txtDifferences.Text = ""

        For Each itm In lstAllModels

            If dicDataGram.ContainsKey(itm) Then

                txtDifferences.Text += itm & ":" & vbCrLf

                For Each difference In dicDataGram(itm)

                    Dim strOutput As String = ""

                    ' For the ...ChildNotMaster cases Item2 is named as having the field or model,
                    ' and for ...MasterNotChild cases Item1 is. In these messages Item1 is treated
                    ' as the master side.
                    Select Case difference.Item3.MismatchType

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.DataTypeMismatch

                            strOutput = "Field: " & difference.Item3.FieldName & " - There is a data type mismatch between " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item1).Display & " and " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item2).Display

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.FieldExistsInChildNotMaster

                            strOutput = "Field: " & difference.Item3.FieldName & " Exists in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item2).Display & " and not in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item1).Display

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.FieldExistsInMasterNotChild

                            strOutput = "Field: " & difference.Item3.FieldName & " Exists in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item1).Display & " and not in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item2).Display

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.ModelExistsInChildNotMaster

                            strOutput = itm & " Exists in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item2).Display & " and not in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item1).Display

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.ModelExistsInMasterNotChild

                            strOutput = itm & " Exists in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item1).Display & " and not in " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item2).Display

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.NotSet

                            ' strOutput stays empty here, as in Case Else, so the empty string
                            ' passes the duplicate check once and is written as a tab-only line.
                            MsgBox("It Happened")

                        Case BeltadorDataMismatch.BeltadorDataMismatchType.ValueMismatch

                            Dim strSort As New List(Of String)
                            strSort.Add(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item1).Display)
                            strSort.Add(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(difference.Item2).Display)

                            ' Sorting the two display names makes the pairs (A, B) and (B, A) give
                            ' the same text, so the duplicate check prints that value difference
                            ' only once.
                            strSort.Sort()

                            strOutput = "Field: " & difference.Item3.FieldName & " is different between " & strSort(0) & " and " & strSort(1)


                        Case Else

                            MsgBox("You Missed " & difference.Item3.MismatchType)

                    End Select

                    If Not lstDifferences.Contains(strOutput) Then
                        lstDifferences.Add(strOutput)
                        txtDifferences.Text += vbTab & strOutput & vbCrLf
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the details form only after an analysis has stored a result and while exactly one
    ''' mismatched model is selected. It passes that model's name and the whole stored result.
    ''' </summary>
    Private Sub mnuDetails_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDetails.Click
        If tupDiffGram IsNot Nothing Then
            If lvMismatchedModels.SelectedItems.Count = 1 Then
                Dim f As New RecipeReconciliationDetails
                f.MdiParent = MyBase.MdiParent
                f.SetDifferences(lvMismatchedModels.SelectedItems.Item(0).Text, tupDiffGram)
            End If
        End If
    End Sub

End Class
