' Four menu handlers on the main MDI form each open an administration window for a remote system's
' Modbus devices, print layouts, print mappings or print links. Every handler follows the same
' order: it passes an awaited CheckSecurity call, builds an HTTP base URL from the system's host
' and port, loads a fixed XSD into a new DataSet, and reads one XML file from that URL. It then
' creates the matching Administration form and sets its caption, DataPath and data before showing
' it as an MDI child. The Modbus handler first turns the rows into a list of ModbusDevice objects,
' each holding its ModbusRegister objects. The print handlers pass the DataSet itself to their
' forms. Any exception inside each handler's Try ends in a message box, and no window is opened.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports BeltadorAdministration
Imports BeltadorCommandLine
Imports BeltadorComponents
Imports BeltadorEngine3
Imports BeltadorGlobal
Imports BeltadorGraphics
Imports BeltadorNeighborhood
Imports BeltadorNotification
Imports BeltadorPLC
Imports BeltadorPLC.Transport
Imports BeltadorPLC.Transport.Modbus
Imports BeltadorSecurity
Imports BeltadorTag
Imports BeltadorTag.ImportExport
Imports Microsoft.Win32
Imports BeltadorWPFInterfaces

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------------------------------------------
    ' Subroutine:	clickMethodModbusDevicesModify_Click:       
    ' Purpose:	Handle the clicking of the Modbus Devices Modify menu item.
    '----------------------------------------------------------------------------------------------------
    Private Async Sub clickMethodModbusDevicesModify_Click(sender As Object, e As EventArgs)
        ' These locals are declared once and reused on each loop pass. MapDevice and MapRegister
        ' are given a New object on every pass, so each list entry is its own instance and not one
        ' shared object.
        Dim targetSystem As BeltadorSystem, configurationDataPath As String, modbusDevicesDataset As DataSet
        Dim deviceName As String, devicePrefix As String, communicationsPort As String, MapDevice As ModbusDevice
        ' registerAddress, registerLength and readInterval are held as Object because the DataRow
        ' indexer returns Object. A missing element comes back as DBNull.Value, so nothing is
        ' converted until the value is used.
        Dim deviceRows As DataRow(), registerRows As DataRow(), registerName As String, registerAddress As Object, registerLength As Object, registerType As Type, readInterval As Object, registerRow As DataRow, MapRegister As ModbusRegister, modbusDevices As List(Of ModbusDevice)

        ' The menu item's Tag must hold a BeltadorSystem. This cast and the awaited security check
        ' sit outside the Try, so a failure in either is not reported by the message box below.
        ' When the check returns False, the handler ends before any request is made.
        targetSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem) : If Not Await CheckSecurity(targetSystem, "AdministerModbus", Me) Then Exit Sub
        configurationDataPath = "HTTP://" & targetSystem.HostToRead & ":" & targetSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

        '----------------------------------------------------------------------------------------------------
        ' Instantiate DataSet to hold all program parameters.
        '----------------------------------------------------------------------------------------------------
        modbusDevicesDataset = New DataSet

        ' The Try covers loading the schema, the HTTP download and parse, building the device
        ' list, and creating and showing the form. A failure at any of these steps goes to the
        ' single message box, and no partial window is left open.
        Try

            '----------------------------------------------------------------------------------------------------
            ' Define schema for dataset.
            '----------------------------------------------------------------------------------------------------
            modbusDevicesDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""UTF-8""?>" &
                                                                "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema"" elementFormDefault=""qualified"" attributeFormDefault=""unqualified"">" &
                                                                "       <xs:element name=""Devices"">" &
                                                                "              <xs:complexType>" &
                                                                "                     <xs:sequence>" &
                                                                "                            <xs:element name=""Device"">" &
                                                                "                                   <xs:complexType>" &
                                                                "                                          <xs:sequence>" &
                                                                "                                                 <xs:element name=""Name"" type=""xs:string""></xs:element>" &
                                                                "                                                 <xs:element name=""Prefix"" type=""xs:string""></xs:element>" &
                                                                "                                                 <xs:element name=""Port"" type=""xs:string""></xs:element>" &
                                                                "                                                 <xs:element name=""PortType"" type=""xs:int""></xs:element>" &
                                                                "                                                 <xs:element name=""DataBits"" type=""xs:int""></xs:element>" &
                                                                "                                                 <xs:element name=""StopBits"" type=""xs:int""></xs:element>" &
                                                                "                                                 <xs:element name=""Parity"" type=""xs:int""></xs:element>" &
                                                                "                                                 <xs:element name=""BaudRate"" type=""xs:int""></xs:element>" &
                                                                "                                                 <xs:element name=""SlaveId"" type=""xs:int""></xs:element>" &
                                                                "                                                 <xs:element name=""Registers"">" &
                                                                "                                                        <xs:complexType>" &
                                                                "                                                               <xs:sequence>" &
                                                                "                                                                      <xs:element name=""Register"">" &
                                                                "                                                                             <xs:complexType>" &
                                                                "                                                                                    <xs:sequence>" &
                                                                "                                                                                           <xs:element name=""Name"" type=""xs:string""></xs:element>" &
                                                                "                                                                                           <xs:element name=""Address"" type=""xs:int""></xs:element>" &
                                                                "                                                                                           <xs:element name=""Length"" type=""xs:int""></xs:element>" &
                                                                "                                                                                           <xs:element name=""Type"" type=""xs:string""></xs:element>" &
                                                                "                                                                                           <xs:element name=""ReadInterval"" type=""xs:int""></xs:element>" &
                                                                "                                                                                       </xs:sequence>" &
                                                                "                                                                                </xs:complexType>" &
                                                                "                                                                         </xs:element>" &
                                                                "                                                                  </xs:sequence>" &
                                                                "                                                           </xs:complexType>" &
                                                                "                                                    </xs:element>" &
                                                                "                                             </xs:sequence>" &
                                                                "                                      </xs:complexType>" &
                                                                "                               </xs:element>" &
                                                                "                        </xs:sequence>" &
                                                                "                 </xs:complexType>" &
                                                                "          </xs:element>" &
                                                                "   </xs:schema>"))

            '----------------------------------------------------------------------------------------------------
            ' Read table of parameters.
            '----------------------------------------------------------------------------------------------------
            modbusDevicesDataset.ReadXml(configurationDataPath & "Modbus.xml")

            ' A new list is built on each click, so each window gets its own devices and never
            ' shares them with an earlier window.
            modbusDevices = New List(Of ModbusDevice)
            ' The DataSet names its tables after the nested schema elements. It links Device to
            ' Registers through a generated Device_Id column, and Registers to Register through a
            ' generated Registers_Id column. Devices are taken in document order.
            For Each deviceRecord As DataRow In modbusDevicesDataset.Tables("Device").Rows
                ' CStr on DBNull.Value throws InvalidCastException. A Device element with no Port,
                ' Name or Prefix therefore ends the whole load in the Catch and does not yield an
                ' empty string.
                communicationsPort = CStr(deviceRecord("Port"))
                deviceName = CStr(deviceRecord("Name"))
                devicePrefix = CStr(deviceRecord("Prefix"))
                ' The constructor gets the name, the prefix, the port string, PortType converted
                ' to Integer, and the literal 1. Of the serial settings in the schema, only
                ' PortType is passed here.
                MapDevice = New ModbusDevice(deviceName, devicePrefix, communicationsPort,
                                             CInt(deviceRecord("PortType")), 1)
                ' The filter string is built from the generated key. For example, Device_Id 0
                ' gives "Device_Id=0", which selects the Registers row nested inside that device.
                deviceRows = modbusDevicesDataset.Tables("Registers").Select("Device_Id=" & deviceRecord("Device_Id"))
                ' Only the first Registers row is used. A device with no Registers element leaves
                ' deviceRows empty, so deviceRows(0) throws IndexOutOfRangeException and the load
                ' stops in the Catch. If a device had more than one Registers block, the later
                ' blocks would be ignored.
                registerRows = modbusDevicesDataset.Tables("Register").Select("Registers_Id=" & deviceRows(0)("Registers_Id"))

                ' An empty Registers element selects no Register rows, and the device is then
                ' added with no registers.
                For Each registerRow In registerRows
                    registerName = CStr(registerRow("Name"))
                    registerAddress = registerRow("Address")
                    registerLength = registerRow("Length")
                    ' Type.GetType with a single string returns Nothing when it cannot resolve the
                    ' name, so an unknown name reaches the constructor as Nothing. A name without
                    ' an assembly qualifier resolves only for types in the core library or the
                    ' calling assembly. "System.UInt16" works, for example.
                    registerType = Type.GetType(CStr(registerRow("Type")))
                    readInterval = registerRow("ReadInterval")
                    ' Address is an Int32 column because of xs:int. Converting it to UInt16
                    ' succeeds for 0 to 65535, so 40001 works. A value such as 70000 or -1 raises
                    ' OverflowException, and DBNull raises InvalidCastException, so either one
                    ' ends the load in the Catch.
                    MapRegister = New ModbusRegister(registerName, CType(registerAddress, UInt16), registerType)
                    ' ReadInterval is set after construction. CInt on DBNull throws, so every
                    ' Register needs a ReadInterval element.
                    MapRegister.ReadInterval = CInt(readInterval)
                    ' A register is attached to the device only once its name, address, type and
                    ' interval have converted without error.
                    MapDevice.Registers.Add(MapRegister)
                Next


                ' The device is added only after all its registers are in place. A device that
                ' fails partway through never reaches the list, because the exception leaves the
                ' loop.
                modbusDevices.Add(MapDevice)

            Next
            '----------------------------------------------------------------------------------------------------
            ' Display table contents.
            '----------------------------------------------------------------------------------------------------
            Dim modbusAdministration As New AdministrationModbus(modbusDevices)


            ' The window's own caption gets ": " and the system's display text appended. Several
            ' windows open for different systems can then be told apart.
            modbusAdministration.Text &= ": " & targetSystem.Display
            ' DataPath is the base URL without a file name, the same prefix that was used for the
            ' read above.
            modbusAdministration.DataPath = configurationDataPath
            ' Setting MdiParent requires this form to be an MDI container, or WinForms throws
            ' ArgumentException, which would be reported here as a load failure.
            modbusAdministration.MdiParent = Me
            ' Show is non-modal, so the handler returns at once and the child window lives on
            ' under this form. Nothing here looks for a window already open for the same system.
            modbusAdministration.Show()

        Catch ex As Exception
            ' Only ex.Message is shown. OkOnly is 0 and Exclamation is 48, so their sum, cast back
            ' to MsgBoxStyle, gives an OK button with a warning icon.
            MsgBox("Failed to load remote Stream Sampling file: " & ex.Message, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), "Remote Data Load Failure")
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Subroutine:	clickMethodPrintLayoutModify_Click:       
    ' Purpose:	Handle the clicking of the Print Layout Modify menu item.
    '----------------------------------------------------------------------------------------------------
    Private Async Sub clickMethodPrintLayoutModify_Click(sender As Object, e As EventArgs)
        Dim targetSystem As BeltadorSystem, configurationDataPath As String, printLayoutDataset As DataSet, administrationLayout As AdministrationPrintLayout

        ' The Tag must hold a BeltadorSystem. The cast and security check are outside the Try, and
        ' a False result ends the handler before any request is made.
        targetSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem) : If Not Await CheckSecurity(targetSystem, "AdministerPrintLayout", Me) Then Exit Sub
        ' The URL is built the same way as in the Modbus handler. Only the file name appended
        ' below differs.
        configurationDataPath = "HTTP://" & targetSystem.HostToRead & ":" & targetSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

        '----------------------------------------------------------------------------------------------------
        ' Instantiate DataSet to hold all program parameters.
        '----------------------------------------------------------------------------------------------------
        printLayoutDataset = New DataSet

        ' Loading the schema before the data makes ReadXml type the columns from the XSD, such as
        ' Int32 for xs:int and Decimal for xs:decimal, and not infer everything as strings. With a
        ' schema already present and none in the file, elements that do not match the schema are
        ' dropped.
        Try

            '----------------------------------------------------------------------------------------------------
            ' Define schema for dataset.
            '----------------------------------------------------------------------------------------------------
            printLayoutDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                              "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                                              "  <xs:element name=""LAYOUTS"">" &
                                                              "    <xs:complexType>" &
                                                              "      <xs:sequence>" &
                                                              "        <xs:element name=""LAYOUT"">" &
                                                              "          <xs:complexType>" &
                                                              "            <xs:sequence>" &
                                                              "              <xs:element name=""TEXT"">" &
                                                              "                <xs:complexType>" &
                                                              "                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""basetext"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""fontsize"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""fontfamily"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""fontstyle"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""rotation"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""forcedheight"" type=""xs:int"" />" &
                                                              "                </xs:complexType>" &
                                                              "              </xs:element>" &
                                                              "              <xs:element maxOccurs=""unbounded"" name=""BARCODE"">" &
                                                              "                <xs:complexType>" &
                                                              "                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""basetext"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""labeltext"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""symbology"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""textforecolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""textbackcolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""textlocation"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""barheight"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""unitsize"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""fontsize"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""fontfamily"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""fontstyle"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""rotation"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""checkdigit"" type=""xs:boolean"" use=""required"" />" &
                                                              "                </xs:complexType>" &
                                                              "              </xs:element>" &
                                                              "              <xs:element maxOccurs=""unbounded"" name=""IMAGE"">" &
                                                              "                <xs:complexType>" &
                                                              "                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""height"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""width"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""sourcetype"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""source"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""rotation"" type=""xs:int"" use=""required"" />" &
                                                              "                </xs:complexType>" &
                                                              "              </xs:element>" &
                                                              "              <xs:element maxOccurs=""unbounded"" name=""SHAPE"">" &
                                                              "                <xs:complexType>" &
                                                              "                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""height"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""width"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""shapetype"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""lineweight"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""bordercolor"" type=""xs:int"" use=""required"" />" &
                                                              "                  <xs:attribute name=""color"" type=""xs:int"" use=""required"" />" &
                                                              "                </xs:complexType>" &
                                                              "              </xs:element>" &
                                                              "              <xs:element maxOccurs=""unbounded"" name=""VARIABLE"">" &
                                                              "                <xs:complexType>" &
                                                              "                  <xs:attribute name=""name"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""sampletext"" type=""xs:string"" use=""required"" />" &
                                                              "                  <xs:attribute name=""type"" type=""xs:string"" default=""Normal"" />" &
                                                              "                </xs:complexType>" &
                                                              "              </xs:element>" &
                                                              "            </xs:sequence>" &
                                                              "            <xs:attribute name=""name"" type=""xs:string"" use=""required"" />" &
                                                              "            <xs:attribute name=""height"" type=""xs:decimal"" use=""required"" />" &
                                                              "            <xs:attribute name=""width"" type=""xs:decimal"" use=""required"" />" &
                                                              "            <xs:attribute name=""dpi"" type=""xs:int"" use=""required"" />" &
                                                              "            <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />" &
                                                              "            <xs:attribute name=""revision"" type=""xs:string"" use=""optional"" default=""1"" />" &
                                                              "          </xs:complexType>" &
                                                              "        </xs:element>" &
                                                              "      </xs:sequence>" &
                                                              "    </xs:complexType>" &
                                                              "  </xs:element>" &
                                                              "</xs:schema>"))

            '----------------------------------------------------------------------------------------------------
            ' Read table of parameters.
            '----------------------------------------------------------------------------------------------------
            printLayoutDataset.ReadXml(configurationDataPath & "PrintLayout.xml")

            '----------------------------------------------------------------------------------------------------
            ' Display table contents.
            '----------------------------------------------------------------------------------------------------
            administrationLayout = New AdministrationPrintLayout

            ' The caption gets the same suffix as in the Modbus handler, so each layout window
            ' names its system.
            administrationLayout.Text &= ": " & targetSystem.Display
            ' The base URL without a file name is handed over, matching the one the layout file
            ' was read from.
            administrationLayout.DataPath = configurationDataPath
            ' The form gets the whole DataSet: the LAYOUT table, its TEXT, BARCODE, IMAGE, SHAPE
            ' and VARIABLE child tables, and the relations the DataSet generated through
            ' LAYOUT_Id.
            administrationLayout.LayoutDataset = printLayoutDataset
            ' The window is attached as an MDI child before Show, so it opens inside this form.
            administrationLayout.MdiParent = Me
            ' Show returns at once, and the window keeps the DataSet it was given after the
            ' handler ends.
            administrationLayout.Show()

        Catch ex As Exception
            ' Any exception raised inside the Try is reported under this load-failure title. That
            ' includes the schema parse, the HTTP read, and the form's constructor or Show.
            MsgBox("Failed to load remote Print Layout file: " & ex.Message, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), "Remote Data Load Failure")
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Subroutine:	clickMethodPrintMappingModify_Click:       
    ' Purpose:	Handle the clicking of the Print Mapping Modify menu item.
    '----------------------------------------------------------------------------------------------------
    Private Async Sub clickMethodPrintMappingModify_Click(sender As System.Object, e As System.EventArgs)
        Dim targetSystem As BeltadorSystem, configurationDataPath As String, printMappingDataset As DataSet, administrationMapping As AdministrationPrintMapping

        ' The Tag must hold a BeltadorSystem. The cast and security check are outside the Try, and
        ' a False result ends the handler before any request is made.
        targetSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem) : If Not Await CheckSecurity(targetSystem, "AdministerPrintMapping", Me) Then Exit Sub
        ' The URL is built the same way as in the other handlers, with PrintMapping.xml appended
        ' to the token segment below.
        configurationDataPath = "HTTP://" & targetSystem.HostToRead & ":" & targetSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

        '----------------------------------------------------------------------------------------------------
        ' Instantiate DataSet to hold all program parameters.
        '----------------------------------------------------------------------------------------------------
        printMappingDataset = New DataSet

        ' Everything from loading the schema to showing the window is inside the Try, so a failure
        ' leaves no window open.
        Try

            '----------------------------------------------------------------------------------------------------
            ' Define schema for dataset.
            '----------------------------------------------------------------------------------------------------
            printMappingDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                               "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                                               "  <xs:element name=""PRINTMAPPINGS"">" &
                                                               "    <xs:complexType>" &
                                                               "      <xs:sequence>" &
                                                               "        <xs:element name=""PRINTMAPPING"">" &
                                                               "          <xs:complexType>" &
                                                               "            <xs:sequence>" &
                                                               "              <xs:element maxOccurs=""unbounded"" name=""FIELD"">" &
                                                               "                <xs:complexType>" &
                                                               "                  <xs:attribute name=""source"" type=""xs:string"" use=""required"" />" &
                                                               "                  <xs:attribute name=""variable"" type=""xs:string"" use=""required"" />" &
                                                               "                </xs:complexType>" &
                                                               "              </xs:element>" &
                                                               "            </xs:sequence>" &
                                                               "            <xs:attribute name=""name"" type=""xs:string"" use=""required"" />" &
                                                               "          </xs:complexType>" &
                                                               "        </xs:element>" &
                                                               "      </xs:sequence>" &
                                                               "    </xs:complexType>" &
                                                               "  </xs:element>" &
                                                               "</xs:schema>"))

            '----------------------------------------------------------------------------------------------------
            ' Read table of parameters.
            '----------------------------------------------------------------------------------------------------
            printMappingDataset.ReadXml(configurationDataPath & "PrintMapping.xml")

            '----------------------------------------------------------------------------------------------------
            ' Display table contents.
            '----------------------------------------------------------------------------------------------------
            administrationMapping = New AdministrationPrintMapping

            ' The system's display text is added to the caption so mapping windows for different
            ' systems can be told apart.
            administrationMapping.Text &= ": " & targetSystem.Display
            administrationMapping.DataPath = configurationDataPath
            ' The DataSet holds a PRINTMAPPING table with its name attribute and a FIELD table of
            ' source and variable pairs. The two tables are joined by a generated PRINTMAPPING_Id
            ' column, and the form gets them as read.
            administrationMapping.PrintMappingDataset = printMappingDataset
            administrationMapping.MdiParent = Me
            ' The window opens non-modal inside this form, and the handler returns at once.
            administrationMapping.Show()

        Catch ex As Exception
            ' The message carries only the exception text, with an OK button and a warning icon.
            MsgBox("Failed to load remote Print Mapping file: " & ex.Message, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), "Remote Data Load Failure")
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' Subroutine:	clickMethodPrintLinkModify_Click:       
    ' Purpose:	Handle the clicking of the Print Link Modify menu item.
    '----------------------------------------------------------------------------------------------------
    Private Async Sub clickMethodPrintLinkModify_Click(sender As System.Object, e As System.EventArgs)
        Dim targetSystem As BeltadorSystem, configurationDataPath As String, printLinkDataset As DataSet, administrationLink As AdministrationPrintLink

        ' The Tag must hold a BeltadorSystem. The cast and security check are outside the Try, and
        ' a False result ends the handler before any request is made.
        targetSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem) : If Not Await CheckSecurity(targetSystem, "AdministerPrintLink", Me) Then Exit Sub
        ' The URL is built the same way as in the other handlers, with PrintLink.xml appended to
        ' the token segment below.
        configurationDataPath = "HTTP://" & targetSystem.HostToRead & ":" & targetSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"

        '----------------------------------------------------------------------------------------------------
        ' Instantiate DataSet to hold all program parameters.
        '----------------------------------------------------------------------------------------------------
        printLinkDataset = New DataSet

        ' Each PRINTLINK has only simple child elements, so the DataSet gets a single flat
        ' PRINTLINK table with one column per element. SCALEHORIZONTAL and SCALEVERTICAL have
        ' minOccurs 0, so a file that lacks them still loads and those columns hold DBNull.
        Try

            '----------------------------------------------------------------------------------------------------
            ' Define schema for dataset.
            '----------------------------------------------------------------------------------------------------
            printLinkDataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                            "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                                            "  <xs:element name=""PRINTLINKS"">" &
                                                            "    <xs:complexType>" &
                                                            "      <xs:sequence>" &
                                                            "        <xs:element name=""PRINTLINK"">" &
                                                            "          <xs:complexType>" &
                                                            "            <xs:sequence>" &
                                                            "              <xs:element name=""NAME"" type=""xs:string"" />" &
                                                            "              <xs:element name=""LAYOUT"" type=""xs:string"" />" &
                                                            "              <xs:element name=""MAPPING"" type=""xs:string"" />" &
                                                            "              <xs:element name=""PRINTER"" type=""xs:string"" />" &
                                                            "              <xs:element name=""COLOR"" type=""xs:boolean"" />" &
                                                            "              <xs:element name=""COPIES"" type=""xs:int"" />" &
                                                            "              <xs:element name=""PAPERNAME"" type=""xs:string"" />" &
                                                            "              <xs:element name=""MARGINS"" type=""xs:string"" />" &
                                                            "              <xs:element name=""RESOLUTION"" type=""xs:string"" />" &
                                                            "              <xs:element name=""PAPERHEIGHT"" type=""xs:decimal"" />" &
                                                            "              <xs:element name=""PAPERWIDTH"" type=""xs:decimal"" />" &
                                                            "              <xs:element name=""ROTATION"" type=""xs:int"" />" &
                                                            "              <xs:element name=""LANDSCAPE"" type=""xs:boolean"" />" &
                                                            "              <xs:element name=""PAPERFIT"" type=""xs:int"" />" &
                                                            "              <xs:element name=""XPOS"" type=""xs:decimal"" />" &
                                                            "              <xs:element name=""YPOS"" type=""xs:decimal"" />" &
                                                            "              <xs:element name=""SCALEHORIZONTAL"" type=""xs:boolean"" minOccurs=""0"" />" &
                                                            "              <xs:element name=""SCALEVERTICAL"" type=""xs:boolean"" minOccurs=""0"" />" &
                                                            "            </xs:sequence>" &
                                                            "          </xs:complexType>" &
                                                            "        </xs:element>" &
                                                            "      </xs:sequence>" &
                                                            "    </xs:complexType>" &
                                                            "  </xs:element>" &
                                                            "</xs:schema>"))

            '----------------------------------------------------------------------------------------------------
            ' Read table of parameters.
            '----------------------------------------------------------------------------------------------------
            printLinkDataset.ReadXml(configurationDataPath & "PrintLink.xml")

            '----------------------------------------------------------------------------------------------------
            ' Display table contents.
            '----------------------------------------------------------------------------------------------------
            administrationLink = New AdministrationPrintLink

            ' The system's display text is added to the caption so link windows for different
            ' systems can be told apart.
            administrationLink.Text &= ": " & targetSystem.Display
            administrationLink.DataPath = configurationDataPath
            ' The form receives the loaded DataSet itself, typed by the schema: COPIES as Int32,
            ' COLOR as Boolean and the paper sizes as Decimal.
            administrationLink.PrintLinkDataset = printLinkDataset
            administrationLink.MdiParent = Me
            ' Show returns at once. Each click opens another link window with its own freshly read
            ' DataSet.
            administrationLink.Show()

        Catch ex As Exception
            ' Any exception inside the Try ends here with the message text, an OK button and a
            ' warning icon, and no window is shown.
            MsgBox("Failed to load remote Print Link file: " & ex.Message, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, MsgBoxStyle), "Remote Data Load Failure")
        End Try

    End Sub

End Class
