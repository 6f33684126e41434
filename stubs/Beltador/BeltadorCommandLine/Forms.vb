' Stand-in for the maker's BeltadorCommandLine library, which can't be had.

Imports BeltadorEngine3
Imports BeltadorEngine3.FormView

Namespace BeltadorCommandLine
    ''' <summary>A command prompt on a station: each line typed is sent to it (its /COMMAND request) and its answer shown.</summary>
    Public Class CommandLineForm
        Inherits Form
        Private ReadOnly output As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Name = "output"}
        Private ReadOnly input As New TextBox With {.Dock = DockStyle.Bottom, .Name = "input"}
        Private host, port As String
        Public Sub New()
            Text = "Command Prompt"
            Controls.AddRange({output, input})
            AddHandler input.KeyDown, Sub(s, e)
                                          If e.KeyCode <> Keys.Enter Then Return
                                          Run(input.Text)
                                          input.Clear()
                                      End Sub
        End Sub
        Public Sub DisplayForm(host As String, port As String)
            Me.host = host
            Me.port = port
            Text = "Command Prompt - " & host & ":" & port
            Show()
        End Sub
        Private Sub Run(command As String)
            Dim answer As String
            Try
                answer = CStr(StationClient.Request(host, port, "/COMMAND?TEXT=" & Uri.EscapeDataString(command))("ObjectData"))
            Catch ex As Exception
                answer = ex.Message
            End Try
            output.AppendText("> " & command & vbCrLf & answer & vbCrLf)
        End Sub
    End Class

    ''' <summary>The folders and files of a station's configuration folder: a double-click opens a folder (".." the one above)
    ''' or fetches a file into Files\host_port\.</summary>
    Public Class RemoteFileBrowser
        Inherits Form
        Private Const ROOT = "%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Private ReadOnly files As New ListBox With {.Dock = DockStyle.Fill, .Name = "files"}
        Private sys As BeltadorNeighborhood.BeltadorSystem
        Private current As String
        Public Sub New()
            Text = "File Explorer"
            Controls.Add(files)
            AddHandler files.DoubleClick, Sub() Open(CStr(files.SelectedItem))
        End Sub
        Public Sub DisplayForm(sys As BeltadorNeighborhood.BeltadorSystem)
            Me.sys = sys
            Text = "File Explorer - " & sys.Display
            List(ROOT)
            Show()
        End Sub
        ''' <summary>Lists a folder of the station: ".." below the top, its folders, then its files.</summary>
        Private Sub List(folderPath As String)
            Dim folder = CType(StationClient.RequestObject(sys.HostToRead, sys.ListenPort, "/GETDIRECTORYINFO?PATH=" & Uri.EscapeDataString(folderPath)), BeltadorDirectoryInfo)
            current = folderPath
            files.Items.Clear()
            If folderPath <> ROOT Then files.Items.Add("..")
            files.Items.AddRange(folder.GetDirectories)
            files.Items.AddRange(folder.GetFiles.Select(Function(f) f.FullName).ToArray)
        End Sub
        Private Sub Open(item As String)
            If item Is Nothing Then
                Return
            ElseIf item = ".." Then
                List(current.Substring(0, current.TrimEnd("\"c).LastIndexOf("\"c)))
            ElseIf item.EndsWith("\") Then
                List(item)
            Else
                Fetch(item)
            End If
        End Sub
        Private Sub Fetch(fullName As String)
            Try
                Dim file = CType(StationClient.RequestObject(sys.HostToRead, sys.ListenPort, "/GETFILE?PATH=" & Uri.EscapeDataString(fullName)), BeltaDorFile)
                file.Save(AppDomain.CurrentDomain.BaseDirectory & "Files\" & sys.HostName & "_" & sys.ListenPort & "\" & file.Name)
                BeltadorComponents.Toasts.ToastManager.AddToast(New BeltadorComponents.Toasts.ToastNotification(Me, file.Name & " saved"))
            Catch ex As Exception
                MessageBox.Show(Me, "Failed to fetch " & fullName & ": " & ex.Message, "File Explorer")
            End Try
        End Sub
    End Class
End Namespace
