' Three menu handlers on the main MDI form each open an administration window for one kind of
' remote print configuration: layouts, field mappings, and print links that name a layout, a
' mapping and a printer. Each handler takes the target system from the clicked menu item's Tag and
' awaits a permission check named for its action. It then builds a base URL into that system's
' configuration data path, loads a fixed XML schema into a new DataSet, and reads the remote XML
' file into it. The DataSet and base URL go to a new child form shown inside this window. Every
' call builds its own DataSet and form, so opening the same item twice gives two independent
' windows.
Imports BeltadorData
Imports BeltadorNeighborhood
Imports BeltadorEnvironment
Imports BeltadorComponents
Imports BeltadorGraphics

Imports BeltadorEngine3
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports BeltadorNotification

Imports BeltadorGlobal
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Helpers
Imports System.Windows.Media
Imports System.Drawing
Imports LiveCharts.Defaults
Imports BeltadorAnalytics
Imports Net = System.Net
Imports System.Security.Cryptography
Imports Microsoft.Win32


Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the print layout menu item; it is Async Sub so the UI stays responsive while the
    ''' permission check runs, and in WinForms the code after the Await resumes on the UI thread,
    ''' which the MdiParent assignment and Show need.
    ''' </summary>
    Private Async Sub AdministerPrintLayouts(ByVal sender As Object, ByVal e As EventArgs)

        ' The sender must be a ToolStripMenuItem whose Tag holds a BeltadorSystem. This cast runs
        ' before the Try, so a mismatch is not turned into the warning box below.
        Dim thisSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        ' The action name "AdministerPrintLayout" selects which permission is checked; when the
        ' check returns False the method simply ends, with no message and nothing fetched.
        If Await DashboardGlobal.CheckSecurity(thisSystem, "AdministerPrintLayout", Me) Then
            Dim RemotePath As String = "HTTP://" & thisSystem.HostToRead & ":" & thisSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim DS As New DataSet()
            Try
                ' The schema must be loaded before ReadXml so the DataSet gets the LAYOUT, TEXT,
                ' BARCODE, IMAGE, SHAPE and VARIABLE tables with typed columns (int, decimal,
                ' boolean) and parent-child relations; without it ReadXml would infer the
                ' structure and make every column a string.
                DS.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""LAYOUTS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""LAYOUT"">          <xs:complexType>            <xs:sequence>              <xs:element name=""TEXT"">                <xs:complexType>                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""basetext"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""fontsize"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""fontfamily"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""fontstyle"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""rotation"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""forcedheight"" type=""xs:int"" />                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""BARCODE"">                <xs:complexType>                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""basetext"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""labeltext"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""symbology"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""textforecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""textbackcolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""textlocation"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""barheight"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""unitsize"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""fontsize"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""fontfamily"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""fontstyle"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""rotation"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""checkdigit"" type=""xs:boolean"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""IMAGE"">                <xs:complexType>                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""height"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""width"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""sourcetype"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""source"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""rotation"" type=""xs:int"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""SHAPE"">                <xs:complexType>                  <xs:attribute name=""x"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""y"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""height"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""width"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""shapetype"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""lineweight"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""bordercolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""color"" type=""xs:int"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""VARIABLE"">                <xs:complexType>                  <xs:attribute name=""name"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""sampletext"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""type"" type=""xs:string"" default=""Normal"" />                </xs:complexType>              </xs:element>            </xs:sequence>            <xs:attribute name=""name"" type=""xs:string"" use=""required"" />            <xs:attribute name=""height"" type=""xs:decimal"" use=""required"" />            <xs:attribute name=""width"" type=""xs:decimal"" use=""required"" />            <xs:attribute name=""dpi"" type=""xs:int"" use=""required"" />            <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />            <xs:attribute name=""revision"" type=""xs:string"" use=""optional"" default=""1"" />          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                ' Because a schema is already present, ReadXml fits the document to it and drops
                ' content the schema does not declare; an unreachable host, a missing file or
                ' malformed XML throws and ends up in the Catch below.
                DS.ReadXml(RemotePath & "PrintLayout.xml")

                ' The form is only created after the data has loaded, so a failed read never
                ' leaves an empty window open.
                Dim PrintLayoutForm As New BeltadorEngine3.AdministrationPrintLayout()

                ' Appending the system's display name keeps windows for different systems apart,
                ' since several can be open at once.
                PrintLayoutForm.Text &= ": " & thisSystem.Display
                ' The form receives the base URL without a file name, the same prefix used for the
                ' read above.
                PrintLayoutForm.DataPath = RemotePath
                PrintLayoutForm.LayoutDataset = DS
                ' Setting MdiParent makes the form a child window of this one; Show is non-modal,
                ' so the handler returns as soon as the window appears.
                PrintLayoutForm.MdiParent = Me
                PrintLayoutForm.Show()

            Catch ex As Exception
                ' Any exception from the schema load, the remote read or the form setup lands here
                ' and is shown with its message, so the user sees why nothing opened.
                MsgBox("Failed to load remote Print Layout file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as the layout handler but for print mappings, checking the
    ''' "AdministerPrintMapping" permission and reading PrintMapping.xml.
    ''' </summary>
    Private Async Sub AdministerPrintMappings(ByVal sender As Object, ByVal e As EventArgs)

        Dim thisSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If Await DashboardGlobal.CheckSecurity(thisSystem, "AdministerPrintMapping", Me) Then
            Dim RemotePath As String = "HTTP://" & thisSystem.HostToRead & ":" & thisSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim DS As New DataSet()
            Try
                ' Gives two tables: PRINTMAPPING, keyed in the file by a required name attribute,
                ' and its FIELD rows, each pairing a source string with a variable name; the
                ' nesting creates the relation between them.
                DS.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""PRINTMAPPINGS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""PRINTMAPPING"">          <xs:complexType>            <xs:sequence>              <xs:element maxOccurs=""unbounded"" name=""FIELD"">                <xs:complexType>                  <xs:attribute name=""source"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""variable"" type=""xs:string"" use=""required"" />                </xs:complexType>              </xs:element>            </xs:sequence>            <xs:attribute name=""name"" type=""xs:string"" use=""required"" />          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                ' The file comes from the same configuration data path as the layouts, so both
                ' handlers depend on the same host and port from the selected system.
                DS.ReadXml(RemotePath & "PrintMapping.xml")

                Dim PrintMappingForm As New BeltadorEngine3.AdministrationPrintMapping()

                PrintMappingForm.Text &= ": " & thisSystem.Display
                PrintMappingForm.DataPath = RemotePath
                ' The mapping form gets the DataSet itself rather than a copy, so its edits change
                ' these same tables.
                PrintMappingForm.PrintMappingDataset = DS
                PrintMappingForm.MdiParent = Me
                PrintMappingForm.Show()

            Catch ex As Exception
                MsgBox("Failed to load remote Print Mapping file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps for print links, checking the "AdministerPrintLink" permission and
    ''' reading PrintLink.xml.
    ''' </summary>
    Private Async Sub AdministerPrintLinks(ByVal sender As Object, ByVal e As EventArgs)

        Dim thisSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        If Await DashboardGlobal.CheckSecurity(thisSystem, "AdministerPrintLink", Me) Then
            Dim RemotePath As String = "HTTP://" & thisSystem.HostToRead & ":" & thisSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim DS As New DataSet()
            Try
                ' Unlike the other two schemas, each PRINTLINK stores its settings as child
                ' elements rather than attributes, and they still become typed columns of one
                ' PRINTLINK table. SCALEHORIZONTAL and SCALEVERTICAL have minOccurs 0, so files
                ' without them still load and those columns hold DBNull for such rows.
                DS.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""PRINTLINKS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""PRINTLINK"">          <xs:complexType>            <xs:sequence>              <xs:element name=""NAME"" type=""xs:string"" />              <xs:element name=""LAYOUT"" type=""xs:string"" />              <xs:element name=""MAPPING"" type=""xs:string"" />              <xs:element name=""PRINTER"" type=""xs:string"" />              <xs:element name=""COLOR"" type=""xs:boolean"" />              <xs:element name=""COPIES"" type=""xs:int"" />              <xs:element name=""PAPERNAME"" type=""xs:string"" />              <xs:element name=""MARGINS"" type=""xs:string"" />              <xs:element name=""RESOLUTION"" type=""xs:string"" />              <xs:element name=""PAPERHEIGHT"" type=""xs:decimal"" />              <xs:element name=""PAPERWIDTH"" type=""xs:decimal"" />              <xs:element name=""ROTATION"" type=""xs:int"" />              <xs:element name=""LANDSCAPE"" type=""xs:boolean"" />              <xs:element name=""PAPERFIT"" type=""xs:int"" />              <xs:element name=""XPOS"" type=""xs:decimal"" />              <xs:element name=""YPOS"" type=""xs:decimal"" />              <xs:element name=""SCALEHORIZONTAL"" type=""xs:boolean"" minOccurs=""0"" />              <xs:element name=""SCALEVERTICAL"" type=""xs:boolean"" minOccurs=""0"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                DS.ReadXml(RemotePath & "PrintLink.xml")

                Dim PrintLinksForm As New BeltadorEngine3.AdministrationPrintLink()

                PrintLinksForm.Text &= ": " & thisSystem.Display
                PrintLinksForm.DataPath = RemotePath
                ' As with the other forms, the DataSet is passed as is, and DataPath gives the
                ' form the same base URL the file was read from.
                PrintLinksForm.PrintLinkDataset = DS
                PrintLinksForm.MdiParent = Me
                PrintLinksForm.Show()

            Catch ex As Exception
                ' The message wording is the only thing that tells a user which of the three
                ' remote files failed to load.
                MsgBox("Failed to load remote Print Link file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

End Class
