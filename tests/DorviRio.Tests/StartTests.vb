Imports DorviRio.Controls

<TestFixture>
Public Class StartTests
    Private station As Process

    <TearDown>
    Public Sub StopStation()
        If station IsNot Nothing AndAlso Not station.HasExited Then station.Kill()
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
    End Sub

    <Test>
    Public Sub MainWindowShowsATileAndAnOnlineDotPerSystem()
        Dim port As Integer
        station = StartStation(port)
        NewNeighborhood(Tuple.Create("Charger 1", port), Tuple.Create("Dead Station", FreePort()))

        Dim form = MainForm()
        Dim tiles = Descendants(Of SystemDockPanel)(form)
        Assert.That(tiles.Select(Function(t) t.system.Display), [Is].EquivalentTo({"Charger 1", "Dead Station"}))

        Dim online = MenuItem(form, "Systems", "Groupings", "Charger 1")
        Dim offline = MenuItem(form, "Systems", "Groupings", "Dead Station")
        Assert.That(WaitFor(Function() online.Image Is Mod_DashboardMain.imgGreenDot), "online station's dot")
        Assert.That(WaitFor(Function() offline.Image Is Mod_DashboardMain.imgRedDot), "offline station's dot")
    End Sub
End Class
