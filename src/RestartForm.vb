' Restarts one or several remote engines over HTTP, and can first push an update archive chosen on
' this machine. The DisplayForm overload that is called sets the mode: the single-system one fills
' host and port, and the list one fills list. cmdRestart_Click then branches on whether list is
' Nothing. Zip_Click stores the archive path in zipFile, and both modes read it to upload the file
' before the Restart request. In list mode the work runs on background tasks, one per selected
' panel, and results come back to the UI through BeginInvoke.
Imports System.IO
Imports BeltadorEngine3
Imports BeltadorEngine3.[Global]
Imports BeltadorNeighborhood
Imports DorviRio.Controls
Imports BeltadorComponents.Toasts
Imports System.Threading

Public Class RestartForm

    ''' <summary>
    ''' Only the single-system DisplayForm sets these. List mode leaves them empty and reads host
    ''' and port from each panel's system instead.
    ''' </summary>
    Dim shost As String
    Dim sport As String
    Dim zipFile As String
    ''' <summary>
    ''' Nothing selects single-system mode in cmdRestart_Click. Any list, even an empty one, selects
    ''' the background path, which acts only on panels whose isSelected is set.
    ''' </summary>
    Dim list As List(Of SystemDockPanel)
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub DisplayForm(ByVal ds As BeltadorSystem)


        Me.shost = ds.HostToRead
        Me.sport = ds.ListenPort

        Me.lblRestart.Text = "Restart " & ds.Display & vbCrLf & "Computer Name - " & ds.HostName & vbCrLf

        If ds.IP <> "" Then
            Me.lblRestart.Text &= "(" & ds.IP & ")"
        Else
            ' Without a stored IP, the host name is resolved through DNS and its first address is
            ' shown. A failed lookup throws here, before Show, so the form never appears.
            Me.lblRestart.Text &= "(" & System.Net.Dns.GetHostEntry(ds.HostName).AddressList(0).ToString & ")"
        End If

        Me.Show()


    End Sub

    Public Sub DisplayForm(ByVal list As List(Of SystemDockPanel))

        Me.list = list

        Me.lblRestart.Text = "Update Multiple Engines!" & vbCrLf
        Me.Show()


    End Sub

    Private Sub cmdRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestart.Click

        If list Is Nothing Then

            ' With no archive chosen, the literal "false" is sent as the ZipFile query value; zipFile
            ' itself stays empty, so a second restart uploads nothing.
            If zipFile IsNot Nothing Then
                Me.UploadFile(New BeltaDorFile(zipFile))
            End If

            Dim dsResponse As New DataSet
            Dim sMessage As String = "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"
            ' Loading this schema first gives the response typed columns. Tables(0) is then the
            ' Response table, and ResponseStatus reads as an integer. ObjectData in its first row
            ' holds the engine's reply text.
            dsResponse.ReadXmlSchema(New StringReader(sMessage))
            Try
                ' Boolean.ToString yields True or False. With only the HMI box checked and no
                ' archive chosen, the query ends KillHMI=True&UpdateStaged=False&ZipFile=false. A
                ' chosen archive sends its local path as is.
                dsResponse.ReadXml("http://" & Me.shost & ":" & Me.sport & "/Restart?KillHMI=" & Me.chkHMI.Checked.ToString & "&UpdateStaged=" & Me.chkUpdate.Checked.ToString & "&ZipFile=" & If(zipFile, "false"))
                Me.Label1.Text = dsResponse.Tables(0).Rows(0)("ObjectData")
                Dim msg As New ToastNotification(Me, "Restart Success!")
                ToastManager.AddToast(msg)
            Catch ex As Exception
                Me.Label1.Text = "Failed to Restart: " & ex.Message
            End Try
        Else
            ' The form is hidden rather than closed, so BeginInvoke from the worker tasks still
            ' has a window to post to. The UI thread is not blocked while the systems are
            ' processed.
            Me.Visible = False
            Dim updateTask As New Task(Sub()
                                      UpdateMultipleSystems()
                                  End Sub)
            updateTask.Start()

        End If
    End Sub

    ''' <summary>
    ''' Serializes the archive to Base64 and sends it in the PutUpdateZip query. It goes to the
    ''' form's host and port when sys is omitted, and to sys otherwise. Any failure only shows a
    ''' message box, so the caller still goes on to send its Restart request.
    ''' </summary>
    Private Sub UploadFile(ByVal dsf As BeltaDorFile, Optional sys As BeltadorSystem = Nothing)

        Dim dsResponse As New DataSet

        Try
            If sys Is Nothing Then
                dsResponse.ReadBeltadorEngineXML(shost, sport, "PutUpdateZip?File=" & Functions.SerializeToBase64(dsf))
            Else
                dsResponse.ReadBeltadorEngineXML(sys.HostToRead, sys.ListenPort, "PutUpdateZip?File=" & Functions.SerializeToBase64(dsf))
            End If

            If dsResponse.Tables(0).Rows(0)("ResponseStatus") = 1 Then
                'We Succeeded

            End If

        Catch ex As Exception
            'We were unable to connect to the engine
            MsgBox("Failed to write Dataset: " & ex.Message, MsgBoxStyle.Exclamation, "Write Failure")
        End Try

    End Sub
    Private Sub Zip_Click(sender As Object, e As EventArgs) Handles Zip.Click

        Dim openFileDialog1 As New OpenFileDialog

        ' Set the initial directory, title, and file filter
        openFileDialog1.Title = "Open File Dialog"
        openFileDialog1.InitialDirectory = "C:\"
        openFileDialog1.Filter = "All files (*.*)|*.*|All files (*.*)|*.*"
        openFileDialog1.FilterIndex = 2
        openFileDialog1.RestoreDirectory = True

        ' Show the dialog and check if the user clicked "OK"
        If openFileDialog1.ShowDialog() = DialogResult.OK Then

            ' Display the path and filename of the selected file
            zipFile = openFileDialog1.FileName

        End If

        ' This runs even when the dialog is cancelled. The button keeps showing the previously
        ' chosen path, or goes blank if none was chosen.
        Zip.Text = zipFile

    End Sub

    Private Sub UpdateMultipleSystems()

        Dim tasks As New List(Of Task)
        ' Each selected panel gets its own task, so systems are handled concurrently while upload
        ' and restart stay in order within one system. The loop variable is captured fresh on each
        ' iteration.
        For Each panel In list

            If panel.isSelected Then
                Dim restartTask As New Task(Sub()

                                                Dim sys As BeltadorSystem = panel.system

                                                If Me.zipFile IsNot Nothing Then
                                                    UploadFile(New BeltaDorFile(Me.zipFile), sys)
                                                End If

                                                Dim dsResponse As New DataSet
                                                Dim sMessage As String = "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"
                                                dsResponse.ReadXmlSchema(New StringReader(sMessage))
                                                Try
                                                    ' Unlike single mode, this ignores the checkboxes:
                                                    ' every system gets KillHMI=TRUE and
                                                    ' UpdateStaged=TRUE.
                                                    dsResponse.ReadXml("http://" & sys.HostToRead & ":" & sys.ListenPort & "/Restart?KillHMI=TRUE&UpdateStaged=TRUE" & "&ZipFile=" & If(Me.zipFile, "false"))
                                                    Console.WriteLine(dsResponse.Tables(0).Rows(0)("ObjectData"))
                                                    ' The toast and panel changes touch controls, so
                                                    ' they are posted to the UI thread. A system whose
                                                    ' request throws is skipped silently and stays
                                                    ' selected, with no toast.
                                                    Me.BeginInvoke(Sub()
                                                                       ToastManager.AddToast(New ToastNotification(Me, "Upgrade Success! " & sys.HostToRead))
                                                                       panel.isSelected = False
                                                                       panel.Invalidate()

                                                                   End Sub)
                                                Catch ex As Exception
                                                End Try
                                            End Sub)
                tasks.Add(restartTask)
                restartTask.Start()
            End If
        Next
        ' Blocks this background task, not the UI thread, until every per-system task has ended.
        Task.WaitAll(tasks.ToArray)
    End Sub
End Class
