Namespace Controls

Partial Class SizeablePanel
    Inherits System.Windows.Forms.Panel

    Private Sub InitializeComponent()
        SuspendLayout()
        '
        'SizeablePanel
        '
        ResumeLayout(False)
    End Sub

End Class
End Namespace
