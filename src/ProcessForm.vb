' Lets the user keep the shared list of processes and, for the selected process, its member
' systems. FillProcesses loads each process from the GetInstance() store into lstProcesses in
' Position order, with the Process kept in the row's Tag. It also hooks FillSystems_Event to that
' process's ProcessSystems, so a change to the selected process's members redraws lvMemberSystems
' through FillSystems. Selecting, moving, adding and deleting processes all work on these Tag
' objects and the shared store, and the save button writes the store out as XML. Closing the form
' unhooks every process, so the store keeps no reference to the form.
Imports BeltadorNeighborhood.BeltadorNeighborhood

Public Class ProcessForm

    Public Event ProcessMembershipChanged(sender As Object, ds As DataSet)


    ''' <summary>
    ''' Clears and rebuilds the process list from the store, sorted by Position. Callers that change
    ''' a Position call this to show the new order, then select the row again themselves.
    ''' </summary>
    Private Sub FillProcesses()
        Dim item As ListViewItem

        lstProcesses.Items.Clear()

        ' The order comes only from Position, not from the store's order: processes with Positions
        ' 2, 0 and 1 are listed as 0, 1, 2.
        For Each process As BeltadorNeighborhood.Process In From p As BeltadorNeighborhood.Process In GetInstance().Processes Order By p.Position

            item = New ListViewItem()
            item.Tag = process
            item.Text = process.Name

            lstProcesses.Items.Add(item)

            ' Hooks each process so edits to its member systems refresh the view, once however
            ' often the list is refilled.
            RemoveHandler process.ProcessSystems.CollectionChanged, AddressOf FillSystems_Event
            AddHandler process.ProcessSystems.CollectionChanged, AddressOf FillSystems_Event

        Next process


    End Sub

    ''' <summary>
    ''' One handler is shared by every process's ProcessSystems. The sender is the collection that
    ''' changed, and it is compared by reference below.
    ''' </summary>
    Private Sub FillSystems_Event(ByVal sender As Object, ByVal e As BeltadorNeighborhood.CollectionChangedEventArgs)
        ' Only a change to the selected process's ProcessSystems redraws the member view; changes
        ' to other processes, or any change with no process selected, are ignored.
        If lstProcesses.SelectedItems.Count = 1 AndAlso (sender Is DirectCast(DirectCast(lstProcesses.SelectedItems(0), ListViewItem).Tag, BeltadorNeighborhood.Process).ProcessSystems) Then
            FillSystems()
        End If

    End Sub


    ''' <summary>
    ''' Only a single selection redraws the members; with no process selected, the rows shown before
    ''' stay in the view.
    ''' </summary>
    Private Sub lstProcesses_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstProcesses.SelectedIndexChanged
        If lstProcesses.SelectedItems.Count = 1 Then
            FillSystems()
        End If

    End Sub

    ''' <summary>
    ''' Needs exactly one selected process because it reads SelectedItems(0). Every caller checks
    ''' that count first.
    ''' </summary>
    Private Sub FillSystems()
        Dim memberSystem As BeltadorNeighborhood.ProcessSystem

        lvMemberSystems.Items.Clear()

        For Each memberSystem In (CType(CType(lstProcesses.SelectedItems(0), ListViewItem).Tag, BeltadorNeighborhood.Process).ProcessSystems)

            AddSystemToView(memberSystem)
        Next
    End Sub

    ''' <summary>
    ''' Finds the system by the member's GUID in the store. A member whose lookup gives Nothing is
    ''' left out of the view but stays in the process. The columns are display text, recipe table
    ''' and output table.
    ''' </summary>
    Private Sub AddSystemToView(s As BeltadorNeighborhood.ProcessSystem)
        Dim item As ListViewItem
        Dim system As BeltadorNeighborhood.BeltadorSystem

        item = New ListViewItem()
        item.Tag = s

        system = GetInstance().Systems(s.GUID)

        If Not system Is Nothing Then
            item.Text = system.Display
            item.SubItems.Add(s.RecipeTable)
            item.SubItems.Add(s.OutputTable)
            lvMemberSystems.Items.Add(item)
        End If

    End Sub

    ''' <summary>
    ''' Opens the picker with Nothing as the member, so it starts a new member for the selected
    ''' process. This handler does not redraw the view itself.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NewToolStripMenuItem.Click
        If lstProcesses.SelectedItems.Count = 1 Then
            Dim process As BeltadorNeighborhood.Process
            Dim item As ListViewItem

            item = lstProcesses.SelectedItem
            process = item.Tag

            EditSystemRow(Nothing, process)
        End If

    End Sub

    ''' <summary>
    ''' An edit needs both a selected member row and a selected process. The ProcessSystem comes
    ''' from the row's Tag.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EditToolStripMenuItem.Click
        If lvMemberSystems.SelectedItems.Count = 1 Then
            Dim ps As BeltadorNeighborhood.ProcessSystem
            Dim process As BeltadorNeighborhood.Process
            Dim item As ListViewItem

            ps = lvMemberSystems.SelectedItems(0).Tag

            item = lstProcesses.SelectedItem
            process = item.Tag

            EditSystemRow(ps, process)
        End If
    End Sub

    Private Sub EditSystemRow(ps As BeltadorNeighborhood.ProcessSystem, p As BeltadorNeighborhood.Process)
        Dim sysPicker As ProcessSystemPicker

        ' If not Nothing then this is an edit, not a new item

        sysPicker = New ProcessSystemPicker()
        ' The form does not reload after the dialog. Any change to ProcessSystems reaches the view
        ' only through the CollectionChanged hook.
        sysPicker.DisplayDialog(ps, p)


    End Sub

    Private Sub AddProcessToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AddProcessToolStripMenuItem.Click
        Dim processName As String
        Dim process As BeltadorNeighborhood.Process
        Dim item As ListViewItem

        ' InputBox returns an empty string on Cancel, so Cancel and a blank name both add nothing.
        processName = InputBox("Enter new Process Name", "New Process", "New Process")

        If processName <> "" Then

            ' Names are compared without regard to case: if "Mixing" exists, "MIXING" is refused.
            For Each p As BeltadorNeighborhood.Process In GetInstance().Processes
                If p.Name.ToUpper = processName.ToUpper Then
                    MsgBox("Cannot add duplicat Process Name '" & processName & "'.", MsgBoxStyle.Information, "Duplicate Name Entered")
                    Exit Sub
                End If
            Next

            ' The list count is passed as the new process's number, so with three processes
            ' numbered 0 to 2 it gets 3 and sorts last.
            process = New BeltadorNeighborhood.Process(processName, lstProcesses.Items.Count)
            GetInstance().Processes.Add(process)

            item = New ListViewItem()
            item.Tag = process
            item.Text = process.Name

            ' Hooked here directly because the list is not refilled, and FillProcesses is where
            ' the hook is made otherwise.
            AddHandler process.ProcessSystems.CollectionChanged, AddressOf FillSystems_Event

            lstProcesses.Items.Add(item)
        End If


    End Sub



    ''' <summary>
    ''' Swaps Position with the process above. If the selected row is at index 2 with Position 2, it
    ''' becomes 1 and the process at index 1 becomes 2. This depends on Positions matching list
    ''' indexes, which adding and the renumbering after a delete keep true.
    ''' </summary>
    Private Sub MoveUpToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveUpToolStripMenuItem.Click
        Dim selectedIndex As Integer
        Dim previousIndex As Integer
        Dim previousProcess As BeltadorNeighborhood.Process
        Dim currentProcess As BeltadorNeighborhood.Process

        If lstProcesses.SelectedItems.Count = 1 Then

            selectedIndex = lstProcesses.SelectedIndex
            previousIndex = selectedIndex - 1

            ' The top row has nothing above it, so it is left where it is.
            If previousIndex >= 0 Then

                currentProcess = lstProcesses.SelectedItems(0).Tag

                currentProcess.Position -= 1

                previousProcess = lstProcesses.Items(previousIndex).Tag
                previousProcess.Position += 1


                ' Rebuilds the list from the Position order, so the moved process shows in its new
                ' slot, and selects it there.
                FillProcesses()
                lstProcesses.SelectedIndex = previousIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of moving up: the selected process gains one and the next loses one. The last row
    ''' cannot move down.
    ''' </summary>
    Private Sub MoveDownToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveDownToolStripMenuItem.Click
        Dim selectedIndex As Integer
        Dim nextIndex As Integer
        Dim nextProcess As BeltadorNeighborhood.Process
        Dim currentProcess As BeltadorNeighborhood.Process

        If lstProcesses.SelectedItems.Count = 1 Then
            selectedIndex = lstProcesses.SelectedIndex
            nextIndex = selectedIndex + 1

            If nextIndex <= lstProcesses.Items.Count - 1 Then
                currentProcess = lstProcesses.SelectedItems(0).Tag
                currentProcess.Position += 1

                nextProcess = lstProcesses.Items(nextIndex).Tag
                nextProcess.Position -= 1


                ' Refilling sorts by the new Positions, and the moved process is then selected at
                ' its new index.
                FillProcesses()
                lstProcesses.SelectedIndex = nextIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected process from the store and from the list, then numbers the rest 0, 1, 2
    ''' and so on to keep Positions equal to list indexes. With four processes and the second
    ''' deleted, the former third and fourth become 1 and 2.
    ''' </summary>
    Private Sub DeleteProcessToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteProcessToolStripMenuItem.Click
        Dim item As ListViewItem
        Dim process As BeltadorNeighborhood.Process


        If lstProcesses.SelectedItems.Count > 0 Then
            item = TryCast(lstProcesses.SelectedItem, ListViewItem)
            If item Is Nothing Then
                MsgBox("Could not convert selected item, it may be inaccessible or already removed.")
                Exit Sub
            End If

            process = TryCast(item.Tag, BeltadorNeighborhood.Process)
            If process Is Nothing Then
                MsgBox("Process could Not be retrieved, it may be inaccessible or already removed.")
                Exit Sub
            End If

            Try
                GetInstance().Processes.Remove(process)
            Catch ex As Exception

            End Try

            lstProcesses.Items.Remove(lstProcesses.SelectedItem)
        End If

        ' The renumbering runs even when nothing was selected; it then leaves each Position equal
        ' to its index.
        For i As Integer = 0 To lstProcesses.Items.Count - 1
            Dim item_i As ListViewItem = TryCast(lstProcesses.Items(i), ListViewItem)
            If item_i IsNot Nothing Then
                ' Retrieve the Process from the ListViewItem's Tag.
                Dim remaining As BeltadorNeighborhood.Process = TryCast(item_i.Tag, BeltadorNeighborhood.Process)
                If remaining IsNot Nothing Then
                    ' Update its Position using the new index, as Add Process numbers them.
                    remaining.Position = i
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes the store's processes out through WriteProcessXml. No other handler in the form
    ''' saves.
    ''' </summary>
    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        GetInstance().WriteProcessXml()
    End Sub

    Private Sub ProcessForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Loading both fills and hooks the processes. No process is selected yet, so FillSystems
        ' is not run here.
        FillProcesses()


    End Sub

    Private Sub ProcessForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The processes outlive the form, so their hooks into it are released.
        For Each process As BeltadorNeighborhood.Process In GetInstance().Processes
            RemoveHandler process.ProcessSystems.CollectionChanged, AddressOf FillSystems_Event
        Next
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim process As BeltadorNeighborhood.Process
        Dim ps As BeltadorNeighborhood.ProcessSystem

        If lvMemberSystems.SelectedItems.Count > 0 Then
            ' Reads SelectedItems(0), so it relies on a process being selected; member rows are
            ' only filled for one.
            process = CType(lstProcesses.SelectedItems(0), ListViewItem).Tag

            ' The selected rows are taken first, because each removal raises CollectionChanged,
            ' which rebuilds the view.
            For Each row As ListViewItem In lvMemberSystems.SelectedItems.Cast(Of ListViewItem).ToList
                ' Each row's Tag holds the ProcessSystem object that was added to the view, so
                ' Remove is given that same object.
                ps = row.Tag
                process.ProcessSystems.Remove(ps)

                lvMemberSystems.Items.Remove(row)
            Next

        End If
    End Sub
End Class
