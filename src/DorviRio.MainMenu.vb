Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports BeltadorAnalytics
Imports BeltadorComponents
Imports BeltadorComponents.Toasts
Imports BeltadorCustomizations
Imports DorviRio.Controls
Imports BeltadorEngine3
Imports BeltadorEngine3.Global
Imports BeltadorEngine3.PanelMenus
Imports BeltadorEngine3.SystemPanels
Imports BeltadorGraphics
Imports BeltadorHMI
Imports BeltadorHybridUI
Imports BeltadorLog
Imports BeltadorMessaging
Imports BeltadorNeighborhood
Imports BeltadorWPFInterfaces

Partial Public Class DorviRio
    Inherits Form

    ''' <summary>
    ''' Holds one SystemDockPanel per station. GetBackups, ReplaceMenus and RemoveFromDashboard cast
    ''' every child to SystemDockPanel, so any other control type added here would make their For
    ''' Each loops throw InvalidCastException.
    ''' </summary>
    Friend WithEvents DockPanel As SizeablePanel

    ''' <summary>
    ''' The station comes from the Tag that the menu builders copy onto each item. The Output form
    ''' is shown first, and the checks below decide whether it gets the station's cached data or
    ''' live data.
    ''' </summary>
    Private Sub ViewOutput(sender As Object, e As EventArgs)
        Analytics.Instance.[Event]("Output Viewed")
        Dim s As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Dim formOutput As New Output
        formOutput.Show()
        Try
            ' There are three cases. A station already working offline uses its cache. A station
            ' that is neither working offline nor online prompts the user. An online station goes
            ' straight to DisplayForm.
            If s.WorkingOffline Then
                formOutput.OutputControl.OfflineSystem = s
            ElseIf Not s.WorkingOffline AndAlso Not s.Online Then
                Dim dlg As New MessageDisplay("This station is offline, would you like to set them to 'Working Offline' and use cached data for it?", $"Offline Station: '{s.Display}'", Theme.Themes.Question, ButtonType.YesNo, Nothing)
                ' The answer is read from the dialog's DialogResult right after it is constructed.
                ' Only Yes switches the station to offline mode before the form is loaded.
                If dlg.DialogResult = DialogResult.Yes Then
                    s.WorkingOffline = True
                    formOutput.OutputControl.OfflineSystem = s
                Else
                    ' Exit Sub leaves inside the Try, so DisplayForm is skipped and no error
                    ' message is shown.
                    Exit Sub
                End If
            End If

            formOutput.DisplayForm(s)
        Catch ex As Exception
            ' Every exception from the offline switch or from DisplayForm ends here. The message
            ' is the same for all of them and the exception text is not shown.
            MsgBox("Output definitions not successfully loaded from Beltador Engine", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Request Failed")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker task started by GetBackups, one call per panel. Only panels with isSelected
    ''' set do anything, and any UI change must be marshalled back with BeginInvoke.
    ''' </summary>
    Private Sub BackupPanel(dock As SystemDockPanel)
        If dock.isSelected Then
            Dim system As BeltadorSystem = dock.system
            ' The backup is requested over HTTP from HostToRead and ListenPort. The query flags
            ' ask for cache, backup, binaries and system database content.
            Dim backupUrl = "http://" & system.HostToRead & ":" & system.ListenPort & "/GETCONFIGURATIONBACKUP?LOG=FALSE&CACHE=TRUE&BACKUP=TRUE&BINARIES=TRUE&SYSTEMDB=TRUE"
            Dim dsResults As New DataSet
            ' The schema is loaded before ReadXml so that ResponseStatus comes in as an int and
            ' ObjectCompressed as a boolean, not as untyped strings.
            dsResults.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
            Try
                Analytics.Instance.[Event]("System Backup")
                dsResults.ReadXml(backupUrl)
                ' Only a status of 1 saves a file. Any other status ends quietly with no message.
                ' An empty Rows collection throws here, which lands in the Catch below.
                If dsResults.Tables("RESPONSE").Rows(0).Item("ResponseStatus") = 1 Then
                    ' ObjectData carries the file as a Base64 string, which is turned back into a
                    ' BeltaDorFile holding its own name and content.
                    Dim df As BeltaDorFile = Functions.DeserializeFromBase64(CStr(dsResults.Tables("RESPONSE").Rows(0).Item("ObjectData")))
                    ' The folder is per station, for example host ST1 on port 19336 gives
                    ' Files\ST1_19336\ under the application folder. ClearAllCachedData and
                    ' ClearRemoteCache delete folders built the same way.
                    Dim backupDir As String = AppDomain.CurrentDomain.BaseDirectory & "Files\" & system.HostName & "_" & system.ListenPort & "\"
                    Dim backupRoot As String = IO.Path.GetFullPath(backupDir)
                    Dim backupPath As String = IO.Path.GetFullPath(IO.Path.Combine(backupRoot, df.Name))
                    ' backupRoot ends with a separator, so the prefix test needs the whole folder
                    ' name. A name like ..\x.zip resolves to Files\x.zip, which fails the prefix.
                    ' An empty name resolves to the root itself, which fails the length test. Both
                    ' throw, and the Catch reports the message.
                    If Not backupPath.StartsWith(backupRoot, StringComparison.OrdinalIgnoreCase) OrElse backupPath.Length = backupRoot.Length Then
                        Throw New IOException("Backup file name '" & df.Name & "' does not resolve to a file inside '" & backupRoot & "'.")
                    End If
                    df.Save(backupPath)
                End If
            Catch ex As Exception
                MsgBox("Failed to get backup zip file: " & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Backup Failure")
            End Try
            ' The flag is cleared whether the download worked or failed, so a second GetBackups
            ' run skips this panel.
            dock.isSelected = False
            ' The menu is changed on the UI thread because this method runs on a worker thread.
            ' RemoveByKey does nothing when no item named Backup exists.
            dock.BeginInvoke(
                New MethodInvoker(
                    Sub()
                        dock.MainMenu.Items.RemoveByKey("Backup")
                    End Sub
                )
            )
        End If
    End Sub

    ''' <summary>
    ''' The outer Task.Run keeps the UI thread responsive while it waits. Inside it, one task per
    ''' panel runs BackupPanel, so the downloads run at the same time.
    ''' </summary>
    Private Sub GetBackups()
        Task.Run(
            Sub()
                Dim tasks As New List(Of Task)
                For Each panel As SystemDockPanel In DockPanel.Controls
                    Dim t As New Task(
                        Sub()
                            BackupPanel(panel)
                        End Sub
                    )
                    tasks.Add(t)
                    ' Creating a Task and then calling Start schedules it on the thread pool.
                    ' Until that call the task would never run, and WaitAll would block forever.
                    t.Start()
                Next
                ' This blocks the worker thread, not the UI thread, until every panel task
                ' finishes. If any task throws, WaitAll throws an AggregateException and the toast
                ' below is not shown.
                Task.WaitAll(tasks.ToArray)
                ' BeginInvoke on the form moves the toast creation onto the UI thread.
                BeginInvoke(
                    New MethodInvoker(
                        Sub()
                            Dim ToastNotification As New ToastNotification(Me, "Backups Completed!")
                            ToastManager.AddToast(ToastNotification)
                        End Sub
                    )
                )
            End Sub
        )
    End Sub

    ''' <summary>
    ''' The single-station route opens BackupForm as an MDI child instead of calling BackupPanel
    ''' directly.
    ''' </summary>
    Private Sub GetBackup(sender As Object, e As EventArgs)
        Dim s As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Analytics.Instance.[Event]("System Backup")
        Dim backupForm As New BackupForm With {
            .MdiParent = Me
        }
        backupForm.DisplayForm(s)
    End Sub

    Private Sub OpenScreenStream(sender As Object, e As EventArgs)
        Dim s As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Analytics.Instance.Form("Live View")
        Dim formScreen As New LiveScreen
        formScreen.text = "Live View - " & s.Display & " - (" & s.SerialNumber & "), " & s.HostName & ":" & s.ListenPort
        formScreen.MdiParent = Me
        Try
            ' Connection failures from DisplayForm are caught. The full exception text, including
            ' the stack trace, is shown in the message box.
            formScreen.DisplayForm(s)
        Catch ex As Exception
            MsgBox("Open Live View for '" & s.Display & "' Failed" & vbNewLine & ex.ToString, MsgBoxStyle.Exclamation, "Connection Failed")
        End Try
    End Sub

    ''' <summary>
    ''' The station is removed from the neighborhood's Systems list before the Try. Failures in the
    ''' UI cleanup below are ignored, so the station stays out of the list even if its panel or
    ''' menus remain.
    ''' </summary>
    Private Sub RemoveFromDashboard(sender As Object, e As EventArgs)
        Dim s As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems.Remove(s)
        Try
            ' The match uses Is, so only the same BeltadorSystem instance matches. A different
            ' object with the same data is not found and nothing is removed.
            Dim dock = DockPanel.Controls.Cast(Of SystemDockPanel)().FirstOrDefault(Function(d) d.system Is s)
            If dock IsNot Nothing Then
                DockPanel.Controls.Remove(dock)
                ' Removing a control from its parent does not dispose it, so Dispose is called
                ' explicitly to release the panel.
                dock.Dispose()
                ' Called after the removal so that the remaining panels fill the gap.
                ArrangeSystemPanels()
                SystemMenuItems(s).ForEach(Sub(m) GroupingsToolStripMenuItem.DropDownItems.Remove(m))
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RemoveFromGroup(sender As Object, e As EventArgs)
        Dim s As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        ' menuGroup is the station's own submenu, the item that owns the clicked Remove entry. Its
        ' Tag is the same station.
        Dim menuGroup = DirectCast(DirectCast(sender, ToolStripMenuItem).OwnerItem, ToolStripMenuItem)
        ' The walk goes backwards to the nearest group header above the item. It stops at index 2
        ' because ReplaceMenus and LoadConfiguration always put the Add Grouping and Xxx items at
        ' indices 0 and 1.
        For i = GroupingsToolStripMenuItem.DropDownItems.IndexOf(menuGroup) To 2 Step -1
            If TypeOf GroupingsToolStripMenuItem.DropDownItems(i).Tag Is BeltadorSystemGroup Then
                CType(GroupingsToolStripMenuItem.DropDownItems(i).Tag, BeltadorSystemGroup).Systems.Remove(s)
                ' The station's submenu is taken out of the group it was listed under.
                CType(menuGroup.OwnerItem, ToolStripMenuItem).DropDownItems.Remove(menuGroup)
                ' If a top-level Groupings item already has this station as its Tag, the station
                ' is still shown elsewhere, so the method stops there.
                For j = 0 To GroupingsToolStripMenuItem.DropDownItems.Count - 1
                    If GroupingsToolStripMenuItem.DropDownItems(j).Tag Is menuGroup.Tag Then Exit Sub
                Next
                ' Otherwise the station moves to the top level as ungrouped. Its Remove From This
                ' Grouping entry is swapped for the dashboard removal entry.
                GroupingsToolStripMenuItem.DropDownItems.Add(menuGroup)
                For k As Integer = 0 To menuGroup.DropDownItems.Count - 1
                    ' ToUpper makes this text comparison case-insensitive.
                    If menuGroup.DropDownItems(k).Text.ToUpper = "REMOVE FROM THIS GROUPING" Then
                        menuGroup.DropDownItems.RemoveAt(k)
                        AddRemoveFromDashboard(menuGroup)
                        Exit Sub
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub AddSystemToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManualEntryToolStripMenuItem.Click
        Dim sys As New BeltadorSystem
        Dim result As Object
        With sys
            ' The suffix is the first three digits of the absolute hash of the current time. For
            ' example, a hash of -123456789 becomes 123456789 and then "New System 123".
            .Display = "New System " & Math.Abs(Now.GetHashCode()).ToString().Substring(0, 3)
            ' The tick count gives a serial that differs on each click, and the host name reuses
            ' it, for example S638000000000000000.
            .SerialNumber = Now.Ticks.ToString()
            .HostName = "S" & .SerialNumber
            .IP = ""
            .ListenPort = "19336"
            .SystemType = "Refrigerant Charger"
            .GUID = Guid.NewGuid().ToString()
            .Generation = BeltadorSystem.SystemGeneration.Beltador_ThreeZero
        End With
        result = EditSystem(sys)
        ' result is a boxed Boolean from EditSystem, so Not is evaluated late-bound. When it is
        ' False the method returns before anything is added.
        If Not result OrElse sys Is Nothing Then Exit Sub
        If result Then
            Analytics.Instance.[Event]("System Added", "Name", sys.HostName)
            ' The edited DataRow is rebuilt into the class for the chosen generation.
            ' Beltador_TwoFive gets the legacy type, and every other generation gets a
            ' BeltadorSystem built with True.
            Select Case sys.Generation
                Case BeltadorSystem.SystemGeneration.Beltador_TwoFive
                    sys = New BeltadorSystem_Legacy_2_5(sys.DataRow)
                Case Else
                    sys = New BeltadorSystem(sys.DataRow, True)
            End Select
        End If
        AddUngroupedStations()
        AddSystemPanel(sys)
        ' The handler is attached after AddSystemPanel, the same order
        ' LoadConfigurationFileToolStripMenuItem_Click uses.
        AddHandler sys.PropertyChanged, AddressOf CheckTablesDone
        Dim ToastNotification As New ToastNotification(Me, "System added!")
        ToastNotification.SetType(NotificationType.Informative)
        ToastManager.AddToast(ToastNotification)
    End Sub

    Private Sub HideThisWindowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HideThisWindowToolStripMenuItem.Click
        Me.Hide()
    End Sub

    Private Sub CloseThisWindowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseThisWindowToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Analytics.Instance.[Event]("Menu: Exit")
        ' Application.Exit closes with CloseReason.ApplicationExitCall, so the FormClosing handler
        ' does not cancel it.
        Application.Exit()
    End Sub

    Private Sub OpenDocumentationForStation(sender As Object, e As EventArgs)
        Analytics.Instance.Form("Documentation")
        Dim s As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Dim docForm As New Documentation With {
            .MdiParent = Me
        }
        docForm.DisplayForm(s)
        Analytics.Instance.Form("Documentation")
    End Sub

    Friend Function EditSystem(sys As BeltadorSystem) As Object
        Dim f As New SystemForm
        f.DisplayDialog(sys)
        ' The result is True unless sys is Nothing or Display is the very same string object as
        ' the literal "Nothing". IsNot compares references, not text.
        Return sys IsNot Nothing AndAlso sys.Display IsNot "Nothing"
    End Function

    Private Sub SystemEditAccepted(sender As Object, dr As DataRow)
        MsgBox("Handle System Edit")
    End Sub

    Private Sub DorviRio_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user is cancelled and turned into a hide. Closes for other reasons,
        ' such as Application.Exit, go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            ' The tray menu item tagged with this form is relabelled to "Show '<title>'" so the
            ' user can bring the window back.
            For Each Item As MenuItem In myShowHideMenu.MenuItems
                If Item.Tag Is Me Then
                    Item.Text = "Show '" & Me.Text & "'"
                    Me.Hide()
                End If
            Next
            NotifyUser()
        End If
    End Sub


    Private Sub AddUnGroupedSystemMenu(sys As BeltadorSystem)
        Dim tmenu As ToolStripMenuItem
        ' The systems dictionary caches one menu item per station. A cached item is reused, so
        ' OnlineStateChanged is subscribed and the dropdowns are built only once per station.
        If systems.ContainsKey(sys) Then
            tmenu = systems(sys)
        Else
            tmenu = New ToolStripMenuItem()
            tmenu.ImageScaling = ToolStripItemImageScaling.None
            ' The leading spaces indent the station name under the group headers in the Groupings
            ' menu.
            tmenu.Text = "    " & sys.Display
            tmenu.Image = imgBroadcast
            AddHandler sys.OnlineStateChanged, AddressOf UpdateSystemState
            tmenu.Tag = sys
            systems.Add(sys, tmenu)
            AddSystemDropdowns(tmenu, False)
        End If
        ' This runs for both new and cached items, and puts the item directly under Groupings.
        GroupingsToolStripMenuItem.DropDownItems.Add(tmenu)
    End Sub

    Private Sub mnuShiftConfiguration_Click(sender As Object, e As EventArgs) Handles mnuShiftConfiguration.Click
        Dim f As New ShiftForm
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub mnuRecipeToOutput_Click(sender As Object, e As EventArgs) Handles mnuRecipeToOutput.Click
        Dim f As New RecipeToOutputForm
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub mnuProcesses_Click(sender As Object, e As EventArgs) Handles mnuProcesses.Click
        Dim f As New ProcessForm
        Analytics.Instance.Form("Processes")
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub StationMonitorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StationMonitorToolStripMenuItem.Click
        Analytics.Instance.Form("Station Monitor")
        ' When AutoCacheData is False, the output data of every online station is cached before
        ' the monitor opens. Boolean.Parse accepts only True or False text and throws on anything
        ' else, outside the Try below.
        If Not Boolean.Parse(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("AutoCacheData").Value.ToString()) Then
            For Each system As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems
                If system.Online Then
                    system.CacheOutputData()
                End If
            Next
        End If
        Try
            Dim w As New SystemMonitor
            w.Show()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub mnuDashboardEnvironment_Click(sender As Object, e As EventArgs) Handles mnuDashboardEnvironment.Click
        Analytics.Instance.Form("Environment")
        Dim f As New DashboardEnvironment
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub SPCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SPCToolStripMenuItem.Click
        Analytics.Instance.[Event]("Capability Analysis")
        Dim f As New ProcessEvaluation
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub mnuUnitTrace_Click(sender As Object, e As EventArgs) Handles mnuUnitTrace.Click
        Analytics.Instance.Form("Unit Trace")
        Dim f As New UnitTrace
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub mnuRecipeReconciliation_Click(sender As Object, e As EventArgs) Handles mnuRecipeReconciliation.Click
        Analytics.Instance.Form("Recipe Reconciliation")
        Dim f As New RecipeReconciliation
        f.MdiParent = Me
        f.Show()
    End Sub

    Private Sub OpenImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenImageToolStripMenuItem.Click
        Dim img As Image = Nothing
        Dim opd As New OpenFileDialog
        opd.Multiselect = False
        ' The filter lists the extensions of every installed image decoder, for example
        ' Images|*.BMP;*.DIB;*.RLE;*.JPG;...|All Files|*.*.
        Dim s = String.Join(";", Imaging.ImageCodecInfo.GetImageDecoders.Select(Function(ici) ici.FilenameExtension))
        opd.Filter = String.Format("Images|{0}|All Files|*.*", s)
        If opd.ShowDialog() = DialogResult.OK Then
            Try
                ' Image.FromFile keeps the file locked until the image is disposed.
                img = Image.FromFile(opd.FileName)
                Dim frm As New PrintImage
                frm.MdiParent = Me
                frm.DisplayForm(img)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub FlowmetersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FlowmetersToolStripMenuItem.Click
        Dim flow As New FlowmeterStats(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems)
        flow.MdiParent = Me
        flow.Show()
    End Sub

    Private Sub SystemsToolStripMenuItem_DropDownOpening(sender As Object, e As EventArgs) Handles SystemsToolStripMenuItem.DropDownOpening
        ' The Systems menu is rebuilt each time it opens, so it shows the current list of
        ' stations.
        UpdateSystems()
    End Sub

    Private Sub RegionTestToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegionTestToolStripMenuItem.Click
        Dim r As New RegionTest
        r.MdiParent = Me
        r.Show()
    End Sub

    ''' <summary>
    ''' Each panel gets a new context menu, and the Groupings menu is then rebuilt from scratch.
    ''' This is what refreshes every station's menus after the station list or its groups change.
    ''' </summary>
    Public Sub ReplaceMenus()
        For Each dock As SystemDockPanel In DockPanel.Controls
            Dim system = dock.system
            Dim menu As New ContextMenuStrip
            ' The dropdown builders need a ToolStripMenuItem parent. The temporary item collects
            ' the station's entries and is then thrown away.
            Dim mnu As New ToolStripMenuItem("temp")
            menu.Tag = system
            mnu.Tag = system
            AddSystemDropdowns(mnu, False)
            ' The items are copied to an array first. Adding an item to another collection removes
            ' it from mnu.DropDownItems, which would change the collection while it was being
            ' read.
            Dim arr(mnu.DropDownItems.Count - 1) As ToolStripItem
            mnu.DropDownItems.CopyTo(arr, 0)
            For tm = 0 To arr.Count - 1
                menu.Items.Add(arr(tm))
            Next
            dock.MainMenu = menu
            dock.ContextMenuStrip = menu
            dock.Tag = GenerateMultiMenu()
        Next
        ' The caches are cleared so AddSystemAndGroupMenuItems creates new items. Groupings is
        ' reset to its two fixed entries at indices 0 and 1, which RemoveFromGroup depends on.
        systems.Clear()
        groups.Clear()
        GroupingsToolStripMenuItem.DropDownItems.Clear()
        GroupingsToolStripMenuItem.DropDownItems.AddRange({AddGroupingToolStripMenuItem, XxxToolStripMenuItem})
        mnuUnGrouped = Nothing
        AddSystemAndGroupMenuItems()
    End Sub

    Private Sub ClearAllCachedDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllCachedDataToolStripMenuItem.Click
        Analytics.Instance.[Event]("Delete Cache")
        ' Only stations that have a Groupings menu item in the systems dictionary are covered.
        ' Delete(True) removes each folder with all of its contents.
        For Each sys In systems.Keys
            Dim di As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory & "Files\" & sys.HostName.Trim() & "_" & sys.ListenPort)
            If di.Exists Then
                di.Delete(True)
            End If
        Next
        Dim ToastNotification As New ToastNotification(Me, "Caches deleted!")
        ToastNotification.SetType(NotificationType.Informative)
        ToastManager.AddToast(ToastNotification)
    End Sub

    ''' <summary>
    ''' Deletes only this station's local folder under Files, the same folder BackupPanel writes to.
    ''' </summary>
    Private Sub ClearRemoteCache(sys As BeltadorSystem)
        Analytics.Instance.[Event]("Delete Cache")
        Dim di As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory & "Files\" & sys.HostName.Trim() & "_" & sys.ListenPort)
        If di.Exists Then
            di.Delete(True)
        End If
        Dim ToastNotification As New ToastNotification(Me, "Cache deleted!")
        ToastNotification.SetType(NotificationType.Informative)
        ToastManager.AddToast(ToastNotification)
    End Sub

    Private Sub LoadConfigurationFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadConfigurationFileToolStripMenuItem.Click
        Dim dlg As New FolderBrowserDialog()
        Analytics.Instance.Form("Load Configuration")
        If dlg.ShowDialog() = DialogResult.OK AndAlso Not String.IsNullOrWhiteSpace(dlg.SelectedPath) Then
            ' The separator is appended so that ReloadNeighborhood receives a folder path ending
            ' in a slash.
            Dim directory As String = dlg.SelectedPath & "/"
            ' The old panels and group menus are cleared before the reload. The menus are then
            ' rebuilt from the new neighborhood, and a panel with its PropertyChanged handler is
            ' added for each station.
            DockPanel.Controls.Clear()
            GroupingsToolStripMenuItem.DropDownItems.Clear()
            GroupingsToolStripMenuItem.DropDownItems.AddRange({AddGroupingToolStripMenuItem, XxxToolStripMenuItem})
            mnuUnGrouped = Nothing
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().ReloadNeighborhood(directory)
            AddSystemAndGroupMenuItems()
            For Each item As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems
                AddHandler item.PropertyChanged, AddressOf Me.CheckTablesDone
                AddSystemPanel(item)
            Next
            dlg.Dispose()
        End If
    End Sub
End Class
