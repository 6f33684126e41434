<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecipeReconciliationDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvDifferences = New System.Windows.Forms.ListView()
        Me.SuspendLayout()
        '
        'lvDifferences
        '
        Me.lvDifferences.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDifferences.FullRowSelect = True
        Me.lvDifferences.HideSelection = False
        Me.lvDifferences.Location = New System.Drawing.Point(0, 0)
        Me.lvDifferences.Name = "lvDifferences"
        Me.lvDifferences.Size = New System.Drawing.Size(982, 453)
        Me.lvDifferences.TabIndex = 0
        Me.lvDifferences.UseCompatibleStateImageBehavior = False
        Me.lvDifferences.View = System.Windows.Forms.View.Details
        '
        'RecipeReconciliationDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(982, 453)
        Me.Controls.Add(Me.lvDifferences)
        Me.Name = "RecipeReconciliationDetails"
        Me.Text = "RecipeReconciliationDetails"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lvDifferences As ListView
End Class
