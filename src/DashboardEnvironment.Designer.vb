<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DashboardEnvironment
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
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.udSeconds = New System.Windows.Forms.NumericUpDown()
        Me.udMinutes = New System.Windows.Forms.NumericUpDown()
        Me.udHours = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboTimeFrame = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkProcesses = New System.Windows.Forms.CheckBox()
        Me.chkGroups = New System.Windows.Forms.CheckBox()
        Me.chkStations = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.udIconSize = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.udSecurityTimeout = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.nudMonthsToMaintain = New System.Windows.Forms.NumericUpDown()
        Me.UseSQLiteForCache = New System.Windows.Forms.CheckBox()
        Me.chkAutoCache = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.chkSingleInstance = New System.Windows.Forms.CheckBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.fpsUpDown = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chkIgnoreVersion = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.udSeconds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udHours, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.udIconSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        CType(Me.udSecurityTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        CType(Me.nudMonthsToMaintain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        CType(Me.fpsUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox9.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(13, -1)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(213, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Maximum Time Between Units"
        Me.ttHelp.SetToolTip(Me.Label4, "When calculating average time between units, ignore gaps larger than this value.")
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(13, -2)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(204, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Default Monitor Time -Frame"
        Me.ttHelp.SetToolTip(Me.Label5, "The default time frame that the System Monitor will start with.")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(13, -2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(172, 16)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Object Types In Monitor"
        Me.ttHelp.SetToolTip(Me.Label6, "What types of objects should be included in the  system monitor.?")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(13, -2)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(145, 16)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Menu Item Icon Size"
        Me.ttHelp.SetToolTip(Me.Label7, "The default time frame that the System Monitor will start with.")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(13, -2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(225, 16)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Security Timeout (milliseconds)"
        Me.ttHelp.SetToolTip(Me.Label8, "The default time frame that the System Monitor will start with.")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(13, -2)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(89, 16)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Offline Data"
        Me.ttHelp.SetToolTip(Me.Label9, "The default time frame that the System Monitor will start with.")
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(13, -2)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(114, 16)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Single Instance"
        Me.ttHelp.SetToolTip(Me.Label10, "The default time frame that the System Monitor will start with.")
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(13, -2)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(123, 16)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "Live Screen FPS"
        Me.ttHelp.SetToolTip(Me.Label11, "The default time frame that the System Monitor will start with.")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.udSeconds)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.udMinutes)
        Me.GroupBox1.Controls.Add(Me.udHours)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(250, 80)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'udSeconds
        '
        Me.udSeconds.Location = New System.Drawing.Point(179, 45)
        Me.udSeconds.Name = "udSeconds"
        Me.udSeconds.Size = New System.Drawing.Size(64, 20)
        Me.udSeconds.TabIndex = 12
        '
        'udMinutes
        '
        Me.udMinutes.Location = New System.Drawing.Point(92, 45)
        Me.udMinutes.Name = "udMinutes"
        Me.udMinutes.Size = New System.Drawing.Size(64, 20)
        Me.udMinutes.TabIndex = 11
        '
        'udHours
        '
        Me.udHours.Location = New System.Drawing.Point(5, 45)
        Me.udHours.Name = "udHours"
        Me.udHours.Size = New System.Drawing.Size(64, 20)
        Me.udHours.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(177, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Seconds"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(89, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Minutes"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Hours"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.cboTimeFrame)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 98)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(249, 64)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        '
        'cboTimeFrame
        '
        Me.cboTimeFrame.DisplayMember = "Display"
        Me.cboTimeFrame.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeFrame.FormattingEnabled = True
        Me.cboTimeFrame.Location = New System.Drawing.Point(5, 29)
        Me.cboTimeFrame.Name = "cboTimeFrame"
        Me.cboTimeFrame.Size = New System.Drawing.Size(238, 21)
        Me.cboTimeFrame.TabIndex = 0
        Me.cboTimeFrame.ValueMember = "Value"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkProcesses)
        Me.GroupBox3.Controls.Add(Me.chkGroups)
        Me.GroupBox3.Controls.Add(Me.chkStations)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 168)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(249, 63)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        '
        'chkProcesses
        '
        Me.chkProcesses.AutoSize = True
        Me.chkProcesses.Location = New System.Drawing.Point(89, 32)
        Me.chkProcesses.Name = "chkProcesses"
        Me.chkProcesses.Size = New System.Drawing.Size(75, 17)
        Me.chkProcesses.TabIndex = 13
        Me.chkProcesses.Text = "Processes"
        Me.chkProcesses.UseVisualStyleBackColor = True
        '
        'chkGroups
        '
        Me.chkGroups.AutoSize = True
        Me.chkGroups.Location = New System.Drawing.Point(183, 32)
        Me.chkGroups.Name = "chkGroups"
        Me.chkGroups.Size = New System.Drawing.Size(60, 17)
        Me.chkGroups.TabIndex = 12
        Me.chkGroups.Text = "Groups"
        Me.chkGroups.UseVisualStyleBackColor = True
        '
        'chkStations
        '
        Me.chkStations.AutoSize = True
        Me.chkStations.Location = New System.Drawing.Point(6, 32)
        Me.chkStations.Name = "chkStations"
        Me.chkStations.Size = New System.Drawing.Size(64, 17)
        Me.chkStations.TabIndex = 11
        Me.chkStations.Text = "Stations"
        Me.chkStations.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.udIconSize)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Location = New System.Drawing.Point(268, 13)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(249, 64)
        Me.GroupBox4.TabIndex = 11
        Me.GroupBox4.TabStop = False
        '
        'udIconSize
        '
        Me.udIconSize.Location = New System.Drawing.Point(6, 28)
        Me.udIconSize.Maximum = New Decimal(New Integer() {96, 0, 0, 0})
        Me.udIconSize.Minimum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.udIconSize.Name = "udIconSize"
        Me.udIconSize.Size = New System.Drawing.Size(237, 20)
        Me.udIconSize.TabIndex = 11
        Me.udIconSize.Value = New Decimal(New Integer() {42, 0, 0, 0})
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.udSecurityTimeout)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Location = New System.Drawing.Point(268, 98)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(249, 64)
        Me.GroupBox5.TabIndex = 12
        Me.GroupBox5.TabStop = False
        '
        'udSecurityTimeout
        '
        Me.udSecurityTimeout.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.udSecurityTimeout.Location = New System.Drawing.Point(6, 28)
        Me.udSecurityTimeout.Maximum = New Decimal(New Integer() {1800000, 0, 0, 0})
        Me.udSecurityTimeout.Minimum = New Decimal(New Integer() {30000, 0, 0, 0})
        Me.udSecurityTimeout.Name = "udSecurityTimeout"
        Me.udSecurityTimeout.Size = New System.Drawing.Size(237, 20)
        Me.udSecurityTimeout.TabIndex = 11
        Me.udSecurityTimeout.Value = New Decimal(New Integer() {30000, 0, 0, 0})
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label12)
        Me.GroupBox6.Controls.Add(Me.nudMonthsToMaintain)
        Me.GroupBox6.Controls.Add(Me.UseSQLiteForCache)
        Me.GroupBox6.Controls.Add(Me.chkAutoCache)
        Me.GroupBox6.Controls.Add(Me.Label9)
        Me.GroupBox6.Location = New System.Drawing.Point(523, 11)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(249, 151)
        Me.GroupBox6.TabIndex = 13
        Me.GroupBox6.TabStop = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(16, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(101, 13)
        Me.Label12.TabIndex = 16
        Me.Label12.Text = "Months To Maintain"
        '
        'nudMonthsToMaintain
        '
        Me.nudMonthsToMaintain.Location = New System.Drawing.Point(19, 96)
        Me.nudMonthsToMaintain.Maximum = New Decimal(New Integer() {72, 0, 0, 0})
        Me.nudMonthsToMaintain.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMonthsToMaintain.Name = "nudMonthsToMaintain"
        Me.nudMonthsToMaintain.Size = New System.Drawing.Size(94, 20)
        Me.nudMonthsToMaintain.TabIndex = 15
        Me.nudMonthsToMaintain.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'UseSQLiteForCache
        '
        Me.UseSQLiteForCache.AutoSize = True
        Me.UseSQLiteForCache.Location = New System.Drawing.Point(16, 55)
        Me.UseSQLiteForCache.Name = "UseSQLiteForCache"
        Me.UseSQLiteForCache.Size = New System.Drawing.Size(132, 17)
        Me.UseSQLiteForCache.TabIndex = 14
        Me.UseSQLiteForCache.Text = "Use SQLite For Cache"
        Me.UseSQLiteForCache.UseVisualStyleBackColor = True
        '
        'chkAutoCache
        '
        Me.chkAutoCache.AutoSize = True
        Me.chkAutoCache.Location = New System.Drawing.Point(16, 32)
        Me.chkAutoCache.Name = "chkAutoCache"
        Me.chkAutoCache.Size = New System.Drawing.Size(160, 17)
        Me.chkAutoCache.TabIndex = 13
        Me.chkAutoCache.Text = "Auto-Cache Data on Startup"
        Me.chkAutoCache.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.chkSingleInstance)
        Me.GroupBox7.Controls.Add(Me.Label10)
        Me.GroupBox7.Location = New System.Drawing.Point(12, 236)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(249, 63)
        Me.GroupBox7.TabIndex = 14
        Me.GroupBox7.TabStop = False
        '
        'chkSingleInstance
        '
        Me.chkSingleInstance.AutoSize = True
        Me.chkSingleInstance.Location = New System.Drawing.Point(16, 32)
        Me.chkSingleInstance.Name = "chkSingleInstance"
        Me.chkSingleInstance.Size = New System.Drawing.Size(191, 17)
        Me.chkSingleInstance.TabIndex = 13
        Me.chkSingleInstance.Text = "One Dashboard at Any Given Time"
        Me.chkSingleInstance.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.fpsUpDown)
        Me.GroupBox8.Controls.Add(Me.Label11)
        Me.GroupBox8.Location = New System.Drawing.Point(268, 168)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(249, 62)
        Me.GroupBox8.TabIndex = 14
        Me.GroupBox8.TabStop = False
        '
        'fpsUpDown
        '
        Me.fpsUpDown.Location = New System.Drawing.Point(6, 26)
        Me.fpsUpDown.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.fpsUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.fpsUpDown.Name = "fpsUpDown"
        Me.fpsUpDown.Size = New System.Drawing.Size(237, 20)
        Me.fpsUpDown.TabIndex = 12
        Me.fpsUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.chkIgnoreVersion)
        Me.GroupBox9.Controls.Add(Me.Label13)
        Me.GroupBox9.Location = New System.Drawing.Point(268, 236)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(249, 62)
        Me.GroupBox9.TabIndex = 15
        Me.GroupBox9.TabStop = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(13, -2)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(125, 16)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Version Override"
        Me.ttHelp.SetToolTip(Me.Label13, "The default time frame that the System Monitor will start with.")
        '
        'chkIgnoreVersion
        '
        Me.chkIgnoreVersion.AutoSize = True
        Me.chkIgnoreVersion.Location = New System.Drawing.Point(30, 28)
        Me.chkIgnoreVersion.Name = "chkIgnoreVersion"
        Me.chkIgnoreVersion.Size = New System.Drawing.Size(130, 17)
        Me.chkIgnoreVersion.TabIndex = 14
        Me.chkIgnoreVersion.Text = "Ignore Engine Version"
        Me.chkIgnoreVersion.UseVisualStyleBackColor = True
        '
        'DashboardEnvironment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 305)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DashboardEnvironment"
        Me.Text = "Dashboard Environment Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.udSeconds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udHours, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.udIconSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.udSecurityTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.nudMonthsToMaintain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        CType(Me.fpsUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents udSeconds As System.Windows.Forms.NumericUpDown
    Friend WithEvents udMinutes As System.Windows.Forms.NumericUpDown
    Friend WithEvents udHours As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboTimeFrame As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkProcesses As System.Windows.Forms.CheckBox
    Friend WithEvents chkGroups As System.Windows.Forms.CheckBox
    Friend WithEvents chkStations As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents udIconSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents udSecurityTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutoCache As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSingleInstance As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents fpsUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents nudMonthsToMaintain As System.Windows.Forms.NumericUpDown
    Friend WithEvents UseSQLiteForCache As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents chkIgnoreVersion As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
End Class
