Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Threading
Imports System.Xml
Imports BeltadorHMI.HMI
Imports BeltadorHMI.Security
Imports System.Net.Mail
Imports BeltadorHybridUI
Imports BeltadorNotification
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.IO
Imports BeltadorEngine3.Global

Imports BeltadorWPFInterfaces
Imports System.Data.SqlClient
Imports BeltadorComponents.Toasts
Imports BeltadorMessaging
Imports BeltadorSecurity
Imports BeltadorHMI
Imports BeltadorCustomizations

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

#Region "Menus"

    ''' <summary>
    ''' Puts a divider in the parent's drop-down. AddAdminTools calls it between its groups of
    ''' items, so the order of those calls decides where each divider falls.
    ''' </summary>
    Private Sub AddMenuSeparator(ByVal mnuParent As ToolStripMenuItem)
        Dim toolStripSeparator1 As New ToolStripSeparator()
        mnuParent.DropDownItems.Add(toolStripSeparator1)
    End Sub
    ''' <summary>
    ''' Each menu builder copies the parent's Tag onto the new item because the click handlers get
    ''' the station back by casting the sender's Tag to BeltadorSystem. An item built under a parent
    ''' with a different kind of Tag fails that cast only when clicked.
    ''' </summary>
    Private Sub AddTagViewer(ByVal mnuParent As ToolStripMenuItem)
        Dim mnuTag As New ToolStripMenuItem
        mnuTag.Tag = mnuParent.Tag
        mnuTag.Text = "Tag Viewer"
        mnuTag.Image = imgTag
        ' With ImageScaling set to None the bitmap is drawn at its own pixel size instead of being
        ' fitted to the menu's image size, so the item height follows the image.
        mnuTag.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuTag.Click, AddressOf tagClick
        mnuParent.DropDownItems.Add(mnuTag)
    End Sub

    ''' <summary>
    ''' Clicking Mail runs AdministerMail, which opens two windows for the tagged station.
    ''' </summary>
    Private Sub AddMailConfig(ByVal mnuParent As ToolStripMenuItem)
        Dim mnuMail As New ToolStripMenuItem
        mnuMail.Tag = mnuParent.Tag
        mnuMail.Text = "Mail"
        mnuMail.Image = imgMail
        mnuMail.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuMail.Click, AddressOf AdministerMail
        mnuParent.DropDownItems.Add(mnuMail)
    End Sub

    ''' <summary>
    ''' The rules item is created hidden but is still added and wired to
    ''' AdministerNotificationRules. It keeps its slot in DropDownItems and can be shown later by
    ''' setting Visible, without rebuilding the menu.
    ''' </summary>
    Private Sub AddNotificationRulesConfig(ByVal mnuParent As ToolStripMenuItem)
        Dim mnuRules As New ToolStripMenuItem
        mnuRules.Tag = mnuParent.Tag
        mnuRules.Text = "Notification - Rules"
        mnuRules.Image = imgSecurity
        mnuRules.ImageScaling = ToolStripItemImageScaling.None
        mnuRules.Visible = False
        If mnuRules.Visible = True Then
            AddMenuSeparator(mnuParent)
        End If
        AddHandler mnuRules.Click, AddressOf AdministerNotificationRules
        mnuParent.DropDownItems.Add(mnuRules)
    End Sub

    ''' <summary>
    ''' Opens a new non-modal tag viewer for the station held in the clicked item's Tag, so every
    ''' click opens another viewer. A sender that is not a ToolStripMenuItem throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub tagClick(sender As Object, e As EventArgs)
        Dim sys As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        Dim tv As New SubTagViewer(sys)
        tv.Show()
    End Sub
    Private Sub AddOpenSecurity(ByVal mnuParent As ToolStripMenuItem)
        Dim mnuSecurity As New ToolStripMenuItem
        mnuSecurity.Tag = mnuParent.Tag
        mnuSecurity.Text = "Open Security"
        mnuSecurity.Image = imgSecurity
        mnuSecurity.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuSecurity.Click, AddressOf OpenSecurityForStation
        mnuParent.DropDownItems.Add(mnuSecurity)
    End Sub

    Private Sub AddAdminTools(ByVal mnuParent As ToolStripMenuItem)
        Dim mnuAdminTools As New ToolStripMenuItem
        ' The Tag is set before the Add calls below because each of them copies this submenu's Tag
        ' onto its own child item.
        mnuAdminTools.Tag = mnuParent.Tag
        mnuAdminTools.Text = "Admin Tools"
        mnuAdminTools.Image = imgAdminTools
        mnuAdminTools.ImageScaling = ToolStripItemImageScaling.None
        ' The submenu gets no Click handler of its own, so clicking it only opens its drop-down.
        mnuParent.DropDownItems.Add(mnuAdminTools)

        ' Items appear in call order: command line and file explorer, then logs and backup, then
        ' mail, then notification rules and restart, then administration, with dividers between
        ' the groups.
        AddOpenCommandLine(mnuAdminTools)
        AddFileExplorer(mnuAdminTools)
        AddMenuSeparator(mnuAdminTools)
        AddGetLogs(mnuAdminTools)
        AddGetBackup(mnuAdminTools)
        AddMenuSeparator(mnuAdminTools)
        AddMailConfig(mnuAdminTools)
        AddMenuSeparator(mnuAdminTools)
        AddNotificationRulesConfig(mnuAdminTools)
        AddRestart(mnuAdminTools)
        AddMenuSeparator(mnuAdminTools)
        AddAdministration(mnuAdminTools)
    End Sub

    Private Sub AddOpenDocumentation(ByVal mnuParent As ToolStripMenuItem)
        Dim mnuDocumentation As New ToolStripMenuItem
        mnuDocumentation.Tag = mnuParent.Tag
        mnuDocumentation.Text = "Open Documentation"
        mnuDocumentation.Image = imgDocumentation
        mnuDocumentation.ImageScaling = ToolStripItemImageScaling.None
        ' As with the other items, the handler finds the station through the Tag copied from the
        ' parent.
        AddHandler mnuDocumentation.Click, AddressOf OpenDocumentationForStation
        mnuParent.DropDownItems.Add(mnuDocumentation)
    End Sub
