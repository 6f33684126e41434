#Region "Imports"
Imports BeltadorEngine3
Imports BeltadorEngine3.Global
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Drawing
Imports BeltadorNotification
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports BeltadorEngine3.Components
Imports BeltadorEngine3.Components.PLC
Imports BeltadorEngine3.Components.Cycle
Imports BeltadorEngine3.Components.HMI
Imports BeltadorEngine3.Components.Tags
Imports BeltadorEngine3.Components.Security
Imports BeltadorEngine3.Components.AutoDiscovery
Imports BeltadorEngine3.Components.Configuration
Imports System.Runtime.Serialization.Formatters
Imports BeltadorEngine3.Components.Neighborhood
Imports BeltadorEngine3.Components.Environment
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO.Compression
Imports BeltadorEngine3.Components.Notification
Imports BeltadorEngine3.Components.Analytics
Imports BeltadorEngine3.Components.Communications.Items
Imports BeltadorEngine3.Components.Graphics
Imports BeltadorEngine3.Components.Controls
Imports BeltadorEngine3.Components.Communications
Imports BeltadorEngine3.Components.Graphics.Symbols
Imports BeltadorEngine3.Components.Graphics.Grab
Imports BeltadorEngine3.Components.Communications.Processors
Imports BeltadorEngine3.Components.Communications.EndPoints
Imports BeltadorEngine3.Components.Graphics.Collections
Imports BeltadorEngine3.Components.Graphics.Templates
Imports BeltadorEngine3.Components.Graphics.Base
Imports BeltadorEngine3.Components.Graphics.Schematic
Imports BeltadorEngine3.Components.Graphics.Components
Imports BeltadorEngine3.Components.Graphics.Networks
Imports BeltadorEngine3.Components.Log
Imports BeltadorComponents
#End Region

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens remote configuration editors for a system picked from a menu. Each handler runs the
    ''' same steps: cast the menu item's Tag to the system, await the named security check, and
    ''' build an HTTP base path from the system's host and port. It then loads an XML file into a
    ''' schema-typed DataSet and hands the path and the data to a new MDI child editor. The circuit
    ''' and analog calibration handlers first set the autofill tag list. The ID lookup handler also
    ''' requests the system's tag list, and the calibration handler loads no file. A failure while
    ''' loading or opening ends in one message box.
    ''' </summary>
    Private Async Sub AdministerTables(sender As Object, e As EventArgs)
        ' The casts sit outside the Try. If the sender is not a ToolStripMenuItem, or its Tag is
        ' not a BeltadorSystem, the error escapes this Async Sub with no message box.
        Dim thisItem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        ' After the await, the handler carries on back on the UI thread. A False result ends it
        ' with nothing opened.
        If Await DashboardGlobal.CheckSecurity(thisItem, "AdministerTable", Me) Then
            Dim remoteDataPath As String = "HTTP://" & thisItem.HostToRead & ":" & thisItem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' A new DataSet is made on each click. On success the whole DataSet goes to the
            ' editor, and on failure it is dropped.
            Dim ds As New DataSet
            Try
                ' The schema is loaded first, so the tables and column types are fixed before any
                ' data is read. Table is the main table, and KeyField and Field become child
                ' tables with one row per repeated element. Elements with defaults fill in when
                ' absent, so a Table with no LoadRange reads as 30 and one with no
                ' DisableProcessing_Date reads as 1970-01-01T00:00:00. Optional elements such as
                ' DatabaseName or TemplateFile come back as DBNull. The unique constraint makes
                ' the load fail when two tables share a Name.
                ds.ReadXmlSchema(New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""TABLES"">    <xs:complexType>      <xs:sequence>        <xs:element maxOccurs=""unbounded"" name=""Table"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""StorageType"" type=""xs:int"" />              <xs:element name=""CommandType"" type=""xs:int"" />              <xs:element name=""IdentityColumn"" type=""xs:string"" />              <xs:element name=""AppendMethod"" type=""xs:int"" />              <xs:element name=""ConnectionString"" type=""xs:string"" />              <xs:element name=""SchemaStyle"" type=""xs:int"" />              <xs:element name=""SchemaLocation"" type=""xs:string"" />              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />              <xs:element maxOccurs=""unbounded"" name=""KeyField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""Field"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" />                    <xs:element name=""DataType"" type=""xs:string"" />                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf &
                    "              <xs:selector xpath="".//Table"" />" & vbCrLf &
                    "              <xs:field xpath=""Name"" />" & vbCrLf &
                    "              </xs:unique> </xs:element></xs:schema>"))
                ' This read is synchronous. An unreachable host, a non-numeric StorageType, a bad
                ' boolean or date, or a duplicate Name all throw here and end in the Catch below.
                ds.ReadXml(remoteDataPath & "Table.xml")
                ' The editor is created only after the data has loaded, so a failed read never
                ' opens a window.
                Dim childForm As AdministrationTable = New AdministrationTable
                ' The system's display name is added to the editor's own caption, so editors
                ' opened for different systems show different titles.
                childForm.Text &= ": " & thisItem.Display
                childForm.DataPath = remoteDataPath
                ' The editor works on this same DataSet instance, already filled and constrained.
                childForm.TableDataset = ds
                ' MdiParent is set before Show so the editor opens inside this form. If this form
                ' is not an MDI container, the assignment throws and is reported as a load
                ' failure.
                childForm.MdiParent = Me
                childForm.Show()
            Catch ex As Exception
                ' Only ex.Message is shown. The partly filled data set, and the editor if it was
                ' already created, are not kept.
                MsgBox("Failed to load remote Table file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads the ID lookup lists and also tries to load the system's tag list before it opens the
    ''' lookup editor.
    ''' </summary>
    Private Async Sub AdministerIDLookups(sender As Object, e As EventArgs)
        Dim thisItem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If Await DashboardGlobal.CheckSecurity(thisItem, "AdministerIDLookups", Me) Then
            Dim remoteDataPath As String = "HTTP://" & thisItem.HostToRead & ":" & thisItem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim ds As New DataSet
            Try
                ' Lookup data is held in attributes, which become columns of the LOOKUPLIST,
                ' UNKNOWNSTATE, SOURCE and ITEM tables. The ITEM value must parse as a decimal and
                ' the color attributes as integers. A missing isDefault reads as false and a
                ' missing isSubmitable reads as true. No unique constraint is declared, so
                ' repeated ITEM values load without error.
                ds.ReadXmlSchema(New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-16""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""ROOT"">    <xs:complexType>      <xs:sequence>        <xs:element name=""LOOKUPLIST"">          <xs:complexType>            <xs:sequence>              <xs:element name=""UNKNOWNSTATE"">                <xs:complexType>                  <xs:attribute name=""display"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""spanish"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element name=""SOURCE"">                <xs:complexType>                  <xs:attribute name=""path"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""parameter1"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""parameter2"" type=""xs:string"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""ITEM"">                <xs:complexType>                  <xs:attribute name=""value"" type=""xs:decimal"" use=""required"" />                  <xs:attribute name=""display"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""spanish"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""isDefault"" type=""xs:boolean"" default=""false"" />                  <xs:attribute name=""isSubmitable"" type=""xs:boolean"" default=""true"" />                </xs:complexType>              </xs:element>            </xs:sequence>            <xs:attribute name=""description"" type=""xs:string"" use=""required"" />          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                ' A failure here still ends the whole handler through the outer Catch, and no
                ' editor opens.
                ds.ReadXml(remoteDataPath & "IDLookups.xml")
                Dim childForm As AdministrationIDLookups = New AdministrationIDLookups
                childForm.Text &= ": " & thisItem.Display
                childForm.DataPath = remoteDataPath

                ' The inner Try keeps a failed tag list request from stopping the editor. Any
                ' error while fetching, reading or decoding the tag list is discarded, and the
                ' editor still opens.
                Try
                    Dim temp As New DataSet
                    ' The request is expected to fill temp with a first table whose first row
                    ' holds ResponseStatus and ObjectData, which the next lines read. An empty
                    ' result throws at Rows(0), and the inner Catch absorbs it.
                    Call ReadBeltadorEngineXML(temp, thisItem.HostToRead,
                                 thisItem.ListenPort, "GET /Read?TagScope=Taglist", 0)
                    ' Only a GeneralSuccess status leads to decoding. Any other status leaves the
                    ' tag list as it was before this call.
                    If temp.Tables(0).Rows(0)("ResponseStatus") = ResponseStatus.GeneralSuccess Then
                        ' ObjectData holds a Base64 string that is decoded back into a TagList. It
                        ' is assigned through the AdministrationIDLookups type name, not through
                        ' childForm.
                        AdministrationIDLookups.BeltadorTagList = CType(Functions.DeserializeFromBase64(temp.Tables(0).Rows(0)("ObjectData")), BeltadorEngine3.Components.Tags.TagList)
                    End If
                Catch ex As Exception
                End Try
                ' The data set is attached after the tag list attempt, so both are in place before
                ' Show.
                childForm.IDLookupDataset = ds
                childForm.MdiParent = Me
                childForm.Show()
            Catch ex As Exception
                MsgBox("Failed to load remote ID Lookup file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads circuit definitions for the circuit editor and refreshes the autofill tag list first.
    ''' </summary>
    Private Async Sub AdministerCircuits(sender As Object, e As EventArgs)
        Dim thisItem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        ' The tag list is set before the security check and stays set if access is refused, as in
        ' AdministerCycles.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(thisItem)
        If Await DashboardGlobal.CheckSecurity(thisItem, "AdministerCircuit", Me) Then
            Dim remoteDataPath As String = "HTTP://" & thisItem.HostToRead & ":" & thisItem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim ds As New DataSet
            Try
                ' Circuit names must be unique. OUTPUTMAPPING and SPAWNEDCIRCUIT repeat and load
                ' as child tables of CIRCUIT. PRINTLINK holds a nested PRINTCONDITION and
                ' FILETEMPLATE a nested FILESAVECONDITION, and each becomes its own related table.
                ' A missing ErrorStepNumberTag, CircuitIDTag or FailedToWriteHistory element reads
                ' as an empty string, and a missing CaptureManualCircuits reads as false.
                ' SkipConditional and SerialScanItem may be DBNull. SpawnStyle must parse as an
                ' integer.
                ds.ReadXmlSchema(New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""CIRCUITS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""CIRCUIT"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Cycle"" type=""xs:string"" />              <xs:element name=""StartOn"" type=""xs:string"" />              <xs:element name=""FinalDataTrigger"" type=""xs:string"" />              <xs:element name=""FinalDataWriteback"" type=""xs:string"" />              <xs:element name=""StepNumberTag"" type=""xs:string"" />              <xs:element name=""ErrorStepNumberTag"" type=""xs:string"" default="""" />              <xs:element name=""CaptureManualCircuits"" type=""xs:boolean"" default=""false"" />              <xs:element name=""SkipConditional"" type=""xs:string"" minOccurs=""0"" />              <xs:element name=""Recipe"" type=""xs:string"" />              <xs:element name=""SerialScanItem"" minOccurs=""0"" type=""xs:string"" />              <xs:element name=""CircuitIDTag"" type=""xs:string"" default="""" />              <xs:element name=""FailedToWriteHistoryPromptTag"" type=""xs:string"" default="""" />              <xs:element name=""FailedToWriteHistoryPromptValue"" type=""xs:string"" default="""" />              <xs:element name=""FailedToWriteHistoryPromptFunction"" type=""xs:string"" default="""" />              <xs:element maxOccurs=""unbounded"" name=""OUTPUTMAPPING"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element name=""PRINTLINK"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""name"" type=""xs:string"" />                    <xs:element name=""PRINTCONDITION"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""condition"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element name=""FILETEMPLATE"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""name"" type=""xs:string"" />                    <xs:element name=""FILESAVECONDITION"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""condition"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""SPAWNEDCIRCUIT"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""SpawnStyle"" type=""xs:int"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf &
                    "              <xs:selector xpath="".//CIRCUIT"" />" & vbCrLf &
                    "              <xs:field xpath=""Name"" />" & vbCrLf &
                    "              </xs:unique> </xs:element></xs:schema>"))
                ' A duplicate circuit Name, or a SpawnStyle that is not an integer, throws here
                ' and ends in the Catch.
                ds.ReadXml(remoteDataPath & "Circuit.xml")
                ' This editor gets the data path both through its constructor and through
                ' DataPath.
                Dim childForm As AdministrationCircuit = New AdministrationCircuit(remoteDataPath)
                childForm.Text &= ": " & thisItem.Display
                childForm.DataPath = remoteDataPath
                childForm.CircuitDataset = ds
                childForm.MdiParent = Me
                childForm.Show()
            Catch ex As Exception
                MsgBox("Failed to load remote Circuit file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the analog calibration editor without loading any file here. The editor gets only the
    ''' data path.
    ''' </summary>
    Private Async Sub AdministerAnalogCalibrations(sender As Object, e As EventArgs)
        Dim thisItem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        ' The tag list is refreshed before the security check, as in AdministerCircuits.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(thisItem)
        If Await DashboardGlobal.CheckSecurity(thisItem, "AdministerAnalogCalibrations", Me) Then
            Dim remoteDataPath As String = "HTTP://" & thisItem.HostToRead & ":" & thisItem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            ' This Try covers only creating and showing the editor, so the load-failure message
            ' here reports errors from those steps.
            Try
                Dim childForm As AdministrationAnalogCalibration = New AdministrationAnalogCalibration
                childForm.Text &= ": " & thisItem.Display
                childForm.DataPath = remoteDataPath
                childForm.MdiParent = Me
                childForm.Show()
            Catch ex As Exception
                MsgBox("Failed to load remote Analog Calibration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

End Class
