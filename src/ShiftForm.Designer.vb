<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShiftForm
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
        Me.Lines = New System.Windows.Forms.Label()
        Me.lstLines = New System.Windows.Forms.ListBox()
        Me.mnuLines = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAddLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRenameLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeleteLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstShifts = New System.Windows.Forms.ListBox()
        Me.mnuShifts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAddShift = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRenameShift = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeleteShift = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tpStart = New System.Windows.Forms.DateTimePicker()
        Me.tpEnd = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdApplyAll = New System.Windows.Forms.Button()
        Me.mnuLines.SuspendLayout()
        Me.mnuShifts.SuspendLayout()
        Me.SuspendLayout()
        '
        'Lines
        '
        Me.Lines.AutoSize = True
        Me.Lines.Location = New System.Drawing.Point(13, 13)
        Me.Lines.Name = "Lines"
        Me.Lines.Size = New System.Drawing.Size(32, 13)
        Me.Lines.TabIndex = 0
        Me.Lines.Text = "Lines"
        '
        'lstLines
        '
        Me.lstLines.ContextMenuStrip = Me.mnuLines
        Me.lstLines.DisplayMember = "Text"
        Me.lstLines.FormattingEnabled = True
        Me.lstLines.Location = New System.Drawing.Point(13, 30)
        Me.lstLines.Name = "lstLines"
        Me.lstLines.Size = New System.Drawing.Size(151, 277)
        Me.lstLines.TabIndex = 1
        Me.lstLines.ValueMember = "Tag"
        '
        'mnuLines
        '
        Me.mnuLines.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddLine, Me.mnuRenameLine, Me.XxxToolStripMenuItem, Me.mnuDeleteLine})
        Me.mnuLines.Name = "mnuLines"
        Me.mnuLines.Size = New System.Drawing.Size(118, 76)
        '
        'mnuAddLine
        '
        Me.mnuAddLine.Name = "mnuAddLine"
        Me.mnuAddLine.Size = New System.Drawing.Size(117, 22)
        Me.mnuAddLine.Text = "Add"
        '
        'mnuRenameLine
        '
        Me.mnuRenameLine.Name = "mnuRenameLine"
        Me.mnuRenameLine.Size = New System.Drawing.Size(117, 22)
        Me.mnuRenameLine.Text = "Rename"
        '
        'XxxToolStripMenuItem
        '
        Me.XxxToolStripMenuItem.Name = "XxxToolStripMenuItem"
        Me.XxxToolStripMenuItem.Size = New System.Drawing.Size(114, 6)
        '
        'mnuDeleteLine
        '
        Me.mnuDeleteLine.Name = "mnuDeleteLine"
        Me.mnuDeleteLine.Size = New System.Drawing.Size(117, 22)
        Me.mnuDeleteLine.Text = "Delete"
        '
        'lstShifts
        '
        Me.lstShifts.ContextMenuStrip = Me.mnuShifts
        Me.lstShifts.DisplayMember = "Text"
        Me.lstShifts.Enabled = False
        Me.lstShifts.FormattingEnabled = True
        Me.lstShifts.Location = New System.Drawing.Point(170, 30)
        Me.lstShifts.Name = "lstShifts"
        Me.lstShifts.Size = New System.Drawing.Size(151, 160)
        Me.lstShifts.TabIndex = 3
        Me.lstShifts.ValueMember = "Tag"
        '
        'mnuShifts
        '
        Me.mnuShifts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddShift, Me.mnuRenameShift, Me.XxxToolStripMenuItem1, Me.mnuDeleteShift})
        Me.mnuShifts.Name = "mnuLines"
        Me.mnuShifts.Size = New System.Drawing.Size(118, 76)
        '
        'mnuAddShift
        '
        Me.mnuAddShift.Name = "mnuAddShift"
        Me.mnuAddShift.Size = New System.Drawing.Size(117, 22)
        Me.mnuAddShift.Text = "Add"
        '
        'mnuRenameShift
        '
        Me.mnuRenameShift.Name = "mnuRenameShift"
        Me.mnuRenameShift.Size = New System.Drawing.Size(117, 22)
        Me.mnuRenameShift.Text = "Rename"
        '
        'XxxToolStripMenuItem1
        '
        Me.XxxToolStripMenuItem1.Name = "XxxToolStripMenuItem1"
        Me.XxxToolStripMenuItem1.Size = New System.Drawing.Size(114, 6)
        '
        'mnuDeleteShift
        '
        Me.mnuDeleteShift.Name = "mnuDeleteShift"
        Me.mnuDeleteShift.Size = New System.Drawing.Size(117, 22)
        Me.mnuDeleteShift.Text = "Delete"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(170, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Shifts"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(170, 193)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Start Time"
        '
        'tpStart
        '
        Me.tpStart.Enabled = False
        Me.tpStart.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.tpStart.Location = New System.Drawing.Point(170, 209)
        Me.tpStart.Name = "tpStart"
        Me.tpStart.ShowUpDown = True
        Me.tpStart.Size = New System.Drawing.Size(151, 20)
        Me.tpStart.TabIndex = 5
        '
        'tpEnd
        '
        Me.tpEnd.Enabled = False
        Me.tpEnd.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.tpEnd.Location = New System.Drawing.Point(170, 248)
        Me.tpEnd.Name = "tpEnd"
        Me.tpEnd.ShowUpDown = True
        Me.tpEnd.Size = New System.Drawing.Size(151, 20)
        Me.tpEnd.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(170, 232)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "End Time"
        '
        'cmdApplyAll
        '
        Me.cmdApplyAll.Location = New System.Drawing.Point(170, 274)
        Me.cmdApplyAll.Name = "cmdApplyAll"
        Me.cmdApplyAll.Size = New System.Drawing.Size(151, 33)
        Me.cmdApplyAll.TabIndex = 10
        Me.cmdApplyAll.Text = "Apply to All Lines"
        Me.cmdApplyAll.UseVisualStyleBackColor = True
        '
        'ShiftForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(335, 317)
        Me.Controls.Add(Me.cmdApplyAll)
        Me.Controls.Add(Me.tpEnd)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tpStart)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstShifts)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lstLines)
        Me.Controls.Add(Me.Lines)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ShiftForm"
        Me.Text = "Shift Management"
        Me.mnuLines.ResumeLayout(False)
        Me.mnuShifts.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lines As System.Windows.Forms.Label
    Friend WithEvents lstLines As System.Windows.Forms.ListBox
    Friend WithEvents lstShifts As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents tpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents mnuLines As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRenameLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShifts As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddShift As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRenameShift As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteShift As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdApplyAll As System.Windows.Forms.Button
End Class
