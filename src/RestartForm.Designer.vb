<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RestartForm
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
        Me.lblRestart = New System.Windows.Forms.Label()
        Me.chkUpdate = New System.Windows.Forms.CheckBox()
        Me.chkHMI = New System.Windows.Forms.CheckBox()
        Me.cmdRestart = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Zip = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblRestart
        '
        Me.lblRestart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRestart.Location = New System.Drawing.Point(12, 9)
        Me.lblRestart.Name = "lblRestart"
        Me.lblRestart.Size = New System.Drawing.Size(446, 67)
        Me.lblRestart.TabIndex = 0
        Me.lblRestart.Text = "Restart"
        Me.lblRestart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkUpdate
        '
        Me.chkUpdate.AutoSize = True
        Me.chkUpdate.Location = New System.Drawing.Point(101, 105)
        Me.chkUpdate.Name = "chkUpdate"
        Me.chkUpdate.Size = New System.Drawing.Size(122, 17)
        Me.chkUpdate.TabIndex = 1
        Me.chkUpdate.Text = "Update Staged Files"
        Me.chkUpdate.UseVisualStyleBackColor = True
        '
        'chkHMI
        '
        Me.chkHMI.AutoSize = True
        Me.chkHMI.Checked = True
        Me.chkHMI.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHMI.Location = New System.Drawing.Point(101, 82)
        Me.chkHMI.Name = "chkHMI"
        Me.chkHMI.Size = New System.Drawing.Size(112, 17)
        Me.chkHMI.TabIndex = 2
        Me.chkHMI.Text = "Restart Local HMI"
        Me.chkHMI.UseVisualStyleBackColor = True
        '
        'cmdRestart
        '
        Me.cmdRestart.Location = New System.Drawing.Point(198, 146)
        Me.cmdRestart.Name = "cmdRestart"
        Me.cmdRestart.Size = New System.Drawing.Size(75, 41)
        Me.cmdRestart.TabIndex = 3
        Me.cmdRestart.Text = "Restart Now"
        Me.cmdRestart.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 190)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(446, 50)
        Me.Label1.TabIndex = 4
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Zip
        '
        Me.Zip.Location = New System.Drawing.Point(262, 90)
        Me.Zip.Name = "Zip"
        Me.Zip.Size = New System.Drawing.Size(100, 23)
        Me.Zip.TabIndex = 6
        Me.Zip.Text = "Use Zip File"
        Me.Zip.UseVisualStyleBackColor = True
        '
        'RestartForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(470, 249)
        Me.Controls.Add(Me.Zip)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdRestart)
        Me.Controls.Add(Me.chkHMI)
        Me.Controls.Add(Me.chkUpdate)
        Me.Controls.Add(Me.lblRestart)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RestartForm"
        Me.ShowIcon = False
        Me.Text = "Restart Beltador"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblRestart As Label
    Friend WithEvents chkUpdate As CheckBox
    Friend WithEvents chkHMI As CheckBox
    Friend WithEvents cmdRestart As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Zip As Button
End Class
