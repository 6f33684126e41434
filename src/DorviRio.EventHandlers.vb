' Handles the main form's menu, resize and MDI-activation events. Auto-discovery runs a probe
' dialog, turns the chosen beacon into a new system record, lets the user edit it, then registers
' it on the form. Resize and child activation keep the center panel placed and shown only when no
' other MDI child is open, with DisableCenterPanel set to the opposite of its visibility.
Imports BeltadorAnalytics
Imports BeltadorAutoDiscovery
Imports BeltadorNeighborhood

Partial Public Class DorviRio

#Region "Event Handlers"

    Private Sub AutoDiscoveryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutoDiscoveryToolStripMenuItem.Click
        Analytics.Instance.[Event]("Auto Discovery")
        Dim probe As New ProbeForm()
        ' Nothing here means the probe was exited or found no beacon, and the message box at the
        ' end covers both cases.
        Dim bl As BeaconLocation = probe.SelectBeacon
        If bl IsNot Nothing Then
            Dim dsys As New BeltadorSystem
            dsys.Display = bl.Data
            dsys.SerialNumber = bl.Data
            dsys.HostName = ""
            ' The system is addressed at the IP and port its beacon answered from.
            dsys.IP = bl.Address.Address.ToString
            dsys.ListenPort = bl.Address.Port
            dsys.SystemType = "Refrigerant Charger"
            With dsys
                .GUID = Guid.NewGuid().ToString
                .Generation = BeltadorSystem.SystemGeneration.Beltador_ThreeZero
            End With
            ' A rejected edit leaves the form unchanged, and only an accepted system gets a panel
            ' and a change handler.
            If (Not EditSystem(dsys)) OrElse dsys Is Nothing Then
                Exit Sub
            Else
                AddUngroupedStations()
                AddSystemPanel(dsys)
                AddHandler dsys.PropertyChanged, AddressOf CheckTablesDone
                Dim toast As New BeltadorComponents.Toasts.ToastNotification(Me, "System added!")
                toast.SetType(BeltadorComponents.Toasts.NotificationType.Informative)
                BeltadorComponents.Toasts.ToastManager.AddToast(toast)
            End If
        Else
            MsgBox("Autodiscover was exited or not able to locate any systems on the current network.")
        End If
    End Sub

    Private Sub DorviRio_Resize(sender As Object, e As EventArgs) Handles Me.Resize

#Region "Center Panel Resize"
        If Not CenterPanel Is Nothing Then

            ' A 1200x900 form gives a 600x600 panel with its top at y=150, which centers it
            ' vertically.
            CenterPanel.Size = New Size(Me.Width / 2, 2 * Me.Height / 3)
            CenterPanel.Location = New Point(DockPanel.Width * 2, Me.Height / 6)
            CenterPanel.Resized(Me.Size)
        End If
#End Region
    End Sub

    Private Sub DorviRio_MdiChildActivate(sender As Object, e As EventArgs) Handles Me.MdiChildActivate
        ' A closing child may still be listed in MdiChildren, so a single disposing child counts
        ' as none.
        CenterPanel.Visible = (CenterPanel.SelectedDock IsNot Nothing) AndAlso 'Only show this Center Panel
            ((MdiChildren.Length = 0) OrElse (MdiChildren.Length = 1 AndAlso _
                                             (MdiChildren(0).Disposing Or MdiChildren(0).IsDisposed))) 'If there are no children

        'Toggle whether changes to the Center Panel DockWeight cause it to synchronize with CenterDockWeight
        If CenterPanel.Visible Then
            DisableCenterPanel = False
        Else
            DisableCenterPanel = True
        End If
    End Sub

#End Region

End Class
