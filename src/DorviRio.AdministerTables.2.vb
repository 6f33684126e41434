Imports System.Deployment.Application
Imports System.IO
Imports System.Xml
Imports BeltadorAdministration
Imports BeltadorAnalytics
Imports BeltadorAnalytics.Controls
Imports BeltadorAnalytics.Profiler
Imports BeltadorAutoDiscovery
Imports BeltadorCommandLine
Imports BeltadorCommunications
Imports BeltadorCustomizations
Imports BeltadorCycle
Imports BeltadorData
Imports BeltadorEngine3
Imports BeltadorHMI
Imports BeltadorHybridUI
Imports BeltadorLog
Imports BeltadorMessaging
Imports BeltadorNotification
Imports BeltadorSecurity.Security
Imports BeltadorTag
Imports System.ComponentModel
Imports BeltadorSecurity
Imports BeltadorNeighborhood.BeltadorSystem
Imports BeltadorSecurity.Security.User.AuthorizedAction
Imports System.Security.Permissions
Imports BeltadorTag.Tag.TagList

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens remote administration windows for a configured system, with one menu handler per kind
    ''' of configuration table. Each handler reads the target system from the clicked menu item's
    ''' Tag and awaits DashboardGlobal.CheckSecurity for the matching action name. When access is
    ''' refused it returns without further work. Otherwise it builds an HTTP base path from the
    ''' system's host and port, and, except for analog calibration, first reads an inline XSD and
    ''' then the table file into a DataSet. The filled DataSet and the base path go to a
    ''' BeltadorEngine3 administration form shown as an MDI child of this window, and failures
    ''' inside the Try are reported in a message box.
    ''' </summary>
    Private Async Sub IDLookupTableToolStripMenuItem_Click(sender As Object, e As System.EventArgs)

        ' The menu item's Tag must hold a BeltadorSystem; a Tag of another type makes this cast
        ' throw before the security check, outside any Try.
        Dim BeltadorSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' A False result ends the handler here, so no remote file is requested and no form opens.
        If Await DashboardGlobal.CheckSecurity(BeltadorSystem, "AdministerIDLookups", Me) = False Then Return

        Dim headerdatapath As String = "HTTP://" & BeltadorSystem.HostToRead & ":" & BeltadorSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim idlookupdataset As New DataSet

        ' Reading the schema before the data fixes the column types and defaults: value becomes a
        ' decimal column, forecolor and backcolor become integers, and isDefault and isSubmitable
        ' fall back to false and true when an ITEM omits them.
        Try
            'we have two options to get the xsd: anonymous web or request the file and hardcode it to the file - in this special circumstance we'll do the later
            idlookupdataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-16""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""ROOT"">    <xs:complexType>      <xs:sequence>        <xs:element name=""LOOKUPLIST"">          <xs:complexType>            <xs:sequence>              <xs:element name=""UNKNOWNSTATE"">                <xs:complexType>                  <xs:attribute name=""display"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""spanish"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element name=""SOURCE"">                <xs:complexType>                  <xs:attribute name=""path"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""parameter1"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""parameter2"" type=""xs:string"" use=""required"" />                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""ITEM"">                <xs:complexType>                  <xs:attribute name=""value"" type=""xs:decimal"" use=""required"" />                  <xs:attribute name=""display"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""spanish"" type=""xs:string"" use=""required"" />                  <xs:attribute name=""forecolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""backcolor"" type=""xs:int"" use=""required"" />                  <xs:attribute name=""isDefault"" type=""xs:boolean"" default=""false"" />                  <xs:attribute name=""isSubmitable"" type=""xs:boolean"" default=""true"" />                </xs:complexType>              </xs:element>            </xs:sequence>            <xs:attribute name=""description"" type=""xs:string"" use=""required"" />          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
            'send the request and read the xml into the datasets
            idlookupdataset.ReadXml(headerdatapath & "IDLookups.xml")

            ' The form is created only after the schema and file reads both succeed, so a failed
            ' download never produces a window.
            Dim adminform As New BeltadorEngine3.AdministrationIDLookups
            ' The system's display name is appended to the form's caption so windows opened for
            ' different systems can be told apart.
            adminform.Text = adminform.Text & ": " & BeltadorSystem.Display
            adminform.DataPath = headerdatapath

            ' This inner Try isolates the tag download: any failure here, including a reply
            ' without the expected table or row, is swallowed and the lookup form still opens with
            ' its dataset.
            Try
                Dim tagdata As New DataSet
                ' Asks the engine at the system's host and port for its tag list, converting the
                ' port to Integer for this call; the reply lands in tagdata, whose first table's
                ' first row carries the status and the payload.
                BeltadorEngine3.Extensions.ReadBeltadorEngineXML(tagdata, BeltadorSystem.HostToRead, CType(BeltadorSystem.ListenPort, Integer), "GET /Read?TagScope=Taglist", 0)
                ' Only a ResponseStatus of 1 counts as success; any other status leaves the tag
                ' list below untouched.
                If tagdata.Tables(0).Rows(0)("ResponseStatus") = 1 Then
                    ' The payload is a Base64 string deserialized into a TagList and stored on the
                    ' AdministrationIDLookups type itself rather than on adminform, so every
                    ' lookup form shares it.
                    BeltadorEngine3.AdministrationIDLookups.BeltadorTagList = DirectCast(BeltadorEngine3.Global.Functions.DeserializeFromBase64(CStr(tagdata.Tables(0).Rows(0)("ObjectData"))), BeltadorEngine3.Components.Tags.TagList)
                End If
            Catch ex As Exception
                'tags are not needed for this dialog... so lets just keep going
            End Try

            ' Assigned before Show so the form already holds its data when it first appears.
            adminform.IDLookupDataset = idlookupdataset

            ' Setting MdiParent makes the form a child window inside this one; Show returns at
            ' once, so the handler finishes while the form stays open.
            adminform.MdiParent = Me
            adminform.Show()
        Catch ex As Exception
            ' Catches failures from the schema read, the HTTP download, parsing against the schema
            ' and form creation alike; only the exception message is shown.
            MsgBox("Failed to load remote ID Lookup file: " & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Sub

    ''' <summary>
    ''' Loads Circuit.xml and opens the circuit editor; unlike the ID lookup handler it also
    ''' publishes the system's tag list to autofill text boxes.
    ''' </summary>
    Private Async Sub CircuitToolStripMenuItem_Click(sender As Object, e As System.EventArgs)

        Dim BeltadorSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)


        ' The list is assigned to the shared AutoFillTextBox.BeltadorTags before the security
        ' check, so it is replaced on every click whether or not access is then granted.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(BeltadorSystem)

        If Await DashboardGlobal.CheckSecurity(BeltadorSystem, "AdministerCircuit", Me) = False Then Return

        Dim headerdatapath As String = "HTTP://" & BeltadorSystem.HostToRead & ":" & BeltadorSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim circuitdataset As New DataSet

        Try
            ' The inline schema declares a unique constraint on CIRCUIT Name, so a Circuit.xml
            ' with two circuits of the same name makes ReadXml throw and ends in the message box
            ' below.
            circuitdataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""CIRCUITS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""CIRCUIT"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Cycle"" type=""xs:string"" />              <xs:element name=""StartOn"" type=""xs:string"" />              <xs:element name=""FinalDataTrigger"" type=""xs:string"" />              <xs:element name=""FinalDataWriteback"" type=""xs:string"" />              <xs:element name=""StepNumberTag"" type=""xs:string"" />              <xs:element name=""ErrorStepNumberTag"" type=""xs:string"" default="""" />              <xs:element name=""CaptureManualCircuits"" type=""xs:boolean"" default=""false"" />              <xs:element name=""SkipConditional"" type=""xs:string"" minOccurs=""0"" />              <xs:element name=""Recipe"" type=""xs:string"" />              <xs:element name=""SerialScanItem"" minOccurs=""0"" type=""xs:string"" />              <xs:element name=""CircuitIDTag"" type=""xs:string"" default="""" />              <xs:element name=""FailedToWriteHistoryPromptTag"" type=""xs:string"" default="""" />              <xs:element name=""FailedToWriteHistoryPromptValue"" type=""xs:string"" default="""" />              <xs:element name=""FailedToWriteHistoryPromptFunction"" type=""xs:string"" default="""" />              <xs:element maxOccurs=""unbounded"" name=""OUTPUTMAPPING"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element name=""PRINTLINK"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""name"" type=""xs:string"" />                    <xs:element name=""PRINTCONDITION"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""condition"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element name=""FILETEMPLATE"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""name"" type=""xs:string"" />                    <xs:element name=""FILESAVECONDITION"">                      <xs:complexType>                        <xs:sequence>                          <xs:element name=""condition"" type=""xs:string"" />                        </xs:sequence>                      </xs:complexType>                    </xs:element>                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element maxOccurs=""unbounded"" name=""SPAWNEDCIRCUIT"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""SpawnStyle"" type=""xs:int"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
              <xs:selector xpath="".//CIRCUIT"" />
              <xs:field xpath=""Name"" />
              </xs:unique> </xs:element></xs:schema>"))
            ' With a schema already loaded, ReadXml fills the declared tables and columns from the
            ' file rather than inferring a new structure from it.
            circuitdataset.ReadXml(headerdatapath & "Circuit.xml")

            ' Circuit and cycle forms take the base path in their constructor as well as through
            ' DataPath, whereas the ID lookup, analog calibration and recipe forms are built
            ' without arguments.
            Dim adminform As New BeltadorEngine3.AdministrationCircuit(headerdatapath)
            adminform.Text = adminform.Text & ": " & BeltadorSystem.Display
            adminform.DataPath = headerdatapath

            ' The form is handed this dataset directly; the handler keeps no other reference to it
            ' once it returns.
            adminform.CircuitDataset = circuitdataset

            adminform.MdiParent = Me
            adminform.Show()
        Catch ex As Exception
            ' Reached on any failure after the security check, from schema parsing to showing the
            ' form.
            MsgBox("Failed to load remote Circuit file: " & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the analog calibration form; no configuration file is read here, and the form receives
    ''' only the base path through DataPath.
    ''' </summary>
    Private Async Sub AnalogCalibrationToolStripMenuItem_Click(sender As Object, e As System.EventArgs)

        Dim BeltadorSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)


        ' Published before the security check, as in the circuit handler.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(BeltadorSystem)

        ' A refused check returns before the form is created.
        If Await DashboardGlobal.CheckSecurity(BeltadorSystem, "AdministerAnalogCalibrations", Me) = False Then Return

        Dim headerdatapath As String = "HTTP://" & BeltadorSystem.HostToRead & ":" & BeltadorSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim daconfigdataset As New DataSet

        ' Since this handler itself downloads nothing, the Try only guards constructing and
        ' showing the form.
        Try
            Dim adminform As New BeltadorEngine3.AdministrationAnalogCalibration
            adminform.Text = adminform.Text & ": " & BeltadorSystem.Display
            adminform.DataPath = headerdatapath

            adminform.MdiParent = Me
            adminform.Show()
        Catch ex As Exception
            ' The caption says a file failed to load, but in this handler only form construction
            ' or display can raise it.
            MsgBox("Failed to load remote Analog Calibration file: " & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try

    End Sub

    ''' <summary>
    ''' Loads Cycle.xml against an inline schema and opens the cycle editor, after publishing the
    ''' system's tag list to autofill text boxes.
    ''' </summary>
    Private Async Sub CycleToolStripMenuItem_Click(sender As Object, e As System.EventArgs)

        Dim BeltadorSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)


        ' Assigned before the security check, as in the circuit and analog calibration handlers.
        BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(BeltadorSystem)

        If Await DashboardGlobal.CheckSecurity(BeltadorSystem, "AdministerCycle", Me) = False Then Return

        ' Same base path as the other handlers; Cycle.xml is appended directly after the token.
        Dim headerdatapath As String = "HTTP://" & BeltadorSystem.HostToRead & ":" & BeltadorSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim cycledataset As New DataSet

        Try
            ' The unique constraint on CYCLE Name rejects duplicate cycle names, while
            ' WATCHDOGRULE and BELTADORINFICON may occur zero or more times, so cycles without
            ' them still load.
            cycledataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""CYCLES"">    <xs:complexType>      <xs:sequence>        <xs:element name=""CYCLE"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""StringModeTag"" type=""xs:string"" />              <xs:element name=""NumericModeTag"" type=""xs:string"" />              <xs:element name=""BarcodePermissionTag"" type=""xs:string"" />              <xs:element name=""StartCycleIdentity"" type=""xs:string"" />              <xs:element name=""WATCHDOGRULE"" maxOccurs=""unbounded"" minOccurs=""0"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                    <xs:element name=""Action"" type=""xs:int"" />                    <xs:element name=""Prompt"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>              <xs:element name=""AUTOSTART"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>             <xs:element name=""BELTADORINFICON"" maxOccurs=""unbounded"" minOccurs=""0"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Name"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
              <xs:selector xpath="".//CYCLE"" />
              <xs:field xpath=""Name"" />
              </xs:unique>  </xs:element></xs:schema>"))
            'send the request and read the xml into the datasets
            cycledataset.ReadXml(headerdatapath & "Cycle.xml")

            ' The base path goes to the constructor as well as to DataPath.
            Dim adminform As New BeltadorEngine3.AdministrationCycle(headerdatapath)
            adminform.Text = adminform.Text & ": " & BeltadorSystem.Display
            adminform.DataPath = headerdatapath

            ' Assigned before Show so the editor opens with the loaded cycles.
            adminform.CycleDataset = cycledataset

            adminform.MdiParent = Me
            adminform.Show()
        Catch ex As Exception
            ' Covers schema, download, constraint and form failures for the cycle table.
            MsgBox("Failed to load remote Cycle file: " & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Sub

    ''' <summary>
    ''' Loads Recipe.xml and opens the recipe editor; like the ID lookup handler it does not gather
    ''' a tag list for autofill text boxes.
    ''' </summary>
    Private Async Sub RecipeToolStripMenuItem_Click(sender As Object, e As System.EventArgs)

        Dim BeltadorSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' The recipe action name is checked before any network access.
        If Await DashboardGlobal.CheckSecurity(BeltadorSystem, "AdministerRecipe", Me) = False Then Return

        Dim headerdatapath As String = "HTTP://" & BeltadorSystem.HostToRead & ":" & BeltadorSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        Dim recipedataset As New DataSet

        Try
            ' The schema lets KeyComponentMaster and RequiresRevisionLogs be absent and enforces
            ' unique RECIPE names, so a duplicate name fails the whole load.
            recipedataset.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""RECIPES"">    <xs:complexType>      <xs:sequence>        <xs:element name=""RECIPE"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""ShowToUser"" type=""xs:boolean"" />              <xs:element name=""SourceTable"" type=""xs:string"" />              <xs:element name=""KeyComponentMaster"" minOccurs=""0"" type=""xs:string"" />              <xs:element name=""LookupField"" type=""xs:string"" />              <xs:element name=""XAMLFile"" type=""xs:string"" />              <xs:element name=""TriggerField"" type=""xs:string"" />              <xs:element name=""RequiresRevisionLogs"" minOccurs=""0"" type=""xs:boolean"" />              <xs:element name=""RecipeField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Source"" type=""xs:string"" />                    <xs:element name=""Destination"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" minOccurs=""0"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
            <xs:selector xpath="".//RECIPE"" />
            <xs:field xpath=""Name"" />
            </xs:unique>  </xs:element></xs:schema>"))
            'send the request and read the xml into the datasets
            recipedataset.ReadXml(headerdatapath & "Recipe.xml")

            ' Built without a path argument; the form learns the base path only through DataPath.
            Dim adminform As New BeltadorEngine3.AdministrationRecipe
            adminform.Text = adminform.Text & ": " & BeltadorSystem.Display
            adminform.DataPath = headerdatapath

            ' Assigned before Show so the form opens with the loaded recipes.
            adminform.RecipeDataset = recipedataset

            adminform.MdiParent = Me
            adminform.Show()
        Catch ex As Exception
            ' Any failure from the schema read through Show lands here, and no recipe window is
            ' left open.
            MsgBox("Failed to load remote Recipe file: " & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Remote Data Load Failure")
        End Try
    End Sub
End Class
