' Each click handler opens an MDI child form that edits one configuration file held by a remote
' system. The menu item's Tag supplies the BeltadorSystem, and DashboardGlobal.CheckSecurity is
' awaited with a permission name. The handler then builds an HTTP base URL from the system's
' HostToRead and ListenPort, loads a fixed XSD into a new DataSet, and reads the named XML file
' from that URL into it. Only if both steps succeed is the form created and given a title, the
' base URL, the loaded DataSet and this form as its MDI parent. Any failure ends in a message box.
Option Explicit On
Option Strict Off
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.Data.SqlClient

Imports Microsoft.VisualBasic
Imports BeltadorNeighborhood
Imports BeltadorTag
Imports BeltadorEngine3

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the output mapping editor for the system on the clicked menu item. The schema and the
    ''' file must both load before any form is created, so a failed load never leaves a half-filled
    ''' editor open.
    ''' </summary>
    Private Async Sub AdministrationOutputMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim parentSystem As BeltadorSystem
        ' The handler is only valid on a ToolStripMenuItem whose Tag holds the BeltadorSystem; any
        ' other sender or Tag fails this cast, which sits outside the Try.
        parentSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        ' The permission name passed here is specific to output mappings. When the check returns
        ' False, the handler does nothing further and shows no message of its own. Because the
        ' handler is Async, everything after the Await resumes on the UI thread, which the form
        ' creation below needs.
        If Await DashboardGlobal.CheckSecurity(parentSystem, "AdministerOutputMapping", Me) Then

            Dim remoteFilePath As String

            remoteFilePath = "HTTP://" & parentSystem.HostToRead & ":" & parentSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' The DataSet starts empty. All of its tables, columns and constraints come from the
            ' schema read in the next step.
            Dim mappingDataset As New DataSet

            Try
                ' The schema is loaded before the data so that the DataSet uses these declared
                ' tables and column types rather than inferring them from the file. Each nested
                ' complex element becomes its own table linked to its parent, so Mapping rows form
                ' a child table of OUTPUTMAPPING. The unique constraint makes Name distinct across
                ' all OUTPUTMAPPING rows.
                mappingDataset.ReadXmlSchema(New System.IO.StringReader(
                    "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                    "  <xs:element name=""OUTPUTMAPPINGS"">" &
                    "    <xs:complexType>" &
                    "      <xs:sequence>" &
                    "        <xs:element name=""OUTPUTMAPPING"">" &
                    "          <xs:complexType>" &
                    "            <xs:sequence>" &
                    "              <xs:element name=""Name"" type=""xs:string"" />" &
                    "              <xs:element name=""Display"" type=""xs:string"" />" &
                    "              <xs:element name=""Table"" type=""xs:string"" />" &
                    "              <xs:element maxOccurs=""unbounded"" name=""Mapping"">" &
                    "                <xs:complexType>" &
                    "                  <xs:sequence>" &
                    "                    <xs:element name=""Source"" type=""xs:string"" />" &
                    "                    <xs:element name=""Destination"" type=""xs:string"" />" &
                    "                  </xs:sequence>" &
                    "                </xs:complexType>" &
                    "              </xs:element>" &
                    "            </xs:sequence>" &
                    "          </xs:complexType>" &
                    "        </xs:element>" &
                    "      </xs:sequence>" &
                    "    </xs:complexType>" &
                    " <xs:unique name=""Constraint2"">" & vbCrLf &
                    "              <xs:selector xpath="".//OUTPUTMAPPING"" />" & vbCrLf &
                    "              <xs:field xpath=""Name"" />" & vbCrLf &
                    "              </xs:unique>" &
                    "  </xs:element></xs:schema>"))

                ' ReadXml with a URL downloads the file synchronously, so the UI waits while the
                ' remote system answers. Data is checked against the schema loaded above. Two
                ' mappings sharing the same Name break the unique constraint, and the load then
                ' fails into the Catch below.
                mappingDataset.ReadXml(remoteFilePath & "OutputMapping.xml")

                ' Unlike the other editors, this one receives the base URL both through its
                ' constructor and through DataPath. Both carry the folder URL, not the file URL.
                Dim outputMappingAdmin As New AdministrationOutputMapping(remoteFilePath)
                outputMappingAdmin.Text = outputMappingAdmin.Text & ": " & parentSystem.Display
                outputMappingAdmin.DataPath = remoteFilePath
                ' The editor receives the DataSet already filled with the remote data, so the form
                ' itself does not fetch the file on opening.
                outputMappingAdmin.OutputMappingDataset = mappingDataset
                ' Setting MdiParent before Show places the editor inside this main window rather
                ' than as a separate top-level window.
                outputMappingAdmin.MdiParent = Me
                outputMappingAdmin.Show()

            Catch ex As Exception
                ' This one handler reports every failure inside the Try: a malformed schema, an
                ' unreachable host, an HTTP error, XML that does not fit the schema, or a
                ' duplicate Name. The exception text is shown as-is.
                MsgBox("Failed to load remote Output Mapping file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")

                ' Returning here means no editor form is opened, and the partially loaded DataSet
                ' is simply dropped.
                Exit Sub
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Opens the scanner configuration editor. It follows the same steps as the output mapping
    ''' handler: cast the Tag, check the permission, build the URL, load the schema, read the file,
    ''' then show the form.
    ''' </summary>
    Private Async Sub AdministrationScannerConfiguration_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim parentSystem As BeltadorSystem

        ' As in the output mapping handler, a sender that is not a ToolStripMenuItem carrying a
        ' BeltadorSystem fails here, before the security check and outside the Try.
        parentSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)


        ' The permission name checked for scanner configuration is "AdministerScanItem".
        If Await DashboardGlobal.CheckSecurity(parentSystem, "AdministerScanItem", Me) Then

            Dim remoteFilePath As String

            ' This is the same base URL pattern as the other handlers. Only the file name appended
            ' later differs.
            remoteFilePath = "HTTP://" & parentSystem.HostToRead & ":" & parentSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim scannerConfiguration As New DataSet

            Try

                ' ScanItem may repeat. SubstringType, BranchConditional and Validation may be
                ' absent, and Validation becomes a child table of ScanItem holding one Rule and an
                ' integer Action. The schema gives Display a default of empty text and EarlyScan a
                ' default of false, so those columns take these values when a row lacks them.
                ' SubstringType and Action are declared as integers, so non-numeric text in them
                ' fails the load.
                scannerConfiguration.ReadXmlSchema(New System.IO.StringReader(
                    "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                    "  <xs:element name=""SCANNERCONFIG"">" &
                    "    <xs:complexType>" &
                    "      <xs:sequence>" &
                    "        <xs:element maxOccurs=""unbounded"" name=""ScanItem"">" &
                    "          <xs:complexType>" &
                    "            <xs:sequence>" &
                    "              <xs:element name=""Name"" type=""xs:string"" />" &
                    "              <xs:element name=""Display"" default="""" type=""xs:string"" />" &
                    "              <xs:element name=""Type"" type=""xs:string"" />" &
                    "              <xs:element name=""SubstringType"" minOccurs=""0"" type=""xs:int""/>" &
                    "              <xs:element name=""BranchConditional"" minOccurs=""0"" type=""xs:string""/>" &
                    "              <xs:element name=""Source"" />" &
                    "              <xs:element name=""Start"" type=""xs:string"" />" &
                    "              <xs:element name=""Stop"" />" &
                    "              <xs:element name=""Length"" />" &
                    "              <xs:element name=""ShowManual"" type=""xs:boolean"" />" &
                    "              <xs:element name=""EarlyScan"" type=""xs:boolean"" default=""false"" />" &
                    "              <xs:element minOccurs=""0"" name=""Validation"">" &
                    "                <xs:complexType>" &
                    "                  <xs:sequence>" &
                    "                    <xs:element name=""Rule"" type=""xs:string"" />" &
                    "                    <xs:element name=""Action"" type=""xs:int"" />" &
                    "                  </xs:sequence>" &
                    "                </xs:complexType>" &
                    "              </xs:element>" &
                    "            </xs:sequence>" &
                    "          </xs:complexType>" &
                    "        </xs:element>" &
                    "      </xs:sequence>" &
                    "    </xs:complexType>" &
                    "  </xs:element></xs:schema>"))

                ' The scanner file is read from the same folder URL, and failures go to the
                ' scanner-specific message below.
                scannerConfiguration.ReadXml(remoteFilePath & "ScannerConfig.xml")

                ' This editor is created with its parameterless constructor. It gets the folder
                ' URL only through DataPath.
                Dim scannerAdmin As New AdministrationScannerConfiguration
                scannerAdmin.Text = scannerAdmin.Text & ": " & parentSystem.Display
                scannerAdmin.DataPath = remoteFilePath
                ' The editor keeps its own reference to the loaded DataSet. Edits in the form work
                ' on this copy in memory, not on the remote file.
                scannerAdmin.ScannerDataset = scannerConfiguration
                scannerAdmin.MdiParent = Me
                scannerAdmin.Show()

            Catch ex As Exception
                ' The message names the scanner file so the user can tell which of the remote
                ' loads failed.
                MsgBox("Failed to load remote Scanner Configuration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")

                Exit Sub
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Opens the manual operation editor. Its schema is the deepest of the four, but the
    ''' load-then-show order is the same.
    ''' </summary>
    Private Async Sub AdministrationManualOperation_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim parentSystem As BeltadorSystem

        parentSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)


        ' The permission name checked for manual operations is "AdministerManualOperation".
        If Await DashboardGlobal.CheckSecurity(parentSystem, "AdministerManualOperation", Me) Then

            Dim remoteFilePath As String

            remoteFilePath = "HTTP://" & parentSystem.HostToRead & ":" & parentSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' Like the other handlers, this DataSet gets its shape only from the schema read
            ' below.
            Dim manualOperationDataset As New DataSet

            Try
                ' SEQUENCE may repeat, and Name and EntryPoint are optional within it. Each nested
                ' element under OPERATION becomes a separate related table: Table, ReadTag,
                ' ReadTagGroup, WriteTag, WriteTagGroup, OperationField, SpawnOperation and
                ' Prompt, with Field under Prompt. The selector ".//OPERATION" makes operation
                ' names unique across every sequence in the file, not just within one. Type,
                ' TriggerType, Direction and PromptType are integer columns, while
                ' SpawnOperation's TriggerType is text.
                manualOperationDataset.ReadXmlSchema(New System.IO.StringReader(
                    "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                    "  <xs:element name=""SEQUENCEOFOPERATIONS"">" &
                    "    <xs:complexType>" &
                    "      <xs:sequence>" &
                    "        <xs:element maxOccurs=""unbounded"" name=""SEQUENCE"">" &
                    "          <xs:complexType>" &
                    "            <xs:sequence>" &
                    "              <xs:element minOccurs=""0"" name=""Name"" type=""xs:string"" />" &
                    "              <xs:element minOccurs=""0"" name=""EntryPoint"" type=""xs:string"" />" &
                    "              <xs:element name=""OPERATION"">" &
                    "                <xs:complexType>" &
                    "                  <xs:sequence>" &
                    "                    <xs:element name=""Name"" type=""xs:string"" />" &
                    "                    <xs:element name=""Type"" type=""xs:int"" />" &
                    "                    <xs:element name=""Display"" type=""xs:string"" />" &
                    "                    <xs:element name=""TriggerType"" type=""xs:int"" />" &
                    "                    <xs:element name=""Trigger"" type=""xs:string"" />" &
                    "                    <xs:element name=""TriggerValue"" type=""xs:string"" />" &
                    "                    <xs:element name=""SpecificScreen"" type=""xs:string"" default="""" />" &
                    "                    <xs:element minOccurs=""0"" name=""Table"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element minOccurs=""0"" name=""ReadTag"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element minOccurs=""0"" name=""ReadTagGroup"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element minOccurs=""0"" name=""WriteTag"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element name=""WriteTagGroup"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element maxOccurs=""unbounded"" name=""OperationField"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                          <xs:element name=""Display"" type=""xs:string"" />" &
                    "                          <xs:element name=""DataType"" type=""xs:string"" />" &
                    "                          <xs:element name=""LookupList"" type=""xs:string"" />" &
                    "                          <xs:element name=""Required"" type=""xs:boolean"" />" &
                    "                          <xs:element name=""Direction"" type=""xs:int"" />" &
                    "                          <xs:element name=""Source"" type=""xs:string"" />" &
                    "                          <xs:element name=""Destination"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element minOccurs=""0"" maxOccurs=""unbounded"" name=""SpawnOperation"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Name"" type=""xs:string"" />" &
                    "                          <xs:element name=""TriggerType"" type=""xs:string"" />" &
                    "                          <xs:element name=""Trigger"" type=""xs:string"" />" &
                    "                          <xs:element name=""TriggerValue"" type=""xs:string"" />" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                    <xs:element minOccurs=""0"" name=""Prompt"">" &
                    "                      <xs:complexType>" &
                    "                        <xs:sequence>" &
                    "                          <xs:element name=""Display"" type=""xs:string"" />" &
                    "                          <xs:element name=""PromptType"" type=""xs:int"" />" &
                    "                          <xs:element name=""Field"">" &
                    "                            <xs:complexType>" &
                    "                              <xs:sequence>" &
                    "                                <xs:element name=""Name"" type=""xs:string"" />" &
                    "                                <xs:element name=""Display"" type=""xs:string"" />" &
                    "                                <xs:element name=""DataType"" type=""xs:string"" />" &
                    "                                <xs:element name=""Required"" type=""xs:boolean"" />" &
                    "                              </xs:sequence>" &
                    "                            </xs:complexType>" &
                    "                          </xs:element>" &
                    "                        </xs:sequence>" &
                    "                      </xs:complexType>" &
                    "                    </xs:element>" &
                    "                  </xs:sequence>" &
                    "                </xs:complexType>" &
                    "              </xs:element>" &
                    "            </xs:sequence>" &
                    "          </xs:complexType>" &
                    "        </xs:element>" &
                    "      </xs:sequence>" &
                    "    </xs:complexType>" &
                    " <xs:unique name=""Constraint2"">" & vbCrLf &
                    "              <xs:selector xpath="".//OPERATION"" />" & vbCrLf &
                    "              <xs:field xpath=""Name"" />" & vbCrLf &
                    "              </xs:unique>" &
                    "  </xs:element></xs:schema>"))

                ' A file that repeats an operation Name in any two sequences breaks the unique
                ' constraint and is reported through the Catch instead of opening the editor.
                manualOperationDataset.ReadXml(remoteFilePath & "ManualOperation.xml")

                ' This editor is created the same way as the scanner editor: parameterless
                ' constructor, with the folder URL passed only through DataPath.
                Dim manualOperationAdmin As New AdministrationManualOperation
                manualOperationAdmin.Text = manualOperationAdmin.Text & ": " & parentSystem.Display
                manualOperationAdmin.DataPath = remoteFilePath
                manualOperationAdmin.ManualOperationDataset = manualOperationDataset
                manualOperationAdmin.MdiParent = Me
                ' The form is shown without waiting, so the handler returns at once and the editor
                ' runs independently inside the MDI parent.
                manualOperationAdmin.Show()

            Catch ex As Exception
                ' The message names the manual operation file, and the handler returns without
                ' opening an editor.
                MsgBox("Failed to load remote Manual Operation file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
                Exit Sub
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Opens the stream sampling editor for the clicked system. Its schema is the smallest of the
    ''' four, with one nested table under each sampling.
    ''' </summary>
    Private Async Sub AdministrationStreamSample_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim parentSystem As BeltadorSystem

        parentSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)


        ' The permission name checked for stream sampling is "AdministerStreamSampling".
        If Await DashboardGlobal.CheckSecurity(parentSystem, "AdministerStreamSampling", Me) Then

            Dim remoteFilePath As String

            remoteFilePath = "HTTP://" & parentSystem.HostToRead & ":" & parentSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' The DataSet starts empty and takes its tables from the schema below.
            Dim streamSampleDataset As New DataSet

            Try
                ' SampleType and SampleInterval are integer columns, so non-numeric text in the
                ' file fails the load. The nested OUTPUTMAPPING element holds only a Name and
                ' becomes its own table related to SAMPLING. It is a different table from the one
                ' in the output mapping file, since each handler uses its own DataSet.
                streamSampleDataset.ReadXmlSchema(New System.IO.StringReader(
                    "<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                    "  <xs:element name=""STREAMSAMPLINGS"">" &
                    "    <xs:complexType>" &
                    "      <xs:sequence>" &
                    "        <xs:element name=""SAMPLING"">" &
                    "          <xs:complexType>" &
                    "            <xs:sequence>" &
                    "              <xs:element name=""Name"" type=""xs:string"" />" &
                    "              <xs:element name=""TriggerTag"" type=""xs:string"" />" &
                    "              <xs:element name=""TriggerValue"" type=""xs:string"" />" &
                    "              <xs:element name=""IndexingTag"" type=""xs:string"" />" &
                    "              <xs:element name=""SampleType"" type=""xs:int"" />" &
                    "              <xs:element name=""SampleInterval"" type=""xs:int"" />" &
                    "              <xs:element name=""OUTPUTMAPPING"">" &
                    "                <xs:complexType>" &
                    "                  <xs:sequence>" &
                    "                    <xs:element name=""Name"" type=""xs:string"" />" &
                    "                  </xs:sequence>" &
                    "                </xs:complexType>" &
                    "              </xs:element>" &
                    "            </xs:sequence>" &
                    "          </xs:complexType>" &
                    "        </xs:element>" &
                    "      </xs:sequence>" &
                    "    </xs:complexType>" &
                    "  </xs:element></xs:schema>"))

                ' The file is StreamSampling.xml, read from the same folder URL built above.
                streamSampleDataset.ReadXml(remoteFilePath & "StreamSampling.xml")

                Dim streamSampleAdmin As New AdministrationStreamSample
                streamSampleAdmin.Text = streamSampleAdmin.Text & ": " & parentSystem.Display
                streamSampleAdmin.DataPath = remoteFilePath
                streamSampleAdmin.StreamSampleDataset = streamSampleDataset
                streamSampleAdmin.MdiParent = Me
                ' Shown only after a successful load, as in every other handler here.
                streamSampleAdmin.Show()

            Catch ex As Exception
                ' The message names the stream sampling file, and returning leaves no editor open.
                MsgBox("Failed to load remote Stream Sampling file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
                Exit Sub
            End Try

        End If
    End Sub
End Class
