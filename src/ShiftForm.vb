' Lets the user edit the shared set of assembly lines and their shifts held by the
' BeltadorNeighborhood singleton. The left list shows lines; picking exactly one line fills and
' enables the shift list, and picking exactly one shift loads its start and end times into two
' time pickers. Each list item's Tag holds the model object itself, so menu handlers change the
' singleton's collections directly and then update or rebuild the list items. Times are stored on
' each Shift as "HH:mm:ss" strings and moved to and from the pickers through a fixed dummy date.
Imports BeltadorNeighborhood
Imports BeltadorNeighborhood.BeltadorNeighborhood

Public Class ShiftForm
    Public Event LinesAndShiftsChanged(sender As Object, dsLines As DataSet)

    Private Sub ShiftForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        FillLines()
    End Sub

    ''' <summary>
    ''' Rebuilds the line list from the singleton, putting each Line in its item's Tag so later
    ''' handlers can recover the Line from the current selection.
    ''' </summary>
    Private Sub FillLines()
        lstLines.Items.Clear()
        For Each l As Line In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Lines
            Dim li As New ListViewItem
            li.Text = l.Name
            li.Tag = l
            lstLines.Items.Add(li)
        Next
    End Sub
    Private Sub FillShifts(l As Line)
        lstShifts.Items.Clear()
        For Each s As Shift In l.Shifts
            Dim si As New ListViewItem
            si.Text = s.Name
            si.Tag = s
            lstShifts.Items.Add(si)
        Next
    End Sub

    ''' <summary>
    ''' The shift list is usable only while exactly one line is selected. Later shift handlers rely
    ''' on this when they read lstLines.SelectedItems(0).
    ''' </summary>
    Private Sub lstLines_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstLines.SelectedIndexChanged
        If lstLines.SelectedItems.Count = 1 Then
            FillShifts(CType(lstLines.SelectedItems(0), ListViewItem).Tag)
            lstShifts.Enabled = True
        Else
            lstShifts.Items.Clear()
            lstShifts.Enabled = False
        End If
    End Sub

    Private Sub lstShifts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstShifts.SelectedIndexChanged
        If lstShifts.SelectedItems.Count = 1 Then
            ' The picker bounds are widened before Value is assigned, because a DateTimePicker
            ' throws when Value falls outside MinDate and MaxDate.
            tpStart.MinDate = DateTimePicker.MinimumDateTime
            tpStart.MaxDate = DateTimePicker.MaximumDateTime
            tpEnd.MinDate = DateTimePicker.MinimumDateTime
            tpEnd.MaxDate = DateTimePicker.MaximumDateTime
            Dim s As Shift = CType(lstShifts.SelectedItems(0), ListViewItem).Tag
            ' Prefixing the stored time with a fixed date lets it parse as a DateTime whose date
            ' part is ignored. "08:00:00" becomes 1/1/2000 08:00. Day and month are both 1, so M/d
            ' and d/M cultures read the date the same way. Assigning Value raises ValueChanged,
            ' which writes the time back in the same format.
            tpStart.Value = DateTime.Parse("1/1/2000 " & s.StartTime)
            tpEnd.Value = DateTime.Parse("1/1/2000 " & s.EndTime)
            tpStart.Enabled = True
            tpEnd.Enabled = True
        Else
            tpStart.Enabled = False
            tpEnd.Enabled = False
        End If

    End Sub

    Private Sub mnuAddLine_Click(sender As Object, e As EventArgs) Handles mnuAddLine.Click
        Dim newName As String = InputBox("Enter Line Name", "New Assembly Line")
        ' Duplicate names are found without regard to case, so "Paint" is refused when "PAINT"
        ' already exists.
        If newName <> "" Then
            For Each l As Line In GetInstance.Lines
                If l.Name.ToUpper = newName.ToUpper Then
                    MsgBox("There is already a line named '" & newName & "'.", MsgBoxStyle.Information, "Cannot add duplicate Line")
                    Return
                End If
            Next

            Dim newLine As New Line(newName)
            GetInstance.Lines.Add(newLine)
            Dim li As New ListViewItem
            li.Text = newLine.Name
            li.Tag = newLine
            lstLines.Items.Add(li)
        End If

    End Sub

    Private Sub mnuRenameLine_Click(sender As Object, e As EventArgs) Handles mnuRenameLine.Click
        If lstLines.SelectedItems.Count = 1 Then
            Dim l As Line = CType(lstLines.SelectedItems(0), ListViewItem).Tag
            Dim newName As String = InputBox("Enter new Line Name", "Rename Assembly Line", l.Name)
            If newName <> "" Then
                For Each existingLine As Line In GetInstance.Lines
                    ' The line being renamed is skipped, so changing only the case of its own
                    ' name, such as "Paint" to "PAINT", is allowed.
                    If existingLine IsNot l Then
                        If existingLine.Name.ToUpper = newName.ToUpper Then
                            MsgBox("There is already a line named '" & newName & "'.", MsgBoxStyle.Information, "Cannot create duplicate Lines")
                            Return
                        End If
                    End If
                Next
                l.Name = newName
                CType(lstLines.SelectedItems(0), ListViewItem).SubItems(0).Text = newName
                lstLines.Items(lstLines.SelectedIndex) = lstLines.SelectedItems(0)
            End If
        End If
    End Sub


    Private Sub mnuDeleteLine_Click(sender As Object, e As EventArgs) Handles mnuDeleteLine.Click
        DeleteLines()
    End Sub
    ''' <summary>
    ''' Removes the Line objects behind every selected item from the singleton, then rebuilds the
    ''' list from the model. The rebuild runs even when the user answers No.
    ''' </summary>
    Private Sub DeleteLines()
        If lstLines.SelectedItems.Count > 0 Then
            If MsgBox("Delete Selected Line(s)?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Delete Lines") = MsgBoxResult.Yes Then
                For Each li As ListViewItem In lstLines.SelectedItems
                    Dim l As Line = li.Tag
                    GetInstance.Lines.Remove(l)
                Next
            End If
            FillLines()
        End If
    End Sub

    ''' <summary>
    ''' Reads the selected line without checking the selection. It depends on the shift menu being
    ''' used only while one line is selected.
    ''' </summary>
    Private Sub mnuAddShift_Click(sender As Object, e As EventArgs) Handles mnuAddShift.Click
        Dim l As Line = CType(lstLines.SelectedItems(0), ListViewItem).Tag
        Dim newName As String = InputBox("Enter Shift Name", "New Shift")
        If newName <> "" Then
            For Each s As Shift In l.Shifts
                If s.Name.ToUpper = newName.ToUpper Then
                    MsgBox("There is already a Shift named '" & newName & "' in the line '" & l.Name & "'.", MsgBoxStyle.Information, "Cannot add duplicate Shift")
                    Return
                End If
            Next

            ' New shifts default to 08:00 to 16:00, in the same "HH:mm:ss" form the pickers write
            ' back.
            Dim newShift As New Shift(newName, "08:00:00", "16:00:00")
            l.Shifts.Add(newShift)
            Dim si As New ListViewItem
            si.Text = newShift.Name
            si.Tag = newShift
            lstShifts.Items.Add(si)
        End If

    End Sub

    Private Sub mnuRenameShift_Click(sender As Object, e As EventArgs) Handles mnuRenameShift.Click
        If lstShifts.SelectedItems.Count = 1 Then
            Dim s As Shift = CType(lstShifts.SelectedItems(0), ListViewItem).Tag
            Dim newName As String = InputBox("Enter new Shift Name", "Rename Shift", s.Name)
            If newName <> "" Then
                ' Duplicates are checked against the visible shift items rather than l.Shifts.
                ' These match because FillShifts built the list from the selected line.
                For Each li As ListViewItem In lstShifts.Items
                    If li IsNot lstShifts.SelectedItems(0) Then
                        If li.SubItems(0).Text.ToUpper = newName.ToUpper Then
                            MsgBox("There is already a Shift named '" & newName & "'.", MsgBoxStyle.Information, "Cannot create duplicate Shift")
                            Return
                        End If
                    End If
                Next
                s.Name = newName
                lstShifts.SelectedItems(0).text = newName
                CType(lstShifts.SelectedItems(0), ListViewItem).SubItems(0).Text = newName
                lstShifts.Items(lstShifts.SelectedIndex) = lstShifts.SelectedItems(0)
            End If
        End If
    End Sub

    Private Sub mnuDeleteShift_Click(sender As Object, e As EventArgs) Handles mnuDeleteShift.Click
        If lstShifts.SelectedItems.Count > 0 Then
            If MsgBox("Delete Selected Shift(s)?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Delete Shifts") = MsgBoxResult.Yes Then
                ' Only one line can be selected while the shift list is enabled, so the first
                ' selected line owns every selected shift.
                Dim l As Line = CType(lstLines.SelectedItems(0), ListViewItem).Tag
                For Each li As ListViewItem In lstShifts.SelectedItems
                    Dim s As Shift = li.Tag
                    l.Shifts.Remove(s)
                Next
                FillShifts(l)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes every other line's shifts match the selected line's shifts. Lines other than the
    ''' source are emptied first, then refilled.
    ''' </summary>
    Private Sub ApplyAll(sender As Object, e As EventArgs) Handles cmdApplyAll.Click
        If lstLines.SelectedItems.Count = 1 Then
            Dim sourceLine As Line = CType(lstLines.SelectedItems(0), ListViewItem).Tag
            ' First clear out all lines except for the source line
            For Each l As Line In GetInstance.Lines
                If l IsNot sourceLine Then
                    ' Removing by index from the end means each RemoveAt leaves the lower indices
                    ' still to be visited unchanged.
                    For c As Integer = l.Shifts.Count - 1 To 0 Step -1
                        l.Shifts.RemoveAt(c)
                    Next
                End If
            Next
            ' Now copy to other lines
            For Each otherLine As Line In GetInstance.Lines
                If otherLine IsNot sourceLine Then
                    For Each sourceShift As Shift In sourceLine.Shifts
                        ' Each target line gets new Shift objects rather than the source's
                        ' instances, so later time edits on one line do not change another. With a
                        ' source holding "Day" and "Night" and three other lines, six new shifts
                        ' are created.
                        Dim newShift As New Shift(sourceShift.Name, sourceShift.StartTime, sourceShift.EndTime)
                        otherLine.Shifts.Add(newShift)
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fires when the user edits the picker and also when a shift selection loads a value. It
    ''' assumes one shift is selected, which the pickers' enabled state tracks. The time of day is
    ''' stored in 24-hour form, for example 14:30 as "14:30:00".
    ''' </summary>
    Private Sub tpStart_ValueChanged(sender As Object, e As EventArgs) Handles tpStart.ValueChanged
        Dim s As Shift = CType(lstShifts.SelectedItems(0), ListViewItem).Tag
        s.StartTime = tpStart.Value.ToString("HH:mm:ss")

    End Sub


    ''' <summary>
    ''' Same round trip as the start picker, but for the shift's end time.
    ''' </summary>
    Private Sub tpEnd_ValueChanged(sender As Object, e As EventArgs) Handles tpEnd.ValueChanged
        Dim s As Shift = CType(lstShifts.SelectedItems(0), ListViewItem).Tag
        s.EndTime = tpEnd.Value.ToString("HH:mm:ss")
    End Sub
End Class
