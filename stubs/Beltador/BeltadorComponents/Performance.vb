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

    ''' <summary>Collects the performance figures a station at a host reports.</summary>
    Public Class DataClient
        Public Event OnDataAdded(sender As Object, e As DataAddedArgs)
        Public ReadOnly Property Host As String
        Public ReadOnly Property CpuData As New Queue(Of PerformanceData)
        Public ReadOnly Property MemoryData As New Queue(Of PerformanceData)
        Public Sub New(host As String)
            Me.Host = host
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
