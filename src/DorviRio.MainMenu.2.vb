' Menu handlers for the main MDI form. They open tool windows as MDI children, log analytics, and
' add, reload or clear systems. A new system, typed in by hand or taken from an auto-discovery
' beacon, goes through EditSystem and is then registered with AddUngroupedStations, AddSystemPanel
' and a CheckTablesDone PropertyChanged handler, and a toast confirms it. The systems dictionary
' maps each system to its menu item; AddUnGroupedSystemMenu, ReplaceMenus and cache clearing all
' share it. When the user closes the window, the close is cancelled so the form stays alive.
Imports System.ComponentModel
Imports System.IO
Imports BeltadorAnalytics
Imports BeltadorAutoDiscovery
Imports BeltadorComponents.Toasts
Imports DorviRio.Controls
Imports BeltadorHybridUI
Imports BeltadorNeighborhood

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

#Region "Main Menu"

#Region "File Menu"

    Private Sub AddSystemToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ManualEntryToolStripMenuItem.Click

      ' creates a new system
      Dim sys As New BeltadorSystem
      Dim OK As Object

      With sys
        ' The default name takes the first three digits of the absolute hash of the current time,
        ' so repeated adds usually get different names.
        .Display = "New System " & System.Math.Abs((Now.GetHashCode())).ToString.Substring(0, 3)
        ' The serial is the current tick count, and the host name is "S" plus that serial, so a
        ' tick value of 638000000000000000 gives host "S638000000000000000".
        .SerialNumber = Now.Ticks.ToString
        .HostName = "S" & .SerialNumber
        .IP = ""
        .ListenPort = "19336"
        .SystemType = "Refrigerant Charger"
        .GUID = Guid.NewGuid.ToString
        .Generation = BeltadorSystem.SystemGeneration.Beltador_ThreeZero
      End With

      ' EditSystem is declared without a return type, so OK holds a boxed Boolean and is converted
      ' with CBool below.
      OK = EditSystem(sys)

      ' Returns without adding anything when the edit dialog was cancelled.
      If CBool(Not OK) OrElse sys Is Nothing Then 'ignore notification
        Return
      End If

      If CBool(OK) Then
        Analytics.Instance.Event("System Added", "Name", sys.HostName)
        'need to recast the system to it's proper type
        Select Case sys.Generation
          Case BeltadorSystem.SystemGeneration.Beltador_TwoFive
            sys = New BeltadorSystem_Legacy_2_5(sys.DataRow)
          Case Else
            sys = New BeltadorSystem(sys.DataRow, True)
        End Select
      End If

      ' Registration order: ungrouped stations first, then the dock panel, then the
      ' property-change hook that lets CheckTablesDone react to this system.
      AddUngroupedStations()
      AddSystemPanel(sys)
      AddHandler sys.PropertyChanged, New PropertyChangedEventHandler(AddressOf CheckTablesDone)
      Dim toast As New ToastNotification(Me, "System added!")
      toast.SetType(BeltadorComponents.Toasts.NotificationType.Informative)
      BeltadorComponents.Toasts.ToastManager.AddToast(toast)
    End Sub

    Private Sub HideThisWindowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideThisWindowToolStripMenuItem.Click
      Me.Hide()
    End Sub

    Private Sub CloseThisWindowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseThisWindowToolStripMenuItem.Click
      Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
      Analytics.Instance.Event("Menu: Exit")
      Application.Exit()
    End Sub

    Private Async Sub OpenSecurityForStation(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub OpenDocumentationForStation(ByVal sender As Object, ByVal e As System.EventArgs)
      Analytics.Instance.Form("Documentation")
      ' The clicked item's Tag must hold a BeltadorSystem, as set when the station menus are
      ' built.
      Dim sys As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
      ' Documentation opens as an MDI child and is given the system from the clicked item.
      Dim frm As New Documentation
      frm.MdiParent = Me
      frm.DisplayForm(sys)
      Analytics.Instance.Form("Documentation")
    End Sub
#End Region

    ''' <summary>
    ''' Create a system edit form to edit a system manually
    ''' </summary>
    ''' <param name="sys"></param>
    ''' <returns>False if canceled, True if saved</returns>
    Friend Function EditSystem(ByVal sys As BeltadorSystem)
      ' Cancel is detected from sys after the modal dialog closes, by comparing Display against
      ' the "Nothing" literal by reference. The result is returned as Object, so callers convert
      ' it with CBool.
      Dim frm As New SystemForm
      frm.DisplayDialog(sys)
      Return Not sys Is Nothing AndAlso Not sys.Display Is "Nothing"
    End Function


#End Region

#Region "File Handling"

    Private Sub SystemEditAccepted(ByVal sender As Object, ByVal dr As DataRow)
      MsgBox("Handle System Edit")
    End Sub

    Private Sub AddUnGroupedSystemMenu(ByVal sys As BeltadorSystem)
      ' Each system keeps one menu item in the systems dictionary, so a repeat call reuses it and
      ' does not attach UpdateSystemState a second time.
      Dim Sysmenu As ToolStripMenuItem
      If systems.ContainsKey(sys) Then
        Sysmenu = systems(sys)
      Else
        Sysmenu = New ToolStripMenuItem
        Sysmenu.ImageScaling = ToolStripItemImageScaling.None
        Sysmenu.Text = "    " & sys.Display
        Sysmenu.Image = imgBroadcast

        AddHandler sys.OnlineStateChanged, AddressOf UpdateSystemState
        ' The Tag carries the system so that handlers on this item and its dropdowns can find it.
        Sysmenu.Tag = sys
        systems.Add(sys, Sysmenu)
        AddSystemDropdowns(Sysmenu, False)
      End If
      ' Runs for both new and reused items. Adding a ToolStripItem to another collection removes
      ' it from its previous owner, so a reused item moves here rather than being duplicated.
      GroupingsToolStripMenuItem.DropDownItems.Add(Sysmenu)
    End Sub

#End Region

#Region "View"

#Region "Addl Views"




    Private Sub mnuShiftConfiguration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShiftConfiguration.Click
      ' Each View item creates a new instance of its form as an MDI child, so repeated clicks open
      ' separate windows.
      Dim frm As Form = New ShiftForm
      frm.MdiParent = Me
      frm.Show()
    End Sub

    Private Sub mnuRecipeToOutput_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecipeToOutput.Click
      Dim frm As Form = New RecipeToOutputForm
      frm.MdiParent = Me
      frm.Show()
    End Sub

    Private Sub mnuProcesses_Click(sender As Object, e As System.EventArgs) Handles mnuProcesses.Click
      Dim frm = New ProcessForm
      Analytics.Instance.Form("Processes")
      frm.MdiParent = Me
      frm.Show()
    End Sub

    Private Sub StationMonitorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StationMonitorToolStripMenuItem.Click
      Analytics.Instance.Form("Station Monitor")
      ' When AutoCacheData is False, output data is cached now for every online system before the
      ' monitor opens. Boolean.Parse throws unless the setting reads True or False.
      If Boolean.Parse(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("AutoCacheData").Value.ToString) = False Then
        For Each s In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
          Dim sys As BeltadorNeighborhood.BeltadorSystem = DirectCast(s, BeltadorNeighborhood.BeltadorSystem)
          If sys.Online Then
            sys.CacheOutputData()
          End If
        Next
      End If
      Try
        ' SystemMonitor gets no MdiParent, so it opens as a top-level window; any failure is shown
        ' with its stack trace.
        Dim sm = New BeltadorHybridUI.SystemMonitor()
        sm.Show()
      Catch ex As Exception
        MsgBox(ex.Message & vbNewLine & ex.StackTrace)
      End Try

    End Sub

    Private Sub mnuDashboardEnvironment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDashboardEnvironment.Click
      Analytics.Instance.Form("Environment")
      Dim frm As Form = New DashboardEnvironment
      frm.MdiParent = Me
      frm.Show()
    End Sub


    Private Sub SPCToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SPCToolStripMenuItem.Click
      Analytics.Instance.Event("Capability Analysis")
      Dim frm As Form = New ProcessEvaluation
      frm.MdiParent = Me
      frm.Show()
    End Sub

    Private Sub mnuUnitTrace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUnitTrace.Click
      Analytics.Instance.Form("Unit Trace")
      Dim frm As Form = New UnitTrace
      frm.MdiParent = Me
      frm.Show()
    End Sub

    Private Sub mnuRecipeReconciliation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecipeReconciliation.Click
      Analytics.Instance.Form("Recipe Reconciliation")
      Dim frm As Form = New RecipeReconciliation
      frm.MdiParent = Me
      frm.Show()
    End Sub

    Private Sub OpenImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenImageToolStripMenuItem.Click
      Dim img As Image = Nothing
      Dim OFD As New OpenFileDialog
      OFD.Multiselect = False

      ' Joins the extension lists of every installed GDI+ decoder with semicolons, giving a filter
      ' such as "*.BMP;*.DIB;*.JPG;...".
      Dim imageFilter As String = String.Join(";", Imaging.ImageCodecInfo.GetImageDecoders().[Select](Function(ici) ici.FilenameExtension))
      OFD.Filter = String.Format("Images|{0}|All Files|*.*", imageFilter)

      If OFD.ShowDialog = DialogResult.OK Then
        Try
          ' Unreadable or non-image files throw here and are reported in a message box.
          img = Image.FromFile(OFD.FileName)
          Dim frm = New PrintImage
          frm.MdiParent = Me
          frm.DisplayForm(img)
        Catch ex As Exception
          MsgBox(ex.Message)
        End Try

      End If

    End Sub


#End Region

#End Region

#Region "Reports"


    Private Sub FlowmetersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlowmetersToolStripMenuItem.Click
      ' The flowmeter report receives the neighborhood's full system collection, not only the
      ' systems that have menu entries.
      Dim flowForm As New FlowmeterStats(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems)
      flowForm.MdiParent = Me
      flowForm.Show()
    End Sub

#End Region


    Private Sub DorviRio_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
      ' Only a user-initiated close is intercepted; other close reasons such as Application.Exit
      ' or shutdown pass through unchanged.
      If e.CloseReason <> CloseReason.UserClosing Then
        Exit Sub
      End If
      e.Cancel = True
      ' The show/hide menu item whose Tag is this form is relabelled "Show '<title>'" and the form
      ' is hidden; NotifyUser runs whether or not a match was found.
      For Each m As MenuItem In mod_DashboardMain.myShowHideMenu.MenuItems
        If m.Tag Is Me Then
          m.Text = "Show '" & Me.Text & "'"
          Me.Hide()
        End If
      Next
      mod_DashboardMain.NotifyUser()
    End Sub

#Region "Updates"

    Private Sub SystemsToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles SystemsToolStripMenuItem.DropDownOpening
      ' The system list is refreshed each time the dropdown opens, so it reflects the current
      ' state.
      UpdateSystems()
    End Sub

#End Region

#Region "Test Functions"

    Private Sub RegionTestToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegionTestToolStripMenuItem.Click
      Dim frm As New RegionTest
      frm.MdiParent = Me
      frm.Show()
    End Sub

#End Region

#Region "Menu Management"

    Public Sub ReplaceMenus()

      ' Every control in DockPanel must be a SystemDockPanel, or the loop variable cast throws.
      For Each panel As SystemDockPanel In DockPanel.Controls
        Dim sys As BeltadorSystem = panel.system
        Dim nmenu = New ContextMenuStrip
        Dim multimenu = New ToolStripMenuItem("temp")

        nmenu.Tag = sys

        multimenu.Tag = sys

        ' AddSystemDropdowns fills a throwaway "temp" item, whose dropdown items are then moved
        ' into the panel's context menu.
        AddSystemDropdowns(multimenu, False)

        ' The items are copied to an array first because adding an item to nmenu removes it from
        ' multimenu. Walking the live collection would skip items as it shrinks. The array bound
        ' Count - 1 gives exactly Count slots.
        Dim v As ToolStripItem() = New ToolStripItem(multimenu.DropDownItems.Count - 1) {}
        multimenu.DropDownItems.CopyTo(v, 0)
        For index As Integer = 0 To v.Count - 1
          nmenu.Items.Add(v(index))
        Next
        panel.MainMenu = nmenu
        panel.ContextMenuStrip = nmenu

        panel.Tag = GenerateMultiMenu()
      Next
      ' After all panels have new menus, the dictionary and the group menus are cleared and
      ' rebuilt from scratch.
      systems.Clear()
      GroupingsToolStripMenuItem.DropDownItems.Clear()
      mnuUnGrouped.DropDownItems.Clear()
      AddSystemAndGroupMenuItems()
    End Sub

#End Region

    Private Sub ClearAllCachedDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllCachedDataToolStripMenuItem.Click
      BeltadorAnalytics.Analytics.Instance.Event("Delete Cache")
      ' Only systems in the systems dictionary are covered. The folder is Files\<trimmed
      ' host>_<port> under the app base directory; for example, host "S123" on port 19336 gives
      ' Files\S123_19336, which is deleted recursively.
      For Each sys As BeltadorSystem In systems.Keys
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory & "Files\" & sys.HostName.Trim & "_" & sys.ListenPort)
        If dir.Exists Then
          dir.Delete(True)
        End If
      Next
      Dim toast As New ToastNotification(Me, "Caches deleted!")
      toast.SetType(BeltadorComponents.Toasts.NotificationType.Informative)
      BeltadorComponents.Toasts.ToastManager.AddToast(toast)
    End Sub

    Private Sub LoadConfigurationFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadConfigurationFileToolStripMenuItem.Click
      Dim dialog As New FolderBrowserDialog
      Analytics.Instance.Form("Load Configuration")
      Dim result = dialog.ShowDialog()
      If CBool(result = DialogResult.OK) AndAlso Not String.IsNullOrWhiteSpace(dialog.SelectedPath) Then
        ' A slash is appended so ReloadNeighborhood receives a folder path. Panels and group menus
        ' are cleared before the reload so no entries from the old configuration remain.
        Dim path As String = dialog.SelectedPath & "/"
        DockPanel.Controls.Clear()
        GroupingsToolStripMenuItem.DropDownItems.Clear()
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.ReloadNeighborhood(path)
        AddSystemAndGroupMenuItems()
        For Each sys As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
          AddHandler sys.PropertyChanged, AddressOf CheckTablesDone
          AddSystemPanel(sys)
        Next
        dialog.Dispose()
      End If
    End Sub

    ''' <summary>
    ''' Initiates an autodiscover of systems on the network
    ''' </summary>
    Private Sub AutoDiscoveryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutoDiscoveryToolStripMenuItem.Click
      BeltadorAnalytics.Analytics.Instance.Event("Auto Discovery")
      Dim frm As New ProbeForm
      ' SelectBeacon returns Nothing when the probe is exited or finds nothing.
      Dim beacon As BeaconLocation = frm.SelectBeacon()
      If beacon IsNot Nothing Then
        'create a new system for each beacon
        Dim sys As New BeltadorSystem
        ' The beacon's data string serves as both display name and serial, and its endpoint
        ' supplies the IP address and port.
        sys.Display = beacon.Data
        sys.SerialNumber = beacon.Data
        sys.HostName = ""
        sys.IP = beacon.Address.Address.ToString
        sys.ListenPort = beacon.Address.Port
        sys.SystemType = "Refrigerant Charger"
        sys.GUID = Guid.NewGuid.ToString
        sys.Generation = BeltadorSystem.SystemGeneration.Beltador_ThreeZero

        ' Unlike the manual path, the edited system is registered as it is, without being rebuilt
        ' from its DataRow.
        If CBool(Not EditSystem(sys)) OrElse sys Is Nothing Then 'ignore notification
          Return
        Else
          AddUngroupedStations()
          AddSystemPanel(sys)
          AddHandler sys.PropertyChanged, New PropertyChangedEventHandler(AddressOf CheckTablesDone)
          Dim toast As New ToastNotification(Me, "System added!")
          toast.SetType(BeltadorComponents.Toasts.NotificationType.Informative)
          BeltadorComponents.Toasts.ToastManager.AddToast(toast)

        End If
      Else
        MsgBox("Autodiscover was exited or not able to locate any systems on the current network.")
      End If
    End Sub

#Region "Resize"
    Private Sub DorviRio_Resize(sender As Object, e As EventArgs) Handles Me.Resize
      If CenterPanel Is Nothing Then Return
      ' The panel is half the form's width and two thirds of its height, and its top sits at one
      ' sixth of the height so it is vertically centred. A 1200x900 form gives a 600x600 panel at
      ' y 150, with x at twice the dock width.
      CenterPanel.Size = New Size(Me.Width / 2, 2 * Me.Height / 3)
      CenterPanel.Location = New Point(DockPanel.Width * 2, Me.Height / 6)
      CenterPanel.Resized(Me.Size)
    End Sub
#End Region

    Private Sub DorviRio_MdiChildActivate(sender As Object, e As EventArgs) Handles Me.MdiChildActivate
      ' Shown only when a dock is selected and no MDI child remains. A single child that is
      ' disposing or already disposed counts as none, because this event also fires while the last
      ' child closes. DisableCenterPanel is always the inverse of the panel's visibility.
      CenterPanel.Visible = Not CenterPanel.SelectedDock Is Nothing AndAlso (MdiChildren.Length = 0 OrElse (MdiChildren.Length = 1 AndAlso (MdiChildren(0).Disposing Or MdiChildren(0).IsDisposed)))
      If CenterPanel.Visible Then
        DisableCenterPanel = False
      Else
        DisableCenterPanel = True
      End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      ' The components container is disposed only on an explicit dispose, and the base Dispose
      ' runs in Finally even if that throws.
      Try
        If disposing AndAlso components IsNot Nothing Then
          components.Dispose()
        End If
      Finally
        MyBase.Dispose(disposing)
      End Try
    End Sub
  End Class
