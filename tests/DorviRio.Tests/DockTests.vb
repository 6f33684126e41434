Imports DorviRio.Controls

<TestFixture>
Public Class DockTests
    Inherits DashboardTest

    <Test>
    Public Sub DockResizesCollapsesOffersAddSystemAndKeepsTheOrderOfDraggedTiles()
        Dim form = Start(Tuple.Create("Second", FreePort()))
        ' Single fails the test unless the form holds exactly one SizeablePanel, so every later
        ' resize check is about that one dock.
        Dim dock = Descendants(Of SizeablePanel)(form).Single
        Dim width = dock.Width
        ' Mouse calls the control's OnMouse handlers through reflection with client coordinates.
        ' The press lands 5 pixels inside the bottom-right corner, and the move goes 50 pixels to
        ' the right of it (from Width - 5 to Width + 45).
        Mouse(dock, "Down", MouseButtons.Left, dock.ClientSize.Width - 5, dock.ClientSize.Height - 5)
        Mouse(dock, "Move", MouseButtons.Left, dock.ClientSize.Width + 45, dock.ClientSize.Height - 5)
        ' The release reads ClientSize again after the resize. If the client width went from 200
        ' to 250, the release lands at 245, where the move ended.
        Mouse(dock, "Up", MouseButtons.Left, dock.ClientSize.Width - 5, dock.ClientSize.Height - 5)
        Assert.That(dock.Width, [Is].EqualTo(width + 50), "the grip resizes the dock")

        Dim collapse = Descendants(Of PanelResizeButton)(form).Single
        ' The first click collapses the dock to 0. The second must bring back the resized width,
        ' not the width at start, so the dock has to keep the width it had before collapsing.
        collapse.PerformClick()
        Assert.That(dock.Width, [Is].EqualTo(0))
        collapse.PerformClick()
        Assert.That(dock.Width, [Is].EqualTo(width + 50))

        ' The cast assumes the context menu's first item is a ToolStripMenuItem with its own
        ' drop-down.
        Dim add = CType(dock.ContextMenuStrip.Items(0), ToolStripMenuItem)
        Assert.That(add.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text), [Is].EqualTo({"Auto Discover", "Manual Entry"}))

        Dim second = Descendants(Of SystemDockPanel)(form).Single(Function(t) t.system.Display = "Second")
        Threading.Thread.Sleep(1000)
        ' The left press at 10,10 must set the tile on the shared CenterPanel, which every tile
        ' reports to.
        Mouse(second, "Down", MouseButtons.Left, 10, 10)
        Assert.That(Global.DorviRio.DorviRio.CenterPanel.SelectedDock, [Is].SameAs(second), "a click selects the tile")
        Mouse(second, "Down", MouseButtons.Middle, 10, 10)
        ' A y of -second.Top in tile coordinates is the top edge of the tile's parent, so the
        ' middle-button drag takes the tile above every other tile.
        Mouse(second, "Move", MouseButtons.Middle, 10, -second.Top)
        Mouse(second, "Up", MouseButtons.Middle, 10, -second.Top)
        ' Charger 1 comes from the fixture's own setup. The saved order must now put the dragged
        ' tile first.
        Assert.That(SavedSystems, [Is].EqualTo({"Second", "Charger 1"}))
        ' Sorting the tiles by Top checks that the on-screen order agrees with the saved one.
        Assert.That(Descendants(Of SystemDockPanel)(form).OrderBy(Function(t) t.Top).Select(Function(t) t.system.Display), [Is].EqualTo({"Second", "Charger 1"}))
    End Sub

    <Test>
    Public Sub SelectedTilesWorkOfflineAndAreRemoved()
        Dim form = Start(Tuple.Create("Second", FreePort()), Tuple.Create("Third", FreePort()))
        Dim tiles = Descendants(Of SystemDockPanel)(form)
        ' The multi-selection menu is the ContextMenuStrip in the first tile's Tag. Its items are
        ' captured once and used for both the offline and the remove actions.
        Dim multiMenu = CType(tiles(0).Tag, ContextMenuStrip).Items.Cast(Of ToolStripItem)
        tiles(0).isSelected = True
        tiles(1).isSelected = True
        multiMenu.Single(Function(i) i.Text = "Work Offline").PerformClick()
        ' Three flags are expected, so Start adds two tiles beside one already there, and only the
        ' two selected tiles go offline.
        Assert.That(tiles.Select(Function(t) t.system.WorkingOffline), [Is].EqualTo({True, True, False}))

        JoinGroup(form, "Line A", tiles(0).system.Display, addGroup:=True)
        ' tiles(1) must survive the removal, so its selection from the offline step must not carry
        ' over to it.
        tiles(0).isSelected = True
        tiles(2).isSelected = True
        multiMenu.Single(Function(i) i.Text = "Remove Systems").PerformClick()
        ' The tiles list still holds the removed controls, so their system names can still be read
        ' for the checks.
        Assert.That(Descendants(Of SystemDockPanel)(form).Select(Function(t) t.system.Display), [Is].EqualTo({tiles(1).system.Display}))
        Assert.That(SavedSystems, [Is].EqualTo({tiles(1).system.Display}))
        Assert.That(GroupingsTexts(form), Has.No.Member(tiles(0).system.Display).And.No.Member(tiles(2).system.Display))
    End Sub
End Class
