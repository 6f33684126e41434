<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BackupForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BackupForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkDBFiles = New System.Windows.Forms.CheckBox()
        Me.chkBinaries = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.chkLogs = New System.Windows.Forms.CheckBox()
        Me.chkBackup = New System.Windows.Forms.CheckBox()
        Me.chkOutputCache = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.chkDBFiles)
        Me.Panel1.Controls.Add(Me.chkBinaries)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.chkLogs)
        Me.Panel1.Controls.Add(Me.chkBackup)
        Me.Panel1.Controls.Add(Me.chkOutputCache)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(194, 188)
        Me.Panel1.TabIndex = 4
        '
        'chkDBFiles
        '
        Me.chkDBFiles.AutoSize = True
        Me.chkDBFiles.Checked = True
        Me.chkDBFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDBFiles.Location = New System.Drawing.Point(13, 105)
        Me.chkDBFiles.Name = "chkDBFiles"
        Me.chkDBFiles.Size = New System.Drawing.Size(140, 17)
        Me.chkDBFiles.TabIndex = 9
        Me.chkDBFiles.Text = "Include System DB Files"
        Me.chkDBFiles.UseVisualStyleBackColor = True
        '
        'chkBinaries
        '
        Me.chkBinaries.AutoSize = True
        Me.chkBinaries.Checked = True
        Me.chkBinaries.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBinaries.Location = New System.Drawing.Point(13, 82)
        Me.chkBinaries.Name = "chkBinaries"
        Me.chkBinaries.Size = New System.Drawing.Size(173, 17)
        Me.chkBinaries.TabIndex = 8
        Me.chkBinaries.Text = "Include Binaries (Program Files)"
        Me.chkBinaries.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(13, 128)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(162, 44)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Get Backup Zip"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'chkLogs
        '
        Me.chkLogs.AutoSize = True
        Me.chkLogs.Location = New System.Drawing.Point(13, 13)
        Me.chkLogs.Name = "chkLogs"
        Me.chkLogs.Size = New System.Drawing.Size(106, 17)
        Me.chkLogs.TabIndex = 6
        Me.chkLogs.Text = "Include Log Files"
        Me.chkLogs.UseVisualStyleBackColor = True
        '
        'chkBackup
        '
        Me.chkBackup.AutoSize = True
        Me.chkBackup.Checked = True
        Me.chkBackup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBackup.Location = New System.Drawing.Point(13, 59)
        Me.chkBackup.Name = "chkBackup"
        Me.chkBackup.Size = New System.Drawing.Size(148, 17)
        Me.chkBackup.TabIndex = 5
        Me.chkBackup.Text = "Include Previous Versions"
        Me.chkBackup.UseVisualStyleBackColor = True
        '
        'chkOutputCache
        '
        Me.chkOutputCache.AutoSize = True
        Me.chkOutputCache.Checked = True
        Me.chkOutputCache.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOutputCache.Location = New System.Drawing.Point(13, 36)
        Me.chkOutputCache.Name = "chkOutputCache"
        Me.chkOutputCache.Size = New System.Drawing.Size(130, 17)
        Me.chkOutputCache.TabIndex = 4
        Me.chkOutputCache.Text = "Include Output Cache"
        Me.chkOutputCache.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(213, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(553, 193)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'BackupForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 214)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BackupForm"
        Me.Text = "Get Backup"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Button1 As Button
    Friend WithEvents chkLogs As CheckBox
    Friend WithEvents chkBackup As CheckBox
    Friend WithEvents chkOutputCache As CheckBox
    Friend WithEvents chkDBFiles As CheckBox
    Friend WithEvents chkBinaries As CheckBox
    Friend WithEvents Label1 As Label
End Class
