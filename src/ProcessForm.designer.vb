<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcessForm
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
        Me.lstProcesses = New System.Windows.Forms.ListBox()
        Me.mnuProcess = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddProcessToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxsToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.MoveUpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteProcessToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Systems = New System.Windows.Forms.Label()
        Me.lvMemberSystems = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuMemberSystems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.mnuProcess.SuspendLayout()
        Me.mnuMemberSystems.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Processes"
        '
        'lstProcesses
        '
        Me.lstProcesses.ContextMenuStrip = Me.mnuProcess
        Me.lstProcesses.DisplayMember = "Text"
        Me.lstProcesses.FormattingEnabled = True
        Me.lstProcesses.Location = New System.Drawing.Point(12, 29)
        Me.lstProcesses.Name = "lstProcesses"
        Me.lstProcesses.Size = New System.Drawing.Size(203, 225)
        Me.lstProcesses.TabIndex = 1
        '
        'mnuProcess
        '
        Me.mnuProcess.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddProcessToolStripMenuItem, Me.XxxsToolStripMenuItem, Me.MoveUpToolStripMenuItem, Me.MoveDownToolStripMenuItem, Me.XxxToolStripMenuItem1, Me.DeleteProcessToolStripMenuItem})
        Me.mnuProcess.Name = "mnuProcess"
        Me.mnuProcess.Size = New System.Drawing.Size(151, 104)
        '
        'AddProcessToolStripMenuItem
        '
        Me.AddProcessToolStripMenuItem.Name = "AddProcessToolStripMenuItem"
        Me.AddProcessToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.AddProcessToolStripMenuItem.Text = "Add Process"
        '
        'XxxsToolStripMenuItem
        '
        Me.XxxsToolStripMenuItem.Name = "XxxsToolStripMenuItem"
        Me.XxxsToolStripMenuItem.Size = New System.Drawing.Size(147, 6)
        '
        'MoveUpToolStripMenuItem
        '
        Me.MoveUpToolStripMenuItem.Name = "MoveUpToolStripMenuItem"
        Me.MoveUpToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.MoveUpToolStripMenuItem.Text = "Move Up"
        '
        'MoveDownToolStripMenuItem
        '
        Me.MoveDownToolStripMenuItem.Name = "MoveDownToolStripMenuItem"
        Me.MoveDownToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.MoveDownToolStripMenuItem.Text = "Move Down"
        '
        'XxxToolStripMenuItem1
        '
        Me.XxxToolStripMenuItem1.Name = "XxxToolStripMenuItem1"
        Me.XxxToolStripMenuItem1.Size = New System.Drawing.Size(147, 6)
        '
        'DeleteProcessToolStripMenuItem
        '
        Me.DeleteProcessToolStripMenuItem.Name = "DeleteProcessToolStripMenuItem"
        Me.DeleteProcessToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.DeleteProcessToolStripMenuItem.Text = "Delete Process"
        '
        'Systems
        '
        Me.Systems.AutoSize = True
        Me.Systems.Location = New System.Drawing.Point(218, 13)
        Me.Systems.Name = "Systems"
        Me.Systems.Size = New System.Drawing.Size(87, 13)
        Me.Systems.TabIndex = 2
        Me.Systems.Text = "Member Systems"
        '
        'lvMemberSystems
        '
        Me.lvMemberSystems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvMemberSystems.ContextMenuStrip = Me.mnuMemberSystems
        Me.lvMemberSystems.FullRowSelect = True
        Me.lvMemberSystems.HideSelection = False
        Me.lvMemberSystems.Location = New System.Drawing.Point(221, 29)
        Me.lvMemberSystems.Name = "lvMemberSystems"
        Me.lvMemberSystems.Size = New System.Drawing.Size(485, 225)
        Me.lvMemberSystems.TabIndex = 4
        Me.lvMemberSystems.UseCompatibleStateImageBehavior = False
        Me.lvMemberSystems.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "System Name"
        Me.ColumnHeader1.Width = 165
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Recipe Table"
        Me.ColumnHeader2.Width = 144
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Output Table"
        Me.ColumnHeader3.Width = 161
        '
        'mnuMemberSystems
        '
        Me.mnuMemberSystems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.EditToolStripMenuItem, Me.XxxToolStripMenuItem, Me.DeleteToolStripMenuItem})
        Me.mnuMemberSystems.Name = "mnuMemberSystems"
        Me.mnuMemberSystems.Size = New System.Drawing.Size(108, 76)
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.NewToolStripMenuItem.Text = "New..."
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'XxxToolStripMenuItem
        '
        Me.XxxToolStripMenuItem.Name = "XxxToolStripMenuItem"
        Me.XxxToolStripMenuItem.Size = New System.Drawing.Size(104, 6)
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(599, 260)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(107, 23)
        Me.cmdSave.TabIndex = 5
        Me.cmdSave.Text = "Save Processes"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'ProcessForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(718, 291)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lvMemberSystems)
        Me.Controls.Add(Me.Systems)
        Me.Controls.Add(Me.lstProcesses)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ProcessForm"
        Me.ShowIcon = False
        Me.Text = "Processes"
        Me.mnuProcess.ResumeLayout(False)
        Me.mnuMemberSystems.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstProcesses As System.Windows.Forms.ListBox
    Friend WithEvents Systems As System.Windows.Forms.Label
    Friend WithEvents lvMemberSystems As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuProcess As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddProcessToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxsToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteProcessToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMemberSystems As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveUpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSave As System.Windows.Forms.Button
End Class
