' Holds this form's menu item fields and a handler that opens a restart window for a chosen
' system. The handler reads a DataRow from the clicked menu item's Tag and wraps it in a
' BeltadorSystem. It then awaits the "CanOpenRestartForm" security check and, only if that returns
' True, shows a RestartForm inside this window with that system.
Partial Class DorviRio
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuRecipeToOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProcesses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StationMonitorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDashboardEnvironment As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Typed as a separator, so it cannot be clicked despite its name.
    ''' </summary>
    Friend WithEvents XxToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SPCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUnitTrace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecipeReconciliation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlowmetersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegionTestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearAllCachedDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadConfigurationFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents AutoDiscoveryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManualEntryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private Async Sub OpenRestartForm(sender As Object, e As EventArgs)
        ' The sender must be a ToolStripMenuItem whose Tag is a DataRow, or the casts throw
        ' InvalidCastException.
        Dim system As New BeltadorNeighborhood.BeltadorSystem(CType(CType(sender, ToolStripMenuItem).Tag, DataRow), True)
        If Await DashboardGlobal.CheckSecurity(system, "CanOpenRestartForm", Me) Then
            ' Setting MdiParent keeps the form inside this window, which requires this form to be
            ' an MDI container.
            Dim frm As New RestartForm With {.MdiParent = Me}
            frm.DisplayForm(system)
        End If
    End Sub
End Class
