' Builds and maintains the Groupings menu of the main form. Each system group gets a header item,
' then one indented item per member system and a separator, and an "Ungrouped Systems" header
' comes last, followed by systems that belong to no group. Every item's Tag carries the group or
' system it acts on, and sub-items copy their parent's Tag so click handlers can recover the
' target by casting their own Tag. The groups and systems dictionaries map model objects to their
' menu items, which lets UpdateSystemState find the item to recolor when a system goes online or
' offline. DeleteGroup and AddUngroupedStations both depend on this layout: a separator ends every
' group block, and the ungrouped header sits after all of them.
Imports System.Threading
Imports BeltadorAnalytics
Imports BeltadorAdministration
Imports BeltadorCommunications
Imports BeltadorMessaging
Imports BeltadorData
Imports BeltadorNeighborhood
Imports BeltadorEngine3
Imports BeltadorComponents
Imports BeltadorHMI
Imports DorviRio.Controls

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' System items are added as siblings that follow their group header, not as children of it,
    ''' and four leading spaces make them look nested. The group header's own dropdown holds only
    ''' the group actions from AddGroupDropdowns.
    ''' </summary>
    Private Sub AddSystemAndGroupMenuItems()

        ' ImageScaling None keeps the icons at their native size, and AutoSize lets the item grow
        ' to fit them.
        Me.AddGroupingToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.AddGroupingToolStripMenuItem.AutoSize = True
        Me.AddSystemToolStripMenuItem.ImageScaling = ToolStripItemImageScaling.None
        Me.AddSystemToolStripMenuItem.AutoSize = True

        Me.AddGroupingToolStripMenuItem.Image = imgAdd
        Me.AddSystemToolStripMenuItem.Image = imgAdd

        For Each grp As BeltadorSystemGroup In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups

            Dim mnu As New ToolStripMenuItem
            mnu.Text = grp.GroupName
            mnu.Image = imgGroup
            ' The Tag is set before AddGroupDropdowns runs, because that method copies
            ' mnuParent.Tag into each action item.
            mnu.Tag = grp
            AddGroupDropdowns(mnu)

            groups.Add(grp, mnu)

            Me.GroupingsToolStripMenuItem.DropDownItems.Add(mnu)

            For Each sys As BeltadorSystem In grp.Systems

                Dim mnuSystem As New ToolStripMenuItem
                mnuSystem.Text = "    " & sys.Display
                mnuSystem.ImageScaling = ToolStripItemImageScaling.None
                mnuSystem.AutoSize = True
                mnuSystem.Image = imgBroadcast
                mnuSystem.Tag = sys

                ' The state-change event may be raised off the UI thread, so UpdateSystemState
                ' marshals its menu changes back to it.
                AddHandler sys.OnlineStateChanged, AddressOf UpdateSystemState

                systems.Add(sys, mnuSystem)
                AddSystemDropdowns(mnuSystem, True)

                Me.GroupingsToolStripMenuItem.DropDownItems.Add(mnuSystem)

            Next

            ' This separator marks the end of the group's block. DeleteGroup removes items from
            ' the header up to and including the first separator it reaches.
            Dim mnuSep = New ToolStripSeparator
            Me.GroupingsToolStripMenuItem.DropDownItems.Add(mnuSep)

        Next

        ' The ungrouped section is appended after every group block, so it stays at the end of the
        ' dropdown.
        AddUngroupedStations()

    End Sub

    ''' <summary>
    ''' When a system comes online, an analytics event is recorded with its display name and
    ''' assembly version. The system's menu item then gets a green or red dot, and the top-level
    ''' context-menu items of any dock panel bound to that system are re-evaluated. Any exception
    ''' ends the update silently because of the empty Catch.
    ''' </summary>
    Private Sub UpdateSystemState(sender As Object, e As OnlineStateChangedEventArgs)
        Try
            Dim sys As BeltadorSystem = DirectCast(sender, BeltadorSystem)

            If sys.Online Then
                Analytics.Instance.Event("Engine Connection", New Dictionary(Of String, String) From {{"Display", sys.Display}, {"Version", sys.AssemblyVersion}})
            End If

            Dim mnu As ToolStripMenuItem
            If systems.ContainsKey(sys) Then
                mnu = systems(sys)
                ' The UI-thread branch and the direct branch do the same work; the check only
                ' decides whether the update is queued through BeginInvoke or run in place.
                If Me.InvokeRequired Then
                    Me.BeginInvoke(Sub()
                                       If sys.Online Then
                                           CheckForMenuItemUpdates(mnu)
                                       End If

                                       mnu.Image = If(sys.Online, imgGreenDot, imgRedDot)
                                   End Sub)
                Else
                    If sys.Online Then
                        CheckForMenuItemUpdates(mnu)
                    End If

                    mnu.Image = If(sys.Online, imgGreenDot, imgRedDot)
                End If
            End If

            ' The loop variable is typed SystemDockPanel, so every control in DockPanel is
            ' expected to be one. Any other control raises a cast exception, which lands in the
            ' Catch below.
            For Each panel As SystemDockPanel In DockPanel.Controls

                If panel.system.Equals(sender) Then

                    If panel.ContextMenuStrip IsNot Nothing Then

                        For Each i As ToolStripItem In panel.ContextMenuStrip.Items

                            If TypeOf i Is ToolStripMenuItem Then

                                ' Only the first level of each context menu is passed in; nested
                                ' dropdown items are not visited here.
                                CheckForMenuItemUpdates(CType(i, ToolStripMenuItem))

                            End If

                        Next

                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The update is always queued with BeginInvoke, even from the UI thread, so it runs after the
    ''' current handler returns. An offline system disables the item and stops there. An online one
    ''' is enabled, and then the walk climbs OwnerItem while each Tag is a MenuEnabled. The first
    ''' one that reports Enabled False is hidden and the walk stops. Otherwise the item where the
    ''' walk ended is made visible. For example, if mnu.Tag is not a MenuEnabled, the loop never
    ''' runs and mnu itself is shown.
    ''' </summary>
    Private Sub CheckForMenuItemUpdates(mnu As ToolStripMenuItem)

        BeginInvoke(New MethodInvoker(
            Sub()
                ' mnu.Tag must hold a BeltadorSystem. This runs on the UI thread, outside the Try
                ' in UpdateSystemState.
                Dim sys As BeltadorSystem = DirectCast(mnu.Tag, BeltadorSystem)

                If Not sys.Online Then
                    mnu.Enabled = False
                    Exit Sub
                End If
                mnu.Enabled = True

                Dim item As ToolStripItem = mnu

                While TypeOf item.Tag Is MenuEnabled
                    If Not DirectCast(item.Tag, MenuEnabled).Enabled Then
                        item.Visible = False
                        Exit Sub
                    End If

                    If item.OwnerItem IsNot Nothing Then
                        item = item.OwnerItem
                    Else
                        Exit While
                    End If
                End While


                item.Visible = True

            End Sub))

    End Sub


    ''' <summary>
    ''' The first call creates the header. Later calls clear everything after the header and rebuild
    ''' that section from the neighborhood's current systems, so this can be called again after
    ''' group membership changes.
    ''' </summary>
    Friend Sub AddUngroupedStations()


        'Grab all systems that are not in a group to create the default group

        Dim sIndex As Integer
        Dim iStop As Integer

        If mnuUnGrouped Is Nothing Then
            mnuUnGrouped = New System.Windows.Forms.ToolStripMenuItem
            mnuUnGrouped.Text = "Ungrouped Systems"
            Me.GroupingsToolStripMenuItem.DropDownItems.Add(mnuUnGrouped)

        Else
            'Find the group and remove all items after it
            'This Panel should be at end, so we just need to note the start
            sIndex = Me.GroupingsToolStripMenuItem.DropDownItems.IndexOf(mnuUnGrouped) + 1
            ' With the header at index 5 and 9 items in total, sIndex is 6 and iStop is 8, so
            ' indices 8, 7 and 6 are removed.
            iStop = Me.GroupingsToolStripMenuItem.DropDownItems.Count - 1

            ' Removing from the end backwards keeps the lower indices valid while items are
            ' deleted.
            For i = iStop To sIndex Step -1
                Me.GroupingsToolStripMenuItem.DropDownItems.RemoveAt(i)
            Next

        End If

        For Each sys As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems

            ' A system counts as ungrouped only if no group's Systems collection contains it. Each
            ' system is checked against every group.
            If Not BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups.Cast(Of BeltadorSystemGroup).Any(Function(g) g.Systems.Contains(sys)) Then
                AddUnGroupedSystemMenu(sys)
            End If
        Next

    End Sub

    ''' <summary>
    ''' All three actions take the group from mnuParent.Tag, so the Tag must be set before this
    ''' call.
    ''' </summary>
    Private Sub AddGroupDropdowns(mnuParent As ToolStripMenuItem)
        Dim mnuChangeName As New ToolStripMenuItem
        mnuChangeName.Text = "Change Group Name"
        mnuChangeName.Tag = mnuParent.Tag
        AddHandler mnuChangeName.Click, AddressOf SetGroupName
        mnuParent.DropDownItems.Add(mnuChangeName)

        Dim mnuEditMembers As New ToolStripMenuItem
        mnuEditMembers.Text = "Edit Group Members"
        mnuEditMembers.Tag = mnuParent.Tag
        AddHandler mnuEditMembers.Click, AddressOf GroupClick
        mnuParent.DropDownItems.Add(mnuEditMembers)

        Dim mnuDelete As New ToolStripMenuItem
        mnuDelete.Text = "Delete This Group"
        mnuDelete.Image = imgRedX
        AddHandler mnuDelete.Click, AddressOf DeleteGroup
        mnuDelete.Tag = mnuParent.Tag
        mnuParent.DropDownItems.Add(mnuDelete)
    End Sub

    Private Sub SetGroupName(sender As Object, e As EventArgs)
        Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim strName As String = ""

        ' The current menu text is offered as the default. InputBox returns an empty string on
        ' Cancel, so an empty result is treated as no change.
        strName = InputBox("Enter new Group Name", "Group Name Change", mnu.OwnerItem.Text)

        If strName <> "" Then
            ' Both the visible header text and the group object are renamed, keeping the menu and
            ' the model in step.
            mnu.OwnerItem.Text = strName
            CType(mnu.Tag, BeltadorSystemGroup).GroupName = strName
        End If
    End Sub

    ''' <summary>
    ''' Items are always removed at iIndex, because each removal shifts the next item down. For a
    ''' header at 3 with systems at 4 and 5 and a separator at 6, the first three passes remove the
    ''' header and both systems. The fourth pass finds the separator at 3, removes it, and then
    ''' rebuilds the ungrouped section so the former members reappear there. iLast only caps the
    ''' number of passes.
    ''' </summary>
    Private Sub DeleteGroup(sender As Object, e As EventArgs)
        Dim iIndex As Integer = Me.GroupingsToolStripMenuItem.DropDownItems.IndexOf(CType(sender, ToolStripMenuItem).OwnerItem)
        Dim iLast As Integer = Me.GroupingsToolStripMenuItem.DropDownItems.Count - 1

        ' The group is removed from the neighborhood before the menu items are, using the header's
        ' Tag as the group reference.
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups.Remove(CType(Me.GroupingsToolStripMenuItem.DropDownItems(iIndex).Tag, BeltadorSystemGroup))

        For i As Integer = iIndex To iLast
            If TypeOf Me.GroupingsToolStripMenuItem.DropDownItems(iIndex) Is ToolStripSeparator Then
                Me.GroupingsToolStripMenuItem.DropDownItems.RemoveAt(iIndex)
                AddUngroupedStations()
                Exit Sub
            End If

            Me.GroupingsToolStripMenuItem.DropDownItems.RemoveAt(iIndex)
        Next
    End Sub

    ''' <summary>
    ''' Items appear in the order the helpers are called, with separators between the sections. The
    ''' last item depends on bInGroup: grouped systems get "Remove from this Grouping" and others
    ''' get "Remove from Dashboard". The DropDownOpened and DropDownClosed handlers are attached to
    ''' the system item itself.
    ''' </summary>
    Private Sub AddSystemDropdowns(mnuParent As ToolStripMenuItem, bInGroup As Boolean)
        AddHandler mnuParent.DropDownOpened, AddressOf DropDownOpenedEvent
        AddHandler mnuParent.DropDownClosed, AddressOf DropDownClosedEvent

        AddRecipe(mnuParent)

        AddOutput(mnuParent)

        AddEnvironment(mnuParent)

        AddSnifferTestEditor(mnuParent)

        AddMenuSeparator(mnuParent)

        AddOpenScreenStream(mnuParent)

        AddOpenDocumentation(mnuParent)

        AddTagViewer(mnuParent)

        AddMenuSeparator(mnuParent)

        AddOpenSecurity(mnuParent)

        AddMenuSeparator(mnuParent)

        AddAdminTools(mnuParent)

        AddMenuSeparator(mnuParent)

        AddSystemDetails(mnuParent)

        AddLog(mnuParent)

        AddWorkingOffline(mnuParent)

        AddVersion(mnuParent)

        AddClearCache(mnuParent)

        AddVideo(mnuParent)

        AddFileDrop(mnuParent)

        AddLastCache(mnuParent)

        If bInGroup Then
            AddRemoveFromGroup(mnuParent)
        Else
            AddRemoveFromDashboard(mnuParent)
        End If

    End Sub

    ''' <summary>
    ''' Builds a shorter system menu with only the configuration utility, the system details and the
    ''' remove option, and it attaches the same open and close handlers.
    ''' </summary>
    Private Sub AddSystemDropdowns_LegacyTwoFive(mnuParent As ToolStripMenuItem, bInGroup As Boolean)

        AddHandler mnuParent.DropDownOpened, AddressOf DropDownOpenedEvent
        AddHandler mnuParent.DropDownClosed, AddressOf DropDownClosedEvent

        Dim mnuConfigOld As New ToolStripMenuItem
        mnuConfigOld.Tag = mnuParent.Tag
        mnuConfigOld.Text = "Configuration Utility"
        mnuConfigOld.Image = imgCyretorIcon
        mnuConfigOld.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuConfigOld.Click, Sub(sender, e)
                                           Dim sys As BeltadorSystem = DirectCast(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

                                           ' Systems of any other Generation get no window from
                                           ' this item.
                                           If sys.Generation = BeltadorSystem.SystemGeneration.Beltador_TwoFive Then

                                               Try

                                                   Dim frm As New LegacyConfigurationUtility(New Uri(String.Format("http://{0}/beltador", sys.HostToRead))) With {.Text = String.Format("Legacy Configuration Util for '{0}'", sys.Display), .MdiParent = Me}
                                                   frm.Show()

                                               Catch ex As Exception
                                               End Try

                                           End If

                                       End Sub

        mnuParent.DropDownItems.Add(mnuConfigOld)

        AddMenuSeparator(mnuParent)

        AddSystemDetails(mnuParent)

        If bInGroup Then
            AddRemoveFromGroup(mnuParent)
        Else
            AddRemoveFromDashboard(mnuParent)
        End If

    End Sub

    Private Sub AddRestart(mnuParent As ToolStripMenuItem)
        Dim mnuRestart As New ToolStripMenuItem
        mnuRestart.ImageScaling = ToolStripItemImageScaling.None
        mnuRestart.Text = "Restart Station"
        mnuRestart.Image = imgRestart
        ' The restart handler reads the system from this copied Tag.
        mnuRestart.Tag = mnuParent.Tag
        AddHandler mnuRestart.Click, AddressOf RestartStation
        mnuParent.DropDownItems.Add(mnuRestart)
    End Sub

    Private Async Sub OpenRestartForm(sender As Object, e As EventArgs)
        'Remote restart failing, so this way we can do it locally.

        'Note ... We should not hit this sub.

        Return

    End Sub

    Private Sub AddFileExplorer(mnuParent As ToolStripMenuItem)
        Dim mnuFileExplorer As New ToolStripMenuItem
        mnuFileExplorer.ImageScaling = ToolStripItemImageScaling.None
        mnuFileExplorer.Tag = mnuParent.Tag
        mnuFileExplorer.Text = "Open File Explorer"
        mnuFileExplorer.Image = imgFolder
        AddHandler mnuFileExplorer.Click, AddressOf OpenFileExplorer
        mnuParent.DropDownItems.Add(mnuFileExplorer)
    End Sub

    ''' <summary>
    ''' Each nested item copies the system Tag itself, because the handlers read the Tag of the
    ''' clicked item and not of its owner.
    ''' </summary>
    Private Sub AddOutput(mnuParent As ToolStripMenuItem)
        Dim mnuOutputBase As New ToolStripMenuItem
        mnuOutputBase.Tag = mnuParent.Tag
        mnuOutputBase.Text = "Output Data"
        mnuOutputBase.ImageScaling = ToolStripItemImageScaling.None
        mnuOutputBase.Image = imgData

        Dim mnuOutputViewerData As New ToolStripMenuItem
        mnuOutputViewerData.Tag = mnuParent.Tag
        mnuOutputViewerData.Text = "View Output Data"
        mnuOutputViewerData.ImageScaling = ToolStripItemImageScaling.None
        mnuOutputViewerData.Image = imgData
        AddHandler mnuOutputViewerData.Click, AddressOf ViewOutput
        mnuOutputBase.DropDownItems.Add(mnuOutputViewerData)

        Dim mnuOutputGetData As New ToolStripMenuItem
        mnuOutputGetData.Tag = mnuParent.Tag
        mnuOutputGetData.Text = "Copy Data"
        mnuOutputGetData.ImageScaling = ToolStripItemImageScaling.None
        mnuOutputGetData.Image = imgSaveData
        AddHandler mnuOutputGetData.Click, AddressOf GetDataDump
        mnuOutputBase.DropDownItems.Add(mnuOutputGetData)

        Dim mnuReprintLabels As New ToolStripMenuItem
        mnuReprintLabels.Tag = mnuParent.Tag
        mnuReprintLabels.Text = "Reprint Labels"
        mnuReprintLabels.ImageScaling = ToolStripItemImageScaling.None
        mnuReprintLabels.Image = imgPrinting
        AddHandler mnuReprintLabels.Click, AddressOf ReprintLabels
        mnuOutputBase.DropDownItems.Add(mnuReprintLabels)


        mnuParent.DropDownItems.Add(mnuOutputBase)
    End Sub

    ''' <summary>
    ''' The base item is added to the parent before its children are attached; the children still
    ''' appear under it because they are added to its DropDownItems.
    ''' </summary>
    Private Sub AddRecipe(mnuParent As ToolStripMenuItem)
        Dim mnuRecipeBase As New ToolStripMenuItem
        mnuRecipeBase.Tag = mnuParent.Tag
        mnuRecipeBase.Text = "Recipes"
        mnuRecipeBase.Image = imgRecipie
        mnuRecipeBase.ImageScaling = ToolStripItemImageScaling.None
        mnuParent.DropDownItems.Add(mnuRecipeBase)

        Dim mnuRecipeEdit As New ToolStripMenuItem
        mnuRecipeEdit.Tag = mnuParent.Tag
        mnuRecipeEdit.Text = "Edit Recipes"
        mnuRecipeEdit.Image = imgRecipie
        mnuRecipeEdit.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuRecipeEdit.Click, AddressOf EditRecipe
        mnuRecipeBase.DropDownItems.Add(mnuRecipeEdit)

        Dim mnuRevisions As New ToolStripMenuItem
        mnuRevisions.Tag = mnuParent.Tag
        mnuRevisions.Text = "View Revisions"
        mnuRevisions.Image = imgDetails
        mnuRevisions.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuRevisions.Click, AddressOf ViewRevisions
        mnuRecipeBase.DropDownItems.Add(mnuRevisions)

        Dim mnuNewFixtureCreator As New ToolStripMenuItem
        mnuNewFixtureCreator.Tag = mnuParent.Tag
        mnuNewFixtureCreator.Text = "Halvorn Fixture Creator"
        mnuNewFixtureCreator.Image = imgDetails
        mnuNewFixtureCreator.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuNewFixtureCreator.Click, Sub(sender, e)
                                                   Try
                                                       Dim sys As BeltadorSystem = DirectCast(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

                                                       ' The fixture creator opens only for an online
                                                       ' system.
                                                       If sys.Online Then
                                                           Dim path As String = "HTTP://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

                                                           Dim frm As New BeltadorCustomizations.Bard_Fixture_Creator.BardFixtureCreatorForm(path) With {.MdiParent = Me}
                                                           frm.Show()
                                                       Else
                                                           ' The message object is created and not stored.
                                                           Dim DisplayError As New MessageDisplay("Fixture Creator Can Only Be Run While Actively Connected To System. System is Current Offline.", Theme.Themes.Error, ButtonType.Okay)
                                                       End If

                                                   Catch ex As Exception
                                                       Dim DisplayError As New MessageDisplay("Could not open Recipe Revision with current system information.", Theme.Themes.Error, ButtonType.Okay)
                                                   End Try
                                               End Sub


        mnuRecipeBase.DropDownItems.Add(mnuNewFixtureCreator)

    End Sub

    ''' <summary>
    ''' Uses the same host, port and placeholder URL as the fixture creator, but there is no online
    ''' check and no MdiParent is set. Any exception is reported through a MessageDisplay.
    ''' </summary>
    Private Sub ViewRevisions(sender As Object, e As EventArgs)

        Try
            Dim sys As BeltadorSystem = DirectCast(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
            Dim path As String = "HTTP://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            Dim fdrp As New BeltadorHybridUI.RecipeRevisionViewer(path)
            fdrp.Show()

        Catch ex As Exception
            Dim DisplayError As New MessageDisplay("Could not open Recipe Revision with current system information.", Theme.Themes.Error, ButtonType.Okay)
        End Try

    End Sub

    ''' <summary>
    ''' Used for systems listed inside a group block; the handler gets the system through the copied
    ''' Tag.
    ''' </summary>
    Private Sub AddRemoveFromGroup(mnuParent As ToolStripMenuItem)
        Dim mnu As New ToolStripMenuItem
        mnu.Tag = mnuParent.Tag
        mnu.Text = "Remove from this Grouping"
        mnu.Image = imgRedX
        mnu.ImageScaling = ToolStripItemImageScaling.None

        AddHandler mnu.Click, AddressOf RemoveFromGroup

        mnuParent.DropDownItems.Add(mnu)
    End Sub

    ''' <summary>
    ''' Used when AddSystemDropdowns is called with bInGroup False.
    ''' </summary>
    Private Sub AddRemoveFromDashboard(mnuParent As ToolStripMenuItem)
        Dim mnu As New ToolStripMenuItem
        mnu.Tag = mnuParent.Tag
        mnu.Text = "Remove from Dashboard"
        mnu.Image = imgRedX
        mnu.ImageScaling = ToolStripItemImageScaling.None

        AddHandler mnu.Click, AddressOf RemoveFromDashboard

        mnuParent.DropDownItems.Add(mnu)

    End Sub

End Class
