Partial Class ProcessEvaluation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Instance-level, so each ProcessEvaluation form keeps its own FlexGraph.
    ''' </summary>
    Private myRBAR As BeltadorGraphics.FlexGraph
End Class
