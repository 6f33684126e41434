''' <summary>Each tile of the program keeps thread-pool threads busy while its window lives, and the tests make many windows.</summary>
<SetUpFixture>
Public Class Setup
    <OneTimeSetUp>
    Public Sub EnoughThreads()
        Threading.ThreadPool.SetMinThreads(100, 100)
    End Sub
End Class
