Namespace Controls
Partial Class SystemDockPanel

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
