Imports DorviRio.Controls

<TestFixture>
Public Class StartTests
    Inherits DashboardTest

    <Test>
    Public Sub MainWindowShowsATileAndAnOnlineDotPerSystem()
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        Dim tiles = Descendants(Of SystemDockPanel)(form)
        Assert.That(tiles.Select(Function(t) t.system.Display), [Is].EquivalentTo({"Charger 1", "Dead Station"}))

        Dim online = MenuItem(form, "Systems", "Groupings", "Charger 1")
        Dim offline = MenuItem(form, "Systems", "Groupings", "Dead Station")
        Assert.That(WaitFor(Function() online.Image Is Mod_DashboardMain.imgGreenDot), "online station's dot")
        Assert.That(WaitFor(Function() offline.Image Is Mod_DashboardMain.imgRedDot), "offline station's dot")
    End Sub
End Class
