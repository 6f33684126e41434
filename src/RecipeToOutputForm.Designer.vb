<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecipeToOutputForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lvStations = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lstCircuits = New System.Windows.Forms.ListBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.gbCircuits = New System.Windows.Forms.GroupBox()
        Me.gbRelations = New System.Windows.Forms.GroupBox()
        Me.cboOutputMappings = New System.Windows.Forms.ComboBox()
        Me.cmdAddMapping = New System.Windows.Forms.Button()
        Me.txtOutputField = New System.Windows.Forms.TextBox()
        Me.txtMinRecipeField = New System.Windows.Forms.TextBox()
        Me.txtMaxRecipeField = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblRecipeField = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.radRange = New System.Windows.Forms.RadioButton()
        Me.radTarget = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lvRelationships = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuMappings = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDeleteMapping = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstOutput = New System.Windows.Forms.ListBox()
        Me.mnuOutput = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSelectOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstRecipe = New System.Windows.Forms.ListBox()
        Me.mnuRecipe = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuRecipeField = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateRecipeField = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMinRecipeField = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateMinRecipeField = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.gbCircuits.SuspendLayout()
        Me.gbRelations.SuspendLayout()
        Me.mnuMappings.SuspendLayout()
        Me.mnuOutput.SuspendLayout()
        Me.mnuRecipe.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvStations
        '
        Me.lvStations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvStations.FullRowSelect = True
        Me.lvStations.Location = New System.Drawing.Point(9, 21)
        Me.lvStations.Name = "lvStations"
        Me.lvStations.Size = New System.Drawing.Size(673, 264)
        Me.lvStations.TabIndex = 0
        Me.lvStations.UseCompatibleStateImageBehavior = False
        Me.lvStations.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Station Name"
        Me.ColumnHeader1.Width = 176
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Station Type"
        Me.ColumnHeader2.Width = 206
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Assembly Line"
        Me.ColumnHeader3.Width = 237
        '
        'lstCircuits
        '
        Me.lstCircuits.DisplayMember = "Text"
        Me.lstCircuits.FormattingEnabled = True
        Me.lstCircuits.Location = New System.Drawing.Point(6, 21)
        Me.lstCircuits.Name = "lstCircuits"
        Me.lstCircuits.Size = New System.Drawing.Size(196, 264)
        Me.lstCircuits.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lvStations)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(688, 295)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Systems / Stations"
        '
        'gbCircuits
        '
        Me.gbCircuits.Controls.Add(Me.lstCircuits)
        Me.gbCircuits.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.gbCircuits.Location = New System.Drawing.Point(706, 12)
        Me.gbCircuits.Name = "gbCircuits"
        Me.gbCircuits.Size = New System.Drawing.Size(210, 295)
        Me.gbCircuits.TabIndex = 11
        Me.gbCircuits.TabStop = False
        Me.gbCircuits.Text = "Circuits"
        '
        'gbRelations
        '
        Me.gbRelations.Controls.Add(Me.cboOutputMappings)
        Me.gbRelations.Controls.Add(Me.cmdAddMapping)
        Me.gbRelations.Controls.Add(Me.txtOutputField)
        Me.gbRelations.Controls.Add(Me.txtMinRecipeField)
        Me.gbRelations.Controls.Add(Me.txtMaxRecipeField)
        Me.gbRelations.Controls.Add(Me.Label6)
        Me.gbRelations.Controls.Add(Me.lblRecipeField)
        Me.gbRelations.Controls.Add(Me.Label4)
        Me.gbRelations.Controls.Add(Me.radRange)
        Me.gbRelations.Controls.Add(Me.radTarget)
        Me.gbRelations.Controls.Add(Me.Label3)
        Me.gbRelations.Controls.Add(Me.lvRelationships)
        Me.gbRelations.Controls.Add(Me.lstOutput)
        Me.gbRelations.Controls.Add(Me.lstRecipe)
        Me.gbRelations.Controls.Add(Me.Label2)
        Me.gbRelations.Controls.Add(Me.Label1)
        Me.gbRelations.Location = New System.Drawing.Point(12, 314)
        Me.gbRelations.Name = "gbRelations"
        Me.gbRelations.Size = New System.Drawing.Size(904, 366)
        Me.gbRelations.TabIndex = 12
        Me.gbRelations.TabStop = False
        Me.gbRelations.Text = "Relationships"
        '
        'cboOutputMappings
        '
        Me.cboOutputMappings.FormattingEnabled = True
        Me.cboOutputMappings.Location = New System.Drawing.Point(700, 36)
        Me.cboOutputMappings.Name = "cboOutputMappings"
        Me.cboOutputMappings.Size = New System.Drawing.Size(195, 21)
        Me.cboOutputMappings.TabIndex = 19
        '
        'cmdAddMapping
        '
        Me.cmdAddMapping.Location = New System.Drawing.Point(588, 82)
        Me.cmdAddMapping.Name = "cmdAddMapping"
        Me.cmdAddMapping.Size = New System.Drawing.Size(100, 52)
        Me.cmdAddMapping.TabIndex = 18
        Me.cmdAddMapping.Text = "Add Mapping"
        Me.cmdAddMapping.UseVisualStyleBackColor = True
        '
        'txtOutputField
        '
        Me.txtOutputField.Location = New System.Drawing.Point(211, 114)
        Me.txtOutputField.Name = "txtOutputField"
        Me.txtOutputField.Size = New System.Drawing.Size(362, 20)
        Me.txtOutputField.TabIndex = 17
        '
        'txtMinRecipeField
        '
        Me.txtMinRecipeField.Enabled = False
        Me.txtMinRecipeField.Location = New System.Drawing.Point(211, 75)
        Me.txtMinRecipeField.Name = "txtMinRecipeField"
        Me.txtMinRecipeField.Size = New System.Drawing.Size(362, 20)
        Me.txtMinRecipeField.TabIndex = 16
        '
        'txtMaxRecipeField
        '
        Me.txtMaxRecipeField.Location = New System.Drawing.Point(212, 36)
        Me.txtMaxRecipeField.Name = "txtMaxRecipeField"
        Me.txtMaxRecipeField.Size = New System.Drawing.Size(361, 20)
        Me.txtMaxRecipeField.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(209, 59)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Minimum Recipe Field"
        '
        'lblRecipeField
        '
        Me.lblRecipeField.AutoSize = True
        Me.lblRecipeField.Location = New System.Drawing.Point(211, 20)
        Me.lblRecipeField.Name = "lblRecipeField"
        Me.lblRecipeField.Size = New System.Drawing.Size(66, 13)
        Me.lblRecipeField.TabIndex = 13
        Me.lblRecipeField.Text = "Recipe Field"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(211, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Output Field"
        '
        'radRange
        '
        Me.radRange.AutoSize = True
        Me.radRange.Location = New System.Drawing.Point(588, 59)
        Me.radRange.Name = "radRange"
        Me.radRange.Size = New System.Drawing.Size(101, 17)
        Me.radRange.TabIndex = 11
        Me.radRange.Text = "Range Mapping"
        Me.radRange.UseVisualStyleBackColor = True
        '
        'radTarget
        '
        Me.radTarget.AutoSize = True
        Me.radTarget.Checked = True
        Me.radTarget.Location = New System.Drawing.Point(588, 36)
        Me.radTarget.Name = "radTarget"
        Me.radTarget.Size = New System.Drawing.Size(100, 17)
        Me.radTarget.TabIndex = 10
        Me.radTarget.TabStop = True
        Me.radTarget.Text = "Target Mapping"
        Me.radTarget.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(211, 137)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Recipe to Field Mappings"
        '
        'lvRelationships
        '
        Me.lvRelationships.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.lvRelationships.ContextMenuStrip = Me.mnuMappings
        Me.lvRelationships.FullRowSelect = True
        Me.lvRelationships.HideSelection = False
        Me.lvRelationships.Location = New System.Drawing.Point(211, 153)
        Me.lvRelationships.Name = "lvRelationships"
        Me.lvRelationships.Size = New System.Drawing.Size(483, 199)
        Me.lvRelationships.TabIndex = 7
        Me.lvRelationships.UseCompatibleStateImageBehavior = False
        Me.lvRelationships.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Target/Max Recipe Field"
        Me.ColumnHeader4.Width = 169
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Min Recipe Field"
        Me.ColumnHeader5.Width = 140
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Output Field"
        Me.ColumnHeader6.Width = 148
        '
        'mnuMappings
        '
        Me.mnuMappings.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeleteMapping})
        Me.mnuMappings.Name = "mnuMappings"
        Me.mnuMappings.Size = New System.Drawing.Size(108, 26)
        '
        'mnuDeleteMapping
        '
        Me.mnuDeleteMapping.Name = "mnuDeleteMapping"
        Me.mnuDeleteMapping.Size = New System.Drawing.Size(107, 22)
        Me.mnuDeleteMapping.Text = "Delete"
        '
        'lstOutput
        '
        Me.lstOutput.ContextMenuStrip = Me.mnuOutput
        Me.lstOutput.DisplayMember = "Display"
        Me.lstOutput.FormattingEnabled = True
        Me.lstOutput.Location = New System.Drawing.Point(700, 62)
        Me.lstOutput.Name = "lstOutput"
        Me.lstOutput.Size = New System.Drawing.Size(195, 290)
        Me.lstOutput.TabIndex = 6
        '
        'mnuOutput
        '
        Me.mnuOutput.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectOutput, Me.mnuUpdateOutput})
        Me.mnuOutput.Name = "mnuOutput"
        Me.mnuOutput.Size = New System.Drawing.Size(179, 48)
        '
        'mnuSelectOutput
        '
        Me.mnuSelectOutput.Name = "mnuSelectOutput"
        Me.mnuSelectOutput.Size = New System.Drawing.Size(178, 22)
        Me.mnuSelectOutput.Text = "Select"
        '
        'mnuUpdateOutput
        '
        Me.mnuUpdateOutput.Name = "mnuUpdateOutput"
        Me.mnuUpdateOutput.Size = New System.Drawing.Size(178, 22)
        Me.mnuUpdateOutput.Text = "Update Highlighted"
        '
        'lstRecipe
        '
        Me.lstRecipe.ContextMenuStrip = Me.mnuRecipe
        Me.lstRecipe.DisplayMember = "Text"
        Me.lstRecipe.FormattingEnabled = True
        Me.lstRecipe.Location = New System.Drawing.Point(10, 36)
        Me.lstRecipe.Name = "lstRecipe"
        Me.lstRecipe.Size = New System.Drawing.Size(195, 316)
        Me.lstRecipe.TabIndex = 4
        '
        'mnuRecipe
        '
        Me.mnuRecipe.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRecipeField, Me.mnuUpdateRecipeField, Me.XxxToolStripMenuItem, Me.mnuMinRecipeField, Me.mnuUpdateMinRecipeField})
        Me.mnuRecipe.Name = "mnuRecipe"
        Me.mnuRecipe.Size = New System.Drawing.Size(269, 98)
        '
        'mnuRecipeField
        '
        Me.mnuRecipeField.Name = "mnuRecipeField"
        Me.mnuRecipeField.Size = New System.Drawing.Size(268, 22)
        Me.mnuRecipeField.Text = "Select Recipe Field"
        '
        'mnuUpdateRecipeField
        '
        Me.mnuUpdateRecipeField.Name = "mnuUpdateRecipeField"
        Me.mnuUpdateRecipeField.Size = New System.Drawing.Size(268, 22)
        Me.mnuUpdateRecipeField.Text = "Update Highlighted Recipe Field"
        '
        'XxxToolStripMenuItem
        '
        Me.XxxToolStripMenuItem.Name = "XxxToolStripMenuItem"
        Me.XxxToolStripMenuItem.Size = New System.Drawing.Size(265, 6)
        '
        'mnuMinRecipeField
        '
        Me.mnuMinRecipeField.Name = "mnuMinRecipeField"
        Me.mnuMinRecipeField.Size = New System.Drawing.Size(268, 22)
        Me.mnuMinRecipeField.Text = "Select Min Recipe Field"
        '
        'mnuUpdateMinRecipeField
        '
        Me.mnuUpdateMinRecipeField.Name = "mnuUpdateMinRecipeField"
        Me.mnuUpdateMinRecipeField.Size = New System.Drawing.Size(268, 22)
        Me.mnuUpdateMinRecipeField.Text = "Update Highlighted Min Recipe Field"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(697, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Output Fields"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Recipe Parameters"
        '
        'RecipeToOutputForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(928, 691)
        Me.Controls.Add(Me.gbRelations)
        Me.Controls.Add(Me.gbCircuits)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "RecipeToOutputForm"
        Me.ShowIcon = False
        Me.Text = "Recipe to Output Field Relationships"
        Me.GroupBox1.ResumeLayout(False)
        Me.gbCircuits.ResumeLayout(False)
        Me.gbRelations.ResumeLayout(False)
        Me.gbRelations.PerformLayout()
        Me.mnuMappings.ResumeLayout(False)
        Me.mnuOutput.ResumeLayout(False)
        Me.mnuRecipe.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvStations As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstCircuits As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents gbCircuits As System.Windows.Forms.GroupBox
    Friend WithEvents gbRelations As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAddMapping As System.Windows.Forms.Button
    Friend WithEvents txtOutputField As System.Windows.Forms.TextBox
    Friend WithEvents txtMinRecipeField As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxRecipeField As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblRecipeField As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents radRange As System.Windows.Forms.RadioButton
    Friend WithEvents radTarget As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lvRelationships As System.Windows.Forms.ListView
    Friend WithEvents lstOutput As System.Windows.Forms.ListBox
    Friend WithEvents lstRecipe As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboOutputMappings As System.Windows.Forms.ComboBox
    Friend WithEvents mnuOutput As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSelectOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuRecipe As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRecipeField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMinRecipeField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMappings As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDeleteMapping As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdateOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdateRecipeField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuUpdateMinRecipeField As System.Windows.Forms.ToolStripMenuItem
End Class
