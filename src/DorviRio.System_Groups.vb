' Builds and maintains the Groupings menu of the DorviRio form. Each system group from the
' BeltadorNeighborhood singleton appears as a group item, then its systems as flat, indented
' sibling items, then a closing separator, and systems that belong to no group are listed after an
' "Ungrouped Systems" item at the end. Every system item and its submenu items carry the
' BeltadorSystem in Tag, and group items carry the BeltadorSystemGroup, so handlers find their
' target through Tag rather than by position. Online-state events repaint a system's items with a
' green or red dot, switching to the UI thread when needed. Group deletion and the ungrouped
' rebuild both edit the dropdown by index, so both depend on this layout of group block, separator
' and trailing ungrouped section.
Imports BeltadorTag
Imports BeltadorNeighborhood
Imports BeltadorHybridUI
Imports BeltadorMessaging
Imports BeltadorMessaging.Theme
Imports LiveCharts.Wpf.Charts.Base
Imports System.Threading
Imports BeltadorWPFInterfaces
Imports BeltadorCommunications
Imports BeltadorEngine3
Imports DorviRio.Controls
Imports BeltadorAnalytics
Imports Microsoft.VisualBasic.ApplicationServices
Imports BeltadorEnvironment
Imports System.IO
Imports BeltadorData
Imports SCP = BeltadorWPFInterfaces.BeltadorSecurity
Imports WF = System.Windows.Forms
Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

#Region "System and Group Menus"