#End Region
#Region "Menu Handlers"

    Private Function GetConfigurationDataPath(ByVal myBeltadorSystem As BeltadorNeighborhood.BeltadorSystem) As String
        Dim strURL As String = "http://" & myBeltadorSystem.HostToRead & ":" & myBeltadorSystem.ListenPort & "/GETSPECIALTAG?SPECIALTAG=" & "CONFIGURATIONDATAPATH"
        Dim dst As New DataSet
        ' The response schema is loaded first so that ReadXml maps the reply into typed columns.
        ' ResponseStatus must parse as an int and ObjectCompressed as a boolean, or ReadXml
        ' throws.
        dst.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        ' Given a URL string, ReadXml downloads and parses the reply itself. There is no Try here,
        ' so network and parse errors go to the caller.
        dst.ReadXml(strURL)
        ' The name OBJECTDATA finds the schema's ObjectData column because DataRow lookups by name
        ' fall back to a case-insensitive match. A reply with no row throws
        ' IndexOutOfRangeException, and a DBNull value makes CStr throw.
        Return CStr(dst.Tables(0).Rows(0)("OBJECTDATA"))
    End Function
    ''' <summary>
    ''' Downloads a file through a retrieval URL and turns the reply into a BeltaDorFile. A caller
    ''' may pass a DataSet that already holds the response schema; otherwise a new one is built with
    ''' it.
    ''' </summary>
    Public Function FetchFile(ByVal sRetreivalCommand As String, Optional ByVal dsGetFile As DataSet = Nothing) As BeltadorEngine3.BeltaDorFile
        If dsGetFile Is Nothing Then
            dsGetFile = New DataSet
            dsGetFile.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        End If
        Dim rq1 As WebRequest = WebRequest.Create(sRetreivalCommand)
        ' The timeout covers GetResponse. After 120000 ms a WebException reaches the caller, since
        ' nothing here catches it.
        rq1.Timeout = 120000 ' 2 minutes 
        ' The Using block disposes the response, and with it the stream, only after ReadXml has
        ' read the whole reply.
        Using response As WebResponse = rq1.GetResponse
            Dim reader As XmlReader = XmlReader.Create(response.GetResponseStream)
            dsGetFile.ReadXml(reader)
        End Using
        ' The ObjectData string goes to DeserializeFromBase64 and the result is cast to
        ' BeltaDorFile. Any other object type throws InvalidCastException.
        Return CType(BeltadorEngine3.Global.Functions.DeserializeFromBase64(CStr(dsGetFile.Tables(0).Rows(0)("OBJECTDATA"))), BeltadorEngine3.BeltaDorFile)
    End Function

    ''' <summary>
    ''' Lists a remote directory, downloads its newest file into a local folder for the station and
    ''' returns that local path. With no declared return type the function returns Object. After a
    ''' failure it shows a message and ends without a Return, so it yields Nothing.
    ''' </summary>
    Private Function GetCurrentLogFile(dst As BeltadorNeighborhood.BeltadorSystem, path As String)
        Try
            Dim sendrequest As String = "http://" & dst.HostToRead & ":" & dst.ListenPort & "/GETDIRECTORYINFO?PATH=" & path
            Dim response As New DataSet
            response.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
            response.ReadXml(sendrequest)
            ' The reply's ObjectData is deserialized into a BeltadorDirectoryInfo, and the With
            ' block reads its file list.
            With CType(BeltadorEngine3.Global.Functions.DeserializeFromBase64(CStr(response.Tables(0).Rows(0)("OBJECTDATA"))), BeltadorEngine3.BeltadorDirectoryInfo)
                ' Sorting by CreationTime descending puts the newest file at index 0. With files
                ' created at 09:00 and 10:15, the 10:15 file is chosen. An empty directory makes
                ' the index throw, and that lands in the Catch.
                Dim mynewestfile As BeltadorEngine3.BeltadorFileInfo = (From item In .GetFiles Order By item.CreationTime Descending).ToArray(0)
                ' The file is downloaded through FetchFile's GETFILE request, with the listing's
                ' FullName passed as PATH.
                Dim fetchedfile As BeltadorEngine3.BeltaDorFile = FetchFile("http://" & dst.HostToRead & ":" & dst.ListenPort & "/GETFILE?PATH=" & mynewestfile.FullName)
                fetchedfile.Save(AppDomain.CurrentDomain.BaseDirectory & "Files\" & dst.HostName.Trim & "_" & dst.ListenPort & "\Log\" & fetchedfile.Name)
                Return AppDomain.CurrentDomain.BaseDirectory & "Files\" & dst.HostName.Trim & "_" & dst.ListenPort & "\Log\" & fetchedfile.Name
            End With
        Catch ex As Exception
            ' Failures in the listing, the download, the deserialization or the save all end here
            ' as one message.
            MsgBox("Failed to get the current log file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Function
    Private Async Sub ShowLog(sender As Object, e As EventArgs)
        Await WaitForStationLoad()
        ' The listing, download and save run on a thread-pool thread, so the form stays responsive
        ' while the HTTP calls wait.
        Await Task.Run(Sub()
                           Dim ds As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
                           ' A GetDefaultPath of "C:\Station" gives "C:\Station\Logging\", the
                           ' folder searched for the newest file.
                           Dim path As String = ds.GetDefaultPath & "\Logging\"
                           Dim file = GetCurrentLogFile(ds, path)
                           ' Given a file path, Process.Start opens the file in the program
                           ' Windows associates with its extension.
                           Process.Start(file)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Every Administer handler below follows one pattern. It awaits WaitForStationLoad, stores the
    ''' clicked item's station in _mySystem, creates an empty dictionary typed for one configuration
    ''' class, builds hold with the station and a ListConfiguration value, and then opens a
    ''' non-modal GridControl for that class. Each click opens a new window.
    ''' </summary>
    Private Async Sub AdministerTags(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        ' _mySystem is a form field, so the latest click on any of these handlers replaces it.
        ' Anything that reads the field afterward sees that station.
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        ' This handler assigns the form-level dic, while AdministerCircuits and several others
        ' declare a local dic. The field therefore keeps the dictionary from whichever
        ' field-assigning handler ran last.
        dic = New Dictionary(Of String, BeltadorTag.Tag)
        Dim h As New hold(_mySystem, ListConfiguration.Tag)
        ' The trailing False is passed here, as in most handlers. AdministerScanItems and
        ' AdministerStreamSamplings leave it out and call the shorter constructor form.
        Dim wndTags As New GridControl(GetType(BeltadorTag.Tag), dic, _mySystem, False)
        wndTags.Show()
    End Sub
    Private Async Sub AdministerPLC(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        dic = New Dictionary(Of String, BeltadorPLC.PLC)
        ' The PLC grid pairs ListConfiguration.PLC with the BeltadorPLC.PLC type and stores its
        ' dictionary in the shared dic field.
        Dim h As New hold(_mySystem, ListConfiguration.PLC)
        Dim wndPLC As New GridControl(GetType(BeltadorPLC.PLC), dic, _mySystem, False)
        wndPLC.Show()
    End Sub
    Private Async Sub AdministerTables(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        dic = New Dictionary(Of String, BeltadorData.Table)
        ' The table grid follows the same pattern with ListConfiguration.Table and
        ' BeltadorData.Table.
        Dim h As New hold(_mySystem, ListConfiguration.Table)
        Dim wndTable As New GridControl(GetType(BeltadorData.Table), dic, _mySystem, False)
        wndTable.Show()
    End Sub
    Private Async Sub AdministerIDLookups(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        dic = New Dictionary(Of String, BeltadorData.IDLookup)
        ' IDLookup uses the shared dic field like the Tag, PLC and Table handlers do.
        Dim h As New hold(_mySystem, ListConfiguration.IDLookup)
        Dim wndTable As New GridControl(GetType(BeltadorData.IDLookup), dic, _mySystem, False)
        wndTable.Show()
    End Sub
    Private Async Sub AdministerCircuits(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        ' This local dic hides the form field inside this method, so the field keeps its earlier
        ' dictionary.
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.Circuit)
        Dim h As New hold(_mySystem, ListConfiguration.Circuit)
        Dim wndCircuit As GridControl = Nothing
        wndCircuit = New GridControl(GetType(BeltadorAnalytics.Circuit), dic, _mySystem, False)
        wndCircuit.Show()
    End Sub
    Private Async Sub AdministerAnalogCalibrations(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.AnalogCalibration)
        ' Here the ListConfiguration value is CircuitCalibration while the grid's type is
        ' AnalogCalibration, so the two names differ in this handler.
        Dim h As New hold(_mySystem, ListConfiguration.CircuitCalibration)
        Dim wndAnalogCalibration As GridControl = Nothing
        wndAnalogCalibration = New GridControl(GetType(BeltadorAnalytics.AnalogCalibration), dic, _mySystem, False)
        wndAnalogCalibration.Show()
    End Sub

    Private Async Sub AdministerCycles(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        ' Cycles writes the shared dic field, unlike Recipes and OutputMappings below, which use
        ' locals.
        dic = New Dictionary(Of String, BeltadorCycle.Cycle)
        Dim h As New hold(_mySystem, ListConfiguration.Cycle)
        Dim wndCycles As New GridControl(GetType(BeltadorCycle.Cycle), dic, _mySystem, False)
        wndCycles.Show()
        Return
    End Sub
    Private Async Sub AdministerRecipes(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.Recipe)
        Dim h As New hold(_mySystem, ListConfiguration.Recipe)
        Dim wndGridControl As GridControl = Nothing
        wndGridControl = New GridControl(GetType(BeltadorAnalytics.Recipe), dic, _mySystem, False)
        wndGridControl.Show()
        Return
    End Sub

    Private Async Sub AdministerOutputMappings(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.Mapping)
        Dim h As New hold(_mySystem, ListConfiguration.OutputMapping)
        Dim wndGridControl As GridControl = Nothing
        wndGridControl = New GridControl(GetType(BeltadorAnalytics.Mapping), dic, _mySystem, False)
        wndGridControl.Show()
        Return
    End Sub

    Private Async Sub AdministerScanItems(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        dic = New Dictionary(Of String, BeltadorAnalytics.ScanItem)
        Dim h As New hold(_mySystem, ListConfiguration.ScanItem)
        ' The fourth constructor argument is omitted here.
        Dim wndScanItem As New GridControl(GetType(BeltadorAnalytics.ScanItem), dic, _mySystem)
        wndScanItem.Show()
        Return
    End Sub
    Private Async Sub AdministerManualOperations(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.ManualOperation)
        Dim h As New hold(_mySystem, ListConfiguration.ManualOperation)
        Dim wndGridControl As GridControl = Nothing
        wndGridControl = New GridControl(GetType(BeltadorAnalytics.ManualOperation), dic, _mySystem, False)
        wndGridControl.Show()
        Return
    End Sub
    Private Async Sub AdministerStreamSamplings(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        dic = New Dictionary(Of String, BeltadorData.StreamSampling)
        Dim h As New hold(_mySystem, ListConfiguration.StreamSampling)
        ' The fourth argument is omitted, as in AdministerScanItems.
        Dim wndScanItem As New GridControl(GetType(BeltadorData.StreamSampling), dic, _mySystem)
        wndScanItem.Show()
        Return
    End Sub
    Private Async Sub AdministerModbus(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        ' Modbus contacts use the shared dic field and the ListConfiguration.Modbus value.
        dic = New Dictionary(Of String, BeltadorPLC.ModContact)
        Dim h As New hold(_mySystem, ListConfiguration.Modbus)
        Dim wndScanItem As New GridControl(GetType(BeltadorPLC.ModContact), dic, _mySystem, False)
        wndScanItem.Show()
        Return
    End Sub
    Private Async Sub AdministerPrintLayouts(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.PrintLayout)
        ' The print handlers each use their own ListConfiguration value with a local dictionary:
        ' layouts here, then mappings and links.
        Dim h As New hold(_mySystem, ListConfiguration.PrintLayout)
        Dim wndGridControl As GridControl = Nothing
        wndGridControl = New GridControl(GetType(BeltadorAnalytics.PrintLayout), dic, _mySystem, False)
        wndGridControl.Show()
        Return
    End Sub
    Private Async Sub AdministerPrintMappings(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.PrintMapping)
        Dim h As New hold(_mySystem, ListConfiguration.PrintMapping)
        Dim wndGridControl As GridControl = Nothing
        wndGridControl = New GridControl(GetType(BeltadorAnalytics.PrintMapping), dic, _mySystem, False)
        wndGridControl.Show()
        Return
    End Sub
    Private Async Sub AdministerPrintLinks(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAnalytics.PrintLink)
        Dim h As New hold(_mySystem, ListConfiguration.PrintLink)
        Dim wndGridControl As GridControl = Nothing
        wndGridControl = New GridControl(GetType(BeltadorAnalytics.PrintLink), dic, _mySystem, False)
        wndGridControl.Show()
        Return
    End Sub
    Private Async Sub AdministerWatchdog(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorNotification.Watchdog)
        ' Watchdog, LeakPrompt and Backup grids follow the same local-dictionary form.
        Dim h As New hold(_mySystem, ListConfiguration.Watchdog)
        Dim wndC As New GridControl(GetType(BeltadorNotification.Watchdog), dic, _mySystem, False)
        wndC.Show()
        Return
    End Sub
    Private Async Sub AdministerLeakPrompts(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorNotification.LeakPrompt)
        Dim h As New hold(_mySystem, ListConfiguration.LeakPrompt)
        Dim wndC As New GridControl(GetType(BeltadorNotification.LeakPrompt), dic, _mySystem, False)
        wndC.Show()
        Return
    End Sub
    Private Async Sub AdministerPeriodicBackups(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorAdministration.Backup)
        Dim h As New hold(_mySystem, ListConfiguration.Backup)
        Dim wndC As New GridControl(GetType(BeltadorAdministration.Backup), dic, _mySystem, False)
        wndC.Show()
        Return
    End Sub
    Private Async Sub AdministerNotificationRules(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        Dim dic As New Dictionary(Of String, BeltadorNotification.NotificationRule)
        ' This handler is reached from the hidden Notification - Rules item, and it pairs
        ' ListConfiguration.Rule with NotificationRule.
        Dim h As New hold(_mySystem, ListConfiguration.Rule)
        Dim wndC As New GridControl(GetType(BeltadorNotification.NotificationRule), dic, _mySystem, False)
        wndC.Show()
        Return
    End Sub
    Private Async Sub AdministerMail(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If _mySystem Is Nothing Then Beep()
        ' The flag is set True just above, so every click first opens the MailConfiguration window
        ' and then the mail transport grid below.
        Dim UseCondensedConfiguration As Boolean = True
        If UseCondensedConfiguration Then
            Dim configWnd As New BeltadorSecurity.MailConfiguration(_mySystem)
            configWnd.Show()
        End If
        Dim dic As New Dictionary(Of String, BeltadorMessaging.MailTransportService)
        ' The grid opens after the configuration window, so both stay open side by side for the
        ' same station.
        Dim h As New hold(_mySystem, ListConfiguration.MailTransportService)
        Dim wndMail As New GridControl(GetType(BeltadorMessaging.MailTransportService), dic, _mySystem, False)
        wndMail.Show()
        Return
    End Sub
    ''' <summary>
    ''' Asks for confirmation naming the station's HostName, and sends RestartStation only when the
    ''' answer is Yes. RestartStation below sends the same command with no prompt.
    ''' </summary>
    Private Async Sub RestartStations(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        ' HostName is read from the Tag's station before the prompt, so the Tag must hold a
        ' station for the dialog to appear.
        If MessageBox.Show("Are you sure that you want to restart " & _mySystem.HostName & "?", "Confirm Restart", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            RemoteCommand(_mySystem, "RestartStation")
        End If
        Return
    End Sub
    ''' <summary>
    ''' Sends the restart command for the tagged station straight away, without any confirmation.
    ''' </summary>
    Private Async Sub RestartStation(sender As Object, ByVal e As EventArgs)
        Await WaitForStationLoad()
        _mySystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        RemoteCommand(_mySystem, "RestartStation")
        Return
    End Sub
    Private Sub AddGroupingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddGroupingToolStripMenuItem.Click
        Dim strGroupName As String = ""
        ' InputBox returns an empty string on Cancel, and the check below then does nothing. The
        ' default text appends the current date and time to "New Group ".
        strGroupName = InputBox("Enter New Group Name", "Add New Group", "New Group " & Now.ToString)
        If strGroupName <> "" Then
            Dim myGroup As New BeltadorNeighborhood.BeltadorSystemGroup(strGroupName)
            ' The group is registered in the shared neighborhood instance before its menu item
            ' exists, so it is in SystemGroups even if building the menu later throws.
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.SystemGroups.Add(myGroup)
            ' The new entry goes just before mnuUnGrouped. If mnuUnGrouped sits at index 3, the
            ' group goes to 3 and the separator to 4, pushing mnuUnGrouped to 5. mnuUnGrouped must
            ' be a child of this drop-down, or IndexOf returns -1 and Insert throws.
            Dim int As Integer = GroupingsToolStripMenuItem.DropDownItems.IndexOf(mnuUnGrouped)
            Dim mnu As New ToolStripMenuItem
            mnu.Text = strGroupName
            mnu.Image = imgGroup
            ' The Tag holds the group object so that GroupClick can cast it back when the entry is
            ' clicked.
            mnu.Tag = myGroup
            AddHandler mnu.Click, AddressOf GroupClick
            AddGroupDropdowns(mnu)
            GroupingsToolStripMenuItem.DropDownItems.Insert(int, mnu)
            Dim sep As New ToolStripSeparator
            GroupingsToolStripMenuItem.DropDownItems.Insert(int + 1, sep)
            ' The toast is raised only after both the menu entry and its separator are in place.
            Dim ToastNotifcation As ToastNotification = New ToastNotification(Me, "Grouping added!")
            ToastNotifcation.SetType(NotificationType.Informative)
            ToastManager.AddToast(ToastNotifcation)
        End If
    End Sub
    ''' <summary>
    ''' Each click creates a new GroupForm and subscribes ChangeGroupMembership to its
    ''' GroupSettingsAccepted event, so each form instance carries the handler once.
    ''' </summary>
    Private Sub GroupClick(sender As Object, e As EventArgs)
        Dim myGroup = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystemGroup)
        Dim frmGroup As New GroupForm
        AddHandler frmGroup.GroupSettingsAccepted, AddressOf ChangeGroupMembership
        frmGroup.DisplayDialog(myGroup)
    End Sub
#End Region

End Class
