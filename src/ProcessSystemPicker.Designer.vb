<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcessSystemPicker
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
        Me.cmdAddSystem = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lvTables = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuTables = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectRecipeTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectOutputTableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtOutputTable = New System.Windows.Forms.TextBox()
        Me.txtRecipeTable = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboSystems = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cboRecipeModel = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.mnuTables.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAddSystem
        '
        Me.cmdAddSystem.Location = New System.Drawing.Point(93, 174)
        Me.cmdAddSystem.Name = "cmdAddSystem"
        Me.cmdAddSystem.Size = New System.Drawing.Size(121, 23)
        Me.cmdAddSystem.TabIndex = 25
        Me.cmdAddSystem.Text = "Accept Changes"
        Me.cmdAddSystem.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(226, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Tables"
        '
        'lvTables
        '
        Me.lvTables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.lvTables.ContextMenuStrip = Me.mnuTables
        Me.lvTables.FullRowSelect = True
        Me.lvTables.Location = New System.Drawing.Point(229, 27)
        Me.lvTables.Name = "lvTables"
        Me.lvTables.Size = New System.Drawing.Size(485, 170)
        Me.lvTables.TabIndex = 23
        Me.lvTables.UseCompatibleStateImageBehavior = False
        Me.lvTables.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Table Display"
        Me.ColumnHeader4.Width = 470
        '
        'mnuTables
        '
        Me.mnuTables.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectRecipeTableToolStripMenuItem, Me.SelectOutputTableToolStripMenuItem})
        Me.mnuTables.Name = "mnuTables"
        Me.mnuTables.Size = New System.Drawing.Size(178, 48)
        '
        'SelectRecipeTableToolStripMenuItem
        '
        Me.SelectRecipeTableToolStripMenuItem.Name = "SelectRecipeTableToolStripMenuItem"
        Me.SelectRecipeTableToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.SelectRecipeTableToolStripMenuItem.Text = "Select Recipe Table"
        '
        'SelectOutputTableToolStripMenuItem
        '
        Me.SelectOutputTableToolStripMenuItem.Name = "SelectOutputTableToolStripMenuItem"
        Me.SelectOutputTableToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.SelectOutputTableToolStripMenuItem.Text = "Select Output Table"
        '
        'txtOutputTable
        '
        Me.txtOutputTable.Location = New System.Drawing.Point(12, 148)
        Me.txtOutputTable.Name = "txtOutputTable"
        Me.txtOutputTable.Size = New System.Drawing.Size(203, 20)
        Me.txtOutputTable.TabIndex = 22
        '
        'txtRecipeTable
        '
        Me.txtRecipeTable.Location = New System.Drawing.Point(12, 67)
        Me.txtRecipeTable.Name = "txtRecipeTable"
        Me.txtRecipeTable.Size = New System.Drawing.Size(203, 20)
        Me.txtRecipeTable.TabIndex = 21
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 13)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Output Table"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Recipe Table"
        '
        'cboSystems
        '
        Me.cboSystems.FormattingEnabled = True
        Me.cboSystems.Location = New System.Drawing.Point(12, 27)
        Me.cboSystems.Name = "cboSystems"
        Me.cboSystems.Size = New System.Drawing.Size(203, 21)
        Me.cboSystems.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Systems"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(12, 174)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 26
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cboRecipeModel
        '
        Me.cboRecipeModel.FormattingEnabled = True
        Me.cboRecipeModel.Location = New System.Drawing.Point(12, 108)
        Me.cboRecipeModel.Name = "cboRecipeModel"
        Me.cboRecipeModel.Size = New System.Drawing.Size(203, 21)
        Me.cboRecipeModel.TabIndex = 28
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 90)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Recipe Identifier Field"
        '
        'ProcessSystemPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(727, 211)
        Me.Controls.Add(Me.cboRecipeModel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdAddSystem)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lvTables)
        Me.Controls.Add(Me.txtOutputTable)
        Me.Controls.Add(Me.txtRecipeTable)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboSystems)
        Me.Controls.Add(Me.Label2)
        Me.Name = "ProcessSystemPicker"
        Me.Text = "ProcessSystemPicker"
        Me.mnuTables.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdAddSystem As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lvTables As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtOutputTable As System.Windows.Forms.TextBox
    Friend WithEvents txtRecipeTable As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboSystems As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents mnuTables As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectRecipeTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectOutputTableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboRecipeModel As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