#End Region


    ''' <summary>
    ''' Builds the group blocks in SystemGroups order and ends with AddUngroupedStations, which
    ''' appends the "Ungrouped Systems" section after the last group's separator;
    ''' AddUngroupedStations later relies on that trailing position when it clears everything below
    ''' that item.
    ''' </summary>
    Private Sub AddSystemAndGroupMenuItems()
        ' ImageScaling None keeps the icons at their own size, and AutoSize lets the item grow to
        ' fit them.
        AddGroupingToolStripMenuItem.ImageScaling = WF.ToolStripItemImageScaling.None
        AddGroupingToolStripMenuItem.AutoSize = True
        AddSystemToolStripMenuItem.ImageScaling = WF.ToolStripItemImageScaling.None
        AddSystemToolStripMenuItem.AutoSize = True

        AddGroupingToolStripMenuItem.Image = imgAdd
        AddSystemToolStripMenuItem.Image = imgAdd

        'Add each group menu item and its systems
        For Each G As BeltadorSystemGroup In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups
            Dim grp As New WF.ToolStripMenuItem
            grp.Text = G.GroupName
            grp.Image = imgGroup
            ' Tag must be set before AddGroupDropdowns, which copies the parent's Tag into each
            ' child item so the rename, edit and delete handlers receive the group.
            grp.Tag = G
            AddGroupDropdowns(grp)
            ' A group reached twice makes Dictionary.Add throw. A system listed in two groups keeps
            ' the item of the last one in systems.
            groups.Add(G, grp)

            ' Systems go into the same Groupings dropdown as siblings of the group item, not as
            ' its children, so each block reads: group item, its systems, then a separator.
            GroupingsToolStripMenuItem.DropDownItems.Add(grp)
            'Add each system menu item for each systems in the selected group
            For Each imS As BeltadorSystem In G.Systems
                Dim mn As New WF.ToolStripMenuItem
                ' The leading spaces indent the system text so it reads as part of the group
                ' above, since the items are not nested.
                mn.Text = "    " & imS.Display
                mn.ImageScaling = WF.ToolStripItemImageScaling.None
                mn.AutoSize = True
                mn.Image = imgBroadcast
                mn.Tag = imS
                ' A system listed in several groups is subscribed once per membership, so
                ' UpdateSystemState runs that many times per change, and each run updates all of
                ' the system's items.
                AddHandler imS.OnlineStateChanged, AddressOf UpdateSystemState
                systems(imS) = mn
                ' True selects "Remove from this Grouping" as the last submenu item; mn.Tag is
                ' already set, and the helper copies it to every child it creates.
                AddSystemDropdowns(mn, True)
                GroupingsToolStripMenuItem.DropDownItems.Add(mn)
            Next

            ' The separator closes the group block; DeleteGroup removes items from the group item
            ' onward until it reaches this separator.
            Dim seperator As New WF.ToolStripSeparator
            GroupingsToolStripMenuItem.DropDownItems.Add(seperator)
        Next

        'Add the ungrouped systems
        AddUngroupedStations()
    End Sub

    ''' <summary>
    ''' Handles OnlineStateChanged for each subscribed system, and sender must be the
    ''' BeltadorSystem. Any exception, including a failed cast, ends the handler silently through
    ''' the empty Catch.
    ''' </summary>
    Private Sub UpdateSystemState(sender As Object, e As OnlineStateChangedEventArgs)
        Dim csys As BeltadorSystem

        Try
            csys = CType(sender, BeltadorSystem)

            If csys.Online Then
                ' Only the change to online is reported to analytics, tagged with the system's
                ' display name and assembly version.
                Analytics.Instance.Event("Engine Connection", New Dictionary(Of String, String) From {
                    {"Display", csys.Display},
                    {"Version", csys.AssemblyVersion}
                                         })
            End If

            'Do Scan Menu Items: the system's item under each group it is in
            For Each mn As ToolStripMenuItem In SystemMenuItems(csys)
                ' When the event arrives off the UI thread, the update is queued with BeginInvoke
                ' and the loop continues without waiting. Online is read again when the queued
                ' code runs, so the dot shows the state at that moment.
                If Me.InvokeRequired Then ' menu items can only be changed on the main thread
                    Me.BeginInvoke(New Action(Sub()
                                                  If csys.Online Then
                                                      CheckForMenuItemUpdates(mn)
                                                  End If
                                                  mn.Image = If(csys.Online, imgGreenDot, imgRedDot)
                                              End Sub))
                Else
                    If csys.Online Then
                        CheckForMenuItemUpdates(mn)
                    End If
                    mn.Image = If(csys.Online, imgGreenDot, imgRedDot)
                End If
            Next

            'Dock Menu Items
            For Each dp As SystemDockPanel In DockPanel.Controls
                ' The loop casts every control in DockPanel.Controls to SystemDockPanel. A panel
                ' matches when its system equals the sender, and every top-level menu item in its
                ' context menu is passed to CheckForMenuItemUpdates, whatever the online state.
                If dp.system.Equals(sender) Then 'this is the dockpanel for the station whos state just changed
                    If dp.ContextMenuStrip IsNot Nothing Then
                        For Each itm As ToolStripItem In dp.ContextMenuStrip.Items
                            If TypeOf itm Is ToolStripMenuItem Then
                                CheckForMenuItemUpdates(CType(itm, ToolStripMenuItem))
                            End If
                        Next
                    End If
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The Groupings items of the system: one under each group it is in, or the ungrouped one.</summary>
    Private Function SystemMenuItems(sys As BeltadorSystem) As List(Of ToolStripMenuItem)
        ' Matches Tag by reference and looks only at top-level Groupings items, so submenu
        ' children, which share the same Tag, are not returned; a system in two groups yields two
        ' items.
        Return GroupingsToolStripMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(m) m.Tag Is sys).ToList
    End Function

    Private Sub CheckForMenuItemUpdates(mnu As ToolStripMenuItem)
        ' Queues the work on the thread pool and returns at once, so callers on the UI thread are
        ' not held up.
        System.Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                      End Sub)
    End Sub

    ''' <summary>
    ''' The first call appends the "Ungrouped Systems" item at the end of Groupings; later calls
    ''' keep that item and rebuild only the entries below it.
    ''' </summary>
    Friend Sub AddUngroupedStations()
        Dim s, e As Integer
        'Clear all old ungrouped systems
        If mnuUnGrouped Is Nothing Then
            mnuUnGrouped = New ToolStripMenuItem
            mnuUnGrouped.Text = "Ungrouped Systems"
            GroupingsToolStripMenuItem.DropDownItems.Add(mnuUnGrouped)
        Else
            Dim max As Integer = GroupingsToolStripMenuItem.DropDownItems.Count - 1
            ' Everything after mnuUnGrouped is treated as ungrouped and removed. For example, with
            ' 10 items and mnuUnGrouped at index 6, s is 7 and e is 9, so indexes 9, 8 and 7 are
            ' removed. If mnuUnGrouped is not in the dropdown, IndexOf gives -1, s becomes 0 and
            ' the whole dropdown is cleared.
            s = GroupingsToolStripMenuItem.DropDownItems.IndexOf(mnuUnGrouped) + 1
            e = max
            'Remove all of the menu items added under it
            For i As Integer = e To s Step -1
                GroupingsToolStripMenuItem.DropDownItems.RemoveAt(i)
            Next
        End If

        'Add all systems to dash
        For Each sys As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            ' A system counts as ungrouped only when no group's Systems contains it; with no
            ' groups at all, every system is listed.
            If Not (From imG As BeltadorSystemGroup In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups
                    Where imG.Systems.Contains(sys)).Any Then
                AddUnGroupedSystemMenu(sys)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The caller must set mnuParent.Tag first, because all three children take the group from it
    ''' and their handlers read the group back from their own Tag.
    ''' </summary>
    Private Sub AddGroupDropdowns(mnuParent As ToolStripMenuItem)
        Dim SetName As New ToolStripMenuItem
        SetName.Text = "Change Group Name"
        SetName.Tag = mnuParent.Tag
        AddHandler SetName.Click, AddressOf SetGroupName
        mnuParent.DropDownItems.Add(SetName)

        Dim AddToGroup As New ToolStripMenuItem
        AddToGroup.Text = "Edit Group Members"
        AddToGroup.Tag = mnuParent.Tag
        AddHandler AddToGroup.Click, AddressOf GroupClick
        mnuParent.DropDownItems.Add(AddToGroup)

        Dim Delete As New ToolStripMenuItem
        Delete.Text = "Delete This Group"
        Delete.Image = imgRedX
        AddHandler Delete.Click, AddressOf DeleteGroup
        Delete.Tag = mnuParent.Tag

        mnuParent.DropDownItems.Add(Delete)
    End Sub

    Private Sub SetGroupName(sender As Object, e As EventArgs)
        Dim mni As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim newName As String = ""
        ' The current menu text is offered as the default. InputBox returns an empty string on
        ' Cancel, so cancelling or clearing the box leaves both names unchanged.
        newName = InputBox("Enter new Group Name", "Group Name Change", mni.OwnerItem.Text)

        If Not newName = "" Then
            ' Both the visible group item and the BeltadorSystemGroup are renamed, keeping the
            ' menu and the model in step.
            mni.OwnerItem.Text = newName
            CType(mni.Tag, BeltadorSystemGroup).GroupName = newName
        End If
    End Sub

    Private Sub DeleteGroup(sender As Object, e As EventArgs)
        Dim s, l As Integer
        Dim delMenuItem As ToolStripMenuItem
        delMenuItem = CType(sender, ToolStripMenuItem)
        ' OwnerItem of the clicked Delete item is the group item; s is its index and l is the last
        ' index, which bounds the loop to the items that exist.
        s = GroupingsToolStripMenuItem.DropDownItems.IndexOf(delMenuItem.OwnerItem)
        l = GroupingsToolStripMenuItem.DropDownItems.Count - 1

        'remove group from grouplist
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups.Remove(CType(GroupingsToolStripMenuItem.DropDownItems.Item(s).Tag, BeltadorSystemGroup))

        'delete all menu items under it
        For i As Integer = s To l
            ' Removes at s each time, since every removal shifts the next item down to s. For a
            ' group at index 3 with systems at 4 and 5 and its separator at 6, three passes remove
            ' the group and both systems. The fourth pass finds the separator at 3, removes it,
            ' rebuilds the ungrouped list so the freed systems reappear there, and exits.
            If TypeOf GroupingsToolStripMenuItem.DropDownItems.Item(s) Is ToolStripSeparator Then
                GroupingsToolStripMenuItem.DropDownItems.RemoveAt(s)

                'Rebuild the ungrouped systems list
                AddUngroupedStations()

                Exit For
            Else
                GroupingsToolStripMenuItem.DropDownItems.RemoveAt(s)
            End If
        Next
    End Sub

    ''' <summary>
    ''' mnuParent.Tag must hold the BeltadorSystem before this call, because every Add helper copies
    ''' it to the items it creates. bInGroup picks the final item: removal from the grouping for
    ''' items under a group, removal from the dashboard otherwise.
    ''' </summary>
    Private Sub AddSystemDropdowns(mnuParent As ToolStripMenuItem, bInGroup As Boolean)
        AddHandler mnuParent.DropDownOpened, AddressOf DropDownOpenedEvent
        AddHandler mnuParent.DropDownClosed, AddressOf DropDownClosedEvent

        '********************************************************** ORDER OF MENU ITEMS HAS BEEN SET**********************************************************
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
    ''' Builds a reduced submenu with only the configuration utility, system details and the removal
    ''' item, and subscribes the same open and close handlers as the full submenu.
    ''' </summary>
    Private Sub AddSystemDropdowns_LegacyTwoFive(mnuParent As ToolStripMenuItem, bInGroup As Boolean)
        AddHandler mnuParent.DropDownOpened, AddressOf DropDownOpenedEvent
        AddHandler mnuParent.DropDownClosed, AddressOf DropDownClosedEvent

        'Add "Configuration Utility" menu item
        Dim configuartionUtilityTwoFive As New ToolStripMenuItem
        configuartionUtilityTwoFive.Tag = mnuParent.Tag
        configuartionUtilityTwoFive.Text = "Configuration Utility"
        configuartionUtilityTwoFive.Image = imgCyretorIcon
        configuartionUtilityTwoFive.ImageScaling = ToolStripItemImageScaling.None
        AddHandler configuartionUtilityTwoFive.Click, Sub(sender As Object, e As EventArgs)
                                                          Dim selectedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
                                                          ' The utility opens only for systems whose
                                                          ' Generation is Beltador_TwoFive; for any other
                                                          ' generation the click does nothing.
                                                          If selectedSystem.Generation = BeltadorSystem.SystemGeneration.Beltador_TwoFive Then
                                                              ' The address is built from HostToRead alone, with
                                                              ' no port, and any failure while creating or showing
                                                              ' the form is swallowed.
                                                              Dim twofiveLink As String = $"http://{selectedSystem.HostToRead}/beltador"
                                                              Try
                                                                  Dim twoFiveConfig As New LegacyConfigurationUtility(New Uri(twofiveLink))
                                                                  twoFiveConfig.Text = $"Legacy Configuration Util for '{selectedSystem.Display}'"
                                                                  ' MdiParent makes the utility a child window of this
                                                                  ' form.
                                                                  twoFiveConfig.MdiParent = Me
                                                                  twoFiveConfig.Show()
                                                              Catch ex As Exception
                                                              End Try
                                                          End If
                                                      End Sub
        mnuParent.DropDownItems.Add(configuartionUtilityTwoFive)

        'Add seperator
        AddMenuSeparator(mnuParent)

        'Add system details menu item
        AddSystemDetails(mnuParent)

        If bInGroup Then
            AddRemoveFromGroup(mnuParent)
        Else
            AddRemoveFromDashboard(mnuParent)
        End If
    End Sub

    ''' <summary>
    ''' Copies the parent's Tag so the restart item carries the same system as the item it belongs
    ''' to.
    ''' </summary>
    Private Sub AddRestart(mnuParent As ToolStripMenuItem)
        Dim restart As New ToolStripMenuItem
        restart.ImageScaling = ToolStripItemImageScaling.None
        restart.Text = "Restart Station"
        restart.Image = imgRestart
        restart.Tag = mnuParent.Tag
        AddHandler restart.Click, AddressOf RestartStation
        mnuParent.DropDownItems.Add(restart)
    End Sub

    Private Sub AddFileExplorer(mnuParent As ToolStripMenuItem)
        Dim FileExp As New ToolStripMenuItem
        FileExp.ImageScaling = ToolStripItemImageScaling.None
        FileExp.Tag = mnuParent.Tag
        FileExp.Text = "Open File Explorer"
        FileExp.Image = imgFolder
        AddHandler FileExp.Click, AddressOf OpenFileExplorer
        mnuParent.DropDownItems.Add(FileExp)
    End Sub

    ''' <summary>
    ''' The Output Data item has no click handler of its own; it only opens the submenu of view,
    ''' copy and reprint items, each carrying the parent's Tag.
    ''' </summary>
    Private Sub AddOutput(mnuParent As ToolStripMenuItem)
        Dim Output As New ToolStripMenuItem
        Output.Tag = mnuParent.Tag
        Output.Text = "Output Data"
        Output.ImageScaling = ToolStripItemImageScaling.None
        Output.Image = imgData

        Dim viewData As New ToolStripMenuItem
        viewData.Tag = mnuParent.Tag
        viewData.Text = "View Output Data"
        viewData.ImageScaling = ToolStripItemImageScaling.None
        viewData.Image = imgData
        AddHandler viewData.Click, AddressOf ViewOutput
        Output.DropDownItems.Add(viewData)

        Dim saveData As New ToolStripMenuItem
        saveData.Tag = mnuParent.Tag
        saveData.Text = "Copy Data"
        saveData.ImageScaling = ToolStripItemImageScaling.None
        saveData.Image = imgSaveData
        AddHandler saveData.Click, AddressOf GetDataDump
        Output.DropDownItems.Add(saveData)

        Dim reprintLabel As New ToolStripMenuItem
        reprintLabel.Tag = mnuParent.Tag
        reprintLabel.Text = "Reprint Labels"
        reprintLabel.ImageScaling = ToolStripItemImageScaling.None
        reprintLabel.Image = imgPrinting
        AddHandler reprintLabel.Click, AddressOf ReprintLabels
        Output.DropDownItems.Add(reprintLabel)

        mnuParent.DropDownItems.Add(Output)
    End Sub

    ''' <summary>
    ''' The Recipes item only opens its submenu; each of its three children carries the system in
    ''' Tag for its handler.
    ''' </summary>
    Private Sub AddRecipe(mnuParent As ToolStripMenuItem)
        Dim Recipe As New ToolStripMenuItem
        Recipe.Tag = mnuParent.Tag
        Recipe.Text = "Recipes"
        Recipe.Image = imgRecipie
        Recipe.ImageScaling = ToolStripItemImageScaling.None
        mnuParent.DropDownItems.Add(Recipe)

        Dim EditRecipes As New ToolStripMenuItem
        EditRecipes.Tag = mnuParent.Tag
        EditRecipes.Text = "Edit Recipes"
        EditRecipes.Image = imgRecipie
        EditRecipes.ImageScaling = ToolStripItemImageScaling.None
        AddHandler EditRecipes.Click, AddressOf EditRecipe
        Recipe.DropDownItems.Add(EditRecipes)

        Dim ViewRevisions As New ToolStripMenuItem
        ViewRevisions.Tag = mnuParent.Tag
        ViewRevisions.Text = "View Revisions"
        ViewRevisions.Image = imgDetails
        ViewRevisions.ImageScaling = ToolStripItemImageScaling.None
        AddHandler ViewRevisions.Click, AddressOf Me.ViewRevisions
        Recipe.DropDownItems.Add(ViewRevisions)

        Dim fixtureCreator As New ToolStripMenuItem
        fixtureCreator.Tag = mnuParent.Tag
        fixtureCreator.Text = "Northwind Fixture Creator"
        fixtureCreator.Image = imgDetails
        fixtureCreator.ImageScaling = ToolStripItemImageScaling.None
        AddHandler fixtureCreator.Click, Sub(ByVal sender As Object, ByVal e As EventArgs)
                                             Try
                                                 Dim tstSys As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
                                                 ' The fixture creator runs only while the system is
                                                 ' online; when it is offline, only an error
                                                 ' MessageDisplay is created.
                                                 If tstSys.Online Then
                                                     ' The address combines HostToRead and ListenPort
                                                     ' with a literal token path that is passed to the
                                                     ' form unchanged.
                                                     Dim configFolder As String = "HTTP://" & tstSys.HostToRead & ":" & tstSys.ListenPort & "/" & "%%SPECIAL::CONFIGURATIONDATAPATH%%"

                                                     Dim creatorForm As New BeltadorCustomizations.Bard_Fixture_Creator.BardFixtureCreatorForm(configFolder)
                                                     creatorForm.MdiParent = Me
                                                     creatorForm.Show()
                                                 Else
                                                     Dim msgBox As New MessageDisplay("Fixture Creator Can Only Be Run While Actively Connected To System. System is Current Offline.", Theme.Themes.Error, ButtonType.Okay)
                                                 End If
                                             Catch ex As Exception
                                                 ' Any exception, such as a failed Tag cast or a
                                                 ' constructor failure, ends in an error
                                                 ' MessageDisplay instead of propagating.
                                                 Dim msgBox As New MessageDisplay("Could not open Recipe Revision with current system information.", Theme.Themes.Error, ButtonType.Okay)
                                             End Try
                                         End Sub
        Recipe.DropDownItems.Add(fixtureCreator)
    End Sub

    ''' <summary>
    ''' Unlike the fixture creator, this does not check Online and opens the viewer as a separate
    ''' window rather than an MDI child; failures end in an error MessageDisplay.
    ''' </summary>
    Private Sub ViewRevisions(sender As Object, e As EventArgs)
        Try
            Dim tstSys As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
            Dim configFolder As String = "HTTP://" & tstSys.HostToRead & ":" & tstSys.ListenPort & "/" & "%%SPECIAL::CONFIGURATIONDATAPATH%%"

            Dim recRev As New RecipeRevisionViewer(configFolder)
            recRev.Show()
        Catch ex As Exception
            Dim msgBox As New MessageDisplay("Could not open Recipe Revision with current system information.", Theme.Themes.Error, ButtonType.Okay)
        End Try
    End Sub

    ''' <summary>
    ''' Used for system items listed under a group; the new item carries the system in its Tag,
    ''' copied from the parent.
    ''' </summary>
    Private Sub AddRemoveFromGroup(mnuParent As ToolStripMenuItem)
        Dim RemoveFromGroups As New ToolStripMenuItem
        RemoveFromGroups.Tag = mnuParent.Tag
        RemoveFromGroups.Text = "Remove from this Grouping"
        RemoveFromGroups.Image = imgRedX
        RemoveFromGroups.ImageScaling = ToolStripItemImageScaling.None
        AddHandler RemoveFromGroups.Click, AddressOf RemoveFromGroup
        mnuParent.DropDownItems.Add(RemoveFromGroups)
    End Sub

    ''' <summary>
    ''' Counterpart of AddRemoveFromGroup for system items whose submenu was built with bInGroup
    ''' False.
    ''' </summary>
    Private Sub AddRemoveFromDashboard(mnuParent As ToolStripMenuItem)
        Dim RemoveFromDash As New ToolStripMenuItem
        RemoveFromDash.Tag = mnuParent.Tag
        RemoveFromDash.Text = "Remove from Dashboard"
        RemoveFromDash.Image = imgRedX
        RemoveFromDash.ImageScaling = ToolStripItemImageScaling.None
        AddHandler RemoveFromDash.Click, AddressOf RemoveFromDashboard
        mnuParent.DropDownItems.Add(RemoveFromDash)
    End Sub

End Class
