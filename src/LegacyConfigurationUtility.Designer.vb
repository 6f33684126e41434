<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LegacyConfigurationUtility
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
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.OpenInBrowserBTN = New System.Windows.Forms.Button()
        Me.BackBTN = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 23)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(800, 675)
        Me.WebBrowser1.TabIndex = 0
        '
        'OpenInBrowserBTN
        '
        Me.OpenInBrowserBTN.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.OpenInBrowserBTN.Location = New System.Drawing.Point(0, 698)
        Me.OpenInBrowserBTN.Name = "OpenInBrowserBTN"
        Me.OpenInBrowserBTN.Size = New System.Drawing.Size(800, 23)
        Me.OpenInBrowserBTN.TabIndex = 1
        Me.OpenInBrowserBTN.Text = "Open In Browser"
        Me.OpenInBrowserBTN.UseVisualStyleBackColor = True
        '
        'BackBTN
        '
        Me.BackBTN.Dock = System.Windows.Forms.DockStyle.Top
        Me.BackBTN.Location = New System.Drawing.Point(0, 0)
        Me.BackBTN.Name = "BackBTN"
        Me.BackBTN.Size = New System.Drawing.Size(800, 23)
        Me.BackBTN.TabIndex = 2
        Me.BackBTN.Text = "Back"
        Me.BackBTN.UseVisualStyleBackColor = True
        '
        'LegacyConfigurationUtility
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 721)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.BackBTN)
        Me.Controls.Add(Me.OpenInBrowserBTN)
        Me.Name = "LegacyConfigurationUtility"
        Me.Text = "LegacyConfigurationUtility"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents OpenInBrowserBTN As Button
    Friend WithEvents BackBTN As Button
End Class
