' Stand-in for the maker's BeltadorHMI library, which can't be had: the tag viewer a program subclasses.
Imports BeltadorEngine3.Components.Tags

Namespace BeltadorHMI

    ''' <summary>Told the station whose tags are read; the stand-in's viewers read from the system they are handed.</summary>
    Public Class TagHandler
        Private Shared ReadOnly instance As New TagHandler
        Public Shared Function GetInstance() As TagHandler
            Return instance
        End Function
        Public Sub Host(value As String)
        End Sub
        Public Sub Port(value As String)
        End Sub
    End Class

    ''' <summary>Lists tags by group; a second viewer made with ShowAsMonitor watches the tags added to it.</summary>
    Public Class frmTagViewer
        Inherits Form

        Protected lvTagList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .Name = "lvTagList"}
        Protected lviMap As New Dictionary(Of String, ListViewItem)
        Protected groupMap As New Dictionary(Of String, Integer)
        Protected MonitorList As New List(Of String)
        Protected MonitorForm As frmTagViewer
        Protected bIsMonitor As Boolean
        Protected AddToMonitorToolStripMenuItem As New ToolStripMenuItem("Add to monitor")

        Public Sub New()
            Text = "Tag Viewer"
            Size = New Size(600, 500)
            For Each c In {"Group", "Name", "Value", "Alias"}
                lvTagList.Columns.Add(c, 140)
            Next
            lvTagList.ContextMenuStrip = New ContextMenuStrip
            lvTagList.ContextMenuStrip.Items.Add(AddToMonitorToolStripMenuItem)
            Controls.Add(lvTagList)
        End Sub

        Protected Overridable Sub frmTagViewer_Load(sender As Object, e As EventArgs)
        End Sub

        Protected Overridable Sub AddToMonitorToolStripMenuItem_Click(sender As Object, e As EventArgs)
        End Sub

        ''' <summary>Adds a row to the list (from any thread).</summary>
        Protected Sub AddLVIToListView(item As ListViewItem)
            If lvTagList.InvokeRequired Then
                lvTagList.BeginInvoke(Sub() lvTagList.Items.Add(item))
            Else
                lvTagList.Items.Add(item)
            End If
        End Sub

        ''' <summary>Shows this viewer as the monitor of another one.</summary>
        Public Sub ShowAsMonitor(owner As frmTagViewer)
            bIsMonitor = True
            Text = "Monitor - " & owner.Text
            MdiParent = owner.MdiParent
            Show()
        End Sub

        ''' <summary>Adds a tag (or its full name) to the tags this monitor shows.</summary>
        Public Sub AddToMonitorList(tag As Object)
            Dim name = If(TypeOf tag Is Tag, DirectCast(tag, Tag).FullName, CStr(tag))
            If Not MonitorList.Contains(name) Then MonitorList.Add(name)
        End Sub
    End Class

End Namespace
