Imports BeltadorComponents.Toasts
Imports BeltadorEngine3
Imports System.IO

Public Class BackupForm
    ''' <summary>
    ''' Set by DisplayForm and read by Button1_Click for the host, port and host to read, so
    ''' DisplayForm must run before the button is clicked.
    ''' </summary>
    Private myStation As BeltadorNeighborhood.BeltadorSystem = Nothing
    Public Sub DisplayForm(ByVal station As BeltadorNeighborhood.BeltadorSystem)
        myStation = station
        ' Appends to the existing caption, so the title shows the display name, the host and
        ' listen port, and the host that requests actually go to.
        Me.Text &= " - " & station.Display & " - (" & station.HostName & ":" & station.ListenPort & " - " & station.HostToRead & ")"
        Me.Show()
    End Sub

    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Each checkbox becomes TRUE or FALSE; with only logs checked the query ends
        ' LOG=TRUE&CACHE=FALSE&BACKUP=FALSE&BINARIES=FALSE&SYSTEMDB=FALSE. The request targets
        ' HostToRead, not HostName.
        Dim myReqStr As String = "http://" & myStation.HostToRead & ":" & myStation.ListenPort & "/GETCONFIGURATIONBACKUP?LOG=" & chkLogs.Checked.ToString.ToUpper & "&CACHE=" & chkOutputCache.Checked.ToString.ToUpper & "&BACKUP=" & chkBackup.Checked.ToString.ToUpper & "&BINARIES=" & chkBinaries.Checked.ToString.ToUpper & "&SYSTEMDB=" & chkDBFiles.Checked.ToString.ToUpper
        Dim myReqDS As New DataSet
        ' Loading the schema before the data fixes column types, so ResponseStatus is read as an
        ' integer and ObjectData as a string.
        myReqDS.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        Try
            Button1.Text = "Downloading..."
            ' Disabling the button stops a second download from starting while one is pending;
            ' Finally restores it whatever the outcome.
            Button1.Enabled = False
            ' The HTTP fetch and XML parse run on a worker thread to keep the form responsive;
            ' their errors surface at the Await and reach Catch.
            Await Task.Run(Sub()
                               myReqDS.ReadXml(myReqStr)
                           End Sub)
            ' Status 1 means success; for any other status, ObjectData carries the error text
            ' shown below.
            If myReqDS.Tables("RESPONSE").Rows(0).Item("ResponseStatus") = 1 Then
                Dim myFile As BeltaDorFile = BeltadorEngine3.Global.Functions.DeserializeFromBase64(myReqDS.Tables("RESPONSE").Rows(0).Item("ObjectData"))
                ' The default folder is per station, named from host name and port under the
                ' application's Files directory.
                Dim myDir As String = AppDomain.CurrentDomain.BaseDirectory & "Files\" & myStation.HostName & "_" & myStation.ListenPort & "\"
                Dim myDialog As New System.Windows.Forms.SaveFileDialog
                ' Set the initial directory and filter for the save dialog
                myDialog.InitialDirectory = myDir
                myDialog.FileName = myFile.Name
                myDialog.Title = "Save Backup File"
                myDialog.Filter = "Zip Files (*.zip)|*.zip"
                ' Cancelling the dialog drops the downloaded file without any message.
                If myDialog.ShowDialog = DialogResult.OK Then
                    myFile.Save(myDialog.FileName)
                    ToastManager.AddToast(New ToastNotification(Me, "Backup Saved!"))
                End If

            Else
                MsgBox("Failed to get backup zip file: " & myReqDS.Tables("RESPONSE").Rows(0).Item("ObjectData"), vbOKOnly + vbCritical, "Backup Failure")
            End If
        Catch ex As Exception
            ' Also reached when the response has no rows, or when saving the file fails.
            MsgBox("Failed to get backup zip file: " & ex.Message, vbOKOnly + vbCritical, "Backup Failure")
        Finally
            Button1.Enabled = True
            Button1.Text = "Get Backup Zip"
        End Try

    End Sub
End Class
