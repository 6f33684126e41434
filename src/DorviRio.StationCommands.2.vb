Imports BeltadorAdministration
Imports BeltadorAutoDiscovery
Imports BeltadorCommunications
Imports BeltadorComponents
Imports DorviRio.Controls
Imports BeltadorEngine3
Imports BeltadorEngine3.[Global].Functions
Imports D3Global = BeltadorEngine3.[Global].Functions
Imports BeltadorNeighborhood
Imports BeltadorPLC
Imports BeltadorMessaging

Partial Public Class DorviRio
    Inherits Form

#Region "System dropdown Group"

    ''' <summary>
    ''' Handles GroupForm.GroupSettingsAccepted for one group. It brings dsg.Systems in line with
    ''' the GUIDs the user selected, then rebuilds that group's rows in the Groupings dropdown.
    ''' Membership is matched by GUID against the selection, but the group is searched by Identity.
    ''' Systems that are in the group but no longer in the neighborhood are never visited, so they
    ''' stay in the group.
    ''' </summary>
    Private Sub ChangeGroupMembership(ByVal sender As Object, ByVal dsg As BeltadorSystemGroup, ByVal sMembers() As String)
        ' The handler is unhooked before Close, so it does not stay attached to the form being
        ' closed. It must be called with the GroupForm as sender, or the casts throw.
        RemoveHandler CType(sender, GroupForm).GroupSettingsAccepted, AddressOf ChangeGroupMembership
        CType(sender, GroupForm).Close()

        ' Converted to a list so Contains can be used for each system below. An empty array
        ' removes every neighborhood system from the group.
        Dim lMembers As List(Of String) = sMembers.ToList()

        ' Walks every system known to the neighborhood singleton. A system is added or removed
        ' only when its selection state differs from its current membership.
        For Each ds As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            ' The code treats Nothing from the Identity lookup as "not a member". A system is
            ' added only when it is selected and absent, so selecting an existing member adds no
            ' duplicate.
            If lMembers.Contains(ds.GUID) AndAlso dsg.Systems(ds.Identity) Is Nothing Then
                'add stations that have changed membership
                dsg.Systems.Add(ds)
            End If

            ' This is the mirror of the add test. A system is removed only when it is unselected
            ' and currently present, so unchanged members are left alone.
            If Not lMembers.Contains(ds.GUID) AndAlso dsg.Systems(ds.Identity) IsNot Nothing Then
                'remove stations that have changed membership
                dsg.Systems.Remove(ds)
            End If
        Next

        'code to "refresh" group
        Dim iGroupPosition As Integer = 0
        ' Both positions start at 0. If no separator follows the group, the end position stays 0
        ' and the removal loop below runs zero times, because it counts down from -1.
        Dim iGroupEndPosition As Integer = 0
        ' Finds the group's header item and the first separator after it. The system rows to
        ' rebuild lie between those two items.
        For I As Integer = 0 To GroupingsToolStripMenuItem.DropDownItems.Count - 1
            Dim tsi As ToolStripItem = GroupingsToolStripMenuItem.DropDownItems(I)

            ' This is a reference comparison, so only the item tagged with this exact group object
            ' matches.
            If tsi.Tag Is dsg Then
                iGroupPosition = I
            End If
            ' A separator before the header is ignored, because iGroupPosition is still 0 until
            ' the header has been seen.
            If (iGroupPosition > 0) AndAlso TypeOf (tsi) Is ToolStripSeparator Then
                'This is separator after the group we removed tabs from
                iGroupEndPosition = I
                ' Only the first separator after the header bounds the group. Later groups are
                ' left untouched.
                Exit For
            End If
        Next

        'Clear existing system tabs
        For I As Integer = iGroupEndPosition - 1 To iGroupPosition + 1 Step -1
            ' Items are removed from the highest index down, so earlier indices don't shift.
            ' Example: with the header at 3 and the separator at 7, indices 6, 5 and 4 are removed
            ' in that order, and the header and separator stay.
            GroupingsToolStripMenuItem.DropDownItems.RemoveAt(I)
        Next

        'Redraw group tabs 
        Dim iAutoDiscoverGroupPosition As Integer = iGroupPosition + 1

        'create and add group menu item
        Dim tsmiGroup As New ToolStripMenuItem
        ' A fresh header item is built for the group and tagged with dsg. Dropdown handlers use
        ' that Tag to find the group.
        tsmiGroup.Text = dsg.GroupName
        tsmiGroup.Image = imgGroup
        tsmiGroup.Tag = dsg
        ' AddGroupDropdowns fills the header's submenu before it is placed in the menu.
        AddGroupDropdowns(tsmiGroup)
        ' Add appends the new header at the end of the dropdown. The system rows below are
        ' inserted at iAutoDiscoverGroupPosition, the slot just after the original header.
        GroupingsToolStripMenuItem.DropDownItems.Add(tsmiGroup)

        ' Each row is inserted at the same index, so the rows end up in reverse order. Example:
        ' systems A, B, C inserted at index 4 appear as C, B, A.
        For Each ds As BeltadorSystem In dsg.Systems
            Dim tsmiSystem As New ToolStripMenuItem
            ' The four leading spaces indent the row so it reads as nested under the group header.
            tsmiSystem.Text = "    " & ds.Display
            ' IIf evaluates both images and returns Object. The green dot shows for online systems
            ' and the red dot for offline ones.
            tsmiSystem.Image = IIf(ds.Online, imgGreenDot, imgRedDot)
            ' RemoveHandler before AddHandler keeps the system subscribed to UpdateSystemState
            ' exactly once, however often the group is rebuilt. Removing a handler that is not
            ' attached does nothing.
            RemoveHandler ds.OnlineStateChanged, AddressOf UpdateSystemState
            AddHandler ds.OnlineStateChanged, AddressOf UpdateSystemState

            ' The row's Tag holds the system so that its dropdown commands can recover it from the
            ' sender.
            tsmiSystem.Tag = ds
            AddSystemDropdowns(tsmiSystem, True)

            'add to group
            GroupingsToolStripMenuItem.DropDownItems.Insert(iAutoDiscoverGroupPosition, tsmiSystem)
        Next
        ' This runs last, after this group's rows are back in place.
        Call AddUngroupedStations()
    End Sub
#End Region

#Region "Disabled"
    ''' <summary>
    ''' Opens the editor for the clicked system. The Tag of the sender must hold a BeltadorSystem.
    ''' </summary>
    Private Sub SystemClick(ByVal sender As Object, e As EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripItem).Tag, BeltadorSystem)
        ' The display text is captured before editing so it can be restored afterward.
        Dim sDisplay As String = ds.Display

        Call EditSystem(ds)

        ' This compares against the literal text "Nothing", not a null value. Only when the edit
        ' left exactly that text is the old display put back.
        If ds.Display = "Nothing" Then
            'cancel changes to display
            ds.Display = sDisplay
        End If
    End Sub

