' Menu handlers for the per-system administration menu open remote configuration editors as child
' windows of this form. Each handler reads the target system from the clicked ToolStripMenuItem's
' Tag and awaits DashboardGlobal.CheckSecurity with its own operation name. When that returns
' False, the handler stops and does nothing more. Four handlers build an HTTP base address from
' HostToRead, ListenPort and a placeholder segment, and pass it to their editor. The watchdog
' handler also loads three XML files from that address into DataSets with fixed schemas, while the
' mail handler passes IP and port instead. Failures inside each Try show a message box, and no
' editor appears.
Imports System.IO
Imports System.Xml
Imports Microsoft.VisualBasic.FileIO
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Configurations
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports BeltadorEngine3
Imports BeltadorEngine3.BeltadorEngine3.LivePlotWPF

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form


    'In the ISE Administration Menu
    Private Async Sub AdministerWatchdog(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Opens the watchdog editor for the selected system, loading its three configuration files
        ' here before the editor is created rather than leaving the fetch to the editor.
        Dim sys As BeltadorNeighborhood.BeltadorSystem

        ' The menu item's Tag must hold the BeltadorSystem it targets. Any other sender or Tag
        ' type throws here, outside any Try.
        sys = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' When this returns False, the handler ends silently: nothing is fetched and no window
        ' opens.
        If Await DashboardGlobal.CheckSecurity(sys, "AdministerWatchdog", Me) Then
            'Using BeltadorHybrdUI we can remotely retrieve xsd and xml files
            Dim directoryPath As String = "HTTP://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' There is one DataSet per remote file, and each gets its schema before its data, so
            ' tables and column types come from the inline schema instead of being inferred from
            ' the file.
            Dim dsWatch As New DataSet
            Dim dsScanner As New DataSet
            Dim dsTable As New DataSet
            Try
                ' The watchdog schema has a RULE with a LOCATION whose CRITERIA and PARAMETER
                ' children may repeat, so TestPosition and Direction load as integers and Active
                ' as a boolean.
                dsWatch.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""WATCHDOG"">    <xs:complexType>      <xs:sequence>        <xs:element name=""RULE"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Active"" type=""xs:boolean"" />              <xs:element name=""LOCATION"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""TestPosition"" type=""xs:int"" />                    <xs:element name=""BeltadorTable"" type=""xs:string"" />                    <xs:element name=""FieldList"" type=""xs:string"" />                    <xs:element name=""SortField"" type=""xs:string"" />                    <xs:element name=""SortDirection"" type=""xs:string"" />                    <xs:element maxOccurs=""unbounded"" name=""CRITERIA"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""Criterion"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                    <xs:element maxOccurs=""unbounded"" name=""PARAMETER"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""Name"" type=""xs:string"" />                          <xs:element name=""ScanItem"" type=""xs:string"" />                          <xs:element name=""Direction"" type=""xs:int"" />                          <xs:element name=""DataType"" type=""xs:string"" />                          <xs:element minOccurs=""0"" name=""UsedInQuery"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                dsWatch.ReadXml(directoryPath & "Watchdog.xml")

                ' The scanner schema allows repeated ScanItem entries, each with an optional
                ' Validation child holding a string Rule and an integer Action, and EarlyScan
                ' defaults to false.
                dsScanner.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""SCANNERCONFIG"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""ScanItem"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Display"" default="""" type=""xs:string"" />              <xs:element name=""Type"" type=""xs:string"" />              <xs:element name=""SubstringType"" minOccurs=""0"" type=""xs:int""/>              <xs:element name=""BranchConditional"" minOccurs=""0"" type=""xs:string""/>              <xs:element name=""Source"" />              <xs:element name=""Start"" type=""xs:string"" />              <xs:element name=""Stop"" />              <xs:element name=""Length"" />              <xs:element name=""ShowManual"" type=""xs:boolean"" />              <xs:element name=""EarlyScan"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""Validation"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Rule"" type=""xs:string"" />                    <xs:element name=""Action"" type=""xs:int"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                dsScanner.ReadXml(directoryPath & "ScannerConfig.xml")

                ' The table schema allows repeated Table entries with KeyField and Field child
                ' lists and defaults such as LoadRange 30. Its xs:unique declaration becomes a
                ' unique constraint on Table.Name in the DataSet.
                dsTable.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TABLES"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""Table"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""StorageType"" type=""xs:int"" />              <xs:element name=""CommandType"" type=""xs:int"" />              <xs:element name=""IdentityColumn"" type=""xs:string"" />              <xs:element name=""AppendMethod"" type=""xs:int"" />              <xs:element name=""ConnectionString"" type=""xs:string"" />              <xs:element name=""SchemaStyle"" type=""xs:int"" />              <xs:element name=""SchemaLocation"" type=""xs:string"" />              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />              <xs:element maxOccurs=""unbounded"" name=""KeyField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""Field"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" />                    <xs:element name=""DataType"" type=""xs:string"" />                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
              <xs:selector xpath="".//Table"" />
              <xs:field xpath=""Name"" />
              </xs:unique> </xs:element></xs:schema>"))
                ' Two Table entries with the same Name break that constraint, so this read throws
                ' and the catch below reports it instead of opening the editor.
                dsTable.ReadXml(directoryPath & "Table.xml")

                Dim myWatchdog As BeltadorEngine3.AdministrationWatchdog
                ' The editor is created only after all three reads succeed, because any earlier
                ' throw jumps straight to the catch.
                myWatchdog = New BeltadorEngine3.AdministrationWatchdog
                ' Appending the system's display name keeps editors opened for different systems
                ' apart in the child-window area.
                myWatchdog.Text = myWatchdog.Text & ": " & sys.Display
                ' The editor gets the base address as well as the already loaded data.
                myWatchdog.DataPath = directoryPath
                myWatchdog.MdiParent = Me
                ' DisplayForm takes the DataSets in watchdog, scanner, table order.
                myWatchdog.DisplayForm(dsWatch, dsScanner, dsTable)
            Catch ex As Exception
                ' A single handler covers network, schema, parse and constraint failures from the
                ' three reads and from the form setup, and only the exception message tells them
                ' apart.
                MsgBox("Failed to load remote Watchdog file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    'In the ISE Administration Menu
    Private Async Sub AdministerLeakPrompts(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Opens the leak-prompt editor for the selected system; unlike the watchdog handler, this
        ' handler loads nothing itself and hands the base address to the editor's constructor.
        Dim sys As BeltadorNeighborhood.BeltadorSystem

        sys = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        'tell the GatherTagList to look on the parent system.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = Me.GatherTagList(sys)

        ' The shared AutoFillTextBox tag list above is set before this check, so it points at this
        ' system even when access is then denied.
        If Await DashboardGlobal.CheckSecurity(sys, "AdministerLeakPrompts", Me) Then
            'Using BeltadorHybrdUI we can remotely retrieve xsd and xml files
            Dim directoryPath As String = "HTTP://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            Try
                Dim myLeakPrompt As BeltadorEngine3.AdministrationLeakPrompts
                ' Construction happens inside the Try, so any exception from the constructor,
                ' which already holds the remote address, is reported by the catch.
                myLeakPrompt = New BeltadorEngine3.AdministrationLeakPrompts(directoryPath)
                myLeakPrompt.Text = myLeakPrompt.Text & ": " & sys.Display
                ' The same address goes to the constructor and to DataPath.
                myLeakPrompt.DataPath = directoryPath
                myLeakPrompt.MdiParent = Me
                ' Show is non-modal, so the handler returns at once and the editor stays open
                ' beside other child windows.
                myLeakPrompt.Show()
            Catch ex As Exception
                MsgBox("Failed to load remote leak prompt file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the periodic-backup editor for the selected system, following the leak-prompt handler
    ''' step for step: tag list, security check, base address, then construction with that address.
    ''' </summary>
    Private Async Sub AdministerPeriodicBackups(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sys As BeltadorNeighborhood.BeltadorSystem
        sys = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        'tell the GatherTagList to look on the parent system.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = Me.GatherTagList(sys)

        ' The tag list has already been reassigned by the time this check runs, whatever its
        ' result.
        If Await DashboardGlobal.CheckSecurity(sys, "AdministerPeriodicBackups", Me) Then
            'Using BeltadorHybrdUI we can remotely retrieve xsd and xml files
            Dim directoryPath As String = "HTTP://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Try
                Dim myPeriodicBackups As BeltadorEngine3.AdministrationPeriodicBackups
                ' A failure while the constructor handles the remote address lands in the catch,
                ' and no window is shown.
                myPeriodicBackups = New BeltadorEngine3.AdministrationPeriodicBackups(directoryPath)
                myPeriodicBackups.Text = myPeriodicBackups.Text & ": " & sys.Display
                myPeriodicBackups.DataPath = directoryPath
                myPeriodicBackups.MdiParent = Me
                ' Reached only when construction and setup did not throw.
                myPeriodicBackups.Show()
            Catch ex As Exception
                MsgBox("Failed to load remote periodic backups configuration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the remote notification-rule editor; it sets no tag list and no title suffix, and the
    ''' form's own ErrorClose flag decides whether it is shown.
    ''' </summary>
    Private Async Sub AdministerNotificationRules(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sys As BeltadorNeighborhood.BeltadorSystem
        sys = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        If Await DashboardGlobal.CheckSecurity(sys, "AdministerNotificationRules", Me) Then
            ' This is the same base address as the other editors, passed only to the constructor
            ' and never as DataPath.
            Dim directoryPath As String = "HTTP://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

            ' Declared outside the Try but assigned only inside it, so it is used only on the path
            ' where construction succeeded.
            Dim myNotificationRules As BeltadorNotification.RuleConfigForm_Remote
            Try
                myNotificationRules = New BeltadorNotification.RuleConfigForm_Remote(directoryPath)
                ' MdiParent is set before the error check, so it applies even to a form that is
                ' then disposed without being shown.
                myNotificationRules.MdiParent = Me
                ' The constructor can leave the form disposed or flagged with ErrorClose. In
                ' either case it is disposed, not shown, and no message is given, which also keeps
                ' Show from running on a disposed form.
                If (myNotificationRules Is Nothing) OrElse myNotificationRules.IsDisposed OrElse (myNotificationRules.ErrorClose) Then
                    myNotificationRules?.Dispose()
                Else
                    ' Shown only when the form is alive and did not flag ErrorClose.
                    myNotificationRules.Show()
                End If
            Catch ex As Exception
                ' Unlike the other handlers, this message leaves out the exception text, and the
                ' same wording covers a throw from construction, parenting or Show.
                MsgBox("Remote Notification Rule Editor Closed Unexpectantly.", MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the mail configuration editor; no base address is built, and the form receives the
    ''' system's IP and ListenPort directly.
    ''' </summary>
    Private Async Sub AdministerMail(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sys As BeltadorNeighborhood.BeltadorSystem
        sys = CType(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' As in the other handlers, a False result skips every remaining step without a message.
        If Await DashboardGlobal.CheckSecurity(sys, "AdministerMail", Me) Then
            Dim myEMailConfig As BeltadorNotification.MailConfigForm

            Try
                ' Construction is inside the Try, so a throw from the constructor is reported the
                ' same way as one from the remote call below.
                myEMailConfig = New BeltadorNotification.MailConfigForm
                ' The title suffix matches the watchdog, leak-prompt and backup editors.
                myEMailConfig.Text = myEMailConfig.Text & ": " & sys.Display
                myEMailConfig.MdiParent = Me
                ' This uses sys.IP where the other handlers use HostToRead. Any exception from
                ' this call reaches the catch below with its message.
                myEMailConfig.DisplayFromRemote(sys.IP, sys.ListenPort)
            Catch ex As Exception
                ' Shows the failure text; no editor is shown, since the catch takes over before
                ' display completes.
                MsgBox("Failed to load remote Mail Configuration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

End Class
