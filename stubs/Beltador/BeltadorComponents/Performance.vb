' Stand-in for the maker's BeltadorComponents library, which can't be had: a station's CPU and memory figures.

Namespace BeltadorComponents.Performance

    Public Class PerformanceData
        Public Property Source As String
        Public Property Time As Date
        Public Property Value As String
        Public Property MemoryValue As String
    End Class

    Public Class DataAddedArgs
        Inherits EventArgs
        Public ReadOnly Property Data As PerformanceData
        Public Sub New(data As PerformanceData)
            Me.Data = data
        End Sub
    End Class

    ''' <summary>Collects, every PollInterval, the CPU and memory figures that the station at a host reports (its
    ''' /GETPERFORMANCE request; the port is that of the neighbourhood's system at the host), keeping the last MaxPoints:
    ''' the CPU figures as "Processor" samples, the memory figures as "Memory" ones.</summary>
    Public Class DataClient
        Public Shared PollInterval As Integer = 1000
        Public Shared MaxPoints As Integer = 60
        Public Event OnDataAdded(sender As Object, e As DataAddedArgs)
        Public ReadOnly Property Host As String
        Public ReadOnly Property CpuData As New Queue(Of PerformanceData)
        Public ReadOnly Property MemoryData As New Queue(Of PerformanceData)
        Public Sub New(host As String)
            Me.Host = host
            Dim t As New Threading.Thread(AddressOf Poll) With {.IsBackground = True, .Name = "Performance " & host}
            t.Start()
        End Sub

        ''' <summary>Polls while the neighbourhood it was made in is the program's (a reloaded one drops its tiles).</summary>
        Private Sub Poll()
            Dim systems = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            Do While systems Is BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
                Threading.Thread.Sleep(PollInterval)
                Dim sys = systems.FirstOrDefault(Function(x) x.HostToRead = Host AndAlso x.Online)
                If sys Is Nothing Then Continue Do
                Try
                    Dim figures = CStr(BeltadorEngine3.StationClient.Request(Host, sys.ListenPort, "/GETPERFORMANCE", 2000)("ObjectData")).Split(";"c)
                    Dim cpu As New PerformanceData With {.Source = "Processor", .Time = Now, .Value = figures(0)}
                    Dim memory As New PerformanceData With {.Source = "Memory", .Time = cpu.Time, .MemoryValue = figures(1)}
                    SyncLock Me
                        For Each sample In {(CpuData, cpu), (MemoryData, memory)}
                            sample.Item1.Enqueue(sample.Item2)
                            If sample.Item1.Count > MaxPoints Then sample.Item1.Dequeue()
                        Next
                    End SyncLock
                    RaiseEvent OnDataAdded(Me, New DataAddedArgs(cpu))
                    RaiseEvent OnDataAdded(Me, New DataAddedArgs(memory))
                Catch ex As Exception
                End Try
            Loop
        End Sub
        ''' <summary>Drops the handlers of OnDataAdded.</summary>
        Public Sub ResetHandler()
            OnDataAddedEvent = Nothing
        End Sub
    End Class

    Public Class AntiAliasedLabel
        Inherits Label
        Public Property TextRenderingHint As Drawing.Text.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.TextRenderingHint = TextRenderingHint
            MyBase.OnPaint(e)
        End Sub
    End Class

End Namespace
