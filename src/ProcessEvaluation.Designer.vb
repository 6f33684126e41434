Partial Class ProcessEvaluation
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tvProcesses = New System.Windows.Forms.TreeView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.hostMonitor = New System.Windows.Forms.Integration.ElementHost()
        Me.smSystemMonitor = New BeltadorWPFInterfaces.WPF_SystemMonitor()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.udDispersionMin = New System.Windows.Forms.NumericUpDown()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.udDispersionMax = New System.Windows.Forms.NumericUpDown()
        Me.udRbarMax = New System.Windows.Forms.NumericUpDown()
        Me.udRbarMin = New System.Windows.Forms.NumericUpDown()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.udScatterMin = New System.Windows.Forms.NumericUpDown()
        Me.udScatterMax = New System.Windows.Forms.NumericUpDown()
        Me.pnlXBar = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.pnlRBar = New System.Windows.Forms.Panel()
        Me.lblLCLValue = New System.Windows.Forms.Label()
        Me.lblUCLValue = New System.Windows.Forms.Label()
        Me.lblLSLValue = New System.Windows.Forms.Label()
        Me.lblUSLValue = New System.Windows.Forms.Label()
        Me.lblSTDVariance = New System.Windows.Forms.Label()
        Me.lblSTDValue = New System.Windows.Forms.Label()
        Me.lblAverageValue = New System.Windows.Forms.Label()
        Me.lblCpkValue = New System.Windows.Forms.Label()
        Me.lblCpValue = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboGroupSelection = New System.Windows.Forms.ComboBox()
        Me.cboTimeFrame = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblLCL = New System.Windows.Forms.Label()
        Me.lblUCL = New System.Windows.Forms.Label()
        Me.lblLSL = New System.Windows.Forms.Label()
        Me.lblUSL = New System.Windows.Forms.Label()
        Me.lblVariance = New System.Windows.Forms.Label()
        Me.lblSTD = New System.Windows.Forms.Label()
        Me.lblAverage = New System.Windows.Forms.Label()
        Me.lblCPK = New System.Windows.Forms.Label()
        Me.lblCP = New System.Windows.Forms.Label()
        Me.pnlScatter = New System.Windows.Forms.Panel()
        Me.cboModels = New System.Windows.Forms.ComboBox()
        Me.cboRelations = New System.Windows.Forms.ComboBox()
        Me.lblRecordCount = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ElementHost2 = New System.Windows.Forms.Integration.ElementHost()
        Me.TimeFrameDropdown1 = New BeltadorWPFInterfaces.TimeFrameDropdown()
        Me.lvProduction = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuProductionReport = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyAsExcelCellsToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenerateExcelReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.lblRecords = New System.Windows.Forms.Label()
        Me.cboCompensationModel = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CompRelGraphPanel = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cboCompensationTimeRange = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CompRelYFieldCB = New System.Windows.Forms.ComboBox()
        Me.CompRelXFieldCB = New System.Windows.Forms.ComboBox()
        Me.HistogramInterval = New System.Windows.Forms.TabPage()
        Me.HistogramGenerate = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.yaxisLabel = New System.Windows.Forms.TextBox()
        Me.xaxisLabel = New System.Windows.Forms.TextBox()
        Me.graphTitle = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.HistogramRange = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.HistogramColumn = New System.Windows.Forms.ComboBox()
        Me.HistogramPanel = New System.Windows.Forms.Panel()
        Me.mnuGraphContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.udDispersionMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udDispersionMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udRbarMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udRbarMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udScatterMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udScatterMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.mnuProductionReport.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.HistogramInterval.SuspendLayout()
        Me.mnuGraphContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvProcesses
        '
        Me.tvProcesses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvProcesses.Enabled = False
        Me.tvProcesses.Location = New System.Drawing.Point(12, 25)
        Me.tvProcesses.Name = "tvProcesses"
        Me.tvProcesses.Size = New System.Drawing.Size(360, 484)
        Me.tvProcesses.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Stations and Processes"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.HistogramInterval)
        Me.TabControl1.Location = New System.Drawing.Point(378, 9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(823, 500)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.hostMonitor)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(815, 474)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Pareto Chart / Stats"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'hostMonitor
        '
        Me.hostMonitor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.hostMonitor.Location = New System.Drawing.Point(3, 3)
        Me.hostMonitor.Name = "hostMonitor"
        Me.hostMonitor.Size = New System.Drawing.Size(809, 468)
        Me.hostMonitor.TabIndex = 0
        Me.hostMonitor.Text = "hstMonitor"
        Me.hostMonitor.Child = Me.smSystemMonitor
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(815, 474)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Preset/Final Relations"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.udDispersionMin)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.udDispersionMax)
        Me.Panel1.Controls.Add(Me.udRbarMax)
        Me.Panel1.Controls.Add(Me.udRbarMin)
        Me.Panel1.Controls.Add(Me.Label18)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.udScatterMin)
        Me.Panel1.Controls.Add(Me.udScatterMax)
        Me.Panel1.Controls.Add(Me.pnlXBar)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.pnlRBar)
        Me.Panel1.Controls.Add(Me.lblLCLValue)
        Me.Panel1.Controls.Add(Me.lblUCLValue)
        Me.Panel1.Controls.Add(Me.lblLSLValue)
        Me.Panel1.Controls.Add(Me.lblUSLValue)
        Me.Panel1.Controls.Add(Me.lblSTDVariance)
        Me.Panel1.Controls.Add(Me.lblSTDValue)
        Me.Panel1.Controls.Add(Me.lblAverageValue)
        Me.Panel1.Controls.Add(Me.lblCpkValue)
        Me.Panel1.Controls.Add(Me.lblCpValue)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.cboGroupSelection)
        Me.Panel1.Controls.Add(Me.cboTimeFrame)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lblLCL)
        Me.Panel1.Controls.Add(Me.lblUCL)
        Me.Panel1.Controls.Add(Me.lblLSL)
        Me.Panel1.Controls.Add(Me.lblUSL)
        Me.Panel1.Controls.Add(Me.lblVariance)
        Me.Panel1.Controls.Add(Me.lblSTD)
        Me.Panel1.Controls.Add(Me.lblAverage)
        Me.Panel1.Controls.Add(Me.lblCPK)
        Me.Panel1.Controls.Add(Me.lblCP)
        Me.Panel1.Controls.Add(Me.pnlScatter)
        Me.Panel1.Controls.Add(Me.cboModels)
        Me.Panel1.Controls.Add(Me.cboRelations)
        Me.Panel1.Controls.Add(Me.lblRecordCount)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(809, 468)
        Me.Panel1.TabIndex = 5
        '
        'udDispersionMin
        '
        Me.udDispersionMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.udDispersionMin.DecimalPlaces = 2
        Me.udDispersionMin.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udDispersionMin.Location = New System.Drawing.Point(478, 980)
        Me.udDispersionMin.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.udDispersionMin.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.udDispersionMin.Name = "udDispersionMin"
        Me.udDispersionMin.Size = New System.Drawing.Size(107, 20)
        Me.udDispersionMin.TabIndex = 45
        '
        'Label19
        '
        Me.Label19.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(448, 982)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(24, 13)
        Me.Label19.TabIndex = 55
        Me.Label19.Text = "Min"
        '
        'udDispersionMax
        '
        Me.udDispersionMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.udDispersionMax.DecimalPlaces = 2
        Me.udDispersionMax.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udDispersionMax.Location = New System.Drawing.Point(332, 980)
        Me.udDispersionMax.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.udDispersionMax.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.udDispersionMax.Name = "udDispersionMax"
        Me.udDispersionMax.Size = New System.Drawing.Size(107, 20)
        Me.udDispersionMax.TabIndex = 44
        '
        'udRbarMax
        '
        Me.udRbarMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.udRbarMax.DecimalPlaces = 2
        Me.udRbarMax.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udRbarMax.Location = New System.Drawing.Point(332, 712)
        Me.udRbarMax.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.udRbarMax.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.udRbarMax.Name = "udRbarMax"
        Me.udRbarMax.Size = New System.Drawing.Size(107, 20)
        Me.udRbarMax.TabIndex = 52
        '
        'udRbarMin
        '
        Me.udRbarMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.udRbarMin.DecimalPlaces = 2
        Me.udRbarMin.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udRbarMin.Location = New System.Drawing.Point(478, 712)
        Me.udRbarMin.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.udRbarMin.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.udRbarMin.Name = "udRbarMin"
        Me.udRbarMin.Size = New System.Drawing.Size(107, 20)
        Me.udRbarMin.TabIndex = 53
        '
        'Label18
        '
        Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(299, 982)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(27, 13)
        Me.Label18.TabIndex = 54
        Me.Label18.Text = "Max"
        '
        'Label16
        '
        Me.Label16.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(448, 714)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(24, 13)
        Me.Label16.TabIndex = 47
        Me.Label16.Text = "Min"
        '
        'Label17
        '
        Me.Label17.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(299, 714)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(27, 13)
        Me.Label17.TabIndex = 46
        Me.Label17.Text = "Max"
        '
        'Label15
        '
        Me.Label15.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(448, 445)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(24, 13)
        Me.Label15.TabIndex = 43
        Me.Label15.Text = "Min"
        '
        'Label14
        '
        Me.Label14.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(299, 445)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(27, 13)
        Me.Label14.TabIndex = 42
        Me.Label14.Text = "Max"
        '
        'udScatterMin
        '
        Me.udScatterMin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.udScatterMin.DecimalPlaces = 2
        Me.udScatterMin.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udScatterMin.Location = New System.Drawing.Point(478, 443)
        Me.udScatterMin.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.udScatterMin.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.udScatterMin.Name = "udScatterMin"
        Me.udScatterMin.Size = New System.Drawing.Size(107, 20)
        Me.udScatterMin.TabIndex = 41
        '
        'udScatterMax
        '
        Me.udScatterMax.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.udScatterMax.DecimalPlaces = 2
        Me.udScatterMax.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.udScatterMax.Location = New System.Drawing.Point(332, 443)
        Me.udScatterMax.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.udScatterMax.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.udScatterMax.Name = "udScatterMax"
        Me.udScatterMax.Size = New System.Drawing.Size(107, 20)
        Me.udScatterMax.TabIndex = 40
        '
        'pnlXBar
        '
        Me.pnlXBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlXBar.Location = New System.Drawing.Point(4, 740)
        Me.pnlXBar.Name = "pnlXBar"
        Me.pnlXBar.Size = New System.Drawing.Size(696, 234)
        Me.pnlXBar.TabIndex = 39
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(5, 449)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(148, 20)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "X-bar-R analysis"
        '
        'pnlRBar
        '
        Me.pnlRBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRBar.Location = New System.Drawing.Point(4, 472)
        Me.pnlRBar.Name = "pnlRBar"
        Me.pnlRBar.Size = New System.Drawing.Size(696, 234)
        Me.pnlRBar.TabIndex = 36
        '
        'lblLCLValue
        '
        Me.lblLCLValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLCLValue.Location = New System.Drawing.Point(223, 140)
        Me.lblLCLValue.Name = "lblLCLValue"
        Me.lblLCLValue.Size = New System.Drawing.Size(71, 20)
        Me.lblLCLValue.TabIndex = 34
        Me.lblLCLValue.Text = "0"
        '
        'lblUCLValue
        '
        Me.lblUCLValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUCLValue.Location = New System.Drawing.Point(223, 120)
        Me.lblUCLValue.Name = "lblUCLValue"
        Me.lblUCLValue.Size = New System.Drawing.Size(71, 20)
        Me.lblUCLValue.TabIndex = 33
        Me.lblUCLValue.Text = "0"
        '
        'lblLSLValue
        '
        Me.lblLSLValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLSLValue.Location = New System.Drawing.Point(223, 100)
        Me.lblLSLValue.Name = "lblLSLValue"
        Me.lblLSLValue.Size = New System.Drawing.Size(71, 20)
        Me.lblLSLValue.TabIndex = 32
        Me.lblLSLValue.Text = "0"
        '
        'lblUSLValue
        '
        Me.lblUSLValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUSLValue.Location = New System.Drawing.Point(223, 80)
        Me.lblUSLValue.Name = "lblUSLValue"
        Me.lblUSLValue.Size = New System.Drawing.Size(71, 20)
        Me.lblUSLValue.TabIndex = 31
        Me.lblUSLValue.Text = "0"
        '
        'lblSTDVariance
        '
        Me.lblSTDVariance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSTDVariance.Location = New System.Drawing.Point(69, 160)
        Me.lblSTDVariance.Name = "lblSTDVariance"
        Me.lblSTDVariance.Size = New System.Drawing.Size(71, 20)
        Me.lblSTDVariance.TabIndex = 30
        Me.lblSTDVariance.Text = "0"
        '
        'lblSTDValue
        '
        Me.lblSTDValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSTDValue.Location = New System.Drawing.Point(69, 140)
        Me.lblSTDValue.Name = "lblSTDValue"
        Me.lblSTDValue.Size = New System.Drawing.Size(71, 20)
        Me.lblSTDValue.TabIndex = 29
        Me.lblSTDValue.Text = "0"
        '
        'lblAverageValue
        '
        Me.lblAverageValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAverageValue.Location = New System.Drawing.Point(69, 120)
        Me.lblAverageValue.Name = "lblAverageValue"
        Me.lblAverageValue.Size = New System.Drawing.Size(71, 20)
        Me.lblAverageValue.TabIndex = 28
        Me.lblAverageValue.Text = "0"
        '
        'lblCpkValue
        '
        Me.lblCpkValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCpkValue.Location = New System.Drawing.Point(69, 100)
        Me.lblCpkValue.Name = "lblCpkValue"
        Me.lblCpkValue.Size = New System.Drawing.Size(71, 20)
        Me.lblCpkValue.TabIndex = 27
        Me.lblCpkValue.Text = "0"
        '
        'lblCpValue
        '
        Me.lblCpValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCpValue.Location = New System.Drawing.Point(69, 80)
        Me.lblCpValue.Name = "lblCpValue"
        Me.lblCpValue.Size = New System.Drawing.Size(71, 20)
        Me.lblCpValue.TabIndex = 26
        Me.lblCpValue.Text = "0"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(5, 180)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(148, 20)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Scatter Plot, All Units:"
        '
        'cboGroupSelection
        '
        Me.cboGroupSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroupSelection.FormattingEnabled = True
        Me.cboGroupSelection.Items.AddRange(New Object() {"Day", "Hour", "Minute"})
        Me.cboGroupSelection.Location = New System.Drawing.Point(316, 140)
        Me.cboGroupSelection.Name = "cboGroupSelection"
        Me.cboGroupSelection.Size = New System.Drawing.Size(246, 21)
        Me.cboGroupSelection.TabIndex = 24
        '
        'cboTimeFrame
        '
        Me.cboTimeFrame.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeFrame.FormattingEnabled = True
        Me.cboTimeFrame.Location = New System.Drawing.Point(316, 97)
        Me.cboTimeFrame.Name = "cboTimeFrame"
        Me.cboTimeFrame.Size = New System.Drawing.Size(246, 21)
        Me.cboTimeFrame.TabIndex = 23
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(313, 124)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(148, 20)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Selection Interval:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(313, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(148, 20)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Time Range:"
        '
        'lblLCL
        '
        Me.lblLCL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLCL.Location = New System.Drawing.Point(159, 140)
        Me.lblLCL.Name = "lblLCL"
        Me.lblLCL.Size = New System.Drawing.Size(61, 20)
        Me.lblLCL.TabIndex = 20
        Me.lblLCL.Text = "LCL:"
        '
        'lblUCL
        '
        Me.lblUCL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUCL.Location = New System.Drawing.Point(159, 120)
        Me.lblUCL.Name = "lblUCL"
        Me.lblUCL.Size = New System.Drawing.Size(61, 20)
        Me.lblUCL.TabIndex = 19
        Me.lblUCL.Text = "UCL:"
        '
        'lblLSL
        '
        Me.lblLSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLSL.Location = New System.Drawing.Point(159, 100)
        Me.lblLSL.Name = "lblLSL"
        Me.lblLSL.Size = New System.Drawing.Size(61, 20)
        Me.lblLSL.TabIndex = 18
        Me.lblLSL.Text = "LSL:"
        '
        'lblUSL
        '
        Me.lblUSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUSL.Location = New System.Drawing.Point(159, 80)
        Me.lblUSL.Name = "lblUSL"
        Me.lblUSL.Size = New System.Drawing.Size(61, 20)
        Me.lblUSL.TabIndex = 17
        Me.lblUSL.Text = "USL:"
        '
        'lblVariance
        '
        Me.lblVariance.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVariance.Location = New System.Drawing.Point(5, 160)
        Me.lblVariance.Name = "lblVariance"
        Me.lblVariance.Size = New System.Drawing.Size(61, 20)
        Me.lblVariance.TabIndex = 16
        Me.lblVariance.Text = "Variance:"
        '
        'lblSTD
        '
        Me.lblSTD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSTD.Location = New System.Drawing.Point(5, 140)
        Me.lblSTD.Name = "lblSTD"
        Me.lblSTD.Size = New System.Drawing.Size(61, 20)
        Me.lblSTD.TabIndex = 15
        Me.lblSTD.Text = "STD:"
        '
        'lblAverage
        '
        Me.lblAverage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAverage.Location = New System.Drawing.Point(5, 120)
        Me.lblAverage.Name = "lblAverage"
        Me.lblAverage.Size = New System.Drawing.Size(61, 20)
        Me.lblAverage.TabIndex = 14
        Me.lblAverage.Text = "Average:"
        '
        'lblCPK
        '
        Me.lblCPK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCPK.Location = New System.Drawing.Point(5, 100)
        Me.lblCPK.Name = "lblCPK"
        Me.lblCPK.Size = New System.Drawing.Size(61, 20)
        Me.lblCPK.TabIndex = 13
        Me.lblCPK.Text = "Cpk:"
        '
        'lblCP
        '
        Me.lblCP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCP.Location = New System.Drawing.Point(5, 80)
        Me.lblCP.Name = "lblCP"
        Me.lblCP.Size = New System.Drawing.Size(61, 20)
        Me.lblCP.TabIndex = 12
        Me.lblCP.Text = "Cp:"
        '
        'pnlScatter
        '
        Me.pnlScatter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlScatter.Location = New System.Drawing.Point(4, 203)
        Me.pnlScatter.Name = "pnlScatter"
        Me.pnlScatter.Size = New System.Drawing.Size(696, 234)
        Me.pnlScatter.TabIndex = 10
        '
        'cboModels
        '
        Me.cboModels.DisplayMember = "Display"
        Me.cboModels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboModels.FormattingEnabled = True
        Me.cboModels.Location = New System.Drawing.Point(2, 56)
        Me.cboModels.Name = "cboModels"
        Me.cboModels.Size = New System.Drawing.Size(559, 21)
        Me.cboModels.TabIndex = 8
        Me.cboModels.ValueMember = "Value"
        '
        'cboRelations
        '
        Me.cboRelations.DisplayMember = "Display"
        Me.cboRelations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelations.FormattingEnabled = True
        Me.cboRelations.Location = New System.Drawing.Point(2, 16)
        Me.cboRelations.Name = "cboRelations"
        Me.cboRelations.Size = New System.Drawing.Size(559, 21)
        Me.cboRelations.TabIndex = 6
        Me.cboRelations.ValueMember = "Value"
        '
        'lblRecordCount
        '
        Me.lblRecordCount.Location = New System.Drawing.Point(423, 40)
        Me.lblRecordCount.Name = "lblRecordCount"
        Me.lblRecordCount.Size = New System.Drawing.Size(139, 20)
        Me.lblRecordCount.TabIndex = 11
        Me.lblRecordCount.Text = "Records: XXX"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Models"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Relations"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.ElementHost2)
        Me.TabPage3.Controls.Add(Me.lvProduction)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(815, 474)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Production Report"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(4, 452)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 18)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Time Frame:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ElementHost2
        '
        Me.ElementHost2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ElementHost2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ElementHost2.Location = New System.Drawing.Point(87, 452)
        Me.ElementHost2.Name = "ElementHost2"
        Me.ElementHost2.Size = New System.Drawing.Size(589, 18)
        Me.ElementHost2.TabIndex = 1
        Me.ElementHost2.Text = "ElementHost2"
        Me.ElementHost2.Child = Me.TimeFrameDropdown1
        '
        'lvProduction
        '
        Me.lvProduction.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvProduction.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.lvProduction.ContextMenuStrip = Me.mnuProductionReport
        Me.lvProduction.Location = New System.Drawing.Point(3, 3)
        Me.lvProduction.Name = "lvProduction"
        Me.lvProduction.Size = New System.Drawing.Size(676, 443)
        Me.lvProduction.TabIndex = 0
        Me.lvProduction.UseCompatibleStateImageBehavior = False
        Me.lvProduction.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Model"
        Me.ColumnHeader1.Width = 208
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Seen"
        Me.ColumnHeader2.Width = 104
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Run"
        Me.ColumnHeader3.Width = 102
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Produced"
        Me.ColumnHeader4.Width = 118
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "FPY"
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "FTY"
        '
        'mnuProductionReport
        '
        Me.mnuProductionReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyAsExcelCellsToClipboardToolStripMenuItem, Me.GenerateExcelReportToolStripMenuItem})
        Me.mnuProductionReport.Name = "mnuProductionReport"
        Me.mnuProductionReport.Size = New System.Drawing.Size(243, 48)
        '
        'CopyAsExcelCellsToClipboardToolStripMenuItem
        '
        Me.CopyAsExcelCellsToClipboardToolStripMenuItem.Name = "CopyAsExcelCellsToClipboardToolStripMenuItem"
        Me.CopyAsExcelCellsToClipboardToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.CopyAsExcelCellsToClipboardToolStripMenuItem.Text = "Copy as Excel Cells to Clipboard"
        '
        'GenerateExcelReportToolStripMenuItem
        '
        Me.GenerateExcelReportToolStripMenuItem.Name = "GenerateExcelReportToolStripMenuItem"
        Me.GenerateExcelReportToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.GenerateExcelReportToolStripMenuItem.Text = "Generate Excel Report"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.lblRecords)
        Me.TabPage4.Controls.Add(Me.cboCompensationModel)
        Me.TabPage4.Controls.Add(Me.Label13)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.CompRelGraphPanel)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.cboCompensationTimeRange)
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.CompRelYFieldCB)
        Me.TabPage4.Controls.Add(Me.CompRelXFieldCB)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(815, 474)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Compenstation Relations"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'lblRecords
        '
        Me.lblRecords.AutoSize = True
        Me.lblRecords.Location = New System.Drawing.Point(594, 26)
        Me.lblRecords.Name = "lblRecords"
        Me.lblRecords.Size = New System.Drawing.Size(59, 13)
        Me.lblRecords.TabIndex = 32
        Me.lblRecords.Text = "Records: 0"
        '
        'cboCompensationModel
        '
        Me.cboCompensationModel.DisplayMember = "Display"
        Me.cboCompensationModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompensationModel.FormattingEnabled = True
        Me.cboCompensationModel.Location = New System.Drawing.Point(306, 120)
        Me.cboCompensationModel.Name = "cboCompensationModel"
        Me.cboCompensationModel.Size = New System.Drawing.Size(246, 21)
        Me.cboCompensationModel.TabIndex = 31
        Me.cboCompensationModel.ValueMember = "Value"
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(303, 97)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(148, 20)
        Me.Label13.TabIndex = 30
        Me.Label13.Text = "Model:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(7, 144)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(148, 20)
        Me.Label12.TabIndex = 29
        Me.Label12.Text = "Relation Graph:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'CompRelGraphPanel
        '
        Me.CompRelGraphPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CompRelGraphPanel.Location = New System.Drawing.Point(10, 167)
        Me.CompRelGraphPanel.Name = "CompRelGraphPanel"
        Me.CompRelGraphPanel.Size = New System.Drawing.Size(799, 301)
        Me.CompRelGraphPanel.TabIndex = 28
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(7, 50)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(262, 20)
        Me.Label10.TabIndex = 27
        Me.Label10.Text = "Dependant Variable (e.g. Outlet Temp.):"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(7, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(306, 20)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "Independant Variable (e.g. Ambient Temp.):"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cboCompensationTimeRange
        '
        Me.cboCompensationTimeRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompensationTimeRange.FormattingEnabled = True
        Me.cboCompensationTimeRange.Location = New System.Drawing.Point(10, 120)
        Me.cboCompensationTimeRange.Name = "cboCompensationTimeRange"
        Me.cboCompensationTimeRange.Size = New System.Drawing.Size(246, 21)
        Me.cboCompensationTimeRange.TabIndex = 25
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(7, 97)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(148, 20)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "Time Range:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'CompRelYFieldCB
        '
        Me.CompRelYFieldCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompRelYFieldCB.FormattingEnabled = True
        Me.CompRelYFieldCB.Location = New System.Drawing.Point(10, 73)
        Me.CompRelYFieldCB.Name = "CompRelYFieldCB"
        Me.CompRelYFieldCB.Size = New System.Drawing.Size(542, 21)
        Me.CompRelYFieldCB.TabIndex = 2
        '
        'CompRelXFieldCB
        '
        Me.CompRelXFieldCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompRelXFieldCB.FormattingEnabled = True
        Me.CompRelXFieldCB.Location = New System.Drawing.Point(10, 26)
        Me.CompRelXFieldCB.Name = "CompRelXFieldCB"
        Me.CompRelXFieldCB.Size = New System.Drawing.Size(542, 21)
        Me.CompRelXFieldCB.TabIndex = 0
        '
        'HistogramInterval
        '
        Me.HistogramInterval.Controls.Add(Me.HistogramGenerate)
        Me.HistogramInterval.Controls.Add(Me.Label25)
        Me.HistogramInterval.Controls.Add(Me.TextBox4)
        Me.HistogramInterval.Controls.Add(Me.Label24)
        Me.HistogramInterval.Controls.Add(Me.Label23)
        Me.HistogramInterval.Controls.Add(Me.Label22)
        Me.HistogramInterval.Controls.Add(Me.yaxisLabel)
        Me.HistogramInterval.Controls.Add(Me.xaxisLabel)
        Me.HistogramInterval.Controls.Add(Me.graphTitle)
        Me.HistogramInterval.Controls.Add(Me.Label21)
        Me.HistogramInterval.Controls.Add(Me.HistogramRange)
        Me.HistogramInterval.Controls.Add(Me.Label20)
        Me.HistogramInterval.Controls.Add(Me.HistogramColumn)
        Me.HistogramInterval.Controls.Add(Me.HistogramPanel)
        Me.HistogramInterval.Location = New System.Drawing.Point(4, 22)
        Me.HistogramInterval.Name = "HistogramInterval"
        Me.HistogramInterval.Size = New System.Drawing.Size(815, 474)
        Me.HistogramInterval.TabIndex = 4
        Me.HistogramInterval.Text = "Histogram"
        Me.HistogramInterval.UseVisualStyleBackColor = True
        '
        'HistogramGenerate
        '
        Me.HistogramGenerate.Location = New System.Drawing.Point(685, 259)
        Me.HistogramGenerate.Name = "Button1"
        Me.HistogramGenerate.Size = New System.Drawing.Size(112, 23)
        Me.HistogramGenerate.TabIndex = 13
        Me.HistogramGenerate.Text = "Generate"
        Me.HistogramGenerate.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(679, 10)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(42, 13)
        Me.Label25.TabIndex = 12
        Me.Label25.Text = "Interval"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(682, 26)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(115, 20)
        Me.TextBox4.TabIndex = 11
        Me.TextBox4.Text = "5"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(679, 208)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(65, 13)
        Me.Label24.TabIndex = 10
        Me.Label24.Text = "Y-Axis Label"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(682, 168)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(65, 13)
        Me.Label23.TabIndex = 9
        Me.Label23.Text = "X-Axis Label"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(682, 129)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(59, 13)
        Me.Label22.TabIndex = 8
        Me.Label22.Text = "Graph Title"
        '
        'yaxisLabel
        '
        Me.yaxisLabel.Location = New System.Drawing.Point(682, 224)
        Me.yaxisLabel.Name = "yaxisLabel"
        Me.yaxisLabel.Size = New System.Drawing.Size(115, 20)
        Me.yaxisLabel.TabIndex = 7
        Me.yaxisLabel.Text = "Y"
        '
        'xaxisLabel
        '
        Me.xaxisLabel.Location = New System.Drawing.Point(682, 184)
        Me.xaxisLabel.Name = "xaxisLabel"
        Me.xaxisLabel.Size = New System.Drawing.Size(115, 20)
        Me.xaxisLabel.TabIndex = 6
        Me.xaxisLabel.Text = "X"
        '
        'graphTitle
        '
        Me.graphTitle.Location = New System.Drawing.Point(682, 145)
        Me.graphTitle.Name = "graphTitle"
        Me.graphTitle.Size = New System.Drawing.Size(115, 20)
        Me.graphTitle.TabIndex = 5
        Me.graphTitle.Text = "Title"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(682, 89)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(65, 13)
        Me.Label21.TabIndex = 4
        Me.Label21.Text = "Data Range"
        '
        'HistogramRange
        '
        Me.HistogramRange.FormattingEnabled = True
        Me.HistogramRange.Items.AddRange(New Object() {"Past Day", "Past Week", "Past Month", "Past Year", "All Time"})
        Me.HistogramRange.Location = New System.Drawing.Point(682, 105)
        Me.HistogramRange.Name = "HistogramRange"
        Me.HistogramRange.Size = New System.Drawing.Size(115, 21)
        Me.HistogramRange.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(682, 49)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(42, 13)
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Column"
        '
        'HistogramColumn
        '
        Me.HistogramColumn.FormattingEnabled = True
        Me.HistogramColumn.Location = New System.Drawing.Point(682, 65)
        Me.HistogramColumn.Name = "HistogramColumn"
        Me.HistogramColumn.Size = New System.Drawing.Size(115, 21)
        Me.HistogramColumn.TabIndex = 0
        '
        'HistogramPanel
        '
        Me.HistogramPanel.Location = New System.Drawing.Point(3, 3)
        Me.HistogramPanel.Name = "HistogramPanel"
        Me.HistogramPanel.Size = New System.Drawing.Size(661, 468)
        Me.HistogramPanel.TabIndex = 2
        '
        'mnuGraphContextMenu
        '
        Me.mnuGraphContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyImageToolStripMenuItem})
        Me.mnuGraphContextMenu.Name = "mnuGraphContextMenu"
        Me.mnuGraphContextMenu.Size = New System.Drawing.Size(139, 26)
        '
        'CopyImageToolStripMenuItem
        '
        Me.CopyImageToolStripMenuItem.Name = "CopyImageToolStripMenuItem"
        Me.CopyImageToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.CopyImageToolStripMenuItem.Text = "Copy Image"
        '
        'ProcessEvaluation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1213, 514)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.tvProcesses)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ProcessEvaluation"
        Me.ShowIcon = False
        Me.Text = "Process Capability Evaluation and Production Statistics"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.udDispersionMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udDispersionMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udRbarMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udRbarMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udScatterMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udScatterMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.mnuProductionReport.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.HistogramInterval.ResumeLayout(False)
        Me.HistogramInterval.PerformLayout()
        Me.mnuGraphContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
