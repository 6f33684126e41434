Imports System.IO
Imports System.Threading
Imports BeltadorHMI
Imports BeltadorSecurity

''' <summary>
''' Form that reads the tag list from a remote system over HTTP on a timer and mirrors each tag into
''' lvTagList. When bIsMonitor is set, it shows only the tags whose full name is in MonitorList.
''' </summary>
Public Class SubTagViewer

    ''' <summary>
    ''' The background read uses this to build its request address. The monitor form in
    ''' AddToMonitorToolStripMenuItem_Click is also built from it, so both forms target the same
    ''' host and port.
    ''' </summary>
    Private _system As BeltadorNeighborhood.BeltadorSystem

    Public Sub New(ByVal beltadorSystem As BeltadorNeighborhood.BeltadorSystem)
        MyBase.New()

        InitializeComponent() 'Need this to add the click event for the Button.

        ' The Click handler is attached by hand here because the overriding method further down is
        ' not declared with Handles.
        AddHandler AddToMonitorToolStripMenuItem.Click, AddressOf AddToMonitorToolStripMenuItem_Click

        Me.Text = $"Tag Viewer For System: {beltadorSystem.Display}"

        'Add a timer to watch for value changes on the Tags.
        timer = New Windows.Forms.Timer

        ' TagsUpdated stops the timer, waits for the read to finish and then restarts it. Reads
        ' therefore never overlap, and the 500 ms is the gap after each read ends, not a fixed
        ' period.
        AddHandler timer.Tick, AddressOf TagsUpdated
        timer.Interval = _tickLength
        timer.Start()
        ' Runs the first read straight away instead of waiting for the first tick.
        TagsUpdated(Nothing, Nothing)

        'Holder for the system so we can get to the right tag from HTTP.
        _system = beltadorSystem

        ' The shared TagHandler instance is pointed at this system's host and listen port, so
        ' later users of that instance see these values.
        TagHandler.GetInstance().Host(_system.HostToRead)
        TagHandler.GetInstance().Port(_system.ListenPort)

        'Check the current SecurityManager if it is the right host and port, then set to remote else set a new Instance.
        If SecurityManager.getInstance().RemoteHost = _system.HostToRead AndAlso
           SecurityManager.getInstance().RemotePort = _system.ListenPort AndAlso
           SecurityManager.getInstance().Mode = SecurityManager.Location_Mode.Remote Then
            ' Here the security manager already points at this host and port in remote mode, so
            ' nothing is changed and only a console line is written.
            Console.WriteLine("This is wrong...")

        Else
            'Circumvent the SecurityManager by tricking it into thinking its remote. Then subsequent calls for data on Tags
            'should be local to the remote system.
            SecurityManager.getInstance().Mode = SecurityManager.Location_Mode.Remote
            ' Mode, host and port are all set before ResetForRemote is called, so the reset runs
            ' against the new remote settings.
            SecurityManager.getInstance().RemoteHost = _system.HostToRead
            SecurityManager.getInstance().RemotePort = _system.ListenPort
            SecurityManager.getInstance().ResetForRemote()

        End If

    End Sub


    ''' <summary>
    ''' The base load handler is overridden with an empty body, so none of the base class's load
    ''' work runs for this form.
    ''' </summary>
    Protected Overrides Sub frmTagViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' The tick handler is detached, the timer is stopped, disposed and set to Nothing, and then
    ''' the token is cancelled. Because the field is Nothing, the timer?.Start() in the async
    ''' handler does nothing if a read finishes after the form closes.
    ''' </summary>
    Protected Overridable Overloads Sub frmTagViewer_Closing(sender As Object, e As EventArgs) Handles MyBase.Closing
        Try
            ' Any exception from detaching the handler is swallowed, so closing always carries on
            ' to the timer cleanup.
            RemoveHandler timer.Tick, AddressOf TagsUpdated
        Catch ex As Exception

        End Try


        If timer IsNot Nothing Then

            timer.Stop()
            timer.Dispose()
            timer = Nothing
        End If


        ' Cancelling stops a queued read from starting. A read already running is not interrupted,
        ' because the lambda never checks the token.
        CancelSource.Cancel()

    End Sub

    Private WithEvents timer As Windows.Forms.Timer
    Private ReadOnly _tickLength As Integer = 500
    ''' <summary>
    ''' Holds the most recent read so the tick handler can await it before restarting the timer.
    ''' </summary>
    Private RunningTask As Task
    Private CancelSource As CancellationTokenSource = New CancellationTokenSource

    ''' <summary>
    ''' Async Sub, so the caller does not wait for it. Exceptions inside the read are swallowed by
    ''' the lambda's own Try.
    ''' </summary>
    Private Overloads Async Sub TagsUpdated(o As Object, e As EventArgs)
        timer.Stop()

        TagsUpdated(o)
        ' The next tick waits for this read, however long it takes.
        Await Task.WhenAny(RunningTask)
        ' The null-conditional call matters because closing may have set the timer to Nothing
        ' while the read was awaited.
        timer?.Start()
    End Sub

    Protected Overloads Sub TagsUpdated(ByVal o As Object)

        ' The read runs on a thread-pool thread. Every change to the list view is therefore
        ' marshalled with BeginInvoke, which only queues the work on the UI thread.
        RunningTask = Task.Run(Sub()


                                   ' The schema is loaded before the data so the Response table
                                   ' exists with typed columns. Only the first row's ObjectClass
                                   ' and ObjectData are used below.
                                   Dim xsd As String = "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"

                                   Dim ds As New DataSet()
                                   ds.ReadXmlSchema(New StringReader(xsd))

                                   Try

                                       ' The request goes to the system's Read endpoint with
                                       ' TagScope=Taglist. A network or parse failure jumps to the
                                       ' outer empty Catch, so that poll changes nothing and the
                                       ' next tick tries again.
                                       ds.ReadXml("http://" & _system.HostToRead & ":" & _system.ListenPort & "/Read?TagScope=Taglist")

                                       'Get the first column and find out the IDs.
                                       Dim rows As DataRowCollection = ds.Tables("Response").Rows

                                       If rows IsNot Nothing And rows.Count > 0 Then
                                           ' The payload is deserialized before its class name is
                                           ' checked. If the class name does not match the
                                           ' expected TagList type, the result is discarded.
                                           Dim deserialized = BeltadorEngine3.Global.Functions.DeserializeFromBase64(rows(0).Item("ObjectData"))

                                           'Find a class to cast it to????
                                           If rows(0).Item("ObjectClass").Equals("BeltadorEngine3.Components.Tags.TagList") Then
                                               ' Layout is suspended around the whole batch of row
                                               ' updates and resumed after the loop.
                                               If InvokeRequired Then
                                                   Me.BeginInvoke(Sub() SuspendLayout())
                                               Else
                                                   SuspendLayout()
                                               End If


                                               'Walk the tags, adding them to the list, unsorted.
                                               Dim dashList As BeltadorEngine3.Components.Tags.TagList = deserialized
                                               ' The groups are flattened into one list, so the
                                               ' loop below sees every tag in group order.
                                               Dim valueList As List(Of BeltadorEngine3.Components.Tags.Tag) = GetAllTags(dashList)

                                               For i As Integer = 0 To valueList.Count - 1
                                                   Dim tag As BeltadorEngine3.Components.Tags.Tag = valueList(i)

                                                   If (Not bIsMonitor) OrElse (MonitorList.Contains(tag.FullName)) Then

                                                       ' This Exit Sub leaves the whole background read,
                                                       ' not just the current tag.
                                                       If lviMap Is Nothing Then Exit Sub

                                                       ' A tag already shown is updated in place. Column 2
                                                       ' holds the value and column 3 the alias, and each
                                                       ' is written only when its text differs. For
                                                       ' example, a value going from 4 to 5 rewrites column
                                                       ' 2, while an unchanged alias is left alone.
                                                       If (lviMap.ContainsKey(tag.FullName)) Then
                                                           'Find the item and update the description.

                                                           Dim item As ListViewItem = lviMap(tag.FullName)

                                                           Try
                                                               If item.SubItems(2).Text <> tag.Value.ToString() Then
                                                                   If lvTagList.InvokeRequired Then
                                                                       lvTagList.BeginInvoke(Sub() item.SubItems(2).Text = tag.Value.ToString())
                                                                   Else
                                                                       item.SubItems(2).Text = tag.Value.ToString()
                                                                   End If
                                                               End If

                                                               If item.SubItems(3).Text <> tag.Alias Then
                                                                   If lvTagList.InvokeRequired Then
                                                                       lvTagList.BeginInvoke(Sub() item.SubItems(3).Text = tag.Alias)
                                                                   Else
                                                                       item.SubItems(3).Text = tag.Alias
                                                                   End If
                                                               End If
                                                           Catch ex As Exception
                                                               'Do Nothing.
                                                           End Try
                                                       Else
                                                           'Does not exist.
                                                           Dim lvi As ListViewItem

                                                           ' If Value.ToString throws, the new row shows ERR in
                                                           ' the value column instead of being dropped.
                                                           Dim values As String() = Nothing
                                                           Try
                                                               values = {"", tag.Name, tag.Value.ToString(), tag.Alias}
                                                           Catch ex As Exception
                                                               values = {"", tag.Name, "ERR", tag.Alias}
                                                           End Try

                                                           'I think this is hackery to push things to the top of the Taglist/combo box.
                                                           If (Not groupMap.ContainsKey(tag.GroupName) OrElse bIsMonitor) Then

                                                               'Insert a group once for a particular group name.
                                                               values(0) = tag.GroupName
                                                               If Not bIsMonitor Then
                                                                   groupMap.Add(tag.GroupName, lvTagList.Items.Count)

                                                               End If

                                                           End If

                                                           lvi = New ListViewItem(values)

                                                           'I want one more column to be the tag name.  That way I don't have to search the list when the selection has been made.
                                                           'Also the groups move the index of the item.
                                                           lvi.Tag = tag.FullName

                                                           ' The map entry is added before the row is shown, so
                                                           ' the next poll takes the update path for this tag
                                                           ' instead of adding it again.
                                                           lviMap.Add(tag.FullName, lvi)
                                                           AddLVIToListView(lvi)

                                                       End If
                                                   End If
                                               Next

                                               If InvokeRequired Then
                                                   Me.BeginInvoke(Sub() ResumeLayout())
                                               Else
                                                   ResumeLayout()
                                               End If

                                           End If

                                       End If
                                   Catch ex As Exception
                                   End Try

                               End Sub, CancelSource.Token)

    End Sub

    ''' <summary>
    ''' A single monitor form is reused until it is disposed. A new one runs the constructor again
    ''' for the same system, which reconfigures the shared TagHandler and security manager.
    ''' </summary>
    Protected Overrides Sub AddToMonitorToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If MonitorForm Is Nothing OrElse MonitorForm.IsDisposed Then
            MonitorForm = New SubTagViewer(_system)
            MonitorForm.ShowAsMonitor(Me)
        End If

        If lvTagList.SelectedItems.Count >= 1 Then
            ' Only the first selected row is passed on. Its Tag holds the tag's full name, which
            ' is what the monitor list filters on.
            MonitorForm.AddToMonitorList(lvTagList.SelectedItems(0).Tag)
        End If
    End Sub

    'Get all the tags from a BeltadorEngine3 tagList.
    Public Function GetAllTags(ByVal list As BeltadorEngine3.Components.Tags.TagList) As List(Of BeltadorEngine3.Components.Tags.Tag)
        ' Tags are added group by group in list order. For example, groups holding 2 and 3 tags
        ' give 5 tags, the first group's first, and empty groups add nothing.
        Dim valueList As List(Of BeltadorEngine3.Components.Tags.Tag) = New List(Of BeltadorEngine3.Components.Tags.Tag)

        For i As Integer = 0 To list.TagGroups.Count - 1
            Dim datagroup As BeltadorEngine3.Components.Tags.TagGroup = list.TagGroups.Item(i)

            For j As Integer = 0 To datagroup.Tags.Count - 1
                valueList.Add(datagroup.Tags.Item(j))
            Next
        Next

        Return valueList
    End Function

End Class
