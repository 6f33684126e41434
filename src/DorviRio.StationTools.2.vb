' Menu handlers on the main form, each acting on one station whose BeltadorSystem is read from the
' clicked ToolStripMenuItem's Tag. Two of them open WPF windows for sniffer tests, both built on
' the repository returned by GetSnifferTestsRepo. One opens a log form on the station's current
' log file. Three run an awaited permission check, then download XML configuration from the
' station over HTTP into schema-typed DataSets and pass them to MDI child admin forms. Two read or
' set state on the BeltadorSystem itself, and failures while loading are shown in message boxes.
Imports System.IO
Imports BeltadorAnalytics
Imports BeltadorComponents.SnifferTests.Viewer
Imports BeltadorComponents.SnifferTests.Ui
Imports System.Windows.Forms.Integration
Imports LiveCharts.WinForms
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Reflection
Imports LiveCharts.Wpf
Imports LiveCharts

Partial Public Class DorviRio

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every handler here expects the menu item's Tag to hold a BeltadorSystem; any other Tag makes
    ''' the cast throw. This handler has no Try, so that exception is unhandled.
    ''' </summary>
    Private Sub SystemConnectionCacheLastPingToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        ' The cache time is joined straight into the message text, so it appears in whatever
        ' string form GetLastCacheDateTime gives.
        MsgBox("Last data cache at: " & CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem).GetLastCacheDateTime)
    End Sub

    Private Sub WorkingOfflineToolStripMenuItem1_Click(sender As Object, e As EventArgs)

        ' This only sets the flag to True; nothing in this file sets it back to False.
        CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem).WorkingOffline = True

    End Sub

    Private Async Sub SnifferTestHistoryToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        ' The visit is recorded before the Try, so it is logged even if the Tag cast or the load
        ' below fails.
        Analytics.Instance.Form("SnifferTestHistory")

        Try
            Dim DS As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)


            ' The repository is stored on RecordViewer.Repo and loaded before the viewer exists;
            ' the ResultsViewer constructor itself receives only host and port.
            RecordViewer.Repo = Me.GetSnifferTestsRepo(DS)
            ' The load runs on a pool thread and is awaited, so the viewer opens once it is done,
            ' and an exception thrown by Load reaches the Catch below.
            Await Task.Run(Sub() RecordViewer.Repo.Load())

            Dim rr As ResultsViewer = New ResultsViewer(DS.HostToRead, DS.ListenPort)

            ' ResultsViewer is a WPF window shown modelessly from WinForms, so keyboard interop
            ' must be enabled first or keystrokes such as Tab and text input may not reach it.
            ElementHost.EnableModelessKeyboardInterop(rr)
            rr.Show()
        Catch ex As Exception
            ' Errors from the cast, the repository load or the viewer constructor all end up here
            ' as a plain message box.
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Async Sub AddSnifferTestToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Dim DS As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        Analytics.Instance.Form("SnifferTest")

        Dim TAG As Object = Nothing
        Try
            ' The key is built as "TAGGROUP::SniffTest::TAG::StreamGlobalLeakRate". If
            ' GatherTagList returns Nothing, the ?. operator leaves TAG as Nothing, and any
            ' exception is swallowed, so every failure means "tag not present".
            TAG = GatherTagList(DS)?.Tag(String.Format("TAGGROUP::{0}::TAG::StreamGlobalLeakRate", "SniffTest"))
        Catch ex As Exception
        End Try

        Dim SW = Me.GetSnifferTestsRepo(DS)
        ' The second argument is only a Boolean saying whether the leak-rate tag was found; the
        ' tag object itself is not passed on.
        Dim M As TestsEditWindow = New TestsEditWindow(SW, TAG IsNot Nothing)

        ' As with ResultsViewer, this enables WPF keyboard handling for a window shown modelessly
        ' from WinForms.
        ElementHost.EnableModelessKeyboardInterop(M)
        M.Show()

    End Sub

    Private Async Sub OpenRemoteLogViewerToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Try
            Dim DS As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

            ' Version parsing needs at least major.minor. For example, "3.0.1" compares below
            ' 3.0.2 and is rejected, "3.1" passes, and a value such as "3" makes the constructor
            ' throw, which the Catch reports as a message.
            If DS.AssemblyVersion Is Nothing OrElse
          New Version(DS.AssemblyVersion) < New Version(3, 0, 2) Then
                MsgBox("This feature is not supported before version 3.0.2!")
                Exit Sub
            End If


            ' The log folder is the configuration data path plus "Log\", so
            ' GetConfigurationDataPath is expected to return a value ending in a separator.
            Dim LostPath As String = GetConfigurationDataPath(DS) & "Log\"

            Dim Filename = GetCurrentLogFile(DS, LostPath)

            Dim L As BeltadorEngine3.Log = BeltadorEngine3.Log.GetInstance()
            ' The host name is trimmed before use. With a HostName of " hostA " and port 8080,
            ' this gives the application base directory plus "Files\hostA_8080\Log\", one local
            ' folder per host and port.
            L.LogPath = AppDomain.CurrentDomain.BaseDirectory & "Files\" & DS.HostName.Trim & "_" & DS.ListenPort & "\Log\"

            Analytics.Instance.Form("Remote Log Viewer")

            Dim logForm As BeltadorEngine3.LogForm = New BeltadorEngine3.LogForm()
            ' The chosen file name is kept on the form's Tag and is also passed as the single file
            ' to load below.
            logForm.Tag = Filename
            logForm.SerialNumber = DS.SerialNumber
            logForm.SetAddress("http://" & DS.HostToRead & ":" & DS.ListenPort)
            logForm.MdiParent = Me
            ' DisplayForm is given the shared Log instance only after LogPath has been set to this
            ' station's folder, because the instance comes from GetInstance and later calls would
            ' see the new path.
            logForm.DisplayForm(L)
            logForm.LoadLogFiles(Nothing, {Filename})

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Async Sub TagToolStripMenuItem_Click(sender As Object, e As EventArgs)

        Dim DS As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' If the permission check returns False, the handler simply ends; no message is shown
        ' here.
        If Await DashboardGlobal.CheckSecurity(DS, "AdministerTags", Me) Then
            ' The special token is appended to the station's base URL. The file names added below
            ' are joined directly onto it, and the same string becomes the admin form's DataPath.
            Dim Path As String = "HTTP://" & DS.HostToRead & ":" & DS.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"


            Dim TagGroupSet As DataSet = New DataSet
            Dim TagSet As DataSet = New DataSet

            Try
                ' Loading the schema before the data fixes the table layout and column types
                ' (PollFrequency as long, for example), so the XML is read with those types
                ' instead of having a schema inferred from the data.
                TagGroupSet.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TAGGROUPS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""TAGGROUP"">          <xs:complexType>            <xs:sequence>              <xs:element name=""GroupName"" type=""xs:string"" />              <xs:element name=""GroupSource"" type=""xs:string"" />              <xs:element name=""PollFrequency"" type=""xs:long"" />              <xs:element name=""Designator"" type=""xs:string"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                ' ReadXml resolves the path as a URL, so the file is fetched from the station. Any
                ' network, parse or type error is thrown to the Catch below, and no form is
                ' opened.
                TagGroupSet.ReadXml(Path & "TagGroup.xml")

                TagSet.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TAGS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""TAG"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""GroupName"" type=""xs:string"" />              <xs:element name=""Source"" type=""xs:string"" />              <xs:element name=""TagType"" type=""xs:int"" />              <xs:element name=""BitPos"" type=""xs:int"" />              <xs:element name=""Alias"" type=""xs:string"" minOccurs=""0"" />              <xs:element name=""InitialValue"" type=""xs:string"" minOccurs=""0"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                TagSet.ReadXml(Path & "Tag.xml")

                ' The form is configured entirely before Show, so it already has both datasets and
                ' the remote path when it first appears.
                Dim AT As BeltadorEngine3.AdministrationTag = New BeltadorEngine3.AdministrationTag()
                ' The station's Display is appended to the form's existing caption so that windows
                ' for different stations can be told apart.
                AT.Text = AT.Text & ": " & DS.Display
                AT.DataPath = Path
                AT.TaglistDataset = TagSet
                AT.TagGroupDataset = TagGroupSet
                AT.MdiParent = Me
                AT.Show()
            Catch ex As Exception

                MsgBox("Failed to load remote Tag Files: " & ex.Message, MsgBoxStyle.OkOnly + vbExclamation, "Remote Data Load Failure")

            End Try
        End If
    End Sub

    Private Async Sub PLCToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim DS As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        If Await DashboardGlobal.CheckSecurity(DS, "AdministerPLC", Me) Then
            Dim Path As String = "HTTP://" & DS.HostToRead & ":" & DS.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"


            Dim PLCSet As DataSet = New DataSet
            Try
                ' As with the tag files, the schema fixes PLCType and DriverType as integer
                ' columns before PLC.xml is read from the station.
                PLCSet.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""PLCS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""PLC"">          <xs:complexType>            <xs:sequence>              <xs:element name=""PLCName"" type=""xs:string"" />              <xs:element name=""PLCType"" type=""xs:int"" />              <xs:element name=""DriverType"" type=""xs:int"" />              <xs:element name=""IP"" type=""xs:string"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                PLCSet.ReadXml(Path & "PLC.xml")

                Dim AP As BeltadorEngine3.AdministrationPLC = New BeltadorEngine3.AdministrationPLC()
                AP.Text = AP.Text & ": " & DS.Display
                AP.DataPath = Path
                AP.PLCDataset = PLCSet
                AP.MdiParent = Me
                AP.Show()

            Catch ex As Exception
                ' Any failure while loading PLC.xml is reported here, and the admin form is never
                ' created.
                MsgBox("Failed to load remote PLC file: " & ex.Message, MsgBoxStyle.OkOnly + vbExclamation, "Remote Data Load Failure")

            End Try
        End If
    End Sub

    Private Async Sub TableToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim DS As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        If Await DashboardGlobal.CheckSecurity(DS, "AdministerTable", Me) Then
            Dim Path As String = "HTTP://" & DS.HostToRead & ":" & DS.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"


            Dim TableSet As DataSet = New DataSet
            Try
                ' In this schema, KeyField and Field repeat inside each Table and become child
                ' tables. Defaults such as LoadRange 30 and DisableProcessing false fill in
                ' elements that a row leaves out. The unique constraint on Name means Table.xml
                ' with two tables of the same name fails to load.
                TableSet.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TABLES"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""Table"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""StorageType"" type=""xs:int"" />              <xs:element name=""CommandType"" type=""xs:int"" />              <xs:element name=""IdentityColumn"" type=""xs:string"" />              <xs:element name=""AppendMethod"" type=""xs:int"" />              <xs:element name=""ConnectionString"" type=""xs:string"" />              <xs:element name=""SchemaStyle"" type=""xs:int"" />              <xs:element name=""SchemaLocation"" type=""xs:string"" />              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />              <xs:element maxOccurs=""unbounded"" name=""KeyField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""Field"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" />                    <xs:element name=""DataType"" type=""xs:string"" />                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf & "              <xs:selector xpath="".//Table"" />" & vbCrLf & "              <xs:field xpath=""Name"" />" & vbCrLf & "              </xs:unique> </xs:element></xs:schema>"))
                ' A duplicate table name or a value that does not match its column type throws
                ' here and ends up in the Catch.
                TableSet.ReadXml(Path & "Table.xml")

                Dim AT As BeltadorEngine3.AdministrationTable = New BeltadorEngine3.AdministrationTable()
                AT.Text = AT.Text & ": " & DS.Display
                AT.DataPath = Path
                AT.TableDataset = TableSet
                AT.MdiParent = Me
                AT.Show()

            Catch ex As Exception
                ' As with the other admin views, a load failure stops the form from opening and
                ' shows only the exception message.
                MsgBox("Failed to load remote Table file: " & ex.Message, MsgBoxStyle.OkOnly + vbExclamation, "Remote Data Load Failure")

            End Try
        End If
    End Sub

End Class
