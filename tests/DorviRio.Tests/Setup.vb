''' <summary>Each tile of the program keeps thread-pool threads busy (for good, once its station stops answering), and the tests make many
''' tiles; without spare threads the HTTP requests, which wait for the pool, time out.</summary>
<SetUpFixture>
Public Class Setup
    <OneTimeSetUp>
    Public Sub EnoughThreads()
        Threading.ThreadPool.SetMinThreads(200, 200)
    End Sub
End Class
