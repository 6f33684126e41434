Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>What the tests share: a stand-in station on a free port, a data folder, and the main form as the program makes it.</summary>
Public Module Harness

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>Starts the stand-in station on a free port (or again on the one given), serving the data folder given (its own by default).</summary>
    Public Function StartStation(ByRef port As Integer, Optional dataFolder As String = Nothing, Optional samePort As Boolean = False) As Process
        If Not samePort Then port = FreePort()
        Dim exe = Path.Combine(TestContext.CurrentContext.TestDirectory, "Station.exe")
        Dim args = """" & exe & """ " & port & If(dataFolder Is Nothing, "", " """ & dataFolder & """")
        Dim p = Process.Start(New ProcessStartInfo("mono", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        p.StandardOutput.ReadLine()
        Return p
    End Function

    ''' <summary>A new empty data folder, made the neighbourhood's, with a System.xml of the systems given (name, port).</summary>
    Public Function NewNeighborhood(ParamArray systems As Tuple(Of String, Integer)()) As String
        Dim folder = Path.Combine(Path.GetTempPath, "dorvirio-" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(folder)
        Dim root As New XElement("SYSTEMS")
        Dim i = 0
        For Each s In systems
            i += 1
            root.Add(New XElement("SYSTEM", New XElement("Display", s.Item1), New XElement("GUID", Guid.NewGuid.ToString),
                New XElement("SIQSerial", 1000 + i), New XElement("HostName", "localhost"), New XElement("IP", "127.0.0.1"),
                New XElement("ListenPort", s.Item2), New XElement("SystemType", "Refrigerant Charger"), New XElement("Generation", 1)))
        Next
        root.Save(folder & "System.xml")
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.ReloadNeighborhood(folder)
        Return folder
    End Function

    ''' <summary>The main form as the program's MyApplication makes it, shown.</summary>
    Public Function MainForm() As Global.DorviRio.DorviRio
        Dim appType = GetType(Global.DorviRio.DorviRio).Assembly.GetType("DorviRio.My.MyApplication")
        Dim app = Activator.CreateInstance(appType, True)
        appType.GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Dim form = CType(appType.GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(app), Global.DorviRio.DorviRio)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Pumps the window messages until the condition holds; False if it does not within the time.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim until = Now.AddSeconds(seconds)
        While Now < until
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ''' <summary>Once a form that matches opens (a modal one included), runs the action on it; returns a check that it ran.</summary>
    Public Function WhenShown(match As Func(Of Form, Boolean), action As Action(Of Form)) As Func(Of Boolean)
        Dim done = False
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso match(x))
                               If f Is Nothing Then Return
                               t.Stop()
                               t.Dispose()
                               action(f)
                               done = True
                           End Sub
        t.Start()
        Return Function() done
    End Function

    ''' <summary>A control or menu item of a form, by its field name.</summary>
    Public Function Member(Of T)(form As Form, name As String) As T
        Return CType(form.GetType.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), T)
    End Function

    ''' <summary>Raises a mouse event (Down, Move, Up) on a control as the mouse would.</summary>
    Public Sub Mouse(c As Control, what As String, button As MouseButtons, x As Integer, y As Integer)
        c.GetType.GetMethod("OnMouse" & what, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New MouseEventArgs(button, 1, x, y, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks the button with that text in the form.</summary>
    Public Sub Click(form As Form, text As String)
        Descendants(Of Button)(form).First(Function(b) b.Text = text).PerformClick()
    End Sub

    ''' <summary>Answers the next file dialog with a file name.</summary>
    Public Function ChooseFile(path As String, Optional button As String = "Open") As Func(Of Boolean)
        Return WhenShown(Function(f) f.GetType.Name = "DialogForm", Sub(f)
                                                                        Descendants(Of ComboBox)(f).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = path
                                                                        Click(f, button)
                                                                    End Sub)
    End Function

    ''' <summary>Answers the next folder dialog with a folder, opening the tree down to it from My Computer.</summary>
    Public Function ChooseFolder(path As String) As Func(Of Boolean)
        Return WhenShown(Function(f) f.Text = "Browse For Folder", Sub(f)
                                                                       Dim tree = Descendants(Of TreeView)(f).Single
                                                                       Dim realPath = Function(n As TreeNode) CStr(n.GetType.GetField("realPath", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(n))
                                                                       Dim node = tree.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "My Computer")
                                                                       node.Expand()
                                                                       node = node.Nodes.Cast(Of TreeNode).First(Function(n) realPath(n) = "/")
                                                                       For Each part In path.Trim("/"c).Split("/"c)
                                                                           node.Expand()
                                                                           Application.DoEvents()
                                                                           node = node.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = part)
                                                                       Next
                                                                       tree.SelectedNode = node
                                                                       Click(f, "OK")
                                                                   End Sub)
    End Function

    ''' <summary>Answers the next sign-in dialog with a user and password (Nothing: Cancel).</summary>
    Public Function SignIn(user As String, Optional password As String = Nothing) As Func(Of Boolean)
        Return WhenShown(Function(f) f.GetType.Name = "LoginScreen", Sub(f)
                                                                         If user Is Nothing Then
                                                                             Click(f, "Cancel")
                                                                             Return
                                                                         End If
                                                                         Descendants(Of TextBox)(f).Single(Function(t) t.Name = "user").Text = user
                                                                         Descendants(Of TextBox)(f).Single(Function(t) t.Name = "password").Text = If(password, user)
                                                                         Click(f, "OK")
                                                                     End Sub)
    End Function

    ''' <summary>The rows a stand-in form shows in its grids and trees.</summary>
    Public Function ShownRows(f As Form) As Integer
        Return Descendants(Of DataGridView)(f).Sum(Function(g) CType(g.DataSource, DataTable).Rows.Count) + Descendants(Of TreeView)(f).Sum(Function(t) t.Nodes.Count) + Descendants(Of ListView)(f).Sum(Function(l) l.Items.Count)
    End Function

    ''' <summary>Answers the next InputBox with a text.</summary>
    Public Function AnswerInput(title As String, text As String) As Func(Of Boolean)
        Return WhenShown(Function(f) f.Text = title, Sub(f)
                                                         Descendants(Of TextBox)(f).Single.Text = text
                                                         Click(f, "OK")
                                                     End Sub)
    End Function

    ''' <summary>Puts the system named into the group with the group's Edit Group Members (Add Grouping... first when asked).</summary>
    Public Sub JoinGroup(form As Form, group As String, display As String, Optional addGroup As Boolean = False)
        If addGroup Then
            AnswerInput("Add New Group", group)
            MenuItem(form, "Systems", "Groupings", "Add Grouping...").PerformClick()
        End If
        WhenShown(Function(f) TypeOf f Is Global.DorviRio.GroupForm, Sub(f)
                                                                          Descendants(Of ListView)(f).Single(Function(l) l.Name = "lvAvailable").Items.Cast(Of ListViewItem).First(Function(i) i.Text.StartsWith(display & "(")).Selected = True
                                                                          Click(f, "-->")
                                                                          Click(f, "Apply Group Membership Changes")
                                                                      End Sub)
        MenuItem(form, "Systems", "Groupings", group, "Edit Group Members").PerformClick()
    End Sub

    ''' <summary>Answers the next SystemForm: sets the fields named (name, value, name, value ...) and clicks the button.</summary>
    Public Function AnswerSystemForm(button As String, ParamArray fields As String()) As Func(Of Boolean)
        Return WhenShown(Function(f) TypeOf f Is BeltadorHybridUI.SystemForm, Sub(f)
                                                                                  Dim edited = Descendants(Of PropertyGrid)(f).Single.SelectedObject
                                                                                  For i = 0 To fields.Length - 1 Step 2
                                                                                      edited.GetType.GetProperty(fields(i)).SetValue(edited, fields(i + 1))
                                                                                  Next
                                                                                  Click(f, button)
                                                                              End Sub)
    End Function

    ''' <summary>Answers the next message box with OK (or the button named), keeping its text.</summary>
    Public Function AnswerMessage(Optional button As String = "OK") As Func(Of String)
        Dim text As String = Nothing
        WhenShown(AddressOf IsMessageBox, Sub(f)
                                              text = MessageText(f)
                                              Click(f, button)
                                          End Sub)
        Return Function() text
    End Function

    Private ReadOnly answering As New List(Of Timer)

    ''' <summary>From now until StopAnswering, answers every message box with OK and keeps its text.</summary>
    Public Function CollectMessages() As List(Of String)
        Dim texts As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso IsMessageBox(x)).ToList
                                   texts.Add(MessageText(f))
                                   Click(f, "OK")
                               Next
                           End Sub
        answering.Add(t)
        t.Start()
        Return texts
    End Function

    Public Sub StopAnswering()
        answering.ForEach(Sub(t) t.Dispose())
        answering.Clear()
    End Sub

    ''' <summary>Whether the form is a message box.</summary>
    Public Function IsMessageBox(f As Form) As Boolean
        Return f.GetType.Name = "MessageBoxForm"
    End Function

    ''' <summary>The text of a message box.</summary>
    Public Function MessageText(box As Form) As String
        Return CStr(box.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box))
    End Function

    ''' <summary>Every control of that type inside the control, at any depth, in order.</summary>
    Public Function Descendants(Of T As Control)(parent As Control) As List(Of T)
        Dim result As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then result.Add(CType(c, T))
            result.AddRange(Descendants(Of T)(c))
        Next
        Return result
    End Function

    ''' <summary>The texts (trimmed) of the items under Systems > Groupings.</summary>
    Public Function GroupingsTexts(form As Form) As IEnumerable(Of String)
        Return MenuItem(form, "Systems", "Groupings").DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text.Trim)
    End Function

    ''' <summary>A menu item by the path of its texts (trimmed), from the form's menu strip.</summary>
    Public Function MenuItem(form As Form, ParamArray path As String()) As ToolStripMenuItem
        Dim items As ToolStripItemCollection = form.MainMenuStrip.Items
        Dim found As ToolStripMenuItem = Nothing
        For Each p In path
            found = items.OfType(Of ToolStripMenuItem).First(Function(m) m.Text.Replace("&", "").Trim = p)
            items = found.DropDownItems
        Next
        Return found
    End Function
End Module
