Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization
Imports BeltadorComponents
Imports BeltadorComponents.Balloon
Imports BeltadorComponents.Toasts
Imports BeltadorEngine3
Imports BeltadorEngine3.Global
Imports BeltadorAnalytics

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the per-station menu entries and the submenus that group them, talks to a station
    ''' over HTTP, and keeps the Groupings menu in step with the neighborhood's groups. Every
    ''' station item copies its parent's Tag, so a click handler gets the station back by casting
    ''' the sender's Tag. Remote reads load a fixed response schema into a DataSet, read the XML
    ''' from a station URL, then deserialize the Base64 ObjectData column. New groups are inserted
    ''' just above the ungrouped header held in mnuUnGrouped. Membership edits rewrite the group's
    ''' Systems, rebuild its menu block and then call AddUngroupedStations to rebuild everything
    ''' after that header.
    ''' </summary>
    Private mnuUnGrouped As ToolStripMenuItem

    Private Sub AddTagViewer(mnuParent As ToolStripMenuItem)
        Dim menuTag As New ToolStripMenuItem
        ' Copying the parent's Tag is what lets tagClick cast the sender's Tag to the station.
        menuTag.Tag = mnuParent.Tag
        menuTag.Text = "Tag Viewer"
        menuTag.Image = Mod_DashboardMain.imgTag
        menuTag.ImageScaling = ToolStripItemImageScaling.None
        AddHandler menuTag.Click, AddressOf tagClick
        mnuParent.DropDownItems.Add(menuTag)
    End Sub

    Private Sub AddMailConfig(mnuParent As ToolStripMenuItem)
        Dim menuMail As New ToolStripMenuItem
        menuMail.Tag = mnuParent.Tag
        menuMail.Text = "Mail"
        menuMail.Image = Mod_DashboardMain.imgMail
        menuMail.ImageScaling = ToolStripItemImageScaling.None
        AddHandler menuMail.Click, AddressOf AdministerMail
        mnuParent.DropDownItems.Add(menuMail)
    End Sub

    Private Sub AddNotificationRulesConfig(mnuParent As ToolStripMenuItem)
        Dim menuRules As New ToolStripMenuItem
        menuRules.Tag = mnuParent.Tag
        menuRules.Text = "Notification - Rules"
        menuRules.Image = Mod_DashboardMain.imgSecurity
        menuRules.ImageScaling = ToolStripItemImageScaling.None
        ' The rules item is added hidden, but its Tag and click handler are still set.
        menuRules.Visible = False
        If menuRules.Visible Then AddMenuSeparator(mnuParent)
        AddHandler menuRules.Click, AddressOf AdministerNotificationRules
        mnuParent.DropDownItems.Add(menuRules)
    End Sub

    Private Sub tagClick(sender As Object, e As EventArgs)
        ' The DirectCast throws if the Tag is not a BeltadorSystem, and nothing here catches it.
        Dim dst = DirectCast((DirectCast(sender, ToolStripMenuItem).Tag), BeltadorNeighborhood.BeltadorSystem)
        Dim s As New SubTagViewer(dst)
        s.Show()
    End Sub

    Private Sub AddOpenSecurity(mnuParent As ToolStripMenuItem)
        Dim mnuSecurity As New ToolStripMenuItem
        mnuSecurity.Tag = mnuParent.Tag
        mnuSecurity.Text = "Open Security"
        mnuSecurity.Image = Mod_DashboardMain.imgSecurity
        mnuSecurity.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuSecurity.Click, AddressOf OpenSecurityForStation
        mnuParent.DropDownItems.Add(mnuSecurity)
    End Sub

    Private Sub AddAdminTools(mnuParent As ToolStripMenuItem)
        Dim mnuTools As New ToolStripMenuItem
        ' This submenu item has no click handler of its own. Its Tag is set before the child items
        ' are built, because each child copies it.
        mnuTools.Tag = mnuParent.Tag
        mnuTools.Text = "Admin Tools"
        mnuTools.Image = Mod_DashboardMain.imgAdminTools
        mnuTools.ImageScaling = ToolStripItemImageScaling.None
        mnuParent.DropDownItems.Add(mnuTools)

        ' The call order sets the order of the submenu, with separators splitting it into blocks.
        AddOpenCommandLine(mnuTools)
        AddFileExplorer(mnuTools)
        AddMenuSeparator(mnuTools)
        AddGetLogs(mnuTools)
        AddGetBackup(mnuTools)
        AddMenuSeparator(mnuTools)
        AddMailConfig(mnuTools)
        AddMenuSeparator(mnuTools)
        AddNotificationRulesConfig(mnuTools)
        AddRestart(mnuTools)
        AddMenuSeparator(mnuTools)
        AddAdministration(mnuTools)
    End Sub

    Private Sub AddOpenDocumentation(mnuParent As ToolStripMenuItem)
        Dim mnuTools As New ToolStripMenuItem
        mnuTools.Tag = mnuParent.Tag
        mnuTools.Text = "Open Documentation"
        mnuTools.Image = Mod_DashboardMain.imgDocumentation
        mnuTools.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuTools.Click, AddressOf OpenDocumentationForStation
        mnuParent.DropDownItems.Add(mnuTools)
    End Sub

    Private Function GetConfigurationDataPath(myDataservSystem As BeltadorNeighborhood.BeltadorSystem) As String
        ' The station answers this request with its configuration data path, wrapped in the common
        ' response envelope.
        Dim strCommand = "http://" & myDataservSystem.HostToRead & ":" & myDataservSystem.ListenPort & "/GETSPECIALTAG?SPECIALTAG=CONFIGURATIONDATAPATH"

        'XML for response
        Const strResponseXml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
            "  <xs:element name=""BeltaDor_Response"">" &
            "    <xs:complexType>" &
            "      <xs:sequence>" &
            "        <xs:element name=""Response"">" &
            "          <xs:complexType>" &
            "            <xs:sequence>" &
            "              <xs:element name=""OriginalRequest"" type=""xs:string"" />" &
            "              <xs:element name=""RequestGUID"" type=""xs:string"" />" &
            "              <xs:element name=""ResponseStatus"" type=""xs:int"" />" &
            "              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />" &
            "              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />" &
            "              <xs:element name=""ObjectData"" type=""xs:string"" />" &
            "              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />" &
            "            </xs:sequence>" &
            "          </xs:complexType>" &
            "        </xs:element>" &
            "      </xs:sequence>" &
            "    </xs:complexType>" &
            "  </xs:element>" &
            "</xs:schema>"

        Dim dsGetConfigurationDataPath As New DataSet
        ' The schema is loaded before the data, so the response fills typed Response columns
        ' instead of inferred ones.
        dsGetConfigurationDataPath.ReadXmlSchema(New StringReader(strResponseXml))

        'Execute request
        dsGetConfigurationDataPath.ReadXml(strCommand)
        ' The first table's first row is read, so an empty response throws to the caller.
        ' "OBJECTDATA" still finds ObjectData because DataColumnCollection falls back to a
        ' case-insensitive name match. The Object is returned as the String result.
        Return dsGetConfigurationDataPath.Tables(0).Rows(0)("OBJECTDATA")

    End Function

    Public Function FetchFile(sRetreivalCommand As String, Optional dsGetFile As DataSet = Nothing) As BeltaDorFile

        'XML for response
        Const strResponseXml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
            "  <xs:element name=""BeltaDor_Response"">" &
            "    <xs:complexType>" &
            "      <xs:sequence>" &
            "        <xs:element name=""Response"">" &
            "          <xs:complexType>" &
            "            <xs:sequence>" &
            "              <xs:element name=""OriginalRequest"" type=""xs:string"" />" &
            "              <xs:element name=""RequestGUID"" type=""xs:string"" />" &
            "              <xs:element name=""ResponseStatus"" type=""xs:int"" />" &
            "              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />" &
            "              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />" &
            "              <xs:element name=""ObjectData"" type=""xs:string"" />" &
            "              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />" &
            "            </xs:sequence>" &
            "          </xs:complexType>" &
            "        </xs:element>" &
            "      </xs:sequence>" &
            "    </xs:complexType>" &
            "  </xs:element>" &
            "</xs:schema>"

        ' A DataSet passed in by the caller is used as it is, so it must already hold this schema.
        If dsGetFile Is Nothing Then
            dsGetFile = New DataSet
            dsGetFile.ReadXmlSchema(New StringReader(strResponseXml))
        End If

        Dim request As WebRequest = WebRequest.Create(sRetreivalCommand)
        ' 120000 milliseconds gives the station two minutes to answer before GetResponse throws.
        request.Timeout = 120000
        Using response As WebResponse = request.GetResponse
            Dim myReader As XmlReader = XmlReader.Create(response.GetResponseStream)
            dsGetFile.ReadXml(myReader)
        End Using

        ' ObjectData holds the file as Base64. Any failure in this method goes to the caller.
        Dim NewFile As BeltaDorFile = DeserializeFromBase64(dsGetFile.Tables(0).Rows(0)("OBJECTDATA"))

        Return NewFile

    End Function

    'get log file list, find most recent log
    Private Function GetCurrentLogFile(dst As BeltadorNeighborhood.BeltadorSystem, path As String)
        Try
            ' GETDIRECTORYINFO returns a serialized BeltadorDirectoryInfo for the given remote
            ' path.
            Dim command As String = "http://" & dst.HostToRead & ":" & dst.ListenPort & "/GETDIRECTORYINFO?PATH=" & path
            Const strResponseXml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                "  <xs:element name=""BeltaDor_Response"">" &
                "    <xs:complexType>" &
                "      <xs:sequence>" &
                "        <xs:element name=""Response"">" &
                "          <xs:complexType>" &
                "            <xs:sequence>" &
                "              <xs:element name=""OriginalRequest"" type=""xs:string"" />" &
                "              <xs:element name=""RequestGUID"" type=""xs:string"" />" &
                "              <xs:element name=""ResponseStatus"" type=""xs:int"" />" &
                "              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />" &
                "              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />" &
                "              <xs:element name=""ObjectData"" type=""xs:string"" />" &
                "              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />" &
                "            </xs:sequence>" &
                "          </xs:complexType>" &
                "        </xs:element>" &
                "      </xs:sequence>" &
                "    </xs:complexType>" &
                "  </xs:element>" &
                "</xs:schema>"
            Dim ds As New DataSet
            ds.ReadXmlSchema(New StringReader(strResponseXml))
            ds.ReadXml(command)
            Dim objRespDirectoryData As BeltadorDirectoryInfo = DeserializeFromBase64(ds.Tables(0).Rows(0)("OBJECTDATA"))
            Dim fileinfos As BeltadorFileInfo() = objRespDirectoryData.GetFiles
            ' Sorting by CreationTime, newest first, and taking index 0 picks the newest file. An
            ' empty folder throws here and ends in the Catch below.
            Dim fileinfo = (From d As BeltadorFileInfo In fileinfos
                            Order By d.CreationTime Descending).ToArray(0)

            'fetch current log file
            Dim FileToRetreive As BeltaDorFile
            ' The newest file's full remote name is passed back to the station's GETFILE endpoint.
            FileToRetreive = FetchFile("http://" & dst.HostToRead & ":" & dst.ListenPort & "/GETFILE?PATH=" & fileinfo.FullName, Nothing)
            FileToRetreive.Save(System.AppDomain.CurrentDomain.BaseDirectory & "Files\" & dst.HostName.Trim() & "_" & dst.ListenPort & "\Log\" & FileToRetreive.Name)
            Return System.AppDomain.CurrentDomain.BaseDirectory & "Files\" & dst.HostName.Trim() & "_" & dst.ListenPort & "\Log\" & FileToRetreive.Name
        Catch ex As Exception
            ' After this message the function ends with no Return, so callers get Nothing on
            ' failure.
            MsgBox("Failed to get the current log file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Function

    Private Sub AddGroupingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddGroupingToolStripMenuItem.Click
        Dim sGroupName As String = ""
        ' The suggested name includes the current time. InputBox returns an empty string on
        ' Cancel.
        sGroupName = InputBox("Enter New Group Name", "Add New Group", "New Group " & Now.ToString)
        If Not sGroupName = "" Then
            Dim groupNew = New BeltadorNeighborhood.BeltadorSystemGroup(sGroupName)
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups.Add(groupNew)
            ' mnuUnGrouped must already be in the list, which AddUngroupedStations ensures.
            Dim insertAtSeparatorPosition As Integer = GroupingsToolStripMenuItem.DropDownItems.IndexOf(mnuUnGrouped)
            Dim menuGroup As New ToolStripMenuItem
            menuGroup.Text = sGroupName
            menuGroup.Image = Mod_DashboardMain.imgGroup
            menuGroup.Tag = groupNew
            ' Here the group item itself opens the membership editor on click.
            AddHandler menuGroup.Click, AddressOf GroupClick
            'Add Dropdowns to the system item - Admin tools, open security, open document, etc ...
            AddGroupDropdowns(menuGroup)
            ' Inserting at the header's index puts the group above it. For example, with the
            ' header at 7, the group goes to 7, the separator to 8 and the header moves to 9.
            GroupingsToolStripMenuItem.DropDownItems.Insert(insertAtSeparatorPosition, menuGroup)
            Dim seperator As New ToolStripSeparator
            ' A new group has no stations, so its block is the group item followed directly by its
            ' closing separator. DeleteGroup and ChangeGroupMembership rely on that separator.
            GroupingsToolStripMenuItem.DropDownItems.Insert(insertAtSeparatorPosition + 1, seperator)

            Dim toast As New BeltadorComponents.Toasts.ToastNotification(Me, "Grouping added!")
            toast.SetType(BeltadorComponents.Toasts.NotificationType.Informative)
            BeltadorComponents.Toasts.ToastManager.AddToast(toast)
        End If
    End Sub

    Private Sub GroupClick(sender As Object, e As EventArgs)
        Dim clickedgroup As BeltadorNeighborhood.BeltadorSystemGroup = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystemGroup)
        Dim frmGroup = New GroupForm()
        ' ChangeGroupMembership removes this subscription itself when the form reports accepted
        ' settings.
        AddHandler frmGroup.GroupSettingsAccepted, AddressOf ChangeGroupMembership
        frmGroup.DisplayDialog(clickedgroup)

    End Sub

    Private Sub ChangeGroupMembership(sender As Object, dsg As BeltadorNeighborhood.BeltadorSystemGroup, sMembers() As String)
        ' The handler is removed before the form closes, so it runs only once per GroupClick.
        RemoveHandler DirectCast(sender, GroupForm).GroupSettingsAccepted, AddressOf ChangeGroupMembership
        DirectCast(sender, GroupForm).Close()

        ' sMembers holds station GUIDs, while the group's Systems is looked up by Identity.
        Dim listMembers As List(Of String) = sMembers.ToList()

        For Each dst As BeltadorNeighborhood.BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems

            ' A station is added only if it is listed and not already in the group, so repeated
            ' GUIDs never add it twice.
            If listMembers.Contains(dst.GUID) AndAlso dsg.Systems.Item(dst.Identity) Is Nothing Then
                dsg.Systems.Add(dst)
            End If
            ' A station still in the group but missing from the list is removed. Stations that
            ' match neither case are left alone.
            If Not listMembers.Contains(dst.GUID) AndAlso Not dsg.Systems.Item(dst.Identity) Is Nothing Then
                dsg.Systems.Remove(dst)
            End If
        Next

        Dim startdestroy As Integer = 0
        Dim enddestroy As Integer = 0
        Dim insertAtSeparatorPostion As Integer = 0
        ' The group item is found by reference on its Tag. The first separator after it marks the
        ' end of its block.
        For i = 0 To GroupingsToolStripMenuItem.DropDownItems.Count - 1
            Dim tsI As ToolStripItem = GroupingsToolStripMenuItem.DropDownItems.Item(i)
            If tsI.Tag Is dsg Then
                startdestroy = i
            End If
            If startdestroy > 0 AndAlso TypeOf (tsI) Is ToolStripSeparator Then
                enddestroy = i
                Exit For
            End If
        Next i

        ' Removal runs backward, from just above the separator down to just below the group item,
        ' so only the station items go. For example, with the group at 3, stations at 4 and 5 and
        ' the separator at 6, items 5 and 4 are removed.
        For q = enddestroy - 1 To startdestroy + 1 Step -1
            GroupingsToolStripMenuItem.DropDownItems.RemoveAt(q)
        Next q

        ' Each station is inserted directly below the kept group item.
        insertAtSeparatorPostion = startdestroy + 1
        'destroyed items from menu, now repopulate

        Dim menuGroup As New ToolStripMenuItem
        menuGroup.Text = dsg.GroupName
        menuGroup.Image = Mod_DashboardMain.imgGroup
        menuGroup.Tag = dsg
        'Add Dropdowns to the system item - Admin tools, open security, open document, etc ...
        AddGroupDropdowns(menuGroup)
        GroupingsToolStripMenuItem.DropDownItems.Add(menuGroup)
        For Each s As BeltadorNeighborhood.BeltadorSystem In dsg.Systems
            Dim menu As New ToolStripMenuItem
            menu.Text = "    " & s.Display
            ' The dot shows the Online state at build time. IIf returns Object, which the Image
            ' setter accepts here.
            menu.Image = IIf(s.Online, Mod_DashboardMain.imgGreenDot, Mod_DashboardMain.imgRedDot)
            ' Removing first and then adding keeps this form's handler subscribed exactly once,
            ' even for stations already subscribed.
            RemoveHandler s.OnlineStateChanged, AddressOf UpdateSystemState
            AddHandler s.OnlineStateChanged, AddressOf UpdateSystemState
            menu.Tag = s
            ' The Tag is already set, so the station's items copy the station.
            AddSystemDropdowns(menu, True) 'send true to add mbr functions like (remove from group);
            ' Every station goes in at the same index, so later stations end up above earlier
            ' ones. For example, A then B gives B, A.
            GroupingsToolStripMenuItem.DropDownItems.Insert(insertAtSeparatorPostion, menu)
        Next
        ' Stations taken out of the group count as ungrouped again and reappear after the header.
        AddUngroupedStations()
    End Sub

    Private Sub SystemClick(sender As Object, e As EventArgs)
        Dim clickedSystem As BeltadorNeighborhood.BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        Dim sOldName As String = clickedSystem.Display
        EditSystem(clickedSystem)
        ' If the Display that comes back is the literal text "Nothing", the old name is restored.
        If clickedSystem.Display = "Nothing" Then clickedSystem.Display = sOldName
    End Sub

    Private Sub CacheOutput(sender As Object, e As EventArgs)
        ' The wait cursor stays on for the whole loop and is reset only at the end.
        Me.Cursor = Cursors.WaitCursor
        Dim nErrors = 0
        Dim nTables = 0
        Dim StationToCache As BeltadorNeighborhood.BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        Dim TablestoCache As New DataSet
        'Get List of tables, ie. Table.xml
        Const strTableXml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
            "  <xs:element name=""TABLES"">" &
            "    <xs:complexType>" &
            "      <xs:sequence>" &
            "        <xs:element maxOccurs=""unbounded"" name=""Table"">" &
            "          <xs:complexType>" &
            "            <xs:sequence>" &
            "              <xs:element name=""Name"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />" &
            "              <xs:element name=""Display"" type=""xs:string"" />" &
            "              <xs:element name=""StorageType"" type=""xs:int"" />" &
            "              <xs:element name=""CommandType"" type=""xs:int"" />" &
            "              <xs:element name=""IdentityColumn"" type=""xs:string"" />" &
            "              <xs:element name=""AppendMethod"" type=""xs:int"" />" &
            "              <xs:element name=""ConnectionString"" type=""xs:string"" />" &
            "              <xs:element name=""SchemaStyle"" type=""xs:int"" />" &
            "              <xs:element name=""SchemaLocation"" type=""xs:string"" />" &
            "              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />" &
            "              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />" &
            "              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />" &
            "              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />" &
            "              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />" &
            "              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />" &
            "              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />" &
            "              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />" &
            "              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />" &
            "              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />" &
            "              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />" &
            "              <xs:element maxOccurs=""unbounded"" name=""KeyField"">" &
            "                <xs:complexType>" &
            "                  <xs:sequence>" &
            "                    <xs:element name=""Name"" type=""xs:string"" />" &
            "                  </xs:sequence>" &
            "                </xs:complexType>" &
            "              </xs:element>" &
            "              <xs:element maxOccurs=""unbounded"" name=""Field"">" &
            "                <xs:complexType>" &
            "                  <xs:sequence>" &
            "                    <xs:element name=""Name"" type=""xs:string"" />" &
            "                    <xs:element name=""Display"" type=""xs:string"" />" &
            "                    <xs:element name=""DataType"" type=""xs:string"" />" &
            "                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />" &
            "                  </xs:sequence>" &
            "                </xs:complexType>" &
            "              </xs:element>" &
            "            </xs:sequence>" &
            "          </xs:complexType>" &
            "        </xs:element>" &
            "      </xs:sequence>" &
            "    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf &
            "              <xs:selector xpath="".//Table"" />" & vbCrLf &
            "              <xs:field xpath=""Name"" />" & vbCrLf &
            "              </xs:unique> </xs:element></xs:schema>"
        ' The unique constraint on Name means a table list with a repeated name fails to load.
        TablestoCache.ReadXmlSchema(New StringReader(strTableXml))

        'Get ds from server
        TablestoCache.ReadBeltadorEngineXML("http://" & StationToCache.HostToRead & ":" & StationToCache.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Table.xml")

        For Each t As DataRow In TablestoCache.Tables("Table").Rows
            ' Each Table row names one table. The station's GetData endpoint returns that table as
            ' a serialized file in the response envelope.
            Dim strTable As String = t("Name")
            'Join to get Table sch and data
            Dim ResponseStr = "http://" & StationToCache.HostToRead & ":" & StationToCache.ListenPort & "/GetData?RETURNFORMAT=XML&TABLE=" & strTable
            Dim rcvbData As New DataSet

            Try

                'XML for response
                Const strResponseXml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                    "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                    "  <xs:element name=""BeltaDor_Response"">" &
                    "    <xs:complexType>" &
                    "      <xs:sequence>" &
                    "        <xs:element name=""Response"">" &
                    "          <xs:complexType>" &
                    "            <xs:sequence>" &
                    "              <xs:element name=""OriginalRequest"" type=""xs:string"" />" &
                    "              <xs:element name=""RequestGUID"" type=""xs:string"" />" &
                    "              <xs:element name=""ResponseStatus"" type=""xs:int"" />" &
                    "              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />" &
                    "              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />" &
                    "              <xs:element name=""ObjectData"" type=""xs:string"" />" &
                    "              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />" &
                    "            </xs:sequence>" &
                    "          </xs:complexType>" &
                    "        </xs:element>" &
                    "      </xs:sequence>" &
                    "    </xs:complexType>" &
                    "  </xs:element>" &
                    "</xs:schema>"

                ' A new DataSet is used for each table, so Rows(0) is always this table's
                ' response.
                rcvbData.ReadXmlSchema(New StringReader(strResponseXml))
                rcvbData.ReadBeltadorEngineXML(ResponseStr)

                'Am taking for granted that only 1 row updates at a time and then notify changes
                'and continue until loop completes

                If rcvbData.Tables("RESPONSE").Rows(0)("ResponseStatus") = 1 Then 'success

                    ' Only a BeltaDorFile payload is saved. Any other class is shown in a message
                    ' box and counted neither as cached nor as failed.
                    If rcvbData.Tables("RESPONSE").Rows(0)("ObjectClass") = "BeltadorEngine3.BeltaDorFile" Then 'success

                        Dim NewFile As BeltaDorFile = Nothing
                        ' ObjectCompressed selects the decompressing deserializer. Both read the
                        ' same Base64 ObjectData.
                        If rcvbData.Tables("RESPONSE").Rows(0)("ObjectCompressed") Then
                            NewFile = DeserializeCompressedObjectFromBase64(rcvbData.Tables("RESPONSE").Rows(0)("ObjectData"))
                        Else
                            NewFile = DeserializeFromBase64(rcvbData.Tables("RESPONSE").Rows(0)("ObjectData"))
                        End If

                        ' The file is saved as <BasePath><HostName>_<port>\<table>.xml, replacing
                        ' any earlier copy of that table.
                        NewFile.Save(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & StationToCache.HostName & "_" & StationToCache.ListenPort & "\" & strTable & ".xml")
                        nTables += 1
                    Else
                        MsgBox(rcvbData.Tables("RESPONSE").Rows(0)("ObjectClass"))
                    End If
                Else
                    ' A ResponseStatus other than 1 counts as a failure, and the loop moves on to
                    ' the next table.
                    MsgBox("Could not retreive data for table '" & strTable & "'", MsgBoxStyle.Exclamation)
                    nErrors += 1
                End If
            Catch ex As Exception
                ' Exceptions are caught per table, so one bad table does not stop the others.
                MsgBox("Could not retreive data for table '" & strTable & "'", MsgBoxStyle.Exclamation)
                nErrors += 1
            End Try
        Next

        Me.Cursor = Cursors.Default
        ' For example, with tables A, B and C, where A saves, B returns status 0 and C returns
        ' another class, this reports "1 tables cached, 1 failures."
        MsgBox(nTables & " tables cached, " & nErrors & " failures.", MsgBoxStyle.Information)
    End Sub

    Private Sub GetDataDump(sender As Object, e As EventArgs)
        ' The event is logged before the station is read from the sender's Tag.
        Analytics.Instance.Event("Data Dump")
        Dim StationToCache As BeltadorNeighborhood.BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        Dim newForm As New DataDump
        ' The dump form opens as an MDI child of this form and gets the station from the menu
        ' item's Tag.
        newForm.MdiParent = Me
        newForm.DisplayForm(StationToCache)

    End Sub

End Class
