' Keeps this settings form and the shared EnvironmentItems store from GetInstance in step, in both
' directions. On load, ApplyValuesToForm copies each stored value into its control while
' bFormChanging is True, then clears the flag. Every change handler returns at once while the flag
' is set, so filling the form never writes values back. After that, each user edit writes its
' control's value straight to the matching EnvironmentItems key. The icon-size handler also
' reloads images and rebuilds the dashboard menus.
Imports BeltadorEngine3
Imports BeltadorNeighborhood
Imports BeltadorWPFInterfaces
Public Class DashboardEnvironment


    ''' <summary>
    ''' Set all the form values
    ''' </summary>
    Private Sub DashboardEnvironment_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ApplyValuesToForm ends by clearing bFormChanging, so the frame-rate assignment below
        ' does raise FpsValueChanged, which writes the same LiveFPS value back to the store.
        ApplyValuesToForm()
        fpsUpDown.Value = GetInstance.EnvironmentItems("LiveFPS").Value
    End Sub

    ''' <summary>
    ''' Applies all the stored values to the form
    ''' </summary>
    Private Sub ApplyValuesToForm()
        ' Raising the flag first mutes every change handler while controls are filled. Nothing
        ' reaches the store until the flag is cleared at the end.
        bFormChanging = True
        SetSkipTime()
        SetDefaultTimeFrame()
        SetMonitorItems()
        SetIconSize()
        SetCacheInfo()
        udSecurityTimeout.Value = GetInstance.EnvironmentItems("SecurityTimeout").Value
        chkIgnoreVersion.Checked = GetInstance.EnvironmentItems("IgnoreVersion").Value
        chkSingleInstance.Checked = GetInstance.EnvironmentItems("SingleInstance").Value
        bFormChanging = False
    End Sub

    ''' <summary>
    ''' Cache Info
    ''' </summary>
    Private Sub SetCacheInfo()
        ' These three settings are assigned together, each from its own EnvironmentItems key.
        chkAutoCache.Checked = GetInstance.EnvironmentItems("AutoCacheData").Value
        UseSQLiteForCache.Checked = GetInstance.EnvironmentItems("CacheUseSQLite").Value
        nudMonthsToMaintain.Value = GetInstance.EnvironmentItems("CacheMonthsToKeep").Value
    End Sub

    ''' <summary>
    ''' Setup the icon size
    ''' </summary>
    Private Sub SetIconSize()
        ' The stored value goes through an Integer before it is given to the spinner.
        Dim iVal As Integer = GetInstance.EnvironmentItems("SystemIconSize").Value
        udIconSize.Value = iVal
    End Sub

    ''' <summary>
    ''' Set what ojects go in the object monitor
    ''' </summary>
    Private Sub SetMonitorItems()
        ' Each check box mirrors one Boolean key that decides whether that kind of object appears
        ' in the monitor.
        chkGroups.Checked = GetInstance.EnvironmentItems("MonitorIncludesGroups").Value
        chkProcesses.Checked = GetInstance.EnvironmentItems("MonitorIncludesProcesses").Value
        chkStations.Checked = GetInstance.EnvironmentItems("MonitorIncludesStations").Value
    End Sub

    ''' <summary>
    ''' Set the default time-frame
    ''' </summary>
    Private Sub SetDefaultTimeFrame()
        ' Each combo item pairs its display text with an SPCTimeFrameTypes value, and the handler
        ' stores that value. Each run of this method adds all eight items again.
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from Current Shift", SPCTimeFrame.SPCTimeFrameTypes.ThisShift))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from Today", SPCTimeFrame.SPCTimeFrameTypes.Today))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from This Week", SPCTimeFrame.SPCTimeFrameTypes.ThisWeek))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from This Month", SPCTimeFrame.SPCTimeFrameTypes.ThisMonth))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from Last 30 Days", SPCTimeFrame.SPCTimeFrameTypes.Last30Days))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from This Fiscal Quarter", SPCTimeFrame.SPCTimeFrameTypes.ThisFiscalQuarter))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from This Year", SPCTimeFrame.SPCTimeFrameTypes.ThisYear))
        cboTimeFrame.Items.Add(New ObjectComboItem("Units from This Fiscal Year", SPCTimeFrame.SPCTimeFrameTypes.ThisFiscalYear))

        ' The stored time frame is kept as an Integer and matched against each item's Value.
        Dim iVal As Integer = GetInstance.EnvironmentItems("MonitorTimeFrame").Value
        ' The first item whose Value equals the stored integer is selected. If no item matches,
        ' nothing is selected and the combo box shows no choice.
        For Each cboItem As ObjectComboItem In cboTimeFrame.Items
            If cboItem.Value = iVal Then
                cboTimeFrame.SelectedItem = cboItem
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Set the gap time above which the unit time calc will ignore gaps
    ''' </summary>
    Private Sub SetSkipTime()
        Dim iVal As Integer = GetInstance.EnvironmentItems("UnitSkipTime").Value
        ' The stored value is a count of seconds, and TimeSpan splits it into parts. For example,
        ' 3725 gives 1 hour, 2 minutes and 5 seconds.
        Dim sp As New TimeSpan(0, 0, iVal)
        udHours.Value = sp.Hours
        udMinutes.Value = sp.Minutes
        udSeconds.Value = sp.Seconds
    End Sub

    ''' <summary>
    ''' This event handler is used to for all three udHours/Minutes/Sections Values Changed events
    ''' </summary>
    Private Sub SkipTimeChanged(sender As Object, e As EventArgs) Handles udHours.ValueChanged, udMinutes.ValueChanged, udSeconds.ValueChanged
        ' With the flag set, the three spinners are filled one by one without storing partial
        ' totals.
        If bFormChanging = True Then
            Return
        End If
        ' The three spinners are combined back into total seconds, so 1 h 2 m 5 s gives 3600 + 120
        ' + 5 = 3725. Changing any one spinner stores the whole total.
        Dim iVal As Integer = udHours.Value * 60 * 60 + udMinutes.Value * 60 + udSeconds.Value
        GetInstance.EnvironmentItems("UnitSkipTime").Value = iVal
    End Sub

    Private Sub cboTimeFrame_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTimeFrame.SelectedIndexChanged
        If bFormChanging = True Then
            Return
        End If
        ' The selected item's Value is converted back to an Integer to match how
        ' SetDefaultTimeFrame reads it.
        GetInstance.EnvironmentItems("MonitorTimeFrame").Value = CInt(CType(cboTimeFrame.SelectedItem, ObjectComboItem).Value)
    End Sub

    ''' <summary>
    ''' Like the other check-box handlers, this writes the new state only after the form has
    ''' finished loading.
    ''' </summary>
    Private Sub chkStations_CheckedChanged(sender As Object, e As EventArgs) Handles chkStations.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("MonitorIncludesStations").Value = chkStations.Checked
    End Sub

    Private Sub chkProcesses_CheckedChanged(sender As Object, e As EventArgs) Handles chkProcesses.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("MonitorIncludesProcesses").Value = chkProcesses.Checked

    End Sub

    Private Sub chkGroups_CheckedChanged(sender As Object, e As EventArgs) Handles chkGroups.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("MonitorIncludesGroups").Value = chkGroups.Checked
    End Sub

    Private Sub udIconSize_ValueChanged(sender As Object, e As EventArgs) Handles udIconSize.ValueChanged
        If bFormChanging = True Then
            Return
        End If
        ' The new size is stored first. Images are then reloaded and the dashboard's menus
        ' replaced, so the change shows at once.
        GetInstance.EnvironmentItems("SystemIconSize").Value = udIconSize.Value
        LoadImages()
        DorviRio.dash.ReplaceMenus()
    End Sub

    Private Sub udSecurityTimeout_ValueChanged(sender As Object, e As EventArgs) Handles udSecurityTimeout.ValueChanged
        If bFormChanging = True Then
            Return
        End If
        ' The timeout is stored exactly as the spinner holds it, with no unit conversion.
        GetInstance.EnvironmentItems("SecurityTimeout").Value = udSecurityTimeout.Value

    End Sub

    Private Sub chkAutoCache_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoCache.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("AutoCacheData").Value = chkAutoCache.Checked
    End Sub

    Private Sub chkSingleInstance_CheckedChanged(sender As Object, e As EventArgs) Handles chkSingleInstance.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("SingleInstance").Value = chkSingleInstance.Checked
    End Sub

    Private Sub FpsValueChanged(sender As Object, e As EventArgs) Handles fpsUpDown.ValueChanged
        If bFormChanging = True Then
            Return
        End If
        ' This also runs once during load, when the form sets the stored frame rate after clearing
        ' the flag.
        GetInstance.EnvironmentItems("LiveFPS").Value = fpsUpDown.Value
    End Sub

    Private Sub chkIgnoreVersion_CheckedChanged(sender As Object, e As EventArgs) Handles chkIgnoreVersion.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("IgnoreVersion").Value = chkIgnoreVersion.Checked
    End Sub

    Private Sub UseSQLiteForCache_CheckedChanged(sender As Object, e As EventArgs) Handles UseSQLiteForCache.CheckedChanged
        If bFormChanging = True Then
            Return
        End If
        GetInstance.EnvironmentItems("CacheUseSQLite").Value = UseSQLiteForCache.Checked
    End Sub

    Private Sub nudMonthsToMaintain_ValueChanged(sender As Object, e As EventArgs) Handles nudMonthsToMaintain.ValueChanged
        If bFormChanging = True Then
            Return
        End If
        ' The months spinner value is written unchanged to CacheMonthsToKeep.
        GetInstance.EnvironmentItems("CacheMonthsToKeep").Value = nudMonthsToMaintain.Value
    End Sub

    ''' <summary>
    ''' The flag starts True, so any change events raised before Load are ignored and cannot
    ''' overwrite stored settings.
    ''' </summary>
    Private bFormChanging As Boolean = True

 
End Class
