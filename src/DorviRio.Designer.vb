Partial Class DorviRio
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DorviRio))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideThisWindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseThisWindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDashboardEnvironment = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegionTestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SystemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddSystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoDiscoveryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddGroupingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XxxToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRecipeReconciliation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearAllCachedDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadConfigurationFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDataAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDataConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShiftConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecipeToOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProcesses = New System.Windows.Forms.ToolStripMenuItem()
        Me.StationMonitorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SPCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUnitTrace = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlowmetersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DockPanel = New Global.DorviRio.Controls.SizeablePanel()
        Me.ManualEntryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AllowMerge = False
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.SystemsToolStripMenuItem, Me.mnuDataAnalysis, Me.WindowsToolStripMenuItem, Me.FlowmetersToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.MdiWindowListItem = Me.WindowsToolStripMenuItem
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1068, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HideThisWindowToolStripMenuItem, Me.CloseThisWindowToolStripMenuItem, Me.mnuDashboardEnvironment, Me.OpenImageToolStripMenuItem, Me.XxToolStripMenuItem, Me.ExitToolStripMenuItem, Me.RegionTestToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'HideThisWindowToolStripMenuItem
        '
        Me.HideThisWindowToolStripMenuItem.Name = "HideThisWindowToolStripMenuItem"
        Me.HideThisWindowToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.HideThisWindowToolStripMenuItem.Text = "Hide This Window"
        '
        'CloseThisWindowToolStripMenuItem
        '
        Me.CloseThisWindowToolStripMenuItem.Name = "CloseThisWindowToolStripMenuItem"
        Me.CloseThisWindowToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.CloseThisWindowToolStripMenuItem.Text = "Close This Window"
        '
        'mnuDashboardEnvironment
        '
        Me.mnuDashboardEnvironment.Name = "mnuDashboardEnvironment"
        Me.mnuDashboardEnvironment.Size = New System.Drawing.Size(247, 22)
        Me.mnuDashboardEnvironment.Text = "Dashboard Environment Settings"
        '
        'OpenImageToolStripMenuItem
        '
        Me.OpenImageToolStripMenuItem.Name = "OpenImageToolStripMenuItem"
        Me.OpenImageToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.OpenImageToolStripMenuItem.Text = "Open Image"
        '
        'XxToolStripMenuItem
        '
        Me.XxToolStripMenuItem.Name = "XxToolStripMenuItem"
        Me.XxToolStripMenuItem.Size = New System.Drawing.Size(244, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'RegionTestToolStripMenuItem
        '
        Me.RegionTestToolStripMenuItem.Name = "RegionTestToolStripMenuItem"
        Me.RegionTestToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.RegionTestToolStripMenuItem.Text = "Region Test"
        Me.RegionTestToolStripMenuItem.Visible = False
        '
        'SystemsToolStripMenuItem
        '
        Me.SystemsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddSystemToolStripMenuItem, Me.GroupingsToolStripMenuItem, Me.mnuRecipeReconciliation, Me.ClearAllCachedDataToolStripMenuItem, Me.LoadConfigurationFileToolStripMenuItem})
        Me.SystemsToolStripMenuItem.Name = "SystemsToolStripMenuItem"
        Me.SystemsToolStripMenuItem.Size = New System.Drawing.Size(62, 20)
        Me.SystemsToolStripMenuItem.Text = "&Systems"
        '
        'AddSystemToolStripMenuItem
        '
        Me.AddSystemToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AutoDiscoveryToolStripMenuItem, Me.ManualEntryToolStripMenuItem})
        Me.AddSystemToolStripMenuItem.Name = "AddSystemToolStripMenuItem"
        Me.AddSystemToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.AddSystemToolStripMenuItem.Text = "&Add System..."
        '
        'AutoDiscoveryToolStripMenuItem
        '
        Me.AutoDiscoveryToolStripMenuItem.Name = "AutoDiscoveryToolStripMenuItem"
        Me.AutoDiscoveryToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.AutoDiscoveryToolStripMenuItem.Text = "Auto Discovery"
        '
        'GroupingsToolStripMenuItem
        '
        Me.GroupingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddGroupingToolStripMenuItem, Me.XxxToolStripMenuItem})
        Me.GroupingsToolStripMenuItem.Name = "GroupingsToolStripMenuItem"
        Me.GroupingsToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.GroupingsToolStripMenuItem.Text = "&Groupings"
        '
        'AddGroupingToolStripMenuItem
        '
        Me.AddGroupingToolStripMenuItem.Name = "AddGroupingToolStripMenuItem"
        Me.AddGroupingToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.AddGroupingToolStripMenuItem.Text = "Add Grouping..."
        '
        'XxxToolStripMenuItem
        '
        Me.XxxToolStripMenuItem.Name = "XxxToolStripMenuItem"
        Me.XxxToolStripMenuItem.Size = New System.Drawing.Size(155, 6)
        '
        'mnuRecipeReconciliation
        '
        Me.mnuRecipeReconciliation.Name = "mnuRecipeReconciliation"
        Me.mnuRecipeReconciliation.Size = New System.Drawing.Size(213, 22)
        Me.mnuRecipeReconciliation.Text = "Recipe Reconciliation"
        '
        'ClearAllCachedDataToolStripMenuItem
        '
        Me.ClearAllCachedDataToolStripMenuItem.Name = "ClearAllCachedDataToolStripMenuItem"
        Me.ClearAllCachedDataToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.ClearAllCachedDataToolStripMenuItem.Text = "Clear All Cached Data"
        '
        'LoadConfigurationFileToolStripMenuItem
        '
        Me.LoadConfigurationFileToolStripMenuItem.Name = "LoadConfigurationFileToolStripMenuItem"
        Me.LoadConfigurationFileToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.LoadConfigurationFileToolStripMenuItem.Text = "Load Configuration Folder"
        '
        'mnuDataAnalysis
        '
        Me.mnuDataAnalysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDataConfiguration, Me.StationMonitorToolStripMenuItem, Me.SPCToolStripMenuItem, Me.mnuUnitTrace})
        Me.mnuDataAnalysis.Name = "mnuDataAnalysis"
        Me.mnuDataAnalysis.Size = New System.Drawing.Size(89, 20)
        Me.mnuDataAnalysis.Text = "Data Analysis"
        '
        'mnuDataConfiguration
        '
        Me.mnuDataConfiguration.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShiftConfiguration, Me.mnuRecipeToOutput, Me.mnuProcesses})
        Me.mnuDataConfiguration.Name = "mnuDataConfiguration"
        Me.mnuDataConfiguration.Size = New System.Drawing.Size(243, 22)
        Me.mnuDataConfiguration.Text = "Configuration"
        '
        'mnuShiftConfiguration
        '
        Me.mnuShiftConfiguration.Name = "mnuShiftConfiguration"
        Me.mnuShiftConfiguration.Size = New System.Drawing.Size(245, 22)
        Me.mnuShiftConfiguration.Text = "Shifts"
        '
        'mnuRecipeToOutput
        '
        Me.mnuRecipeToOutput.Name = "mnuRecipeToOutput"
        Me.mnuRecipeToOutput.Size = New System.Drawing.Size(245, 22)
        Me.mnuRecipeToOutput.Text = "Recipe / Final Data Relationships"
        '
        'mnuProcesses
        '
        Me.mnuProcesses.Name = "mnuProcesses"
        Me.mnuProcesses.Size = New System.Drawing.Size(245, 22)
        Me.mnuProcesses.Text = "Processes"
        '
        'StationMonitorToolStripMenuItem
        '
        Me.StationMonitorToolStripMenuItem.Name = "StationMonitorToolStripMenuItem"
        Me.StationMonitorToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.StationMonitorToolStripMenuItem.Text = "Station Monitor"
        '
        'SPCToolStripMenuItem
        '
        Me.SPCToolStripMenuItem.Name = "SPCToolStripMenuItem"
        Me.SPCToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.SPCToolStripMenuItem.Text = "Capability Analysis / Production"
        '
        'mnuUnitTrace
        '
        Me.mnuUnitTrace.Name = "mnuUnitTrace"
        Me.mnuUnitTrace.Size = New System.Drawing.Size(243, 22)
        Me.mnuUnitTrace.Text = "Unit Trace"
        '
        'WindowsToolStripMenuItem
        '
        Me.WindowsToolStripMenuItem.Name = "WindowsToolStripMenuItem"
        Me.WindowsToolStripMenuItem.Size = New System.Drawing.Size(68, 20)
        Me.WindowsToolStripMenuItem.Text = "Windows"
        '
        'FlowmetersToolStripMenuItem
        '
        Me.FlowmetersToolStripMenuItem.Name = "FlowmetersToolStripMenuItem"
        Me.FlowmetersToolStripMenuItem.Size = New System.Drawing.Size(80, 20)
        Me.FlowmetersToolStripMenuItem.Text = "Flowmeters"
        '
        'DockPanel
        '
        Me.DockPanel.AutoScroll = True
        Me.DockPanel.BackColor = System.Drawing.SystemColors.Control
        Me.DockPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockPanel.Location = New System.Drawing.Point(0, 24)
        Me.DockPanel.Name = "DockPanel"
        Me.DockPanel.Size = New System.Drawing.Size(250, 533)
        Me.DockPanel.TabIndex = 11
        '
        'ManualEntryToolStripMenuItem
        '
        Me.ManualEntryToolStripMenuItem.Name = "ManualEntryToolStripMenuItem"
        Me.ManualEntryToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
        Me.ManualEntryToolStripMenuItem.Text = "Manual Entry"
        '
        'DorviRio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1068, 557)
        Me.Controls.Add(Me.DockPanel)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "DorviRio"
        Me.Text = "DorviRio"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddSystemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddGroupingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XxxToolStripMenuItem As ToolStripSeparator
    Friend WithEvents HideThisWindowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloseThisWindowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuDataAnalysis As ToolStripMenuItem
    Friend WithEvents mnuDataConfiguration As ToolStripMenuItem
    Friend WithEvents mnuShiftConfiguration As ToolStripMenuItem
End Class
