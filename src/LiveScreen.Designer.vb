<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LiveScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.VNCPanel1 = New VNCPanel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TakeControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecordScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'VNCPanel1
        '
        Me.VNCPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VNCPanel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.VNCPanel1.Location = New System.Drawing.Point(0, 0)
        Me.VNCPanel1.Name = "VNCPanel1"
        Me.VNCPanel1.Size = New System.Drawing.Size(811, 512)
        Me.VNCPanel1.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TakeControlToolStripMenuItem, Me.RecordScreenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(150, 48)
        '
        'TakeControlToolStripMenuItem
        '
        Me.TakeControlToolStripMenuItem.Name = "TakeControlToolStripMenuItem"
        Me.TakeControlToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.TakeControlToolStripMenuItem.Text = "Take Control"
        '
        'RecordScreenToolStripMenuItem
        '
        Me.RecordScreenToolStripMenuItem.Name = "RecordScreenToolStripMenuItem"
        Me.RecordScreenToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.RecordScreenToolStripMenuItem.Text = "Record Screen"
        '
        'LiveScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(811, 512)
        Me.Controls.Add(Me.VNCPanel1)
        Me.KeyPreview = True
        Me.Name = "LiveScreen"
        Me.Text = "Live View"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VNCPanel1 As VNCPanel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TakeControlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecordScreenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
