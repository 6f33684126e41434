' Lets the user pick a station or process from a tree and then loads that selection into the
' system monitor, recipe-to-output, histogram, compensation and production report views.
' FillControls builds two root branches, "Stations/Systems" and "Processes", and tags each leaf
' with "systemGUID|processGUID". AfterSelect finds which root the clicked node belongs to and
' parses the tag. It then calls SetStationAndProcess, SetProcess or ClearSpecs.
' LoadRemoteSystemAndProcessData re-enables the tree through Invoke when it finishes, so it can
' run off the UI thread. UpdateSPCDataPoints keeps the latest evaluation data points in dpSPC.
Partial Public Class ProcessEvaluation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Receives the single-station report built in SetStationAndProcess through SetData.
    ''' </summary>
    Friend smSystemMonitor As BeltadorWPFInterfaces.WPF_SystemMonitor
    Friend WithEvents CompRelGraphPanel As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboCompensationModel As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblRecords As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents udScatterMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents udScatterMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents udDispersionMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents udDispersionMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents udRbarMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents udRbarMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents mnuGraphContextMenu As ContextMenuStrip
    Friend WithEvents CopyImageToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HistogramInterval As TabPage
    Friend WithEvents Label25 As Label
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents yaxisLabel As TextBox
    Friend WithEvents xaxisLabel As TextBox
    Friend WithEvents graphTitle As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents HistogramRange As ComboBox
    Friend WithEvents Label20 As Label
    Friend WithEvents HistogramColumn As ComboBox
    Friend WithEvents HistogramPanel As Panel
    Friend WithEvents HistogramGenerate As Button

    ''' <summary>
    ''' Both root nodes are kept so AfterSelect can compare the clicked node's root by reference
    ''' rather than by text.
    ''' </summary>
    Private tvMainSystemNode As TreeNode
    Private tvMainProcessNode As TreeNode
    ''' <summary>
    ''' Holds the most recent data points passed to UpdateSPCDataPoints; each call replaces the
    ''' previous value.
    ''' </summary>
    Private dpSPC As BeltadorWPFInterfaces.BeltadorSPC.SPCEvaluationDataPoints

    Private Sub LoadRemoteSystemAndProcessData()
        ' Output is cached here only when the AutoCacheData setting parses as False, and only for
        ' systems that are online at this moment.
        If Not Boolean.Parse(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems.Item("AutoCacheData").Value) Then
            For Each sys As BeltadorNeighborhood.BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
                If sys.Online Then
                    sys.CacheOutputData()
                End If
            Next
        End If
        ' The IsDisposed check stops the call from reaching a form that has already been closed,
        ' and Invoke runs the enable step on the tree's own thread.
        If Not Me.IsDisposed Then Me.tvProcesses.Invoke(Sub() Me.tvProcesses.Enabled = True)

    End Sub

    Private Sub AddProcessSub(ByVal sys As BeltadorNeighborhood.BeltadorSystem)
        ' Entries are keyed by system GUID, so adding the same system a second time makes
        ' Dictionary.Add throw.
        dictProcessEvaluationData.Add(sys.GUID, New BeltadorWPFInterfaces.SPCProcessEvaluationData(sys, BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes))
    End Sub

    Private Sub FillControls()
        cboGroupSelection.SelectedIndex = 0
        tvMainSystemNode = tvProcesses.Nodes.Add("MainSystemNode", "Stations/Systems")
        For Each sys As BeltadorNeighborhood.BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            ' The system node's key is its GUID and its text is "Display (Serial)".
            Dim sysNode As TreeNode = tvMainSystemNode.Nodes.Add(sys.GUID, sys.Display & " (" & sys.SerialNumber & ")")
            For Each Process As BeltadorNeighborhood.Process In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes
                ' A process appears under a system only when that process's ProcessSystems
                ' contains the system's GUID.
                If Process.ProcessSystems.Item(sys.GUID) IsNot Nothing Then
                    ' The tag joins both GUIDs with a pipe, for example "S1|P7", which AfterSelect
                    ' splits back apart.
                    sysNode.Nodes.Add("Process: " & Process.Name).Tag = sys.GUID & "|" & Process.GUID
                End If
            Next
        Next

        tvMainProcessNode = tvProcesses.Nodes.Add("MainProcessNode", "Processes")
        For Each Process As BeltadorNeighborhood.Process In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes
            Dim procNode As TreeNode = tvMainProcessNode.Nodes.Add(Process.GUID, Process.Name)
            For Each ps As BeltadorNeighborhood.ProcessSystem In Process.ProcessSystems
                ' These leaves use the same "system|process" tag as the system branch, so
                ' AfterSelect reads both branches the same way.
                procNode.Nodes.Add(ps.GUID, BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(ps.GUID).Display & " (" & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(ps.GUID).SerialNumber & ")").Tag = ps.GUID & "|" & Process.GUID
            Next
        Next
        BeltadorEngine3.Global.Functions.FillEnumCombo(cboTimeFrame, New BeltadorWPFInterfaces.SPCTimeFrame.SPCTimeFrameTypes, 13)
        BeltadorEngine3.Global.Functions.FillEnumCombo(cboCompensationTimeRange, New BeltadorWPFInterfaces.SPCTimeFrame.SPCTimeFrameTypes, 13)
    End Sub

    Private Sub tvProcesses_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvProcesses.AfterSelect
        Dim tvn As TreeNode = Nothing
        Dim ptn As TreeNode = e.Node
        ' Climbs to the top-level node so the handler knows which branch the selection came from.
        Do While Not ptn.Parent Is Nothing
            ptn = ptn.Parent
        Loop

        tvn = ptn
        Dim sSystemGUID As String = ""
        Dim sProcessGUID As String = ""
        If tvn Is tvMainSystemNode Then
            If e.Node.Tag IsNot Nothing Then
                ' For a tag of "S1|P7", index 0 gives system "S1" and index 1 gives process "P7".
                ' Untagged system nodes leave both strings empty.
                sSystemGUID = Split(e.Node.Tag, "|")(0)
                sProcessGUID = Split(e.Node.Tag, "|")(1)
            End If
        ElseIf tvn Is tvMainProcessNode Then
            If e.Node.Tag IsNot Nothing Then
                sSystemGUID = Split(e.Node.Tag, "|")(0)
                sProcessGUID = Split(e.Node.Tag, "|")(1)
            ElseIf e.Node IsNot tvMainProcessNode Then
                ' An untagged node under the process root is a process node, and its Name was set
                ' to the process GUID when the tree was filled.
                sProcessGUID = e.Node.Name
            End If
        End If
        ' A system GUID shows the combined station view and a lone process GUID shows the process
        ' view. Roots and untagged system nodes clear the specs.
        If sSystemGUID <> "" Then
            SetStationAndProcess(sSystemGUID, sProcessGUID)
        ElseIf sProcessGUID <> "" Then
            SetProcess(sProcessGUID)
        Else
            ClearSpecs()
        End If
    End Sub

    Private Sub SetStationAndProcess(ByVal sSystemGUID As String, ByVal sProcessGUID As String)
        ' For an offline system the user can switch to offline mode, or decline and leave with
        ' nothing changed.
        If Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID).Online Then
            If MsgBox("The system " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID).Display & " is not currently online, would you like to view it in Offline Mode?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "System Offline") = vbYes Then
                BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID).WorkingOffline = True
                Dim starttime As Date = Now
                ' Polls TablesReady every 200 ms without pumping messages. After 15 seconds it
                ' carries on even if the tables are still not ready.
                While Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(sSystemGUID).TablesReady
                    Threading.Thread.Sleep(200)
                    If Now >= starttime.AddSeconds(15) Then
                        Exit While
                    End If
                End While
            Else
                Exit Sub
            End If
        End If
        ' While caching is on and the tables are still loading, the user may choose to wait. If
        ' they decline, loading goes ahead with whatever tables exist.
        If BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems.Item("AutoCacheData").Value AndAlso Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID).TablesReady Then
            If MsgBox("The system " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID).Display & " is not done loading table data.  Would you like to wait?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Still Caching Data") = vbYes Then
                Dim eTime As Long = Now.Ticks
                Me.Cursor = Cursors.WaitCursor
                While Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID).TablesReady
                    Threading.Thread.Sleep(500)
                    ' DoEvents keeps the form responsive during the 500 ms polling loop.
                    Application.DoEvents()
                    ' 15 * TicksPerSecond is 150,000,000 ticks. Each time the user chooses to keep
                    ' waiting, eTime is reset, so the prompt returns every 15 seconds.
                    If (Now.Ticks - eTime) > 15 * TimeSpan.TicksPerSecond Then
                        If MsgBox("The system has been loading data for at least 15 seconds since the last time it was checked.  Would you like to keep waiting?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Load Time Warning") = vbNo Then
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        Else
                            eTime = Now.Ticks
                        End If
                    End If
                End While
            End If
        End If

        ' Every path that reaches here restores the cursor, including the one where the wait loop
        ' ended because the tables became ready.
        Me.Cursor = Cursors.Default
        Dim sns As BeltadorNeighborhood.BeltadorSystem = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Item(sSystemGUID)
        Dim pr As BeltadorNeighborhood.Process = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes.Item(sProcessGUID)
        ' The views below are filled only when the system GUID resolves to a system.
        If sns IsNot Nothing Then
            Dim dictSystems As New Dictionary(Of String, BeltadorNeighborhood.BeltadorSystem)
            dictSystems.Add(sSystemGUID, sns)
            Dim ctReport As New ObjectModel.ObservableCollection(Of BeltadorWPFInterfaces.MonitorDisplayObject)
            ' Builds one Station-type monitor object over a one-entry system dictionary, using the
            ' MonitorTimeFrame and UnitSkipTime environment settings.
            ctReport.Add(New BeltadorWPFInterfaces.MonitorDisplayObject(dictSystems, pr, BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems.Item("MonitorTimeFrame").Value, BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems.Item("UnitSkipTime").Value, BeltadorWPFInterfaces.MonitorDisplayObject.MonitorDisplayTypes.Station, ""))
            smSystemMonitor.SetData(ctReport)
            SetRecipeToOutputRelations(sns, pr)
            SetHistogramValues(sns, pr)
            SetCompensationValues(sns, pr)
        End If

        ' The production report is refreshed for this single system even when the lookup above
        ' found no system.
        Dim lSysts As New List(Of String)
        lSysts.Add(sSystemGUID)
        ProductionReportSourceChange(lSysts, pr)
    End Sub

    Private Sub UpdateSPCDataPoints(ByVal dp As BeltadorWPFInterfaces.BeltadorSPC.SPCEvaluationDataPoints)
        dpSPC = dp
    End Sub

End Class
