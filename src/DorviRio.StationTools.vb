Imports System.IO
Imports System.Security.Cryptography
Imports BeltadorAnalytics
Imports BeltadorComponents
Imports BeltadorComponents.SnifferTests.Ui
Imports BeltadorComponents.SnifferTests.Viewer
Imports BeltadorComponents.Video
Imports BeltadorCustomizations
Imports BeltadorEngine3
Imports BeltadorNeighborhood
Imports System.Drawing.Imaging
Imports BeltadorComponents.SnifferTests
Imports GlobalLog = BeltadorEngine3.Log
Imports System.Windows
Imports DorviRio.Controls
Imports System.Windows.Forms.Integration
Imports BeltadorEngine3.HttpImplementation.WebServer
Imports BeltadorGlobal.Global
Imports BeltadorSecurity.Security
Imports SecurityCredentials = BeltadorSecurity.Credentials


Partial Public Class DorviRio
    Inherits Form

#Region "Localization"
#End Region

#Region "Systems"


#Region "New - Systems Responder Handlers"

#End Region

#Region "Systems Responder Handlers"

    ''' <summary>
    ''' Async Sub event handler that shows the sniffer-test history viewer for the chosen system.
    ''' The analytics call runs before the Try, so its failure is not caught here.
    ''' </summary>
    Private Async Sub ViewSniffHistory(sender As Object, e As EventArgs)
        Analytics.Instance.Form("SnifferTestHistory")
        Dim system As BeltadorSystem
        Try
            ' The sender must be a ToolStripMenuItem whose Tag holds the BeltadorSystem. Otherwise
            ' DirectCast throws InvalidCastException.
            system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)
            ' RecordViewer.Repo is shared state, not a local, so it must be assigned and loaded
            ' before the viewer is built. A failure inside GetSnifferTestsRepo is also caught
            ' below and shown in a message box.
            RecordViewer.Repo = GetSnifferTestsRepo(system)
            ' Load runs on a thread pool thread and is awaited, so the viewer opens once the
            ' repository has loaded, and an exception thrown by Load is shown by the Catch.
            Dim fnLoad As Action = Sub()
                                       RecordViewer.Repo.Load()
                                   End Sub
            Await Task.Run(fnLoad)
            ' The viewer receives only the host and port. Any loaded test data it shows has to
            ' come through RecordViewer.Repo as set above.
            Dim f As New ResultsViewer(system.HostToRead, system.ListenPort)

            ' A WPF window shown modelessly from a Windows Forms application needs this call so
            ' that keyboard input reaches its controls.
            ElementHost.EnableModelessKeyboardInterop(f)
            f.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the sniffer-test editor for the chosen system. The method contains no Await, so it
    ''' runs straight through on the UI thread. The casts sit outside any Try, so a wrong sender or
    ''' Tag throws out of the handler.
    ''' </summary>
    Private Async Sub EditSnifferTests(sender As Object, e As EventArgs)
        Dim system As BeltadorSystem
        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        Analytics.Instance.Form("SnifferTest")

        Dim streamLeakTag As Object = Nothing

        ' Looking up the tag is best-effort. Any exception is swallowed and leaves streamLeakTag
        ' as Nothing, and a Nothing tag list does the same through the ?. operator.
        Try
            ' The name comes out as "TAGGROUP::SniffTest::TAG::StreamGlobalLeakRate".
            Dim targetTagName = String.Format("TAGGROUP::{0}::TAG::StreamGlobalLeakRate", "SniffTest")
            streamLeakTag = GatherTagList(system)?.Tag(targetTagName)
        Catch exTag As Exception
        End Try

        Dim snifferTestRepo As SnifferTestRepoBase = GetSnifferTestsRepo(system)

        ' The second argument is True only when the leak-rate tag was found. It is False after any
        ' lookup failure.
        Dim window As New TestsEditWindow(snifferTestRepo, streamLeakTag IsNot Nothing)

        ElementHost.EnableModelessKeyboardInterop(window)
        window.Show()
    End Sub


    ''' <summary>
    ''' Opens the remote log viewer as an MDI child, pointed at the system's current log file.
    ''' </summary>
    Private Async Sub ShowLog(sender As Object, e As EventArgs)
        Dim system As BeltadorSystem

        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' The whole version is compared: "3.0.1" is refused, and "3.0.2" or "4.0.0" passes. A
        ' two-part string such as "3.0" has Build -1 and is refused. A string that System.Version
        ' can't parse throws here.
        If (system.AssemblyVersion Is Nothing) OrElse (New System.Version(system.AssemblyVersion) < New System.Version(3, 0, 2)) Then
            MsgBox("This feature is not supported before version 3.0.2!")
            Return
        End If

        Dim file_str As Object
        Dim configuration_data_path As String = GetConfigurationDataPath(system)

        ' Plain concatenation adds "Log\" straight after the configuration path, so that path must
        ' already end in a separator. For example, "D:\Cfg\" gives "D:\Cfg\Log\".
        Dim logFilePath = configuration_data_path & "Log\"

        ' file_str is typed Object and is later passed through CStr, so whatever GetCurrentLogFile
        ' returns must convert to a string.
        file_str = GetCurrentLogFile(system, logFilePath)

        Dim lg As GlobalLog = GlobalLog.GetInstance

        ' The instance's log folder becomes a local folder under the application directory, keyed
        ' by host and port. For example, HostName " plant1 " on port 8080 gives BaseDirectory &
        ' "Files\plant1_8080\Log\", because Trim removes the spaces. This is set before
        ' DisplayForm receives lg.
        lg.LogPath = AppDomain.CurrentDomain.BaseDirectory & "Files\" & system.HostName.Trim & "_" & system.ListenPort & "\Log\"

        'log form
        Analytics.Instance.Form("Remote Log Viewer")

        Dim log_form As New LogForm With {
            .Tag = file_str,
            .SerialNumber = system.SerialNumber
        }

        log_form.SetAddress("http://" & system.HostToRead & ":" & system.ListenPort)

        log_form.MdiParent = Me

        ' DisplayForm is given the log instance after LogPath is set, and it runs before
        ' LoadLogFiles. That way the form is set up before the file list arrives.
        log_form.DisplayForm(lg)

        ' A single-element array, so only the current log file is loaded at first.
        log_form.LoadLogFiles(Nothing, {CStr(file_str)})
    End Sub

    ''' <summary>
    ''' Opens the tag administration form once the tag group and tag files have been read from the
    ''' remote system.
    ''' </summary>
    Private Async Sub AdministerTags(sender As Object, e As EventArgs)
        Dim system As BeltadorSystem

        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)


        ' CheckSecurity is awaited before any remote read. When it returns False the handler ends
        ' without a message of its own.
        If Not Await CheckSecurity(system, "AdministerTags", Me) Then
            Return
        End If

        Dim remote_path As String = "HTTP://" & system.HostToRead & ":" & system.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim TagGroupDataSet As New DataSet, TagListDataset As New DataSet
        Try
            ' The schema is read before the data so that DataSet uses these column types, such as
            ' PollFrequency as Int64. Without it, ReadXml would infer every column as a string.
            TagGroupDataSet.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                            "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                                            "  <xs:element name=""TAGGROUPS"">" &
                                                            "    <xs:complexType>" &
                                                            "      <xs:sequence>" &
                                                            "        <xs:element name=""TAGGROUP"">" &
                                                            "          <xs:complexType>" &
                                                            "            <xs:sequence>" &
                                                            "              <xs:element name=""GroupName"" type=""xs:string"" />" &
                                                            "              <xs:element name=""GroupSource"" type=""xs:string"" />" &
                                                            "              <xs:element name=""PollFrequency"" type=""xs:long"" />" &
                                                            "              <xs:element name=""Designator"" type=""xs:string"" />" &
                                                            "            </xs:sequence>" &
                                                            "          </xs:complexType>" &
                                                            "        </xs:element>" &
                                                            "      </xs:sequence>" &
                                                            "    </xs:complexType>" &
                                                            "  </xs:element>" &
                                                            "</xs:schema>"))
            ' ReadXml given a string treats it as a URL or path, so this line fetches TagGroup.xml
            ' over HTTP.
            TagGroupDataSet.ReadXml(remote_path & "TagGroup.xml")

            ' In the TAG schema, Alias and InitialValue have minOccurs 0. Tags without them still
            ' load, and those columns are left null.
            TagListDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                           "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                                           "  <xs:element name=""TAGS"">" &
                                                           "    <xs:complexType>" &
                                                           "      <xs:sequence>" &
                                                           "        <xs:element name=""TAG"">" &
                                                           "          <xs:complexType>" &
                                                           "            <xs:sequence>" &
                                                           "              <xs:element name=""Name"" type=""xs:string"" />" &
                                                           "              <xs:element name=""GroupName"" type=""xs:string"" />" &
                                                           "              <xs:element name=""Source"" type=""xs:string"" />" &
                                                           "              <xs:element name=""TagType"" type=""xs:int"" />" &
                                                           "              <xs:element name=""BitPos"" type=""xs:int"" />" &
                                                           "              <xs:element name=""Alias"" type=""xs:string"" minOccurs=""0"" />" &
                                                           "              <xs:element name=""InitialValue"" type=""xs:string"" minOccurs=""0"" />" &
                                                           "            </xs:sequence>" &
                                                           "          </xs:complexType>" &
                                                           "        </xs:element>" &
                                                           "      </xs:sequence>" &
                                                           "    </xs:complexType>" &
                                                           "  </xs:element>" &
                                                           "</xs:schema>"))
            ' If either fetch fails, the single Catch reports it and neither dataset reaches a
            ' form.
            TagListDataset.ReadXml(remote_path & "Tag.xml")
            Dim ttgf As New BeltadorEngine3.AdministrationTag
            ' The form keeps its own caption and appends ": " plus the system's display name.
            ttgf.Text = ttgf.Text & ": " & system.Display
            ' The form gets the same remote base path, so it can address the configuration files
            ' itself.
            ttgf.DataPath = remote_path
            ttgf.TaglistDataset = TagListDataset
            ttgf.TagGroupDataset = TagGroupDataSet
            ttgf.MdiParent = Me
            ttgf.Show()
        Catch ex As Exception
            MsgBox("Failed to load remote Tag Files: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as AdministerTags: security check, fixed schema, remote PLC.xml, then the PLC
    ''' administration form as an MDI child.
    ''' </summary>
    Private Async Sub AdministerPLC(sender As Object, e As EventArgs)
        Dim system As BeltadorSystem

        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        If Not Await CheckSecurity(system, "AdministerPLC", Me) Then
            Return
        End If

        Dim remote_path As String = "HTTP://" & system.HostToRead & ":" & system.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim remote_dataset As New DataSet
        Try
            ' PLCType and DriverType are typed xs:int, so a non-integer value in PLC.xml makes
            ' ReadXml throw, and the Catch reports it.
            remote_dataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                            "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                                            "  <xs:element name=""PLCS"">" &
                                                            "    <xs:complexType>" &
                                                            "      <xs:sequence>" &
                                                            "        <xs:element name=""PLC"">" &
                                                            "          <xs:complexType>" &
                                                            "            <xs:sequence>" &
                                                            "              <xs:element name=""PLCName"" type=""xs:string"" />" &
                                                            "              <xs:element name=""PLCType"" type=""xs:int"" />" &
                                                            "              <xs:element name=""DriverType"" type=""xs:int"" />" &
                                                            "              <xs:element name=""IP"" type=""xs:string"" />" &
                                                            "            </xs:sequence>" &
                                                            "          </xs:complexType>" &
                                                            "        </xs:element>" &
                                                            "      </xs:sequence>" &
                                                            "    </xs:complexType>" &
                                                            "  </xs:element>" &
                                                            "</xs:schema>"))
            remote_dataset.ReadXml(remote_path & "PLC.xml")
            Dim ttgf As New BeltadorEngine3.AdministrationPLC
            ttgf.Text = ttgf.Text & ": " & system.Display
            ttgf.DataPath = remote_path
            ttgf.PLCDataset = remote_dataset
            ttgf.MdiParent = Me
            ttgf.Show()
        Catch ex As Exception
            MsgBox("Failed to load remote PLC file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Sub

    ''' <summary>
    ''' The cast result is used immediately, so a Tag that is not a BeltadorSystem throws. The cache
    ''' time is turned into text with CStr.
    ''' </summary>
    Private Sub ShowLastCacheTime(sender As Object, e As EventArgs)
        MsgBox("Last data cache at: " & CStr(DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem).GetLastCacheDateTime()))
    End Sub

    Private Sub SetWorkingOffline(sender As Object, e As EventArgs)
        ' Only sets the flag to True. No handler shown here clears it.
        DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem).WorkingOffline = True
    End Sub

    ''' <summary>
    ''' Takes the system directly instead of the usual sender and EventArgs, so it is called from
    ''' code rather than attached as a handler. The system's display name is used as the box title.
    ''' </summary>
    Private Sub ShowSystemVersion(sys As BeltadorSystem)
        MsgBox("System version: " & sys.AssemblyVersion, MsgBoxStyle.Information, sys.Display)
    End Sub

