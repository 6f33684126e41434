Imports BeltadorNeighborhood
Imports System.Data.SqlClient
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports BeltadorAdministration.AdministrationManager
Imports BeltadorAnalytics
Imports BeltadorClient.BeltadorClient
Imports BeltadorCommandLine
Imports BeltadorComponents
Imports BeltadorComponents.FormPanel
Imports BeltadorData
Imports DorviRio.ControlPanels
Imports DorviRio.Controls
Imports BeltadorEnvironment
Imports BeltadorGlobal
Imports BeltadorGraphics
Imports BeltadorHMI.DesignForm

Imports BeltadorHMI.BeltadorPainterUI.SavedInputEntry
Imports BeltadorHMI.HMIConfig
Imports BeltadorHMI.HMISymbol
Imports BeltadorHMI.SerialEntry
Imports BeltadorHMI.VariableEntry
Imports BeltadorNeighborhood.NeighborhoodManager



Imports BeltadorNotification
Imports BeltadorMessaging

Imports BeltadorPLC.PLCProperty
Imports BeltadorPLC.PLCRegister
Imports BeltadorSecurity

Imports System.IO
Imports BeltadorHybridUI
Imports BeltadorTag.TagManager



Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the dos prompt window using the existing dos window class and maps the launch point from the system passed in. This is 
    ''' mapped to the system the user right clicked on.
    ''' </summary>
    Private Async Sub OpenCommandPrompt(sender As Object, e As EventArgs)

        Dim system As BeltadorSystem

        ' The menu item's Tag must hold the BeltadorSystem the user right clicked on, or the cast
        ' throws.
        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' Nothing is logged or opened unless the permission check passes.
        If Await CheckSecurity(system, "CanOpenCommandPrompt", Me) Then

            Analytics.Instance.Form("Command Prompt")

            Dim DOSPrompt As CommandLineForm = New CommandLineForm

            ' The parent is set before DisplayForm so the prompt opens as a child window of this
            ' form.
            DOSPrompt.MdiParent = Me
            DOSPrompt.DisplayForm(system.IP, system.ListenPort)

        End If

    End Sub

    ''' <summary>
    ''' Opens the file explorer window, displays it as an MDI child. Gets the corresponding system based on the open menu item that the user selects. 
    ''' </summary>
    Private Async Sub OpenFileExplorer(sender As Object, e As EventArgs)

        Dim system As BeltadorSystem

        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        If Await CheckSecurity(system, "CanOpenRemoteFileBrowser", Me) Then

            Analytics.Instance.Form("File Browser")

            Dim explorer As New RemoteFileBrowser
            explorer.MdiParent = Me
            explorer.DisplayForm(system)

        End If

    End Sub


    ''' <summary>
    ''' Pulls up the security config screen and titles it with the system of the station that was right clicked on.
    ''' </summary>
    Private Async Sub OpenSecurityForStation(sender As Object, e As EventArgs)

        Dim system As BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' One security form instance is kept and reused, created only on first use.
        If SecurityConfigForm Is Nothing Then

            SecurityConfigForm = New SecurityConfigForm

        End If

        ' This runs before the permission check, so the warning shows even to users who lack the
        ' right. It also stops a second station from retitling a form that is already open.
        If SecurityConfigForm.Visible Then

            MsgBox("You can not have multiple security config forms open at once. Please save and close the current config form and try again.")
            Exit Sub

        End If

        SecurityConfigForm.MdiParent = Me   'children will show in existing mdi child window (Dashboard)

        If Await CheckSecurity(system, "OpenSecurityForm", Me) Then

            SecurityConfigForm.Text = "Security Config Form Connected To: " & system.Display

            ' Changes made against a cached security database will not persist. Answering No
            ' leaves the form hidden and records no usage.
            If SecurityManager.getInstance().GetIsUsingCached() Then

                Dim result = MsgBox("The current instance of Security is using a cached security database, any changes will not persist once the proper security database connection can be established." & vbCrLf & "Would you like to conintue loading the security form?", MsgBoxStyle.YesNo)

                If result = MsgBoxResult.No Then

                    Exit Sub

                End If

            End If

            ' Usage is recorded only once the form is actually going to be shown.
            Analytics.Instance.Form("Security")

            SecurityConfigForm.Show()

        End If

    End Sub


End Class
