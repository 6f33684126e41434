''' <summary>Each tile of the program keeps thread-pool threads busy (for good, once its station stops answering), and the tests make many
''' tiles; without spare threads the HTTP requests, which wait for the pool, time out.</summary>
<SetUpFixture>
Public Class Setup
    <OneTimeSetUp>
    Public Sub EnoughThreads()
        Threading.ThreadPool.SetMinThreads(200, 200)
    End Sub

    ''' <summary>The program names its own version (Assembly.GetEntryAssembly) in its screen requests, and the test domain has none until an
    ''' assembly is run in it: the stand-in station is, and stops at once on a port that is no number.</summary>
    <OneTimeSetUp>
    Public Sub AnEntryAssembly()
        Try
            AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(TestContext.CurrentContext.TestDirectory, "Station.exe"), {"none"})
        Catch ex As FormatException
        End Try
    End Sub
End Class