#End Region

#End Region


#Region "Screen Recordings and File Drop"

    ''' <summary>
    ''' Opens the remote screen-recording viewer with the trigger list read from Video.xml.
    ''' </summary>
    Private Sub ViewRemoteVideoRecorder(sender As Object, e As EventArgs)
        Dim system As BeltadorSystem

        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' The whole version is compared: "3.0.3" is refused, and "3.0.4" or "4.0.0" passes.
        If (system.AssemblyVersion Is Nothing) OrElse (New System.Version(system.AssemblyVersion) < New System.Version(3, 0, 4)) Then
            MsgBox("Video is not supported before version 3.0.4")
            Return
        End If

        ' The string keeps the configuration-path token, and "Video.xml" is appended below to form
        ' the URL.
        Dim configuration_data_path = "HTTP://" & system.HostToRead & ":" & system.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim remote_data As New DataSet
        Try
            ' The schema defines a Triggers list whose Trigger rows each hold a Tag and a Val
            ' element. It is read first so that DataSet follows this shape instead of inferring
            ' one.
            remote_data.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""UTF-8""?>" &
                                                  "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" elementFormDefault=""qualified"" attributeFormDefault=""unqualified"">" &
                                                  "          <!-- XML Schema Generated from XML Document on Fri Jun 23 2017 10:03:50 GMT-0400 (Eastern Daylight Time) -->" &
                                                  "          <!-- with XmlGrid.net Free Online Service http://xmlgrid.net -->" &
                                                  "       <xs:element name=""Triggers"">" &
                                                  "              <xs:complexType>" &
                                                  "                     <xs:sequence>" &
                                                  "                            <xs:element name=""Trigger"">" &
                                                  "                                   <xs:complexType>" &
                                                  "                                          <xs:sequence>" &
                                                  "                                                 <xs:element name=""Tag""></xs:element>" &
                                                  "                                                 <xs:element name=""Val""></xs:element>" &
                                                  "                                             </xs:sequence>" &
                                                  "                                      </xs:complexType>" &
                                                  "                               </xs:element>" &
                                                  "                        </xs:sequence>" &
                                                  "                 </xs:complexType>" &
                                                  "          </xs:element>" &
                                                  "   </xs:schema>"))
            remote_data.ReadXml($"{configuration_data_path}Video.xml")


            Dim vf As New RecordingViewer(configuration_data_path, remote_data) With {
                .Address = "HTTP://" & system.HostToRead & ":" & system.ListenPort
            }
            ' Unlike the administration forms, the caption is joined with ":" and no space.
            vf.Text = vf.Text & ":" & system.Display
            vf.MdiParent = Me
            vf.Show()
        Catch ex As Exception
            MsgBox("Failed to load remote Video file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try

    End Sub


    ''' <summary>
    ''' Opens the file-drop form for the chosen system. Nothing is fetched here, so the Catch covers
    ''' only building and showing the form.
    ''' </summary>
    Private Sub LoadRemoteFileDrop(sender As Object, e As EventArgs)
        Dim system As BeltadorSystem

        system = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' The whole version is compared: "3.0.2" is refused, and "3.0.3" or "4.0.0" passes.
        If (system.AssemblyVersion Is Nothing) OrElse (New System.Version(system.AssemblyVersion) < New System.Version(3, 0, 3)) Then
            MsgBox("File Drop is not supported before version 3.0.3")
            Return
        End If

        Try
            Dim configuration_data_path = "HTTP://" & system.HostToRead & ":" & system.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' The configuration path goes to the constructor and the bare host and port go to
            ' Address, matching the video viewer.
            Dim vf As New FileDropForm(configuration_data_path) With {
                .Address = "HTTP://" & system.HostToRead & ":" & system.ListenPort
            }
            vf.Text = vf.Text & ":" & system.Display
            vf.MdiParent = Me
            vf.Show()
        Catch ex As Exception
            MsgBox("Failed to load remote Video file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try

    End Sub


#End Region

End Class