#End Region


#Region "Context Menu: Reprint Labels"

    ''' <summary>
    ''' Async handler that shows the label reprint form for the clicked system as an MDI child, or
    ''' brings an existing one to the front.
    ''' </summary>
    Private Async Sub ReprintLabels(sender As System.Object, e As System.EventArgs)
        ' Blocks the calling UI thread for 250 ms before any form logic runs.
        Threading.Thread.Sleep(250)
        ' A new selection form is created only when DevXPrintLabelsForm is Nothing. Otherwise the
        ' existing one is raised.
        If DevXPrintLabelsForm Is Nothing Then
            Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
            Dim selectionform As New DevXPrintLabelsForm

            selectionform.MdiParent = Me
            Await selectionform.DisplayFormAsync(ds)
            ' Set to Nothing only after DisplayFormAsync has completed.
            DevXPrintLabelsForm = Nothing
        Else
            DevXPrintLabelsForm.BringToFront()
        End If
    End Sub

#End Region

#Region "Context Menu: Cache Output"

    ''' <summary>
    ''' Copies every output table a station defines into local XML files. It first reads the table
    ''' definition list, then requests each table's data, decodes the returned BeltaDorFile and
    ''' saves it under a per-station folder. All of this runs synchronously on the UI thread. A
    ''' summary of saved and failed tables is shown at the end.
    ''' </summary>
    Private Sub CacheOutput(sender As System.Object, e As System.EventArgs)
        ' These count tables whose request failed and tables that were saved. Responses of another
        ' object class add to neither count.
        Dim iDefinitionFailures As Integer = 0
        Dim iCachedTables As Integer = 0

        ' The wait cursor stays up for the whole loop and is reset just before the summary.
        Cursor = Cursors.WaitCursor

        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' The schema describes the TABLES/Table definition document, with a repeating KeyField and
        ' Field per table. Its xs:unique on Name makes two tables with the same name a constraint
        ' violation when the data loads.
        Dim xstrLoad As String = <?xml version="1.0" encoding="utf-8"?>
                                 <xs:schema attributeFormDefault="unqualified" elementFormDefault="qualified" xmlns:xs="http://www.w3.org/2001/XMLSchema">
                                     <xs:element name="TABLES">
                                         <xs:complexType>
                                             <xs:sequence>
                                                 <xs:element maxOccurs="unbounded" name="Table">
                                                     <xs:complexType>
                                                         <xs:sequence>
                                                             <xs:element name="Name" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="DatabaseName" type="xs:string"/>
                                                             <xs:element name="Display" type="xs:string"/>
                                                             <xs:element name="StorageType" type="xs:int"/>
                                                             <xs:element name="CommandType" type="xs:int"/>
                                                             <xs:element name="IdentityColumn" type="xs:string"/>
                                                             <xs:element name="AppendMethod" type="xs:int"/>
                                                             <xs:element name="ConnectionString" type="xs:string"/>
                                                             <xs:element name="SchemaStyle" type="xs:int"/>
                                                             <xs:element name="SchemaLocation" type="xs:string"/> 
                                                             <xs:element name="ShownInOutputView" type="xs:boolean"/>
                                                             <xs:element name="DisableProcessing" type="xs:boolean" default="false"/>
                                                             <xs:element name="DisableProcessing_User" type="xs:string" default=""/>
                                                             <xs:element name="DisableProcessing_Date" type="xs:dateTime" default="1970-01-01T00:00:00"/>
                                                             <xs:element name="IsSnifferTable" type="xs:boolean" default="false"/>
                                                             <xs:element name="AutoLoad" type="xs:boolean" default="false"/>
                                                             <xs:element name="LoadRange" type="xs:int" default="30"/>
                                                             <xs:element name="UseUTC" type="xs:boolean" default="false"/> 
                                                             <xs:element minOccurs="0" name="TemplateFile" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="CodeField" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="SerialField" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="ModelField" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="DateField" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="LocalCacheTable" type="xs:string"/>
                                                             <xs:element minOccurs="0" name="LocalCacheStyle" type="xs:int"/>
                                                             <xs:element minOccurs="0" name="LocalCacheFailoverStyle" type="xs:int"/>
                                                             <xs:element maxOccurs="unbounded" name="KeyField">
                                                                 <xs:complexType>
                                                                     <xs:sequence>
                                                                         <xs:element name="Name" type="xs:string"/>
                                                                     </xs:sequence>
                                                                 </xs:complexType>
                                                             </xs:element>
                                                             <xs:element maxOccurs="unbounded" name="Field">
                                                                 <xs:complexType>
                                                                     <xs:sequence>
                                                                         <xs:element name="Name" type="xs:string"/>
                                                                         <xs:element name="Display" type="xs:string"/>
                                                                         <xs:element name="DataType" type="xs:string"/>
                                                                         <xs:element name="DefaultValue" type="xs:string" default=""/> 
                                                                     </xs:sequence>
                                                                 </xs:complexType>
                                                             </xs:element>
                                                         </xs:sequence>
                                                     </xs:complexType>
                                                 <xs:unique name="Constraint2">
                                                     <xs:selector xpath=".//Table"/>
                                                     <xs:field xpath="Name"/>
                                                   </xs:unique>
                                                 </xs:element>
                                             </xs:sequence>
                                         </xs:complexType>
                                     </xs:element>
                                 </xs:schema>.ToString
        Dim dsLoad As New DataSet
        ' The schema is read before the data so that the columns get typed values instead of plain
        ' strings.
        dsLoad.ReadXmlSchema(New IO.StringReader(xstrLoad))
        ' Fetches the station's table definition list from its HostToRead address and ListenPort.
        ' This load is outside any Try, so a failure here ends the method.
        dsLoad.ReadBeltadorEngineXML("http://" & ds.HostToRead & ":" & ds.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Table.xml")

        ' Each row is one Table element. Only its Name is used to build the per-table request.
        For Each dr As DataRow In dsLoad.Tables("Table").Rows
            'load each raqet command into dataset
            Dim sTable As String = dr.Item("Name")
            ' The GetData request asks for an XML response for one table, at the same host and
            ' port used for the definition list.
            Dim sDataCommand As String = "http://" & ds.HostToRead & ":" & ds.ListenPort & "/GetData?RETURNFORMAT=XML&" +
                                         "TABLE=" & sTable

            ' A fresh DataSet per table keeps one table's response from mixing with the next.
            Dim dsRaqet As New DataSet
            Try
                ' This is the response envelope schema: a status code, the object class name,
                ' Base64 ObjectData and a compressed flag.
                dsRaqet.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                dsRaqet.ReadBeltadorEngineXML(sDataCommand)

                ' The schema names the element Response. The "RESPONSE" lookup still resolves
                ' because a DataSet table-name lookup falls back to a case-insensitive match when
                ' only one table fits. Only the first response row is read, and a status of 1
                ' counts as success.
                If dsRaqet.Tables("RESPONSE").Rows(0)("ResponseStatus") = 1 Then
                    'success
                    If dsRaqet.Tables("RESPONSE").Rows(0)("ObjectClass") = "BeltadorEngine3.BeltaDorFile" Then
                        Dim dfTableFile As BeltaDorFile = Nothing
                        ' The ObjectCompressed flag picks which Base64 decoder turns ObjectData
                        ' back into a BeltaDorFile.
                        If dsRaqet.Tables("RESPONSE").Rows(0)("ObjectCompressed") Then
                            dfTableFile = D3Global.DeserializeCompressedObjectFromBase64(dsRaqet.Tables("RESPONSE").Rows(0)("ObjectData"))
                        Else
                            dfTableFile = D3Global.DeserializeFromBase64(dsRaqet.Tables("RESPONSE").Rows(0)("ObjectData"))
                        End If
                        ' The file is saved as BasePath + host + "_" + port + "\" + table +
                        ' ".xml". Example: host st1, port 8080 and table Parts give BasePath &
                        ' "st1_8080\Parts.xml". BasePath is concatenated directly, so it must
                        ' already end with a separator.
                        dfTableFile.Save(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & ds.HostName & "_" & ds.ListenPort & "\" & sTable & ".xml")
                        ' This counter is the first figure shown in the closing summary.
                        iCachedTables += 1
                    Else
                        ' Shows the unexpected class name so the user can see what the station
                        ' returned.
                        MsgBox(dsRaqet.Tables("RESPONSE").Rows(0)("ObjectClass"))
                    End If
                Else
                    ' A non-success status and a thrown exception produce the same message and
                    ' both count as one failure. The loop then moves on to the next table.
                    MsgBox("Could not retreive data for table '" & sTable & "'", vbExclamation + vbOKOnly)
                    iDefinitionFailures += 1
                End If
            Catch ex As Exception
                MsgBox("Could not retreive data for table '" & sTable & "'", vbExclamation + vbOKOnly)
                iDefinitionFailures += 1
            End Try

        Next

        Cursor = Cursors.Default
        ' Example: 5 tables, of which 3 were saved, 1 failed and 1 returned another class, gives
        ' "3 tables cached, 1 failures."
        MsgBox(iCachedTables & " tables cached, " & iDefinitionFailures & " failures.", vbInformation + vbOKOnly)
    End Sub

#End Region


#Region "Context Menu: Data Dump"

    ''' <summary>
    ''' Logs a usage event and opens the data dump window for the clicked system as an MDI child. No
    ''' permission check is made here.
    ''' </summary>
    Private Sub GetDataDump(ByVal sender As Object, e As EventArgs)
        BeltadorAnalytics.Analytics.Instance.Event("Data Dump")
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Dim dump As New DataDump()
        dump.MdiParent = Me
        dump.DisplayForm(ds)
    End Sub


#End Region

#Region "Context Menu: View Output"

    ''' <summary>
    ''' Opens the output viewer for the clicked system. It decides whether to run against cached
    ''' data first, by the system's WorkingOffline and Online state. The viewer is shown as a
    ''' top-level window, not an MDI child, before any of that choice is made.
    ''' </summary>
    Private Sub ViewOutput(sender As System.Object, e As System.EventArgs)
        BeltadorAnalytics.Analytics.Instance.Event("Output Viewed")
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Dim ofrmOutput As New BeltadorHybridUI.Output
        ofrmOutput.Show()

        Try

            ' There are three cases. Working offline means cached data is used. Offline and not
            ' yet working offline means the user is asked. Online means the code goes straight to
            ' DisplayForm.
            If ds.WorkingOffline Then
                ofrmOutput.OutputControl.OfflineSystem = ds
            ElseIf Not ds.WorkingOffline AndAlso Not ds.Online Then
                ' The answer is read from the MessageDisplay's DialogResult right after it is
                ' constructed.
                Dim oMD As New BeltadorMessaging.MessageDisplay("This station is offline, would you like to set them to 'Working Offline' and use cached data for it?",
                                                 "Offline Station: '" & ds.Display & "'",
                                                 BeltadorMessaging.Theme.Themes.Question, BeltadorMessaging.ButtonType.YesNo, Nothing)
                If oMD.DialogResult = DialogResult.Yes Then
                    ' This flag is set on the shared system object, so the station stays in
                    ' working-offline mode beyond this window.
                    ds.WorkingOffline = True
                    ofrmOutput.OutputControl.OfflineSystem = ds
                Else
                    ' Answering No leaves the already shown output window open without calling
                    ' DisplayForm.
                    Exit Sub
                End If
            End If

            ofrmOutput.DisplayForm(ds)
        Catch ex As Exception
            ' Any exception inside the Try, including one from the offline prompt, gives this same
            ' message.
            MsgBox("Output definitions not successfully loaded from Beltador Engine", vbExclamation + vbOKOnly, "Request Failed")
        End Try
    End Sub

#End Region

#Region "Context Menu: Edit Recipe"

    ''' <summary>
    ''' Records the usage and opens the recipe editor for the clicked system as an MDI child. The
    ''' handler awaits its asynchronous load.
    ''' </summary>
    Private Async Sub EditRecipe(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorAnalytics.Analytics.Instance.Form("Edit Recipe")
        Dim e2m As New RecipeEditor
        e2m.MdiParent = Me

        Await e2m.DisplayFormAsync(ds)
    End Sub
#End Region

#Region "Context Menu: Edit Environment"
    ''' <summary>
    ''' Same pattern as EditRecipe, for the environment editor.
    ''' </summary>
    Private Async Sub EditEnvironment(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorAnalytics.Analytics.Instance.Form("Edit Environment")

        Dim eef As New EnvironmentEditorForm
        eef.MdiParent = Me

        Await eef.DisplayFormAsync(ds)
    End Sub
#End Region

#Region "Context Menu: Backup Config"
    ''' <summary>
    ''' Backs up one station panel, and only if the panel is selected. It runs on a worker thread
    ''' started by GetBackups. It requests a configuration backup with log off and cache, backup,
    ''' binaries and system database on. It then saves the returned file to the application folder
    ''' and hides the panel's pending state on the UI thread.
    ''' </summary>
    Private Sub BackupPanel(dock As SystemDockPanel)
        If dock.isSelected Then
            Dim ds As BeltadorSystem = dock.system


            ' All five flags are fixed in the query string. Every panel gets the same kind of
            ' backup.
            Dim sDataCommand As String = "http://" & ds.HostToRead & ":" & ds.ListenPort & "/GETCONFIGURATIONBACKUP?" +
                                        "LOG=" + "FALSE" + "&" +
                                        "CACHE=" + "TRUE" + "&" +
                                        "BACKUP=" + "TRUE" + "&" +
                                        "BINARIES=" + "TRUE" + "&" +
                                        "SYSTEMDB=" + "TRUE"

            Dim dsRaqet As New DataSet
            ' The envelope schema is the same one CacheOutput uses, so ResponseStatus and
            ' ObjectData are typed.
            dsRaqet.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
            Try
                BeltadorAnalytics.Analytics.Instance.Event("System Backup")
                ' DataSet.ReadXml accepts a URL string and reads the response directly. A network
                ' error lands in the Catch below.
                dsRaqet.ReadXml(sDataCommand)
                ' A status other than 1 is skipped without any message. The panel is still
                ' deselected below.
                If dsRaqet.Tables("RESPONSE").Rows(0)("ResponseStatus") = 1 Then
                    'success
                    Dim dfZIP As BeltaDorFile = DeserializeFromBase64(dsRaqet.Tables("RESPONSE").Rows(0)("ObjectData"))
                    ' Example: host st1 and port 8080 give BaseDirectory & "Files\st1_8080\". The
                    ' file keeps the name carried inside the BeltaDorFile.
                    Dim sSaveFolder As String = System.AppDomain.CurrentDomain.BaseDirectory & "Files\" & ds.HostName & "_" & ds.ListenPort & "\"
                    'save in the station's folder
                    dfZIP.Save(IO.Path.Combine(sSaveFolder, dfZIP.Name))
                End If
            Catch ex As Exception
                MsgBox("Failed to get backup zip file: " & ex.Message, vbCritical + vbOKOnly, "Backup Failure")
            End Try

            ' This runs after the Try, whether or not the backup succeeded, so the same panel is
            ' not backed up again on the next run.
            dock.isSelected = False

            'again need to use BeginInvoke because we need to make UI changes
            dock.BeginInvoke(CType(Sub() dock.HidePending(), MethodInvoker))
        End If
    End Sub

    ''' <summary>
    ''' Starts one task per station panel off the UI thread, waits for all of them, then posts a
    ''' completion toast back to the form.
    ''' </summary>
    Private Sub GetBackups()
        Task.Run(CType(Sub()
                           Dim tasks As New List(Of Task)
                           ' For Each casts every control in DockPanel to SystemDockPanel, so the
                           ' panel is expected to hold only those.
                           For Each dock As SystemDockPanel In DockPanel.Controls
                               ' Each lambda captures its own loop variable, so every task backs
                               ' up a different panel.
                               Dim backupTask = New Task(CType(Sub() BackupPanel(dock), Action))
                               tasks.Add(backupTask)
                               backupTask.Start()

                           Next

                           ' WaitAll rethrows any task's exception as an AggregateException. In
                           ' that case the toast line is not reached.
                           Task.WaitAll(tasks.ToArray())

                           ' BeginInvoke marshals the toast onto the UI thread, because this code
                           ' runs on a pool thread.
                           BeginInvoke(CType(Sub() Toasts.ToastManager.AddToast(New Toasts.ToastNotification(Me, "Backups Completed!")), MethodInvoker))

                       End Sub, Action))
    End Sub

    ''' <summary>
    ''' The per-station menu path logs the same "System Backup" event as BackupPanel, but hands the
    ''' work to BackupForm.
    ''' </summary>
    Private Sub GetBackup(sender As System.Object, e As System.EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorAnalytics.Analytics.Instance.Event("System Backup")
        Dim backup As New BackupForm
        backup.MdiParent = Me
        backup.DisplayForm(ds)
    End Sub
#End Region

#Region "Context Menu: Get Logs"

    ''' <summary>
    ''' Opens the log manager as an MDI child titled with the station's identity. Example: "Logs -
    ''' Line1 (123) - host:8080".
    ''' </summary>
    Private Async Sub GetLogs(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorAnalytics.Analytics.Instance.Form("Get Logs")
        Dim lm As New LogManager
        lm.MdiParent = Me
        lm.Text = "Logs - " & ds.Display & " (" & ds.SerialNumber & ") - " & ds.HostName & ":" & ds.ListenPort
        Await lm.DisplayFormAsync(ds)
    End Sub

#End Region

#Region "Context Menu: Screen Stream Link"

    ''' <summary>
    ''' Opens the live view for the clicked station. Only DisplayForm is guarded, and its full
    ''' exception text is shown when it fails.
    ''' </summary>
    Private Sub OpenScreenStream(sender As System.Object, e As System.EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        BeltadorAnalytics.Analytics.Instance.Form("Live View")

        Dim screen As New LiveScreen
        screen.Text = "Live View - " & ds.Display & " - (" & ds.SerialNumber & "), " & ds.HostName & ":" & ds.ListenPort
        screen.MdiParent = Me

        Try
            screen.DisplayForm(ds)
        Catch ex As Exception
            MsgBox("Open Live View for '" & ds.Display & "' Failed" & vbCrLf & ex.ToString, vbExclamation + vbOKOnly, "Connection Failed")
        End Try

    End Sub
#End Region

#Region "Context Menu: Command Prompt"
    ''' <summary>
    ''' Records usage and opens the command prompt form for the clicked system as an MDI child. No
    ''' permission check is made in this method.
    ''' </summary>
    Private Async Sub OpenCommandPrompt(sender As System.Object, e As System.EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        BeltadorAnalytics.Analytics.Instance.Form("Command Prompt")
        Dim frmCommandPrompt As New CommandPromptForm
        frmCommandPrompt.MdiParent = Me
        Await frmCommandPrompt.DisplayFormAsync(ds)
    End Sub


#End Region

#Region "Context Menu: Remove from dashboard"

    ''' <summary>
    ''' Removes the clicked system from the neighborhood, then disposes its dock panel and lays the
    ''' remaining panels out again. The neighborhood removal happens before the Try, so it stands
    ''' even if the panel cleanup fails. Any error during the cleanup is swallowed without a
    ''' message.
    ''' </summary>
    Private Sub RemoveFromDashboard(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Remove(ds)

        Try
            ' Takes the first panel whose system matches. ElementAtOrDefault(0) yields Nothing
            ' when no panel does.
            Dim dock = DockPanel.Controls.Cast(Of Object).Select(Function(d) DirectCast(d, SystemDockPanel)).Where(Function(d) d.system = ds).Select(Function(d) d).ElementAtOrDefault(0)
            If dock IsNot Nothing Then
                DockPanel.Controls.Remove(dock)
                ' The panel is taken out of the Controls collection before it is disposed, so the
                ' layout pass below no longer sees it.
                dock.Dispose()

                ' The menu item is removed only when a matching panel was found. Otherwise it
                ' stays in its owner's dropdown.
                ArrangeSystemPanels()

                'also remove from menu item now we don't need it anymore
                CType(CType(sender, ToolStripMenuItem).OwnerItem, ToolStripMenuItem).DropDownItems.Remove(CType(sender, ToolStripMenuItem))
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Context Menu: Remove System from group"

    ''' <summary>
    ''' Moves a system row out of its group in the Groupings dropdown. The clicked item's owner is
    ''' the system row. The nearest group header above that row identifies the group, and the system
    ''' is removed from it. The row is then appended at the end of the list, and its "Remove from
    ''' this grouping" entry is replaced through AddRemoveFromDashboard.
    ''' </summary>
    Private Sub RemoveFromGroup(ByVal sender As Object, ByVal e As EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        Dim tsmiGroupDropdown As ToolStripMenuItem = CType(CType(sender, ToolStripMenuItem).OwnerItem, ToolStripMenuItem)

        'find index of group 'separator' in tab strip
        For I As Integer = GroupingsToolStripMenuItem.DropDownItems.IndexOf(tsmiGroupDropdown) To 2 Step -1
            ' Searches upward from the row's own index to the closest item tagged with a group.
            ' Indices below 2 are never examined.
            If TypeOf (GroupingsToolStripMenuItem.DropDownItems(I).Tag) Is BeltadorSystemGroup Then
                ' Only the group's collection changes here. The neighborhood keeps the system.
                CType(GroupingsToolStripMenuItem.DropDownItems(I).Tag, BeltadorSystemGroup).Systems.Remove(ds)
                'should result in the removal of the group drop down item from it's parent
                CType(CType(tsmiGroupDropdown, ToolStripMenuItem).OwnerItem, ToolStripMenuItem).DropDownItems.Remove(tsmiGroupDropdown)

                'recreate the tabs
                For K As Integer = 0 To GroupingsToolStripMenuItem.DropDownItems.Count - 1
                    'stop once we got to the group in the tabs
                    If GroupingsToolStripMenuItem.DropDownItems(K).Tag Is CType(tsmiGroupDropdown, ToolStripMenuItem).Tag Then
                        ' The loop ends early only when item K carries the same system Tag as the
                        ' row being moved.
                        Exit For
                    End If

                    'insert the new group dropdown back into the tabs
                    GroupingsToolStripMenuItem.DropDownItems.Add(tsmiGroupDropdown) 'do this instead of insert to avoid index issues regarding inserting before the 'auto-discovered tabs'

                    'loop through dropdown items until we find the 'Remove from grouping' menu item
                    For J As Integer = 0 To CType(tsmiGroupDropdown, ToolStripMenuItem).DropDownItems.Count - 1
                        ' The comparison is made in upper case, so the match ignores case. Only
                        ' the first such entry is removed, and then the method ends.
                        If CType(tsmiGroupDropdown, ToolStripMenuItem).DropDownItems(J).Text.ToUpper = "REMOVE FROM THIS GROUPING" Then
                            'remove 'remove from grouping' menu item, since the tab has been moved out of the group
                            CType(tsmiGroupDropdown, ToolStripMenuItem).DropDownItems.RemoveAt(J)

                            ' AddRemoveFromDashboard is called on the moved row, and Exit Sub
                            ' skips the rest of both loops.
                            Call AddRemoveFromDashboard(tsmiGroupDropdown)
                            Exit Sub
                        End If
                    Next
                Next
            End If
        Next
    End Sub

#End Region

#Region "Context Menu: File Explorer Link"

    ''' <summary>
    ''' Records usage and opens the file explorer for the clicked system as an MDI child. The
    ''' handler awaits its asynchronous load, with no permission check in this method.
    ''' </summary>
    Private Async Sub OpenFileExplorer(sender As System.Object, e As System.EventArgs)
        Dim ds As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        BeltadorAnalytics.Analytics.Instance.Form("File Explorer")
        Dim fe As New FileExplorer
        fe.MdiParent = Me

        Await fe.DisplayFormAsync(ds)
    End Sub

#End Region
End Class
