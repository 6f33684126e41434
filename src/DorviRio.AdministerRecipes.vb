' Menu handlers on the DorviRio MDI form that open editors for one BeltadorSystem's remote
' configuration: cycles, recipes, output mappings and scan items. Each handler takes the system
' from the clicked menu item's Tag and awaits a permission check named after the action. Only if
' that check passes does it build an HTTP URL from the system's host and port. It then fixes the
' table layout from an inline XSD, loads the matching XML file from that URL into a DataSet, and
' passes both the URL and the DataSet to an editor form shown as an MDI child of this window. If
' loading or opening fails, one message box reports it and no editor appears.
Imports BeltadorCommunications
Imports System.IO
Imports System.IO.Directory
Imports System.IO.Path
Imports BeltadorNeighborhood
Imports BeltadorTag
Imports BeltadorData
Imports BeltadorGlobal
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Configuration
Imports BeltadorSecurity

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handler for a system's cycle menu item. The sender must be a ToolStripMenuItem whose Tag
    ''' holds a BeltadorSystem. Otherwise the casts throw outside the Try, so the error escapes this
    ''' Async Sub with no message box.
    ''' </summary>
    Private Async Sub AdministerCycles(ByVal sender As Object, ByVal e As EventArgs)
        Dim sysParent As BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        ' The tag list is set before the security check, so it is replaced even when the check
        ' later refuses access. Of the four handlers, only the cycle handler sets it. The target
        ' is reached through the class name, so every AutoFillTextBox that reads it sees the same
        ' list.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(sysParent)
        ' The handler awaits the permission check instead of blocking on it, so the UI thread
        ' stays responsive. In a WinForms handler the code after the Await resumes on the UI
        ' thread, so the form work below runs on the correct thread. If the check returns False,
        ' the handler ends silently and no message is shown.
        If Await DashboardGlobal.CheckSecurity(sysParent, "AdministerCycle", Me) Then
            Dim strDataPath As String = "HTTP://" & sysParent.HostToRead & ":" & sysParent.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim recDataset As New DataSet
            ' A single Try covers parsing the schema, the network read and building the form, so a
            ' failure at any of these steps ends in the same message box.
            Try
                ' The schema is loaded before the data so that ReadXml fills predefined, typed
                ' tables instead of inferring a layout. Nested complex elements such as
                ' WATCHDOGRULE and BELTADORINFICON become child tables related to CYCLE. The
                ' unique constraint on CYCLE Name means a file with two cycles sharing a Name
                ' fails to load and lands in the Catch.
                recDataset.ReadXmlSchema(New StringReader( _
                    "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                    "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" & _
                    "  <xs:element name=""CYCLES"">" & _
                    "    <xs:complexType>" & _
                    "      <xs:sequence>" & _
                    "        <xs:element name=""CYCLE"">" & _
                    "          <xs:complexType>" & _
                    "            <xs:sequence>" & _
                    "              <xs:element name=""Name"" type=""xs:string"" />" & _
                    "              <xs:element name=""StringModeTag"" type=""xs:string"" />" & _
                    "              <xs:element name=""NumericModeTag"" type=""xs:string"" />" & _
                    "              <xs:element name=""BarcodePermissionTag"" type=""xs:string"" />" & _
                    "              <xs:element name=""StartCycleIdentity"" type=""xs:string"" />" & _
                    "              <xs:element name=""WATCHDOGRULE"" maxOccurs=""unbounded"" minOccurs=""0"">" & _
                    "                <xs:complexType>" & _
                    "                  <xs:sequence>" & _
                    "                    <xs:element name=""Name"" type=""xs:string"" />" & _
                    "                    <xs:element name=""Action"" type=""xs:int"" />" & _
                    "                    <xs:element name=""Prompt"" type=""xs:string"" />" & _
                    "                  </xs:sequence>" & _
                    "                </xs:complexType>" & _
                    "              </xs:element>" & _
                    "              <xs:element name=""AUTOSTART"">" & _
                    "                <xs:complexType>" & _
                    "                  <xs:sequence>" & _
                    "                    <xs:element name=""Name"" type=""xs:string"" />" & _
                    "                  </xs:sequence>" & _
                    "                </xs:complexType>" & _
                    "              </xs:element>" & _
                    "             <xs:element name=""BELTADORINFICON"" maxOccurs=""unbounded"" minOccurs=""0"">" & _
                    "                <xs:complexType>" & _
                    "                  <xs:sequence>" & _
                    "                    <xs:element name=""Name"" type=""xs:string"" />" & _
                    "                  </xs:sequence>" & _
                    "                </xs:complexType>" & _
                    "              </xs:element>" & _
                    "            </xs:sequence>" & _
                    "          </xs:complexType>" & _
                    "        </xs:element>" & _
                    "      </xs:sequence>" & _
                    "    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf &
                    "              <xs:selector xpath="".//CYCLE"" />" & vbCrLf &
                    "              <xs:field xpath=""Name"" />" & vbCrLf &
                    "              </xs:unique>" & _
                    "  </xs:element>" & _
                    "</xs:schema>"))
                ' ReadXml fetches the file from the HTTP URL and fills the tables defined above.
                ' An unreachable host, a bad response or data that breaks the schema's types or
                ' constraints all throw here.
                recDataset.ReadXml(strDataPath & "Cycle.xml")
                ' The cycle editor receives the data path twice: once in its constructor and again
                ' through the DataPath property below.
                Dim frmCycle As New BeltadorEngine3.AdministrationCycle(strDataPath)
                ' The system's display name is appended to the form's existing caption, so a
                ' caption "X" becomes "X: " followed by the Display value. This lets open editors
                ' for different systems be told apart.
                frmCycle.Text &= ": " & sysParent.Display
                frmCycle.DataPath = strDataPath
                ' The editor gets the DataSet that was just loaded, not a copy made here.
                frmCycle.CycleDataset = recDataset
                ' Setting MdiParent before Show makes the editor open inside this window as a
                ' child, not as a separate top-level window.
                frmCycle.MdiParent = Me
                frmCycle.Show()
            Catch ex As Exception
                ' Only the exception message is shown. The partly built DataSet is dropped and no
                ' editor opens.
                MsgBox("Failed to load remote Cycle file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recipe handler. It follows the same order as the cycle handler: cast the sender, check
    ''' permission, build the URL, apply the schema, read Recipe.xml, then show the editor. The
    ''' sender must again be a ToolStripMenuItem whose Tag is a BeltadorSystem, and both casts sit
    ''' outside the Try.
    ''' </summary>
    Private Async Sub AdministerRecipes(ByVal sender As Object, ByVal e As EventArgs)
        Dim sysParent As BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)
        ' The permission name here is "AdministerRecipe", so access to recipes is checked
        ' separately from the other three editors.
        If Await DashboardGlobal.CheckSecurity(sysParent, "AdministerRecipe", Me) Then
            Dim strDataPath As String = "HTTP://" & sysParent.HostToRead & ":" & sysParent.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim recDataset As New DataSet
            Try
                ' KeyComponentMaster and RequiresRevisionLogs are declared with minOccurs 0, so
                ' recipes without them still load, leaving those columns empty. The nested
                ' RecipeField becomes a child table related to RECIPE. Recipe Name must be unique
                ' across the file or ReadXml throws.
                recDataset.ReadXmlSchema(New StringReader( _
                    "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                    "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" & _
                    "  <xs:element name=""RECIPES"">" & _
                    "    <xs:complexType>" & _
                    "      <xs:sequence>" & _
                    "        <xs:element name=""RECIPE"">" & _
                    "          <xs:complexType>" & _
                    "            <xs:sequence>" & _
                    "              <xs:element name=""Name"" type=""xs:string"" />" & _
                    "              <xs:element name=""Display"" type=""xs:string"" />" & _
                    "              <xs:element name=""ShowToUser"" type=""xs:boolean"" />" & _
                    "              <xs:element name=""SourceTable"" type=""xs:string"" />" & _
                    "              <xs:element name=""KeyComponentMaster"" minOccurs=""0"" type=""xs:string"" />" & _
                    "              <xs:element name=""LookupField"" type=""xs:string"" />" & _
                    "              <xs:element name=""XAMLFile"" type=""xs:string"" />" & _
                    "              <xs:element name=""TriggerField"" type=""xs:string"" />" & _
                    "              <xs:element name=""RequiresRevisionLogs"" minOccurs=""0"" type=""xs:boolean"" />" & _
                    "              <xs:element name=""RecipeField"">" & _
                    "                <xs:complexType>" & _
                    "                  <xs:sequence>" & _
                    "                    <xs:element name=""Source"" type=""xs:string"" />" & _
                    "                    <xs:element name=""Destination"" type=""xs:string"" />" & _
                    "                    <xs:element name=""Display"" type=""xs:string"" minOccurs=""0"" />" & _
                    "                  </xs:sequence>" & _
                    "                </xs:complexType>" & _
                    "              </xs:element>" & _
                    "            </xs:sequence>" & _
                    "          </xs:complexType>" & _
                    "        </xs:element>" & _
                    "      </xs:sequence>" & _
                    "    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf &
                    "            <xs:selector xpath="".//RECIPE"" />" & vbCrLf &
                    "            <xs:field xpath=""Name"" />" & vbCrLf &
                    "            </xs:unique>" & _
                    "  </xs:element>" & _
                    "</xs:schema>"))
                ' The file name is joined directly to the same URL form used by the other
                ' handlers.
                recDataset.ReadXml(strDataPath & "Recipe.xml")
                ' Unlike the cycle and output-mapping editors, this form is built without
                ' arguments, so it learns the data path only through the DataPath property set two
                ' lines below.
                Dim frmRecipe As New BeltadorEngine3.AdministrationRecipe()
                frmRecipe.Text &= ": " & sysParent.Display
                frmRecipe.DataPath = strDataPath
                frmRecipe.RecipeDataset = recDataset
                frmRecipe.MdiParent = Me
                frmRecipe.Show()
            Catch ex As Exception
                ' The caption names Recipe, so the user can tell which of the four loads failed.
                MsgBox("Failed to load remote Recipe file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Output-mapping handler. It uses the same sequence and the same unchecked casts of sender and
    ''' Tag as the other handlers.
    ''' </summary>
    Private Async Sub AdministerOutputMappings(ByVal sender As Object, ByVal e As EventArgs)
        Dim sysParent As BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' This handler checks the "AdministerOutputMapping" permission.
        If Await DashboardGlobal.CheckSecurity(sysParent, "AdministerOutputMapping", Me) Then
            Dim strDataPath As String = "HTTP://" & sysParent.HostToRead & ":" & sysParent.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim recDataset As New DataSet
            Try
                ' Mapping is declared with maxOccurs unbounded, so one OUTPUTMAPPING can hold many
                ' Source/Destination rows in a child table. OUTPUTMAPPING Name carries the same
                ' uniqueness constraint that Cycle and Recipe names have.
                recDataset.ReadXmlSchema(New StringReader( _
                    "<?xml version=""1.0"" encoding=""utf-8""?>" & _
                    "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" & _
                    "  <xs:element name=""OUTPUTMAPPINGS"">" & _
                    "    <xs:complexType>" & _
                    "      <xs:sequence>" & _
                    "        <xs:element name=""OUTPUTMAPPING"">" & _
                    "          <xs:complexType>" & _
                    "            <xs:sequence>" & _
                    "              <xs:element name=""Name"" type=""xs:string"" />" & _
                    "              <xs:element name=""Display"" type=""xs:string"" />" & _
                    "              <xs:element name=""Table"" type=""xs:string"" />" & _
                    "              <xs:element maxOccurs=""unbounded"" name=""Mapping"">" & _
                    "                <xs:complexType>" & _
                    "                  <xs:sequence>" & _
                    "                    <xs:element name=""Source"" type=""xs:string"" />" & _
                    "                    <xs:element name=""Destination"" type=""xs:string"" />" & _
                    "                  </xs:sequence>" & _
                    "                </xs:complexType>" & _
                    "              </xs:element>" & _
                    "            </xs:sequence>" & _
                    "          </xs:complexType>" & _
                    "        </xs:element>" & _
                    "      </xs:sequence>" & _
                    "    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf &
                    "              <xs:selector xpath="".//OUTPUTMAPPING"" />" & vbCrLf &
                    "              <xs:field xpath=""Name"" />" & vbCrLf &
                    "              </xs:unique>" & _
                    "  </xs:element>" & _
                    "</xs:schema>"))
                ' OutputMapping.xml is read from the system's HTTP URL into the tables defined by
                ' the schema.
                recDataset.ReadXml(strDataPath & "OutputMapping.xml")
                ' Like the cycle editor, this form gets the data path in its constructor as well
                ' as through DataPath.
                Dim frmOutputMapping As New BeltadorEngine3.AdministrationOutputMapping(strDataPath)
                frmOutputMapping.Text &= ": " & sysParent.Display
                frmOutputMapping.DataPath = strDataPath
                frmOutputMapping.OutputMappingDataset = recDataset
                frmOutputMapping.MdiParent = Me
                frmOutputMapping.Show()
            Catch ex As Exception
                ' The caption names the output mapping file for this handler's failures.
                MsgBox("Failed to load remote Output Mapping file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Scan-item handler. It has the same structure as the other three, but its schema adds no
    ''' unique constraint.
    ''' </summary>
    Private Async Sub AdministerScanItems(ByVal sender As Object, ByVal e As EventArgs)

        Dim sysParent As BeltadorSystem = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' This handler checks the "AdministerScanItem" permission.
        If Await DashboardGlobal.CheckSecurity(sysParent, "AdministerScanItem", Me) Then
            Dim strDataPath As String = "HTTP://" & sysParent.HostToRead & ":" & sysParent.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
            Dim recDataset As New DataSet
            Try
                ' ScanItem is repeatable and carries no uniqueness constraint, so two scan items
                ' with the same Name load without error. EarlyScan defaults to false when absent.
                ' SubstringType, BranchConditional and the nested Validation element (Rule plus an
                ' int Action) are optional.
                recDataset.ReadXmlSchema(New StringReader(
                    "<?xml version=""1.0"" encoding=""utf-8""?>" &
                    "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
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
                    "  </xs:element>" &
                    "</xs:schema>"))
                ' ScannerConfig.xml is read here. An Action or SubstringType value that is not an
                ' integer, or a ShowManual value that is not a boolean, fails to load and lands in
                ' the Catch.
                recDataset.ReadXml(strDataPath & "ScannerConfig.xml")
                ' As with the recipe editor, this form is built without arguments and receives the
                ' data path only through the DataPath property.
                Dim frmScannerConfiguration As New BeltadorEngine3.AdministrationScannerConfiguration()
                frmScannerConfiguration.Text &= ": " & sysParent.Display
                frmScannerConfiguration.DataPath = strDataPath
                ' The loaded DataSet is passed through the ScannerDataset property, so this editor
                ' works on the same tables that ReadXml filled.
                frmScannerConfiguration.ScannerDataset = recDataset
                frmScannerConfiguration.MdiParent = Me
                frmScannerConfiguration.Show()
            Catch ex As Exception
                ' The caption names the Scanner Configuration file for this handler's failures.
                MsgBox("Failed to load remote Scanner Configuration file: " & ex.Message, MsgBoxStyle.Exclamation, "Remote Data Load Failure")
            End Try
        End If
    End Sub

End Class
