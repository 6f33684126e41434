' Stand-in for the maker's BeltadorComponents library, which can't be had.
Imports BeltadorEngine3

Namespace BeltadorComponents.Video
    ''' <summary>The screen recordings a station keeps (its Recordings folder), beside the triggers that start them.</summary>
    Public Class RecordingViewer
        Inherits Form
        Public Property Address As String
        Public Sub New(configurationPath As String, triggers As DataSet)
            Text = "Screen Recordings"
            FormView.ShowDataSets(Me, triggers)
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            Dim station As New Uri(Address)
            Dim recordings As New ListBox With {.Dock = DockStyle.Bottom, .Height = 100, .Name = "recordings"}
            Try
                Dim folder = CType(StationClient.RequestObject(station.Host, station.Port.ToString, "/GETDIRECTORYINFO?PATH=" & Uri.EscapeDataString("..\Recordings")), BeltadorDirectoryInfo)
                recordings.Items.AddRange(folder.GetFiles.Select(Function(f) f.FullName.Substring(f.FullName.LastIndexOf("\"c) + 1)).ToArray)
            Catch ex As IOException
                ' The station has recorded nothing yet.
            End Try
            Controls.Add(recordings)
            MyBase.OnLoad(e)
        End Sub
    End Class

    ''' <summary>Sends the files dropped on it, or chosen by a click, to the station's configuration folder.</summary>
    Public Class FileDropForm
        Inherits Form
        Public Property Address As String
        Private ReadOnly configurationPath As String
        Private ReadOnly label As New Label With {.Dock = DockStyle.Fill, .Name = "path", .TextAlign = ContentAlignment.MiddleCenter}
        Public Sub New(configurationPath As String)
            Text = "Remote File Drop"
            Me.configurationPath = configurationPath
            label.Text = "Drop files here, or click to choose them, to send them to " & configurationPath
            AllowDrop = True
            Controls.Add(label)
            AddHandler label.Click, Sub()
                                        Using choose As New OpenFileDialog With {.Multiselect = True}
                                            If choose.ShowDialog(Me) = DialogResult.OK Then Send(choose.FileNames)
                                        End Using
                                    End Sub
        End Sub
        Protected Overrides Sub OnDragEnter(e As DragEventArgs)
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
            MyBase.OnDragEnter(e)
        End Sub
        Protected Overrides Sub OnDragDrop(e As DragEventArgs)
            Send(CType(e.Data.GetData(DataFormats.FileDrop), String()))
            MyBase.OnDragDrop(e)
        End Sub
        Private Sub Send(files As String())
            Try
                For Each file In files
                    StationClient.Send(configurationPath & Uri.EscapeDataString(Path.GetFileName(file)), IO.File.ReadAllBytes(file))
                Next
                label.Text = "Sent " & String.Join(", ", files.Select(Function(f) Path.GetFileName(f))) & " to " & configurationPath
            Catch ex As Exception
                MessageBox.Show(Me, "Failed to send the files: " & ex.Message, "Remote File Drop")
            End Try
        End Sub
    End Class
End Namespace
