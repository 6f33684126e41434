<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataDump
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataDump))
        Me.lvTables = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = (CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader))
        Me.ColumnHeader2 = (CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader))
        Me.cmdDownload = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cboReturn = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.radExclude = New System.Windows.Forms.RadioButton()
        Me.radInclude = New System.Windows.Forms.RadioButton()
        Me.radReplace = New System.Windows.Forms.RadioButton()
        Me.ShowBox = New System.Windows.Forms.CheckBox()
        Me.OpenBox = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout
        '
        'lvTables
        '
        Me.lvTables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvTables.FullRowSelect = true
        Me.lvTables.HideSelection = false
        Me.lvTables.Location = New System.Drawing.Point(13, 13)
        Me.lvTables.MultiSelect = false
        Me.lvTables.Name = "lvTables"
        Me.lvTables.Size = New System.Drawing.Size(635, 218)
        Me.lvTables.TabIndex = 0
        Me.lvTables.UseCompatibleStateImageBehavior = false
        Me.lvTables.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Table Name"
        Me.ColumnHeader1.Width = 96
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Description"
        Me.ColumnHeader2.Width = 516
        '
        'cmdDownload
        '
        Me.cmdDownload.Location = New System.Drawing.Point(571, 281)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(77, 38)
        Me.cmdDownload.TabIndex = 1
        Me.cmdDownload.Text = "Download"
        Me.cmdDownload.UseVisualStyleBackColor = true
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(5, 243)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(164, 76)
        Me.lblMessage.TabIndex = 2
        '
        'cboReturn
        '
        Me.cboReturn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReturn.FormattingEnabled = true
        Me.cboReturn.Items.AddRange(New Object() {".CSV (Comman Separated Variable, for Excel)", ".XML", ".XSLX"})
        Me.cboReturn.Location = New System.Drawing.Point(177, 261)
        Me.cboReturn.Name = "cboReturn"
        Me.cboReturn.Size = New System.Drawing.Size(354, 21)
        Me.cboReturn.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(177, 245)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Return Type"
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(177, 285)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "ID Lookup Options"
        '
        'radExclude
        '
        Me.radExclude.AutoSize = true
        Me.radExclude.Checked = true
        Me.radExclude.Location = New System.Drawing.Point(175, 302)
        Me.radExclude.Name = "radExclude"
        Me.radExclude.Size = New System.Drawing.Size(107, 17)
        Me.radExclude.TabIndex = 6
        Me.radExclude.TabStop = true
        Me.radExclude.Text = "Exclude Lookups"
        Me.radExclude.UseVisualStyleBackColor = true
        '
        'radInclude
        '
        Me.radInclude.AutoSize = true
        Me.radInclude.Location = New System.Drawing.Point(288, 302)
        Me.radInclude.Name = "radInclude"
        Me.radInclude.Size = New System.Drawing.Size(123, 17)
        Me.radInclude.TabIndex = 7
        Me.radInclude.Text = "Include Lookup Text"
        Me.radInclude.UseVisualStyleBackColor = true
        '
        'radReplace
        '
        Me.radReplace.AutoSize = true
        Me.radReplace.Location = New System.Drawing.Point(411, 301)
        Me.radReplace.Name = "radReplace"
        Me.radReplace.Size = New System.Drawing.Size(155, 17)
        Me.radReplace.TabIndex = 8
        Me.radReplace.Text = "Replace Lookups with Text"
        Me.radReplace.UseVisualStyleBackColor = true
        '
        'ShowBox
        '
        Me.ShowBox.AutoSize = true
        Me.ShowBox.Location = New System.Drawing.Point(571, 258)
        Me.ShowBox.Name = "ShowBox"
        Me.ShowBox.Size = New System.Drawing.Size(72, 17)
        Me.ShowBox.TabIndex = 9
        Me.ShowBox.Text = "Show File"
        Me.ShowBox.UseVisualStyleBackColor = true
        '
        'OpenBox
        '
        Me.OpenBox.AutoSize = true
        Me.OpenBox.Checked = true
        Me.OpenBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OpenBox.Location = New System.Drawing.Point(571, 237)
        Me.OpenBox.Name = "OpenBox"
        Me.OpenBox.Size = New System.Drawing.Size(71, 17)
        Me.OpenBox.TabIndex = 10
        Me.OpenBox.Text = "Open File"
        Me.OpenBox.UseVisualStyleBackColor = true
        '
        'DataDump
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(660, 330)
        Me.Controls.Add(Me.OpenBox)
        Me.Controls.Add(Me.ShowBox)
        Me.Controls.Add(Me.radReplace)
        Me.Controls.Add(Me.radInclude)
        Me.Controls.Add(Me.radExclude)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboReturn)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.lvTables)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "DataDump"
        Me.Text = "DataDump"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents lvTables As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cboReturn As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents radExclude As System.Windows.Forms.RadioButton
    Friend WithEvents radInclude As System.Windows.Forms.RadioButton
    Friend WithEvents radReplace As System.Windows.Forms.RadioButton
    Friend WithEvents ShowBox As CheckBox
    Friend WithEvents OpenBox As CheckBox
End Class
