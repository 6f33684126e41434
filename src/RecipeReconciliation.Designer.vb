<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecipeReconciliation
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lvGroups = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuGroups = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuNewGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRenameGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.AsdfdToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAnalyzeGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPropagate = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxsxToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeleteGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvGroupMembers = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuGroupMembers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuRemoveGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSetAsMaster = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tvProcesses = New System.Windows.Forms.TreeView()
        Me.mnuTVProcess = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAddToGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lvMismatchedModels = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuMismatched = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSyncMaster = New System.Windows.Forms.ToolStripMenuItem()
        Me.AsdfToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSyncAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvAllModels = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tbAnalyze = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lvModelsByStation = New System.Windows.Forms.ListView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtDifferences = New System.Windows.Forms.TextBox()
        Me.cmdAnalyze = New System.Windows.Forms.Button()
        Me.mnuGroups.SuspendLayout()
        Me.mnuGroupMembers.SuspendLayout()
        Me.mnuTVProcess.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.mnuMismatched.SuspendLayout()
        Me.tbAnalyze.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Recipe Groups"
        '
        'lvGroups
        '
        Me.lvGroups.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvGroups.ContextMenuStrip = Me.mnuGroups
        Me.lvGroups.FullRowSelect = True
        Me.lvGroups.HideSelection = False
        Me.lvGroups.Location = New System.Drawing.Point(12, 30)
        Me.lvGroups.Name = "lvGroups"
        Me.lvGroups.Size = New System.Drawing.Size(380, 137)
        Me.lvGroups.TabIndex = 1
        Me.lvGroups.UseCompatibleStateImageBehavior = False
        Me.lvGroups.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Groups"
        Me.ColumnHeader1.Width = 226
        '
        'mnuGroups
        '
        Me.mnuGroups.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewGroup, Me.mnuRenameGroup, Me.AsdfdToolStripMenuItem, Me.mnuAnalyzeGroup, Me.mnuPropagate, Me.XxxsxToolStripMenuItem, Me.mnuDeleteGroup})
        Me.mnuGroups.Name = "mnuGroups"
        Me.mnuGroups.Size = New System.Drawing.Size(154, 126)
        '
        'mnuNewGroup
        '
        Me.mnuNewGroup.Name = "mnuNewGroup"
        Me.mnuNewGroup.Size = New System.Drawing.Size(153, 22)
        Me.mnuNewGroup.Text = "New Group"
        '
        'mnuRenameGroup
        '
        Me.mnuRenameGroup.Name = "mnuRenameGroup"
        Me.mnuRenameGroup.Size = New System.Drawing.Size(153, 22)
        Me.mnuRenameGroup.Text = "Rename Group"
        '
        'AsdfdToolStripMenuItem
        '
        Me.AsdfdToolStripMenuItem.Name = "AsdfdToolStripMenuItem"
        Me.AsdfdToolStripMenuItem.Size = New System.Drawing.Size(150, 6)
        '
        'mnuAnalyzeGroup
        '
        Me.mnuAnalyzeGroup.Name = "mnuAnalyzeGroup"
        Me.mnuAnalyzeGroup.Size = New System.Drawing.Size(153, 22)
        Me.mnuAnalyzeGroup.Text = "Analyze Group"
        '
        'mnuPropagate
        '
        Me.mnuPropagate.Name = "mnuPropagate"
        Me.mnuPropagate.Size = New System.Drawing.Size(153, 22)
        Me.mnuPropagate.Text = "Propagate"
        '
        'XxxsxToolStripMenuItem
        '
        Me.XxxsxToolStripMenuItem.Name = "XxxsxToolStripMenuItem"
        Me.XxxsxToolStripMenuItem.Size = New System.Drawing.Size(150, 6)
        '
        'mnuDeleteGroup
        '
        Me.mnuDeleteGroup.Name = "mnuDeleteGroup"
        Me.mnuDeleteGroup.Size = New System.Drawing.Size(153, 22)
        Me.mnuDeleteGroup.Text = "Delete Group"
        '
        'lvGroupMembers
        '
        Me.lvGroupMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvGroupMembers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvGroupMembers.ContextMenuStrip = Me.mnuGroupMembers
        Me.lvGroupMembers.Enabled = False
        Me.lvGroupMembers.FullRowSelect = True
        Me.lvGroupMembers.HideSelection = False
        Me.lvGroupMembers.Location = New System.Drawing.Point(398, 29)
        Me.lvGroupMembers.Name = "lvGroupMembers"
        Me.lvGroupMembers.Size = New System.Drawing.Size(748, 137)
        Me.lvGroupMembers.TabIndex = 3
        Me.lvGroupMembers.UseCompatibleStateImageBehavior = False
        Me.lvGroupMembers.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "System"
        Me.ColumnHeader2.Width = 296
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Process"
        Me.ColumnHeader3.Width = 207
        '
        'mnuGroupMembers
        '
        Me.mnuGroupMembers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRemoveGroup, Me.mnuSetAsMaster})
        Me.mnuGroupMembers.Name = "mnuGroupMembers"
        Me.mnuGroupMembers.Size = New System.Drawing.Size(195, 48)
        '
        'mnuRemoveGroup
        '
        Me.mnuRemoveGroup.Name = "mnuRemoveGroup"
        Me.mnuRemoveGroup.Size = New System.Drawing.Size(194, 22)
        Me.mnuRemoveGroup.Text = "Remove from Group"
        '
        'mnuSetAsMaster
        '
        Me.mnuSetAsMaster.Name = "mnuSetAsMaster"
        Me.mnuSetAsMaster.Size = New System.Drawing.Size(194, 22)
        Me.mnuSetAsMaster.Text = "Set as ""Master"" System"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(395, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Group Membership"
        '
        'tvProcesses
        '
        Me.tvProcesses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvProcesses.ContextMenuStrip = Me.mnuTVProcess
        Me.tvProcesses.Location = New System.Drawing.Point(12, 184)
        Me.tvProcesses.Name = "tvProcesses"
        Me.tvProcesses.Size = New System.Drawing.Size(380, 370)
        Me.tvProcesses.TabIndex = 4
        '
        'mnuTVProcess
        '
        Me.mnuTVProcess.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddToGroup})
        Me.mnuTVProcess.Name = "mnuTVProcess"
        Me.mnuTVProcess.Size = New System.Drawing.Size(194, 26)
        '
        'mnuAddToGroup
        '
        Me.mnuAddToGroup.Name = "mnuAddToGroup"
        Me.mnuAddToGroup.Size = New System.Drawing.Size(193, 22)
        Me.mnuAddToGroup.Text = "Add to Selected Group"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 168)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Stations and Processes"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lvMismatchedModels)
        Me.TabPage1.Controls.Add(Me.lvAllModels)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(740, 344)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Model Lists"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lvMismatchedModels
        '
        Me.lvMismatchedModels.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5})
        Me.lvMismatchedModels.ContextMenuStrip = Me.mnuMismatched
        Me.lvMismatchedModels.FullRowSelect = True
        Me.lvMismatchedModels.HideSelection = False
        Me.lvMismatchedModels.Location = New System.Drawing.Point(374, 6)
        Me.lvMismatchedModels.Name = "lvMismatchedModels"
        Me.lvMismatchedModels.Size = New System.Drawing.Size(360, 332)
        Me.lvMismatchedModels.TabIndex = 1
        Me.lvMismatchedModels.UseCompatibleStateImageBehavior = False
        Me.lvMismatchedModels.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Models with Mismatches"
        Me.ColumnHeader5.Width = 266
        '
        'mnuMismatched
        '
        Me.mnuMismatched.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDetails, Me.mnuSyncMaster, Me.AsdfToolStripMenuItem, Me.mnuSyncAll})
        Me.mnuMismatched.Name = "mnuMismatched"
        Me.mnuMismatched.Size = New System.Drawing.Size(188, 98)
        '
        'mnuDetails
        '
        Me.mnuDetails.Name = "mnuDetails"
        Me.mnuDetails.Size = New System.Drawing.Size(187, 22)
        Me.mnuDetails.Text = "Jump to Details"
        '
        'mnuSyncMaster
        '
        Me.mnuSyncMaster.Name = "mnuSyncMaster"
        Me.mnuSyncMaster.Size = New System.Drawing.Size(187, 22)
        Me.mnuSyncMaster.Text = "Sync with Master"
        '
        'AsdfToolStripMenuItem
        '
        Me.AsdfToolStripMenuItem.Name = "AsdfToolStripMenuItem"
        Me.AsdfToolStripMenuItem.Size = New System.Drawing.Size(184, 6)
        '
        'mnuSyncAll
        '
        Me.mnuSyncAll.Name = "mnuSyncAll"
        Me.mnuSyncAll.Size = New System.Drawing.Size(187, 22)
        Me.mnuSyncAll.Text = "Sync ALL with Master"
        '
        'lvAllModels
        '
        Me.lvAllModels.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.lvAllModels.FullRowSelect = True
        Me.lvAllModels.HideSelection = False
        Me.lvAllModels.LabelWrap = False
        Me.lvAllModels.Location = New System.Drawing.Point(6, 6)
        Me.lvAllModels.Name = "lvAllModels"
        Me.lvAllModels.Size = New System.Drawing.Size(360, 332)
        Me.lvAllModels.TabIndex = 0
        Me.lvAllModels.UseCompatibleStateImageBehavior = False
        Me.lvAllModels.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "All Models"
        Me.ColumnHeader4.Width = 262
        '
        'tbAnalyze
        '
        Me.tbAnalyze.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbAnalyze.Controls.Add(Me.TabPage1)
        Me.tbAnalyze.Controls.Add(Me.TabPage2)
        Me.tbAnalyze.Controls.Add(Me.TabPage3)
        Me.tbAnalyze.Location = New System.Drawing.Point(398, 184)
        Me.tbAnalyze.Name = "tbAnalyze"
        Me.tbAnalyze.SelectedIndex = 0
        Me.tbAnalyze.Size = New System.Drawing.Size(748, 370)
        Me.tbAnalyze.TabIndex = 6
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lvModelsByStation)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(740, 344)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Models By Station"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lvModelsByStation
        '
        Me.lvModelsByStation.FullRowSelect = True
        Me.lvModelsByStation.HideSelection = False
        Me.lvModelsByStation.LabelWrap = False
        Me.lvModelsByStation.Location = New System.Drawing.Point(6, 6)
        Me.lvModelsByStation.Name = "lvModelsByStation"
        Me.lvModelsByStation.Size = New System.Drawing.Size(728, 332)
        Me.lvModelsByStation.TabIndex = 1
        Me.lvModelsByStation.UseCompatibleStateImageBehavior = False
        Me.lvModelsByStation.View = System.Windows.Forms.View.Details
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtDifferences)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(740, 344)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Differences"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtDifferences
        '
        Me.txtDifferences.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDifferences.Location = New System.Drawing.Point(3, 3)
        Me.txtDifferences.Multiline = True
        Me.txtDifferences.Name = "txtDifferences"
        Me.txtDifferences.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDifferences.Size = New System.Drawing.Size(734, 338)
        Me.txtDifferences.TabIndex = 0
        '
        'cmdAnalyze
        '
        Me.cmdAnalyze.Location = New System.Drawing.Point(1034, 168)
        Me.cmdAnalyze.Name = "cmdAnalyze"
        Me.cmdAnalyze.Size = New System.Drawing.Size(112, 23)
        Me.cmdAnalyze.TabIndex = 7
        Me.cmdAnalyze.Text = "Analyze This Group"
        Me.cmdAnalyze.UseVisualStyleBackColor = True
        '
        'RecipeReconciliation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1158, 566)
        Me.Controls.Add(Me.cmdAnalyze)
        Me.Controls.Add(Me.tbAnalyze)
        Me.Controls.Add(Me.tvProcesses)
        Me.Controls.Add(Me.lvGroupMembers)
        Me.Controls.Add(Me.lvGroups)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "RecipeReconciliation"
        Me.ShowIcon = False
        Me.Text = "Recipe Reconciliation"
        Me.mnuGroups.ResumeLayout(False)
        Me.mnuGroupMembers.ResumeLayout(False)
        Me.mnuTVProcess.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.mnuMismatched.ResumeLayout(False)
        Me.tbAnalyze.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lvGroups As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvGroupMembers As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tvProcesses As System.Windows.Forms.TreeView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents mnuGroups As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuNewGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRenameGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxsxToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGroupMembers As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRemoveGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTVProcess As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddToGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AsdfdToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAnalyzeGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPropagate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tbAnalyze As System.Windows.Forms.TabControl
    Friend WithEvents cmdAnalyze As System.Windows.Forms.Button
    Friend WithEvents mnuSetAsMaster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lvMismatchedModels As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvAllModels As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lvModelsByStation As System.Windows.Forms.ListView
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtDifferences As System.Windows.Forms.TextBox
    Friend WithEvents mnuMismatched As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSyncMaster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AsdfToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSyncAll As System.Windows.Forms.ToolStripMenuItem
End Class
