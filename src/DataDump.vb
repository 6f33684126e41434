Imports BeltadorNeighborhood
Imports System.IO
Imports System.Threading
Imports BeltadorEngine3
Imports BeltadorEngine3.[Global]
Imports BeltadorComponents

Public Class DataDump
    ''' <summary>
    ''' Station chosen in DisplayForm; every request URL takes its HostToRead and ListenPort from
    ''' it, and every generated file name takes its HostName.
    ''' </summary>
    Dim myStation As BeltadorSystem

    ''' <summary>
    ''' Path of the most recent output file, set by SaveFile or by the Excel step and read at the
    ''' end of cmdDownload_Click to open the file or its folder; it keeps its value between
    ''' downloads.
    ''' </summary>
    Dim lastFile As String

    ''' <summary>
    ''' Stores the station before queuing the table fetch, because LoadTableInformation reads
    ''' myStation on the worker thread to build its URL.
    ''' </summary>
    Public Sub DisplayForm(ByVal myStation As BeltadorSystem)
        Me.myStation = myStation
        Me.Text = "Download Data From " & myStation.Display & " (" & myStation.HostToRead & ":" & myStation.ListenPort & ")"

        ' The table list is fetched on a thread-pool thread so the HTTP read does not block the
        ' form while it opens.
        ThreadPool.QueueUserWorkItem(Sub()
                                         LoadTableInformation()
                                     End Sub)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so every change to a control goes through BeginInvoke. It loads a
    ''' fixed schema first, then reads the station's table configuration over HTTP. It then lists
    ''' each table's Name as the item text with its Display name as a subitem; cmdDownload_Click
    ''' later reads that Name back through SubItems(0).
    ''' </summary>
    Private Sub LoadTableInformation()
        Me.lblMessage.BeginInvoke(Sub()
                                      lblMessage.ForeColor = Color.Black
                                      lblMessage.Text = "Fetching Table List from Beltador Engine..."
                                  End Sub)
        Try
            Dim dsTables As New DataSet()
            ' The schema fixes column types and nests KeyField and Field rows under each Table
            ' row; its unique constraint on Name makes a duplicate table name fail the read and
            ' land in the Catch below.
            dsTables.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TABLES"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""Table"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""StorageType"" type=""xs:int"" />              <xs:element name=""CommandType"" type=""xs:int"" />              <xs:element name=""IdentityColumn"" type=""xs:string"" />              <xs:element name=""AppendMethod"" type=""xs:int"" />              <xs:element name=""ConnectionString"" type=""xs:string"" />              <xs:element name=""SchemaStyle"" type=""xs:int"" />              <xs:element name=""SchemaLocation"" type=""xs:string"" />              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />              <xs:element maxOccurs=""unbounded"" name=""KeyField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""Field"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" />                    <xs:element name=""DataType"" type=""xs:string"" />                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
              <xs:selector xpath="".//Table"" />
              <xs:field xpath=""Name"" />
              </xs:unique> </xs:element></xs:schema>"))

            ' Passing a URL to ReadXml makes the DataSet fetch the document over HTTP and fill the
            ' Table rows shaped by the schema above.
            dsTables.ReadXml("http://" & myStation.HostToRead & ":" & myStation.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Table.xml")
            ' The ListView may only be changed on the UI thread, so the whole fill loop and the
            ' status text are posted there after the read has finished.
            Me.lvTables.BeginInvoke(Sub()
                                        For i As Integer = 0 To dsTables.Tables("Table").Rows.Count - 1
                                            Me.lvTables.Items.Add(dsTables.Tables("Table").Rows(i).Item("Name").ToString()).SubItems.Add(dsTables.Tables("Table").Rows(i).Item("Display").ToString())
                                        Next
                                        Me.lblMessage.Text = "Table List Received"
                                    End Sub)
        Catch ex As Exception
            lblMessage.BeginInvoke(Sub()
                                       lblMessage.ForeColor = Color.Red
                                       lblMessage.Text = "Failed to Fetch Tables"
                                   End Sub)
            ' Shows the exception message together with its stack trace, after the label has been
            ' set to the failure text.
            MsgBox(ex.Message() & "," & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the merged data with its schema embedded to a temporary file, wraps it in a
    ''' BeltaDorFile named DataDump_&lt;host&gt;_&lt;time&gt;.xml and hands it to the other
    ''' overload. The "hh" format is a 12-hour clock, so 14:05:09 becomes 02-05-09. The temporary
    ''' file is deleted only after that save returns, and a failed delete is ignored.
    ''' </summary>
    Private Sub SaveFile(ByVal ds As DataSet, Optional ByVal ex As Boolean = False)
        Dim tempF As String = System.IO.Path.GetTempFileName()
        ds.WriteXml(tempF, XmlWriteMode.WriteSchema)
        Dim myFile As New BeltaDorFile(tempF)
        myFile.Name = "DataDump_" & Me.myStation.HostName & "_" & Now.ToString("dd-MM-yyyy_hh-mm-ss") & ".xml"
        SaveFile(myFile, ex)
        Try
            System.IO.File.Delete(tempF)
        Catch ex2 As Exception

        End Try
    End Sub
    ''' <summary>
    ''' When ex is False, the user picks a path in a dialog and lastFile changes only on OK. When ex
    ''' is True, the dialog is skipped and the file goes to a new temporary path; callers pass their
    ''' Excel flag as ex.
    ''' </summary>
    Private Sub SaveFile(ByVal myFile As BeltaDorFile, Optional ByVal ex As Boolean = False)

        If Not ex Then
            Dim savefilehelper As New SaveFileDialog()

            savefilehelper.InitialDirectory = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath
            savefilehelper.FileName = myFile.Name
            savefilehelper.OverwritePrompt = True
            savefilehelper.AddExtension = True

            ' The filter follows the format combo: index 0 is CSV, 1 is XML and 2 is Excel; any
            ' other index leaves the filter unset.
            Select Case cboReturn.SelectedIndex
                Case 0
                    savefilehelper.Filter = "Comma Separated Variable Files (*.csv)|*.csv"
                Case 1
                    savefilehelper.Filter = "XML Files (*.xml)|*.xml"
                Case 2
                    savefilehelper.Filter = "Excel Files (*.xslx)|*.xslx"
            End Select

            If savefilehelper.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim fileName As String = savefilehelper.FileName

                Me.lastFile = fileName

                myFile.Save(fileName)

                Me.lblMessage.Text = "File Saved"
            Else
                Me.lblMessage.Text = "File Save Canceled"
            End If
        Else

            ' GetTempFileName creates an empty file to reserve a unique name; deleting it leaves
            ' that path with no file on disk for Save to write.
            Me.lastFile = IO.Path.GetTempFileName()
            IO.File.Delete(Me.lastFile)

            myFile.Save(Me.lastFile)
            Me.lblMessage.Text = "File Saved"
        End If

    End Sub

    Private Sub DataDump_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Selecting CSV on load changes the index from -1 to 0, which raises
        ' cboReturn_SelectedIndexChanged and puts the list into single-select mode.
        Me.cboReturn.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' CSV allows a single table only; XML and Excel allow several, because the multi-table path
    ''' merges each table's XML into one DataSet.
    ''' </summary>
    Private Sub cboReturn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboReturn.SelectedIndexChanged
        If cboReturn.SelectedIndex = 0 Then
            Me.lvTables.MultiSelect = False
            'Clear selected items.
            lvTables.SelectedItems.Clear()

        Else
            Me.lvTables.MultiSelect = True
        End If
    End Sub

    ''' <summary>
    ''' For each selected table it requests the export, checks the response envelope, and decodes
    ''' the base64 payload into a BeltaDorFile. A single table is saved as returned. Several tables
    ''' have their XML merged into dsRet and saved as one XML file. In Excel mode a single-sheet
    ''' workbook is built afterwards and moved under the base path. Finally lastFile is opened if
    ''' the check boxes ask for it.
    ''' </summary>
    Private Async Sub cmdDownload_Click(sender As Object, e As EventArgs) Handles cmdDownload.Click

        Dim ds As New DataSet
        Dim dsRet As New DataSet()
        Dim excel As Boolean = False
        Dim df As BeltaDorFile = Nothing

        Dim endpoint As String

        If Me.lvTables.SelectedItems.Count > 0 Then

            Dim returnFormat As String = ""
            ' Exclude maps to NONE, Include to INCLUDE, and any other state of the radio buttons
            ' to REPLACE.
            Dim idLookups As String = If(radExclude.Checked, "NONE", If(radInclude.Checked, "INCLUDE", "REPLACE"))

            ' Excel requests XML, because the workbook is built from a DataSet parsed from that
            ' XML.
            Select Case cboReturn.SelectedIndex
                Case 0
                    returnFormat = "CSV"
                Case 1
                    returnFormat = "XML"
                Case 2
                    excel = True
                    returnFormat = "XML"
            End Select

            If Me.lvTables.SelectedItems.Count = 1 Then
                Dim tableName As String = Me.lvTables.SelectedItems(0).SubItems(0).Text
                lblMessage.Text = "Fetching export of table '" & tableName & "'"
                ' The table name is put into the query string as it is, without escaping.
                endpoint = "http://" & myStation.HostToRead & ":" & myStation.ListenPort & "/GetData?RETURNFORMAT=" & returnFormat & "&TABLE=" & tableName & "&IDLOOKUPS=" & idLookups

                ' The envelope's Response element becomes a table named Response; the later lookup
                ' by "RESPONSE" still finds it, because DataSet table lookup ignores case when
                ' only one table matches.
                ds.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                Try
                    ds.ReadXml(endpoint)
                    ' Only the first Response row is checked. A status of 1 counts as success; any
                    ' other value shows a warning toast and saves nothing.
                    If ds.Tables("RESPONSE").Rows(0).Item("ResponseStatus") = 1 Then
                        ' The payload is decoded only when the object class is the full
                        ' BeltaDorFile type name; any other class name is shown in a message box
                        ' instead.
                        If ds.Tables("RESPONSE").Rows(0).Item("ObjectClass") = "BeltadorEngine3.BeltaDorFile" Then
                            ' ObjectCompressed picks the decoder: compressed base64 or plain
                            ' base64.
                            If CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectCompressed"), Boolean) Then

                                df = DirectCast(Functions.DeserializeCompressedObjectFromBase64(CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectData"), String)), BeltaDorFile)
                            Else

                                df = DirectCast(Functions.DeserializeFromBase64(CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectData"), String)), BeltaDorFile)
                            End If
                            ' With excel set, this saves to a temporary path without a dialog, and
                            ' the workbook is built further down.
                            SaveFile(df, excel)
                            Toasts.ToastManager.AddToast(New Toasts.ToastNotification(Me, "Data Saved!"))
                        Else
                            MsgBox(ds.Tables("RESPONSE").Rows(0).Item("ObjectClass"))
                        End If
                    Else
                        Dim t As New Toasts.ToastNotification(Me, "Error Saving!")
                        t.SetType(Toasts.NotificationType.Warning)
                        Toasts.ToastManager.AddToast(t)
                    End If
                Catch ex As Exception
                    MsgBox("Could not retreive data for table '" & tableName & "'", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                    ' Returning here skips both the Excel step and the opening of lastFile.
                    Return
                End Try

            Else
                lblMessage.Text = "Fetching export of selected tables."


                ' Each table gets a fresh DataSet so that one response cannot leak into the next;
                ' a failure is reported for that table and the loop goes on to the next one.
                For i As Integer = 0 To Me.lvTables.SelectedItems.Count - 1
                    Dim tableName As String = Me.lvTables.SelectedItems(i).SubItems(0).Text
                    lblMessage.Text = "Fetching export of table '" & tableName & "'"
                    endpoint = "http://" & myStation.HostToRead & ":" & myStation.ListenPort & "/GetData?RETURNFORMAT=" & returnFormat & "&TABLE=" & tableName & "&IDLOOKUPS=" & idLookups
                    Try
                        ds = New DataSet
                        ds.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                        ds.ReadXml(endpoint)
                        If ds.Tables("RESPONSE").Rows(0).Item("ResponseStatus") = 1 Then
                            If ds.Tables("RESPONSE").Rows(0).Item("ObjectClass") = "BeltadorEngine3.BeltaDorFile" Then
                                If CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectCompressed"), Boolean) Then
                                    df = DirectCast(Functions.DeserializeCompressedObjectFromBase64(CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectData"), String)), BeltaDorFile)
                                Else
                                    df = DirectCast(Functions.DeserializeFromBase64(CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectData"), String)), BeltaDorFile)
                                End If
                                ' Each export is merged into dsRet with an inferred schema, so
                                ' tables with the same element names share one DataTable; an
                                ' inference conflict throws and counts as a failed table.
                                dsRet.ReadXml(New StringReader(System.Text.Encoding.UTF8.GetString(df.FileBytes)), XmlReadMode.InferSchema)
                            Else
                                MsgBox(ds.Tables("RESPONSE").Rows(0).Item("ObjectClass"))
                            End If
                        Else
                            Dim t As New Toasts.ToastNotification(Me, "Error Saving!")
                            t.SetType(Toasts.NotificationType.Warning)
                            Toasts.ToastManager.AddToast(t)
                        End If
                    Catch ex As Exception
                        MsgBox("Could not retreive data for table '" & tableName & "'", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                    End Try
                Next
                lblMessage.Text = "Finished fetching data."

                ' dsRet is saved even when every table failed, in which case it holds no tables.
                SaveFile(dsRet, excel)
            End If

            ' The Excel workbook is built only after the data has been fetched and saved above.
            If cboReturn.SelectedIndex = 2 Then



                If ds IsNot Nothing Then
                    ' Several tables were gathered in dsRet; one table is read from its response.
                    Dim newds As DataSet = dsRet
                    ' For a single table, ds still holds that table's response, so its payload is
                    ' decoded again and parsed without a supplied schema. For several tables, the
                    ' merged dsRet is used as it is.
                    If Me.lvTables.SelectedItems.Count = 1 Then
                        Dim myFile As BeltaDorFile = Nothing
                        If CType(ds.Tables("RESPONSE").Rows(0).Item("ObjectCompressed"), Boolean) Then
                            myFile = DirectCast(Functions.DeserializeCompressedObjectFromBase64(ds.Tables("RESPONSE").Rows(0).Item("ObjectData")), BeltaDorFile)
                        Else
                            myFile = DirectCast(Functions.DeserializeFromBase64(ds.Tables("RESPONSE").Rows(0).Item("ObjectData")), BeltaDorFile)
                        End If
                        newds = New DataSet
                        newds.ReadXml(New StringReader(System.Text.Encoding.UTF8.GetString(myFile.FileBytes)))
                    End If
                    ' The await returns the path of a generated workbook, and the handler resumes
                    ' on the UI thread.
                    Dim myTempFile As String = Await BeltadorData.modGenerateExcelReport.SingleSheetExcelDocument(newds)
                    ' BasePath is joined without a separator, so it must end with one for the
                    ' workbook to land inside that folder.
                    Dim myOtherTempFile As String = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & "DataDump_" & Me.myStation.HostName & "_" & Now.ToString("dd-MM-yyyy_hh-mm-ss") & ".xlsx"
                    ' File.Move throws if the destination already exists, which happens when two
                    ' exports for the same host fall in the same second.
                    System.IO.File.Move(myTempFile, myOtherTempFile)
                    lastFile = myOtherTempFile
                End If
            End If

        Else
            MsgBox("Please select a table.", MsgBoxStyle.Information, "No Table Selected")
            Return
        End If

        ' lastFile may still hold a path from an earlier download if this one produced no new
        ' file.
        If Not String.IsNullOrEmpty(lastFile) Then
            If ShowBox.Checked Then
                ' Opens the folder that contains the output file.
                System.Diagnostics.Process.Start(New System.IO.FileInfo(lastFile).DirectoryName)
            End If

            If OpenBox.Checked Then
                ' Opens the output file with the application Windows associates with its
                ' extension.
                System.Diagnostics.Process.Start(lastFile)
            End If
        End If
    End Sub
End Class
