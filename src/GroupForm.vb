Imports BeltadorNeighborhood

Public Class GroupForm
    ''' <summary>
    ''' sMembers carries the GUIDs of the selected systems in list order.
    ''' </summary>
    Public Event GroupSettingsAccepted(ByVal sender As Object, ByVal grp As BeltadorSystemGroup, ByVal sMembers() As String)
    Private grpSystemGroup As BeltadorSystemGroup

    Public Sub DisplayDialog(ByVal grp As BeltadorSystemGroup)
        ' FillForm reads grpSystemGroup, so it must be set first.
        grpSystemGroup = grp
        FillForm()
        lblGroupName.Text = grpSystemGroup.GroupName
        ' Modal; applying raises the event without closing the form.
        ShowDialog()
    End Sub
    Private Sub FillForm()
        For Each dsSystem As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            Dim item As ListViewItem
            If grpSystemGroup.Contains(dsSystem) Then
                item = lvContained.Items.Add(dsSystem.Display & "(" & dsSystem.SerialNumber & ")")
            Else
                item = lvAvailable.Items.Add(dsSystem.Display & "(" & dsSystem.SerialNumber & ")")
            End If
            ' Every move and the apply handler cast Tag back to BeltadorSystem, so each item must
            ' carry one.
            item.Tag = dsSystem
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'If only selected items_Move Selected Items into the Contained List
        If lvAvailable.SelectedItems.Count > 0 Then
            ' Walk backwards: removing an item also drops it from SelectedItems, so a descending
            ' index still points at a selected item.
            For i As Int32 = lvAvailable.SelectedItems.Count - 1 To 0 Step -1
                Dim ds As BeltadorSystem = CType(lvAvailable.SelectedItems(i).Tag, BeltadorSystem)
                lvContained.Items.Add(ds.Display & "(" & ds.SerialNumber & ")").Tag = ds
                lvAvailable.Items.Remove(lvAvailable.SelectedItems(i))
            Next
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        'Move all Items into the Contained List
        For i As Int32 = lvAvailable.Items.Count - 1 To 0 Step -1
            Dim ds As BeltadorSystem = CType(lvAvailable.Items(i).Tag, BeltadorSystem)
            lvContained.Items.Add(ds.Display & "(" & ds.SerialNumber & ")").Tag = ds
            lvAvailable.Items.Remove(lvAvailable.Items(i))
        Next
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'If Only Selected Items_Move Selected Systems into available
        If lvContained.SelectedItems.Count > 0 Then
            For i As Int32 = lvContained.SelectedItems.Count - 1 To 0 Step -1
                Dim ds As BeltadorSystem = CType(lvContained.SelectedItems(i).Tag, BeltadorSystem)
                lvAvailable.Items.Add(ds.Display & "(" & ds.SerialNumber & ")").Tag = ds
                lvContained.Items.Remove(lvContained.SelectedItems(i))
            Next
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        'Move all Items into the Available List
        For i As Int32 = lvContained.Items.Count - 1 To 0 Step -1
            Dim ds As BeltadorSystem = CType(lvContained.Items(i).Tag, BeltadorSystem)
            lvAvailable.Items.Add(ds.Display & "(" & ds.SerialNumber & ")").Tag = ds
            lvContained.Items.Remove(lvContained.Items(i))
        Next
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim sMembers As String = ""
        For i As Int32 = 0 To lvContained.Items.Count - 1 Step 1
            sMembers &= CType(lvContained.Items(i).Tag, BeltadorSystem).GUID
            If i <> lvContained.Items.Count - 1 Then
                sMembers &= ","
            End If
        Next
        ' With no selected systems sMembers stays empty, and the array is empty (Split would give
        ' one empty element).
        Dim sMemberArray() As String = If(sMembers = "", {}, Split(sMembers, ","))
        RaiseEvent GroupSettingsAccepted(Me, grpSystemGroup, sMemberArray)
    End Sub
End Class
