Imports BeltadorNeighborhood
Imports BeltadorEngine3.BeltadorData
''' <summary>
''' A modal form that either adds a ProcessSystem to p or edits ps in place.
''' </summary>
Public Class ProcessSystemPicker

    Private ps As ProcessSystem
    Private p As BeltadorNeighborhood.Process
    Private bNew As Boolean = False

    '' External callers for Process management should specify Nothing for the station paramenter
    '' This is a blocking function.
    Public Sub DisplayDialog(ByVal ps As ProcessSystem, ByVal p As BeltadorNeighborhood.Process)
        '' Grab process reference.
        Me.ps = ps
        ' p must be set before Accept is clicked, since both paths read p.ProcessSystems.
        Me.p = p
        Me.FillSystems()
        '' If the station object reference passed is nothing, we are adding a new system
        If ps IsNot Nothing Then
            For Each sys As BeltadorSystem In cboSystems.Items
                If sys.GUID = ps.GUID Then
                    ' Selecting the item raises SelectedIndexChanged, which clears both table
                    ' boxes and reloads the table list. The stored table names must therefore be
                    ' written after this selection, or they would be wiped.
                    cboSystems.SelectedItem = sys
                    Exit For
                End If
            Next
            '' Bring existing data into controls
            txtOutputTable.Text = ps.OutputTable
            ' Setting this text raises TextChanged, which rebuilds the field list and preselects
            ' the stored RecipeModelField of ps.
            txtRecipeTable.Text = ps.RecipeTable
        Else
            '' Set the new flag so on accept, we add a new station instead of modifying the current one
            bNew = True
        End If
        '' Display (BLOCK)
        Me.ShowDialog()
    End Sub
    Private Sub FillSystems()
        '' Init things
        cboSystems.Items.Clear()
        cboSystems.DisplayMember = "Display"
        cboSystems.ValueMember = "GUID"
        For Each sys As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            cboSystems.Items.Add(sys)
        Next
    End Sub
    Private Sub cboSystems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSystems.SelectedIndexChanged
        txtOutputTable.Text = ""
        txtRecipeTable.Text = ""
        lvTables.Items.Clear()
        If cboSystems.SelectedItem IsNot Nothing Then
            Try
                Dim sys As BeltadorSystem = cboSystems.SelectedItem
                ' A Nothing table collection is taken to mean the system is unreachable, so the
                ' table list and field combo stay empty.
                If sys.Tables Is Nothing Then
                    MsgBox("Cannot proceed while system is unreachable. (Cannot access tables)")
                    Exit Sub
                End If
                For Each tbl As Table In sys.Tables
                    Dim lvi As New ListViewItem
                    lvi.Text = tbl.Display
                    lvi.Tag = tbl
                    lvTables.Items.Add(lvi)
                Next
                ' The handler runs again here because the TextChanged raised when the box was
                ' cleared above may not fire if the text was already empty.
                SetRecipeFieldCombo()
            Catch ex As Exception
                ' Errors while reading the tables are shown to the user instead of being raised to
                ' the caller.
                MsgBox(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        End If
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    Private Sub cmdAddSystem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddSystem.Click
        Dim bGO As Boolean = True
        '' Add a brand new station to the current process...
        If Me.ps Is Nothing Then
            '' If we do not have the same working GUID (changed), verify the selected system is not already in the process...
            If cboSystems.SelectedItem IsNot Nothing AndAlso Not p.ProcessSystems.Item(CType(cboSystems.SelectedItem, BeltadorSystem).GUID) Is Nothing Then
                '' We havea  duplicate - Warn the user and continue if told to do so
                If MsgBox("The current process already contains this system, " & _
                       "are you sure you want to add it again?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                       "Duplicate Station Definition Detected") = MsgBoxResult.No Then
                    bGO = False
                End If
            End If
            '' Add the new process system
            If bGO Then
                Dim sRecipeTable As String = txtRecipeTable.Text
                Dim sRecipeModelField As String = Nothing
                If cboRecipeModel.SelectedItem IsNot Nothing Then
                    sRecipeModelField = CType(cboRecipeModel.SelectedItem, Field).Name
                End If
                Dim sOutputTable As String = txtOutputTable.Text
                Dim oSelectedSystem As Object = cboSystems.SelectedItem
                If (sRecipeTable Is Nothing) Or _
                   (sRecipeModelField Is Nothing) Or _
                   (sOutputTable Is Nothing) Or _
                   (oSelectedSystem Is Nothing) Then
                    MsgBox("Invalid value(s)!")
                Else
                    p.ProcessSystems.Add(New ProcessSystem(sRecipeTable, _
                                                sRecipeModelField, _
                                                sOutputTable, _
                                                CType(oSelectedSystem, BeltadorSystem).GUID) _
                                                    )
                End If
            End If
            '' Modify settings in existing station object reference
        Else
            '' If we do not have the same working GUID (changed), verify the selected system is not already in the process...
            If Not CType(cboSystems.SelectedItem, BeltadorSystem).GUID = ps.GUID Then
                ' This check runs only when the selection changed, because the unchanged system
                ' would always match its own entry.
                If Not p.ProcessSystems.Item(CType(cboSystems.SelectedItem, BeltadorSystem).GUID) Is Nothing Then
                    '' We havea  duplicate - Warn the user and continue if told to do so
                    If MsgBox("You have changed the system selection and the current " & _
                            "process already contains this system, " & _
                           "are you sure you want to add it again?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                           "Duplicate Station Definition Detected") = MsgBoxResult.No Then
                        bGO = False
                    End If
                End If
            End If
            If bGO AndAlso cboRecipeModel.SelectedItem Is Nothing Then
                MsgBox("Invalid value(s)!")
            ElseIf bGO Then
                ' The existing ProcessSystem is edited in place, so no Add is needed; nothing
                ' changes unless Accept is clicked.
                ps.GUID = CType(cboSystems.SelectedItem, BeltadorSystem).GUID
                ps.OutputTable = txtOutputTable.Text
                ps.RecipeTable = txtRecipeTable.Text
                ps.RecipeModelField = CType(cboRecipeModel.SelectedItem, Field).Name
            End If
        End If
        ' The dialog closes on every path, including a declined duplicate or invalid values, and
        ' in those cases nothing is saved.
        Me.Close()
    End Sub


    Private Sub SelectRecipeTableToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SelectRecipeTableToolStripMenuItem.Click
        ' The menu acts only on exactly one selected row; the Tag holds the Table stored when the
        ' list was filled.
        If lvTables.SelectedItems.Count = 1 Then
            txtRecipeTable.Text = CType(lvTables.SelectedItems(0).Tag, Table).Name
        End If
    End Sub
    Private Sub SelectOutputTableToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SelectOutputTableToolStripMenuItem.Click
        If lvTables.SelectedItems.Count = 1 Then
            txtOutputTable.Text = CType(lvTables.SelectedItems(0).Tag, Table).Name
        End If

    End Sub


    ''' <summary>
    ''' This runs on every edit of the recipe table box, whether typed or set from the context menu.
    ''' </summary>
    Private Sub SetRecipeFieldCombo(ByVal sender As Object, ByVal e As EventArgs) Handles txtRecipeTable.TextChanged
        SetRecipeFieldCombo()
    End Sub
    Private Sub SetRecipeFieldCombo()
        cboRecipeModel.Items.Clear()
        If Not cboSystems.SelectedItem Is Nothing Then
            Dim tc As TableCollection = CType(cboSystems.SelectedItem, BeltadorSystem).Tables
            If Not tc Is Nothing Then
                ' A recipe table name not found in the system leaves the field combo empty.
                If Not tc.Item(txtRecipeTable.Text) Is Nothing Then
                    cboRecipeModel.DisplayMember = "Display"
                    cboRecipeModel.ValueMember = "Name"
                    Dim fc As FieldCollection = CType(cboSystems.SelectedItem, BeltadorSystem).Tables.Item(txtRecipeTable.Text).Fields
                    If Not fc Is Nothing Then
                        For Each fld As Field In fc
                            cboRecipeModel.Items.Add(fld)
                            If Not ps Is Nothing Then
                                If fld.Name = ps.RecipeModelField Then
                                    cboRecipeModel.SelectedItem = fld
                                End If
                            End If
                        Next

                    End If
                End If
            End If
        End If
    End Sub
End Class
