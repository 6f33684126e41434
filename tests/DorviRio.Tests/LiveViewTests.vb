Imports BeltadorNeighborhood

<TestFixture>
Public Class LiveViewTests
    Inherits DashboardTest

    <Test>
    Public Sub TagViewerListsTheStationsTagsWithTheirAliasAndChangingValuesAndMonitorsTheChosenOne()
        Dim form = Start()
        MenuItem(form, "Systems", "Groupings", "Charger 1", "Tag Viewer").PerformClick()
        Dim viewer = Application.OpenForms.OfType(Of Global.DorviRio.SubTagViewer).Single
        Dim list = Descendants(Of ListView)(viewer).Single
        Assert.That(WaitFor(Function() list.Items.Count = 4))
        Dim rows = list.Items.Cast(Of ListViewItem).ToDictionary(Function(i) CStr(i.Tag))
        Assert.That(rows("Cycle.Step").SubItems(3).Text, [Is].EqualTo("Cycle Step"))
        Dim running = rows("Cycle.Running").SubItems(2)
        Dim first = running.Text
        Assert.That(WaitFor(Function() running.Text <> first, 5), "values are refreshed")

        rows("Charge.Weight").Selected = True
        list.ContextMenuStrip.Items(0).PerformClick()
        Dim monitor = Application.OpenForms.OfType(Of Global.DorviRio.SubTagViewer).Single(Function(f) f IsNot viewer)
        Dim watched = Descendants(Of ListView)(monitor).Single
        Assert.That(WaitFor(Function() watched.Items.Count = 1))
        Assert.That(CStr(watched.Items(0).Tag), [Is].EqualTo("Charge.Weight"))
    End Sub
End Class
