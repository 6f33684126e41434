' These three menu handlers on the main MDI form each open an administration window for one remote
' system's configuration. Each one casts the clicked menu item's Tag to the target system and
' awaits a security check for a named permission. It then builds an HTTP base path from the
' system's host and listen port, loads a fixed XSD into a DataSet, and reads one XML file from
' that base path. The manual operation and stream sampling handlers pass the loaded DataSet
' straight to their windows, while the Modbus handler first turns the rows into ModbusDevice and
' ModbusRegister objects. A failure after the security check shows a message box and opens no
' window.
Imports BeltadorComponents
Imports BeltadorEnvironment
Imports BeltadorEngine3
Imports System.IO.Ports
Imports System.IO
Imports BeltadorData
Imports BeltadorData.Data
Imports DorviRio.DashboardGlobal
Imports System.ServiceProcess
Imports BeltadorGlobal.Global
Imports System.Xml.XPath
Imports System.Xml
Imports BeltadorCustomizations.Customizations
Imports BeltadorGraphics.Graphics
Imports Application = BeltadorGlobal.Application
Imports LiveCharts
Imports BeltadorSecurity.Security
Imports BeltadorPLC.Transport.Modbus


Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

#Region "Control Events : Menu, Popup, Etc "

    ''' <summary>
    ''' Opens the manual-operation editor for the system attached to the clicked menu item. It runs
    ''' only when the user holds the "AdministerManualOperation" permission for that system.
    ''' </summary>
    Private Async Sub AdministerManualOperations(sender As Object, e As EventArgs)
        ' The menu item's Tag must hold the BeltadorSystem. Any other sender or Tag throws here,
        ' before the Try, so the message box below never reports it. Because this is an Async Sub,
        ' the exception surfaces on the UI thread as unhandled.
        Dim pSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' When the check returns False the handler ends without any message or window. Everything
        ' after it, including the remote read, runs after the await resumes on the UI thread.
        If Await DashboardGlobal.CheckSecurity(pSystem, "AdministerManualOperation", Me) Then
            Dim theDataPath As String = "HTTP://" + pSystem.HostToRead + ":" + pSystem.ListenPort + "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim theManualOperationDataset As New DataSet()
            Try
                ' The schema is loaded before the data so that ReadXml fills fixed tables with
                ' typed columns instead of inferring them. Each nested complex element (SEQUENCE,
                ' OPERATION, Table, OperationField, Prompt and the others) becomes its own table,
                ' linked by generated key columns. Constraint2 requires every OPERATION Name in
                ' the whole document to be unique, and a duplicate makes the load fail into the
                ' Catch below.
                theManualOperationDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" +
                   "  <xs:element name=""SEQUENCEOFOPERATIONS"">" +
                    "    <xs:complexType>" +
                    "      <xs:sequence>" +
                     "        <xs:element maxOccurs=""unbounded"" name=""SEQUENCE"">" +
                     "          <xs:complexType>" +
                     "            <xs:sequence>" +
                     "              <xs:element minOccurs=""0"" name=""Name"" type=""xs:string"" />" +
                     "              <xs:element minOccurs=""0"" name=""EntryPoint"" type=""xs:string"" />" +
                     "              <xs:element name=""OPERATION"">" +
                     "                <xs:complexType>" +
                     "                  <xs:sequence>" +
                     "                    <xs:element name=""Name"" type=""xs:string"" />" +
                     "                    <xs:element name=""Type"" type=""xs:int"" />" +
                     "                    <xs:element name=""Display"" type=""xs:string"" />" +
                     "                    <xs:element name=""TriggerType"" type=""xs:int"" />" +
                     "                    <xs:element name=""Trigger"" type=""xs:string"" />" +
                     "                    <xs:element name=""TriggerValue"" type=""xs:string"" />" +
                     "                    <xs:element name=""SpecificScreen"" type=""xs:string"" default="""" />" +
                     "                    <xs:element minOccurs=""0"" name=""Table"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element minOccurs=""0"" name=""ReadTag"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element minOccurs=""0"" name=""ReadTagGroup"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element minOccurs=""0"" name=""WriteTag"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element name=""WriteTagGroup"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element maxOccurs=""unbounded"" name=""OperationField"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                          <xs:element name=""Display"" type=""xs:string"" />" +
                     "                          <xs:element name=""DataType"" type=""xs:string"" />" +
                     "                          <xs:element name=""LookupList"" type=""xs:string"" />" +
                     "                          <xs:element name=""Required"" type=""xs:boolean"" />" +
                     "                          <xs:element name=""Direction"" type=""xs:int"" />" +
                     "                          <xs:element name=""Source"" type=""xs:string"" />" +
                     "                          <xs:element name=""Destination"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element minOccurs=""0"" maxOccurs=""unbounded"" name=""SpawnOperation"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Name"" type=""xs:string"" />" +
                     "                          <xs:element name=""TriggerType"" type=""xs:string"" />" +
                     "                          <xs:element name=""Trigger"" type=""xs:string"" />" +
                     "                          <xs:element name=""TriggerValue"" type=""xs:string"" />" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                    <xs:element minOccurs=""0"" name=""Prompt"">" +
                     "                      <xs:complexType>" +
                     "                        <xs:sequence>" +
                     "                          <xs:element name=""Display"" type=""xs:string"" />" +
                     "                          <xs:element name=""PromptType"" type=""xs:int"" />" +
                     "                          <xs:element name=""Field"">" +
                     "                            <xs:complexType>" +
                     "                              <xs:sequence>" +
                     "                                <xs:element name=""Name"" type=""xs:string"" />" +
                     "                                <xs:element name=""Display"" type=""xs:string"" />" +
                     "                                <xs:element name=""DataType"" type=""xs:string"" />" +
                     "                                <xs:element name=""Required"" type=""xs:boolean"" />" +
                     "                              </xs:sequence>" +
                     "                            </xs:complexType>" +
                     "                          </xs:element>" +
                     "                        </xs:sequence>" +
                     "                      </xs:complexType>" +
                     "                    </xs:element>" +
                     "                  </xs:sequence>" +
                     "                </xs:complexType>" +
                     "              </xs:element>" +
                     "            </xs:sequence>" +
                     "          </xs:complexType>" +
                     "        </xs:element>" +
                     "      </xs:sequence>" +
                     "    </xs:complexType> <xs:unique name=""Constraint2"">" + vbCrLf +
                     "              <xs:selector xpath="".//OPERATION"" />" + vbCrLf +
                     "              <xs:field xpath=""Name"" />" + vbCrLf +
                     "              </xs:unique>  </xs:element></xs:schema>"))
                ' DataSet.ReadXml accepts a URL, so this line fetches the file over HTTP. An
                ' unreachable host, a missing file, or a value that does not fit a typed column
                ' (for example, text in the int field Type) throws here and reaches the Catch.
                theManualOperationDataset.ReadXml(theDataPath + "ManualOperation.xml")

                ' The window is created only after both the schema and the data have loaded, so it
                ' never receives a half-filled DataSet.
                Dim theWindow As New BeltadorEngine3.AdministrationManualOperation()
                ' Appending the system's display name to the title lets several open editors, one
                ' per system, be told apart.
                theWindow.Text += ": " + pSystem.Display
                ' The window receives the same base path that the data came from, together with
                ' the loaded DataSet.
                theWindow.DataPath = theDataPath
                theWindow.ManualOperationDataset = theManualOperationDataset
                ' Setting MdiParent requires this form to be an MDI container. Show is non-modal,
                ' so the handler returns at once, and clicking the same menu item again opens a
                ' second independent window.
                theWindow.MdiParent = Me
                theWindow.Show()
            Catch ex As Exception
                ' Only the exception message is shown. Nothing is retried, and the DataSet loaded
                ' so far is dropped.
                MsgBox("Failed to load remote Manual Operation file: " + ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Opens the stream sampling editor for the system on the clicked menu item. It follows the
    ''' same Tag, security, path, schema, load and show sequence as the manual operation handler.
    ''' The Tag cast happens before the Try, so a wrong sender or Tag is not reported through the
    ''' message box.
    ''' </summary>
    Private Async Sub AdministerStreamSamplings(sender As Object, e As EventArgs)
        Dim pSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' This handler requires the "AdministerStreamSampling" permission, and a denied check ends
        ' it silently.
        If Await DashboardGlobal.CheckSecurity(pSystem, "AdministerStreamSampling", Me) Then
            ' The path is built the same way as for manual operations, and "StreamSampling.xml" is
            ' appended directly to the placeholder token.
            Dim theDataPath As String = "HTTP://" + pSystem.HostToRead + ":" + pSystem.ListenPort + "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim theStreamSamplingDataset As New DataSet()
            Try
                ' This schema declares no unique constraint, so sampling entries that share a Name
                ' load without complaint. OUTPUTMAPPING becomes its own table, tied to SAMPLING
                ' through generated key columns. SampleType and SampleInterval are typed as int,
                ' so non-numeric values fail during ReadXml.
                theStreamSamplingDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" +
                    "  <xs:element name=""STREAMSAMPLINGS"">" +
                    "    <xs:complexType>" +
                    "      <xs:sequence>" +
                    "        <xs:element name=""SAMPLING"">" +
                    "          <xs:complexType>" +
                    "            <xs:sequence>" +
                    "              <xs:element name=""Name"" type=""xs:string"" />" +
                    "              <xs:element name=""TriggerTag"" type=""xs:string"" />" +
                    "              <xs:element name=""TriggerValue"" type=""xs:string"" />" +
                    "              <xs:element name=""IndexingTag"" type=""xs:string"" />" +
                    "              <xs:element name=""SampleType"" type=""xs:int"" />" +
                    "              <xs:element name=""SampleInterval"" type=""xs:int"" />" +
                    "              <xs:element name=""OUTPUTMAPPING"">" +
                    "                <xs:complexType>" +
                    "                  <xs:sequence>" +
                    "                    <xs:element name=""Name"" type=""xs:string"" />" +
                    "                  </xs:sequence>" +
                    "                </xs:complexType>" +
                    "              </xs:element>" +
                    "            </xs:sequence>" +
                    "          </xs:complexType>" +
                    "        </xs:element>" +
                    "      </xs:sequence>" +
                    "    </xs:complexType>" +
                    "  </xs:element>" +
                    "</xs:schema>"))

                ' Like the other loads, this fetches the file over HTTP, and any read or type
                ' error is reported by the Catch below.
                theStreamSamplingDataset.ReadXml(theDataPath + "StreamSampling.xml")

                ' The window is built only after a successful load, so a failure leaves no empty
                ' editor behind.
                Dim theWindow As New BeltadorEngine3.AdministrationStreamSample()
                theWindow.Text += ": " + pSystem.Display
                theWindow.DataPath = theDataPath
                ' The stream sampling window receives the DataSet itself, along with the base path
                ' it came from.
                theWindow.StreamSampleDataset = theStreamSamplingDataset
                theWindow.MdiParent = Me
                ' Show is non-modal and the handler returns immediately, so several stream
                ' sampling windows can be open at once.
                theWindow.Show()
            Catch ex As Exception
                ' The message names the Stream Sampling file, so the user can tell which load
                ' failed.
                MsgBox("Failed to load remote Stream Sampling file: " + ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Opens the Modbus administration window. Unlike the other two handlers, it does not pass the
    ''' DataSet to the window; it converts the Device and Register rows into a list of ModbusDevice
    ''' objects that carry their registers.
    ''' </summary>
    Private Async Sub AdministerModbus(sender As Object, e As EventArgs)
        Dim pSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' The permission checked here is "AdministerModbus". A denied check skips the remote load
        ' entirely.
        If Await CheckSecurity(pSystem, "AdministerModbus", Me) Then
            ' This is the same base path form as the other handlers, with "Modbus.xml" appended
            ' directly.
            Dim theDataPath As String = "HTTP://" + pSystem.HostToRead + ":" + pSystem.ListenPort + "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim theData As New DataSet
            Try
                ' The schema produces the tables Devices, Device, Registers and Register. The
                ' DataSet adds generated columns Device_Id and Registers_Id, plus matching foreign
                ' columns on the child tables. The Select calls below depend on those generated
                ' names to find each device's registers.
                theData.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""UTF-8""?><xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" elementFormDefault=""qualified"" attributeFormDefault=""unqualified"">" +
                "       <xs:element name=""Devices"">" +
                "              <xs:complexType>" +
                "                     <xs:sequence>" +
                "                            <xs:element name=""Device"">" +
                "                                   <xs:complexType>" +
                "                                          <xs:sequence>" +
                "                                                 <xs:element name=""Name"" type=""xs:string""></xs:element>" +
                "                                                 <xs:element name=""Prefix"" type=""xs:string""></xs:element>" +
                "                                                 <xs:element name=""Port"" type=""xs:string""></xs:element>" +
                "                                                 <xs:element name=""PortType"" type=""xs:int""></xs:element>" +
                "                                                 <xs:element name=""DataBits"" type=""xs:int""></xs:element>" +
                "                                                 <xs:element name=""StopBits"" type=""xs:int""></xs:element>" +
                "                                                 <xs:element name=""Parity"" type=""xs:int""></xs:element>" +
                "                                                 <xs:element name=""BaudRate"" type=""xs:int""></xs:element>" +
                "                                                 <xs:element name=""SlaveId"" type=""xs:int""></xs:element>" +
                "                                                 <xs:element name=""Registers"">" +
                "                                                        <xs:complexType>" +
                "                                                               <xs:sequence>" +
                "                                                                      <xs:element name=""Register"">" +
                "                                                                             <xs:complexType>" +
                "                                                                                    <xs:sequence>" +
                "                                                                                           <xs:element name=""Name"" type=""xs:string""></xs:element>" +
                "                                                                                           <xs:element name=""Address"" type=""xs:int""></xs:element>" +
                "                                                                                           <xs:element name=""Length"" type=""xs:int""></xs:element>" +
                "                                                                                           <xs:element name=""Type"" type=""xs:string""></xs:element>" +
                "                                                                                           <xs:element name=""ReadInterval"" type=""xs:int""></xs:element>" +
                "                                                                                       </xs:sequence>" +
                "                                                                                </xs:complexType>" +
                "                                                                         </xs:element>" +
                "                                                                  </xs:sequence>" +
                "                                                           </xs:complexType>" +
                "                                                    </xs:element>" +
                "                                             </xs:sequence>" +
                "                                      </xs:complexType>" +
                "                               </xs:element>" +
                "                        </xs:sequence>" +
                "                 </xs:complexType>" +
                "          </xs:element>" +
                "   </xs:schema>"))
                ' A non-numeric value in any int element, such as Address or SlaveId, throws
                ' during this read and reaches the Catch.
                theData.ReadXml(theDataPath + "Modbus.xml")

                ' Devices are added in the order their rows appear in the Device table.
                Dim theList = New List(Of BeltadorPLC.Transport.Modbus.ModbusDevice)
                ' The Device table always exists because the schema defines it. A file with no
                ' Device elements leaves it with zero rows, and the window then opens with an
                ' empty list.
                For Each aRow As DataRow In theData.Tables("Device").Rows
                    ' The Port value is kept as text and converted implicitly from the row's
                    ' Object. A missing Port leaves DBNull, which fails the conversion and ends
                    ' the whole load in the Catch.
                    Dim aSerialId As String = aRow("Port")
                    ' Name and Prefix are converted implicitly from the row's Objects, and
                    ' PortType is converted with CInt.
                    Dim theDevice As ModbusDevice = New ModbusDevice(aRow("Name"), aRow("Prefix"), aSerialId, CInt(aRow("PortType")), 1)

                    ' The filter is built by concatenation from the generated integer key, for
                    ' example "Device_Id=0". Taking element (0) assumes every Device has a
                    ' Registers child. A device without one yields an empty array, which throws
                    ' and aborts the load for all devices.
                    Dim theDeviceRegistersRow As DataRow = theData.Tables("Registers").Select("Device_Id=" & aRow("Device_Id"))(0)
                    ' If the Registers element has no Register children, the array is empty and
                    ' the device is still added with no registers.
                    Dim theRegisterRows As DataRow() = theData.Tables("Register").Select("Registers_Id=" & theDeviceRegistersRow("Registers_Id"))

                    'Load Registers
                    For Each aRegisterRow As DataRow In theRegisterRows
                        ' The register name is converted implicitly, so a DBNull value throws
                        ' here.
                        Dim aName As String = aRegisterRow("Name")
                        ' Address stays an Object until the CUShort call below. A value outside 0
                        ' to 65535, such as 70000, throws an OverflowException there, while 40001
                        ' converts normally.
                        Dim aAddress As Object = aRegisterRow("Address") 'ushort 
                        Dim aLength As Object = aRegisterRow("Length")   'byte
                        ' Type.GetType returns Nothing, rather than throwing, when it cannot
                        ' resolve the name. Core types resolve by full name, such as
                        ' "System.Int16", but types in other assemblies need an assembly-qualified
                        ' name. An unresolved name therefore creates a register with a Nothing
                        ' type and no error.
                        Dim aType As Type = Type.GetType(aRegisterRow("Type"))
                        Dim aReadInterval As Object = aRegisterRow("ReadInterval") 'int

                        ' The register is built from the name, the narrowed address and the
                        ' resolved type.
                        Dim aRegister As ModbusRegister = New ModbusRegister(aName, CUShort(aAddress), aType)
                        ' ReadInterval is converted with CInt and assigned after construction,
                        ' because it is not a constructor argument.
                        aRegister.ReadInterval = CInt(aReadInterval)
                        ' Registers go into the device's collection in their row order within that
                        ' device.
                        theDevice.Registers.Add(aRegister)
                    Next
                    ' The device is added only after all of its registers are attached, so a
                    ' failure partway through leaves no partial device in the list.
                    theList.Add(theDevice)
                Next
                ' The list is passed in through the constructor. Only DataPath is set afterwards,
                ' and the DataSet itself is not handed to the window.
                Dim theWindow As New AdministrationModbus(theList)
                theWindow.Text += ": " + pSystem.Display
                theWindow.DataPath = theDataPath
                theWindow.MdiParent = Me
                theWindow.Show()
            Catch ex As Exception
                ' Any error from the HTTP read, the row lookups or the conversions lands here, so
                ' one bad device or register prevents the window from opening at all.
                MsgBox("Failed to load remote Modbus file: " + ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If


    End Sub

#End Region

End Class
