Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Component
Imports DataservEngine3
Imports DataservLog
Imports DataservSecurity
Imports DataservNeighborhood
Imports DataservAutoDiscovery
Imports DataservGlobal
Imports DataservCommunications
Imports DataservCycle
Imports DataservData
Imports DataservHMI
Imports DataservEnvironment
Imports DataservAdministration
Imports DataservTag
Imports DataservPLC
Imports DataservNotification
Imports DataservGraphics
Imports DataservCustomizations
Imports DataservAnalytics

Imports System.Windows.Threading

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the watchdog menu item. After the permission check passes, it downloads three
    ''' configuration files from the target system into schema-typed DataSets and hands all three to
    ''' a new watchdog editor, which opens as a child of this window. The menu item's Tag must hold
    ''' the DataservSystem, because any other sender or Tag type makes the cast on the next line
    ''' throw outside the Try.
    ''' </summary>
    Private Async Sub mnuAdministrationWatchdogConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim TargetSystem As DataservSystem = CType(CType(sender, ToolStripMenuItem).Tag, DataservSystem)
        ' Awaiting frees the UI thread during the check. When the check returns False, nothing
        ' below runs and no message is shown here.
        If Await DashboardGlobal.CheckSecurity(TargetSystem, "AdministerWatchdog", Me) Then
            Dim strPath As String = "HTTP://" & TargetSystem.HostToRead & ":" & TargetSystem.ListenPort &
                                    "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            ' Each remote file gets its own DataSet, and all three must load before the editor is
            ' built.
            Dim dsWatchdog As New DataSet, dsScannerConfig As New DataSet, dsTables As New DataSet

            Try
                ' The schema is loaded before ReadXml so the data fills fixed, typed tables and
                ' columns (int, boolean, string) instead of an inferred layout. A value that does
                ' not fit its declared type makes the read fail into the Catch below.
                dsWatchdog.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""WATCHDOG"">    <xs:complexType>      <xs:sequence>        <xs:element name=""RULE"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Active"" type=""xs:boolean"" />              <xs:element name=""LOCATION"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""TestPosition"" type=""xs:int"" />                    <xs:element name=""DataservTable"" type=""xs:string"" />                    <xs:element name=""FieldList"" type=""xs:string"" />                    <xs:element name=""SortField"" type=""xs:string"" />                    <xs:element name=""SortDirection"" type=""xs:string"" />                    <xs:element maxOccurs=""unbounded"" name=""CRITERIA"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""Criterion"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                    <xs:element maxOccurs=""unbounded"" name=""PARAMETER"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""Name"" type=""xs:string"" />                          <xs:element name=""ScanItem"" type=""xs:string"" />                          <xs:element name=""Direction"" type=""xs:int"" />                          <xs:element name=""DataType"" type=""xs:string"" />                          <xs:element minOccurs=""0"" name=""UsedInQuery"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                ' The reads run one after another and nothing is opened between them. If any of
                ' the three fails, the Catch reports it and no editor appears.
                dsWatchdog.ReadXml(strPath & "Watchdog.xml")

                dsScannerConfig.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""SCANNERCONFIG"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""ScanItem"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Display"" default="""" type=""xs:string"" />              <xs:element name=""Type"" type=""xs:string"" />              <xs:element name=""SubstringType"" minOccurs=""0"" type=""xs:int""/>              <xs:element name=""BranchConditional"" minOccurs=""0"" type=""xs:string""/>              <xs:element name=""Source"" />              <xs:element name=""Start"" type=""xs:string"" />              <xs:element name=""Stop"" />              <xs:element name=""Length"" />              <xs:element name=""ShowManual"" type=""xs:boolean"" />              <xs:element name=""EarlyScan"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""Validation"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Rule"" type=""xs:string"" />                    <xs:element name=""Action"" type=""xs:int"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                dsScannerConfig.ReadXml(strPath & "ScannerConfig.xml")

                ' This schema declares a unique constraint on Table Name, so a Table.xml that
                ' lists two tables with the same Name throws during ReadXml and reaches the
                ' message box below.
                dsTables.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TABLES"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""Table"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""StorageType"" type=""xs:int"" />              <xs:element name=""CommandType"" type=""xs:int"" />              <xs:element name=""IdentityColumn"" type=""xs:string"" />              <xs:element name=""AppendMethod"" type=""xs:int"" />              <xs:element name=""ConnectionString"" type=""xs:string"" />              <xs:element name=""SchemaStyle"" type=""xs:int"" />              <xs:element name=""SchemaLocation"" type=""xs:string"" />              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />              <xs:element maxOccurs=""unbounded"" name=""KeyField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""Field"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" />                    <xs:element name=""DataType"" type=""xs:string"" />                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
              <xs:selector xpath="".//Table"" />
              <xs:field xpath=""Name"" />
              </xs:unique> </xs:element></xs:schema>"))
                dsTables.ReadXml(strPath & "Table.xml")

                Dim adminWatchdog As New AdministrationWatchdog()

                ' Appending the system's display name keeps editors for different systems apart
                ' when several are open inside this window.
                adminWatchdog.Text = adminWatchdog.Text & ": " & TargetSystem.Display

                ' The editor receives the same base address that the three reads above used.
                adminWatchdog.DataPath = strPath
                ' MdiParent is set before DisplayForm so the editor opens as a child window of
                ' this form.
                adminWatchdog.MdiParent = Me
                ' The rules go in together with the scanner items and table definitions they refer
                ' to. An exception thrown by DisplayForm is also reported by the Catch below.
                adminWatchdog.DisplayForm(dsWatchdog, dsScannerConfig, dsTables)
            Catch ex As Exception
                ' Only the exception message is shown, and the user must pick the menu item again
                ' to retry.
                MsgBox("Failed to load remote Watchdog file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the leak prompt editor for the system on the clicked menu item. Unlike the watchdog
    ''' handler, loading is left to the editor, which gets the base path in its constructor.
    ''' </summary>
    Private Async Sub mnuAdministrationLeakPrompts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim TargetSystem As DataservSystem = CType(CType(sender, ToolStripMenuItem).Tag, DataservSystem)

        'populate the dataserv tags known to this system
        DataservEngine3.Controls.AutoFillTextBox.DataservTags = GatherTagList(TargetSystem)
        ' The shared AutoFillTextBox tag list was replaced with this system's tags before this
        ' check. It therefore follows the most recently clicked system even when permission is
        ' refused.
        If Await DashboardGlobal.CheckSecurity(TargetSystem, "AdministerLeakPrompts", Me) Then
            Dim strPath As String = "HTTP://" & TargetSystem.HostToRead & ":" & TargetSystem.ListenPort &
                                    "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            Try
                ' The constructor receives the path, so any load error it raises surfaces inside
                ' this Try.
                Dim adminLeakPrompt As New AdministrationLeakPrompts(strPath)
                adminLeakPrompt.Text = adminLeakPrompt.Text & ": " & TargetSystem.Display
                ' DataPath is set again to the same value already passed to the constructor.
                adminLeakPrompt.DataPath = strPath
                adminLeakPrompt.MdiParent = Me
                ' Show is non-modal, so the handler returns while the editor stays open.
                adminLeakPrompt.Show()
            Catch ex As Exception
                MsgBox("Failed to load remote leak prompt file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the leak prompt handler: refresh the shared tag list, check
    ''' permission, then build the editor from the base path.
    ''' </summary>
    Private Async Sub mnuPeriodicBackups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim TargetSystem As DataservSystem = CType(CType(sender, ToolStripMenuItem).Tag, DataservSystem)

        'populate the dataserv tags known to this system
        DataservEngine3.Controls.AutoFillTextBox.DataservTags = GatherTagList(TargetSystem)
        ' The permission name differs from the leak prompt handler. As there, the tag list above
        ' has already changed whatever this returns.
        If Await DashboardGlobal.CheckSecurity(TargetSystem, "AdministerPeriodicBackups", Me) Then
            Dim strPath As String = "HTTP://" & TargetSystem.HostToRead & ":" & TargetSystem.ListenPort &
                                    "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            Try
                ' Any exception from loading inside this constructor is reported by the periodic
                ' backups message below.
                Dim adminPeriodicBackups As New AdministrationPeriodicBackups(strPath)
                adminPeriodicBackups.Text = adminPeriodicBackups.Text & ": " & TargetSystem.Display
                adminPeriodicBackups.DataPath = strPath
                adminPeriodicBackups.MdiParent = Me
                adminPeriodicBackups.Show()
            Catch ex As Exception
                ' The message names the backup configuration file, so the user can tell which
                ' editor failed to load.
                MsgBox("Failed to load remote periodic backups configuration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the remote notification rule editor. This form can report its own load failure through
    ''' IsDisposed or ErrorClose, not only by throwing.
    ''' </summary>
    Private Async Sub mnuAdministrationNotificationRules_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim TargetSystem As DataservSystem = CType(CType(sender, ToolStripMenuItem).Tag, DataservSystem)

        If Await DashboardGlobal.CheckSecurity(TargetSystem, "AdministerNotificationRules", Me) Then
            Dim strPath As String = "HTTP://" & TargetSystem.HostToRead & ":" & TargetSystem.ListenPort &
                                    "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            Try
                ' The constructor gets the base path and may already have failed by the time it
                ' returns.
                Dim adminRuleConfig As New DataservNotification.RuleConfigForm_Remote(strPath)
                adminRuleConfig.MdiParent = Me

                ' Show runs only for a form that exists, is not disposed and has ErrorClose False.
                ' Otherwise nothing is shown and no message is given here, which also keeps Show
                ' off a disposed form.
                If adminRuleConfig IsNot Nothing AndAlso (Not adminRuleConfig.IsDisposed AndAlso adminRuleConfig.ErrorClose = False) Then
                    adminRuleConfig.Show()
                End If
            Catch
                ' The bare Catch drops the exception, so unlike the other handlers this message
                ' carries no detail.
                MsgBox("Remote Notification Rule Editor Closed Unexpectantly.", MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the mail configuration editor. Unlike the other editors, it is reached through the
    ''' system's IP and port instead of HostToRead and the configuration path.
    ''' </summary>
    Private Async Sub mnuAdministrationMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim TargetSystem As DataservSystem = CType(CType(sender, ToolStripMenuItem).Tag, DataservSystem)

        If Await DashboardGlobal.CheckSecurity(TargetSystem, "AdministerMail", Me) Then
            Try
                Dim adminMail As New MailConfigForm()
                adminMail.Text = adminMail.Text & ": " & TargetSystem.Display

                adminMail.MdiParent = Me
                ' The form does its own remote load, so a failure is caught here only if
                ' DisplayFromRemote throws.
                adminMail.DisplayFromRemote(TargetSystem.IP, TargetSystem.ListenPort)
            Catch ex As Exception
                MsgBox("Failed to load remote Mail Configuration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Restarts every system whose dock panel is selected, not a system taken from a menu item's
    ''' Tag. The analytics event fires once per click, before any permission check, even when no
    ''' panel is selected.
    ''' </summary>
    Private Async Sub mnuRestartSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Analytics.Instance.Event("System Restarted")

        ' This variable is reassigned for each system, so every reply is parsed into a fresh
        ' DataSet.
        Dim dsResponse As DataSet

        ' Every control in DockPanel.Controls is cast to SystemDockPanel. Selected panels are
        ' handled in order, one awaited check at a time.
        For Each sdp As Global.DorviRio.Controls.SystemDockPanel In DockPanel.Controls
            If sdp.isSelected Then
                Dim ds As DataservNeighborhood.DataservSystem = sdp.system

                ' A system refused here is skipped without a message. Continue For also skips the
                ' deselect below, so that panel stays selected.
                If Not Await DashboardGlobal.CheckSecurity(ds, "RestartAndUpdate", Me) Then Continue For
                dsResponse = New DataSet
                ' The reply envelope has a typed schema with a single Response row, and its
                ' ObjectData column holds the reply text read below.
                dsResponse.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""DataServ_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                Try
                    ' The GET request itself asks the remote system to restart, with KillHMI=true,
                    ' UpdateStaged=false and ZipFile=false fixed in the query string.
                    dsResponse.ReadXml("http://" & ds.HostToRead & ":" & ds.ListenPort & "/Restart?KillHMI=true&UpdateStaged=false&ZipFile=false")
                    ' The reply's ObjectData goes only to the console. A reply with no Response
                    ' row throws here and is reported by the same restart message box.
                    Console.WriteLine(dsResponse.Tables(0).Rows(0).Item("ObjectData"))
                Catch ex As Exception
                    ' Each failing system gets its own box, and the loop then moves on to the next
                    ' selected panel.
                    MsgBox("Restart of '" & ds.Display & "' failed: " & ex.Message, MsgBoxStyle.Exclamation, "Restart Failure")
                End Try

                ' The panel is deselected after any attempt, successful or not, so a later click
                ' does not restart it again. Invalidate repaints the panel to show the change.
                sdp.isSelected = False
                sdp.Invalidate()

            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles the single-system restart and update item, taking the system from the menu item's
    ''' Tag. Unlike mnuRestartSystem_Click, the analytics event is recorded only after permission is
    ''' granted.
    ''' </summary>
    Private Async Sub mnuAdministrationRestartandUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim targetSystem As DataservSystem = CType(CType(sender, ToolStripMenuItem).Tag, DataservSystem)

        If Await DashboardGlobal.CheckSecurity(targetSystem, "RestartAndUpdate", Me) Then
            Analytics.Instance.Event("System Restarted")

            Dim form As RestartForm = New RestartForm()
            form.Text = form.Text & ": " & targetSystem.Display

            form.MdiParent = Me
            ' The whole system object is passed, not a prebuilt address, so RestartForm works out
            ' how to reach that system on its own.
            form.DisplayForm(targetSystem)
        End If
    End Sub
End Class
