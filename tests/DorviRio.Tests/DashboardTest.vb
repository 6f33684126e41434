''' <summary>A test of the dashboard: a stand-in station, a data folder of its own, and nothing left open after it.</summary>
Public MustInherit Class DashboardTest
    Protected station As Process
    Protected port As Integer
    Protected folder As String

    ''' <summary>Starts the stand-in station and makes a neighbourhood of it (and of any other systems named) in a new data folder.</summary>
    Protected Function Start(ParamArray others As Tuple(Of String, Integer)()) As Global.DorviRio.DorviRio
        Return StartOn(Nothing, others)
    End Function

    ''' <summary>As Start, with the station serving the data folder given.</summary>
    Protected Function StartOn(data As String, ParamArray others As Tuple(Of String, Integer)()) As Global.DorviRio.DorviRio
        station = StartStation(port, data)
        folder = NewNeighborhood({Tuple.Create("Charger 1", port)}.Concat(others).ToArray)
        Return MainForm()
    End Function

    ''' <summary>A copy of the stand-in station's data folder, changed as given, for a station of its own.</summary>
    Protected Function StationData(Optional change As Action(Of String) = Nothing) As String
        Dim data = Path.Combine(Path.GetTempPath, "station-" & Guid.NewGuid.ToString("N"))
        My.Computer.FileSystem.CopyDirectory(Path.Combine(TestContext.CurrentContext.TestDirectory, "data"), data)
        change?.Invoke(data)
        Return data
    End Function

    ''' <summary>The cache folder of a system in the program's Files folder.</summary>
    Protected Function FilesFolder(sys As BeltadorNeighborhood.BeltadorSystem) As String
        Return Path.Combine(TestContext.CurrentContext.TestDirectory, "Files", sys.HostName & "_" & sys.ListenPort)
    End Function

    <TearDown>
    Public Sub CloseAll()
        StopAnswering()
        If station IsNot Nothing AndAlso Not station.HasExited Then station.Kill()
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
    End Sub

    ''' <summary>The Display of each SYSTEM of the data folder's System.xml, in order.</summary>
    Protected Function SavedSystems() As List(Of String)
        Return XDocument.Load(folder & "System.xml").Root.Elements("SYSTEM").Select(Function(e) e.Element("Display").Value).ToList
    End Function
End Class
