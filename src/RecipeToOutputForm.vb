' Lets a user pick a station, loads that station's circuit, recipe, output-mapping and table
' configuration, and edits the recipe-field-to-output-field relationships kept in the shared
' neighborhood singleton. Selecting a station runs SetCircuits. It reuses a SystemInfo already
' held for that station's folder, or fetches four XML files over HTTP through GetStationInfo. A
' good fetch is written to the local folder, and a failed one falls back to that folder's copies
' through GetCachedStationInformation. Selecting a circuit runs SetRelationships, which fills the
' output-mapping combo, the recipe field list and the relationship list, and the combo change
' fills the output field list. The menu and button handlers read CurrentSystemInformation and the
' current list selections, so they rely on a station and then a circuit having been chosen first.
Imports System.IO
Imports BeltadorNeighborhood
Imports BeltadorEngine3
Public Class RecipeToOutputForm
    ''' <summary>
    ''' Per-station configuration held for the life of the form, keyed by the station folder path
    ''' built in SetCircuits. For example, BasePath "C:\Base\", host "hostA" and port 8080 give the
    ''' key "C:\Base\hostA_8080\". Once a station has an entry, later selections of it read this
    ''' dictionary and do not contact the station again.
    ''' </summary>
    Private StationInformation As New Dictionary(Of String, SystemInfo)
    ''' <summary>
    ''' The configuration of the selected station. SetCircuits sets it, and every lookup handler
    ''' below reads it. It is Nothing while a remote load is pending, and it stays Nothing when
    ''' neither the remote read nor the local cache produced data.
    ''' </summary>
    Private CurrentSystemInformation As SystemInfo

    ''' <summary>
    ''' Bundles the four DataSets of one station with the station object. Each DataSet is shaped by
    ''' an inline XSD whose nested elements become related tables, and ADO.NET adds generated parent
    ''' key columns named like CIRCUIT_Id, OUTPUTMAPPING_Id, RECIPE_Id and Table_Id. Every Select
    ''' filter in this form joins tables through those generated columns.
    ''' </summary>
    Private Class SystemInfo
        ''' <summary>
        ''' Output mappings: OUTPUTMAPPING rows (Name, Display, Table) with child Mapping rows
        ''' (Source, Destination), linked by OUTPUTMAPPING_Id.
        ''' </summary>
        Public dsOutput As DataSet
        ''' <summary>
        ''' Circuits: CIRCUIT rows and several child tables, including OUTPUTMAPPING rows that name
        ''' the mappings a circuit uses, linked by CIRCUIT_Id.
        ''' </summary>
        Public dsCircuit As DataSet
        ''' <summary>
        ''' Recipes: RECIPE rows with child RecipeField rows (Source, Destination, optional
        ''' Display), linked by RECIPE_Id.
        ''' </summary>
        Public dsRecipe As DataSet
        ''' <summary>
        ''' Table definitions: Table rows with child KeyField and Field rows, linked by Table_Id.
        ''' OutputField reads the Field rows.
        ''' </summary>
        Public dsTable As DataSet
        ''' <summary>
        ''' Not filled by either loader. SetCircuits attaches it after a successful load, and
        ''' FillRelations and cmdAddMapping use its GUID to find the station's mapping system.
        ''' </summary>
        Public BeltadorSystemObject As BeltadorSystem

        ''' <summary>
        ''' Writes the four DataSets as the station's local cache. File names are appended directly,
        ''' so sStationFolder must already end in a backslash, and the folder must exist.
        ''' WriteXml(String) writes data without the schema, which is why
        ''' GetCachedStationInformation applies the same XSDs again before reading these files back.
        ''' The output mappings go to OUTPUTMAPPINGS.XML, the name GetCachedStationInformation
        ''' reads.
        ''' </summary>
        Public Sub CacheInfo(ByVal sStationFolder As String)
            dsCircuit.WriteXml(sStationFolder & "CIRCUIT.XML")
            dsRecipe.WriteXml(sStationFolder & "RECIPE.XML")
            dsOutput.WriteXml(sStationFolder & "OUTPUTMAPPINGS.XML")
            dsTable.WriteXml(sStationFolder & "TABLE.XML")
        End Sub

        ''' <summary>
        ''' Resolves a field name inside an output mapping to its table's field definition in three
        ''' steps. The mapping name gives its Table name from dsOutput, the table name gives its
        ''' Table_Id from dsTable, and Table_Id plus the field name give the Field row. For example,
        ''' mapping "M1" with Table "T1", then Table "T1" with Table_Id 0, then the Field row having
        ''' Table_Id=0 and Name 'Qty'. Each step takes element (0), so a name with no match at any
        ''' step throws IndexOutOfRangeException.
        ''' </summary>
        Public Function OutputField(ByVal sFieldName As String, ByVal sOutputMapping As String) As BeltadorData.Field

            ' Only the first OUTPUTMAPPING row with this name is used. The unique constraint in
            ' the XSD keeps mapping names from repeating.
            Dim sTable As String = dsOutput.Tables("OUTPUTMAPPING").Select("Name='" & sOutputMapping & "'")(0)("Table").ToString()

            'Look for the Table info
            Dim sTable_Id As String = dsTable.Tables("Table").Select("Name='" & sTable & "'")(0)("Table_Id").ToString()

            'Look for the Field Info
            Dim myRows() As DataRow = dsTable.Tables("Field").Select("Table_Id=" & sTable_Id & " AND Name='" & sFieldName & "'")


            ' When several Field rows match, the first one builds the Field object and the rest
            ' are ignored.
            Return New BeltadorData.Field(myRows(0))
        End Function
    End Class

    ''' <summary>
    ''' True only while the Load handler fills the controls.
    ''' </summary>
    Private bFormChanging As Boolean = False

    ''' <summary>
    ''' Brackets the first fill of the form with bFormChanging set, so the flag is True for exactly
    ''' the span of FillControls.
    ''' </summary>
    Private Sub RecipeToOutputForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        bFormChanging = True
        FillControls()
        bFormChanging = False
    End Sub

    ''' <summary>
    ''' Only the station list is filled at start. Circuits, recipe fields, output fields and
    ''' relationships wait for the user's selections.
    ''' </summary>
    Private Sub FillControls()
        FillStations()
    End Sub

    ''' <summary>
    ''' Adds one row per system known to the neighborhood singleton, with Display, SystemType and
    ''' Line columns. The Tag keeps the BeltadorSystem so that SetCircuits and mnuDeleteMapping can
    ''' read it back from the selected row.
    ''' </summary>
    Private Sub FillStations()
        lvStations.Items.Clear()
        ' Systems is enumerated fresh on every call, and the Clear above keeps repeated calls from
        ' duplicating rows.
        For Each myStation As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            Dim myLVI As New ListViewItem()
            myLVI.Text = myStation.Display
            myLVI.Tag = myStation

            myLVI.SubItems.Add(myStation.SystemType)
            myLVI.SubItems.Add(myStation.Line)

            lvStations.Items.Add(myLVI)
        Next
    End Sub

    ''' <summary>
    ''' Only exactly one selected station loads circuits. With zero or several selected, the circuit
    ''' list is emptied and disabled, because every later lookup depends on a single
    ''' CurrentSystemInformation.
    ''' </summary>
    Private Sub lvStations_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvStations.SelectedIndexChanged
        If lvStations.SelectedItems.Count = 1 Then
            SetCircuits()
        Else
            lstCircuits.Items.Clear()
            lstCircuits.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Async Sub so the HTTP fetch does not block the form. Await resumes on the UI thread through
    ''' the WinForms synchronization context, which is why the code after it can touch controls
    ''' directly. The order is: reuse the dictionary entry if present, otherwise fetch remotely. A
    ''' complete fetch is cached to disk and stored. An incomplete fetch falls back to disk, and the
    ''' captions in red mark that case.
    ''' </summary>
    Private Async Sub SetCircuits()
        ' The caller has already checked that exactly one item is selected, so index 0 is always
        ' valid here.
        Dim myStation As BeltadorSystem = CType(lvStations.SelectedItems(0).Tag, BeltadorSystem)
        ' The folder key uses HostName and ListenPort, while GetStationInfo reaches the station
        ' through HostToRead. Two systems sharing a host name and port therefore share one cache
        ' folder and one dictionary entry.
        Dim sStationFolder As String = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & myStation.HostName & "_" & myStation.ListenPort & "\"

        ' Cleared before the possibly long await, so the previous station's circuits are not
        ' shown, and handlers see Nothing instead of another station's data.
        lstCircuits.Items.Clear()
        CurrentSystemInformation = Nothing

        ' A dictionary hit is used as it is, whether it first came from the remote station or from
        ' the local cache.
        If StationInformation.ContainsKey(sStationFolder) Then
            CurrentSystemInformation = StationInformation(sStationFolder)
        Else
            Dim loaded As SystemInfo = Await GetStationInfo(myStation)
            ' Another station selected meanwhile has its own load; this one is dropped.
            If lvStations.SelectedItems.Count <> 1 OrElse lvStations.SelectedItems(0).Tag IsNot myStation Then Return
            CurrentSystemInformation = loaded

            ' GetStationInfo returns either four DataSets or none, so a single Nothing field means
            ' the remote read failed as a whole.
            If CurrentSystemInformation.dsCircuit Is Nothing OrElse CurrentSystemInformation.dsRecipe Is Nothing OrElse CurrentSystemInformation.dsOutput Is Nothing OrElse CurrentSystemInformation.dsTable Is Nothing Then
                ' The local copy is tried only after the remote read fails, so fresh data always
                ' wins when the station answers.
                CurrentSystemInformation = GetCachedStationInformation(sStationFolder)
                If CurrentSystemInformation Is Nothing Then
                    ' BeginInvoke queues the message box to show after this handler finishes,
                    ' instead of opening a modal box in the middle of the selection change.
                    ' Nothing is stored in the dictionary in this case, so selecting the station
                    ' again retries the remote read.
                    BeginInvoke(New Action(Sub() MsgBox("Could not load station information from remote system or local cache.", vbExclamation, "No Data Available")))
                Else
                    ' Cached data is stored in the dictionary like remote data. For the rest of
                    ' the form's life this station then keeps using the disk copy and is not
                    ' retried remotely.
                    CurrentSystemInformation.BeltadorSystemObject = myStation
                    StationInformation(sStationFolder) = CurrentSystemInformation
                    ' The asterisk and the red color tell the user the relationships and circuits
                    ' come from the local copy rather than the live station.
                    gbRelations.Text = "*Relationships (From Local Cache)"
                    gbRelations.ForeColor = Color.Red
                    gbCircuits.Text = "*Circuits (From Local Cache)"
                    gbCircuits.ForeColor = Color.Red
                End If
            Else
                ' The station object is attached before caching and storing, so FillRelations and
                ' cmdAddMapping can later read its GUID from this entry.
                CurrentSystemInformation.BeltadorSystemObject = myStation
                ' Every successful remote read refreshes the local copy, which becomes the
                ' fallback for the next failure.
                CurrentSystemInformation.CacheInfo(sStationFolder)
                StationInformation(sStationFolder) = CurrentSystemInformation
                gbRelations.Text = "Relationships"
                gbCircuits.Text = "Circuits"
                gbRelations.ForeColor = Color.Black
                gbCircuits.ForeColor = Color.Black
            End If
        End If

        ' Cleared again right before filling. When the same station is reselected while its first
        ' load is still awaiting, both loads reach this point, and without this clear the second
        ' one would append a duplicate set of circuits.
        lstCircuits.Items.Clear()
        If CurrentSystemInformation IsNot Nothing Then
            ' One list item per CIRCUIT row. The Tag keeps the DataRow, which SetRelationships,
            ' FillOutputFields and cmdAddMapping read back to get CIRCUIT_Id and Recipe.
            For Each myCircuit As DataRow In CurrentSystemInformation.dsCircuit.Tables("CIRCUIT").Rows
                Dim myLVI As New ListViewItem()
                ' The column is declared as "Name" in the XSD. DataRow lookup by name falls back
                ' to a case-insensitive match, so "NAME" finds it.
                myLVI.Text = myCircuit("NAME")
                myLVI.Tag = myCircuit
                lstCircuits.Items.Add(myLVI)
            Next
            lstCircuits.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Fetches the four configuration files of one station over HTTP at the same time. The position
    ''' of each name in sFiles decides which Select Case branch parses it: 0 is recipes, 1 output
    ''' mappings, 2 circuits, 3 tables. Reordering the array without changing the branches loads
    ''' each file into the wrong DataSet. A file whose remote read or re-read fails leaves every
    ''' DataSet field as Nothing, and SetCircuits checks for exactly that.
    ''' </summary>
    Private Async Function GetStationInfo(ByVal myStation As BeltadorSystem) As Task(Of SystemInfo)
        ' Array positions must match the Case numbers below: 0 recipe, 1 output mapping, 2
        ' circuit, 3 table.
        Dim sFiles() As String = {"RECIPE.XML", "OUTPUTMAPPING.XML", "CIRCUIT.XML", "TABLE.XML"}
        ' The path segment after the port is sent literally, and each file name is appended
        ' straight after it with no separator added.
        Dim sBaseUrl As String = "http://" & myStation.HostToRead & ":" & myStation.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%"
        ' VB array bounds are inclusive, so this holds four flags, indexes 0 to 3, one per file.
        ' Each parallel iteration writes only its own slot.
        Dim bFailed(3) As Boolean
        ' Shared by all four parallel iterations. Each iteration assigns a different DataSet
        ' field, chosen by its index.
        Dim myReturnValue As New SystemInfo()

        ' Parallel.For blocks until every iteration ends. Task.Run moves that blocking off the UI
        ' thread, and the Await resumes on the UI thread afterwards.
        Await Task.Run(Sub()
                           ' Runs the bodies for indexes 0 to 3, possibly at the same time, and
                           ' returns only after all four have finished or failed.
                           Parallel.For(0, sFiles.Length, Sub(index As Integer)
                               Try
                                   ' The remote file is first read into a DataSet with no schema,
                                   ' so ADO.NET infers one. Its GetXml output is then re-read
                                   ' below into a DataSet shaped by the fixed XSD, which gives the
                                   ' column types, defaults, unique constraint and generated _Id
                                   ' columns the lookups rely on.
                                   Dim dsRemote As New DataSet()
                                   dsRemote.ReadXml(sBaseUrl & sFiles(index))

                                   Select Case index
                                       Case 0
                                           ' The recipe XSD defines RECIPE and its nested
                                           ' RecipeField, which get a generated RECIPE_Id link.
                                           ' The xs:unique on .//RECIPE/Name turns into a unique
                                           ' constraint, so duplicate recipe names make the read
                                           ' throw, and the Catch marks this file as failed.
                                           myReturnValue.dsRecipe = New DataSet()
                                           myReturnValue.dsRecipe.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                               "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                               "  <xs:element name=""RECIPES"">" &
                                               "    <xs:complexType>" &
                                               "      <xs:sequence>" &
                                               "        <xs:element name=""RECIPE"">" &
                                               "          <xs:complexType>" &
                                               "            <xs:sequence>" &
                                               "              <xs:element name=""Name"" type=""xs:string"" />" &
                                               "              <xs:element name=""Display"" type=""xs:string"" />" &
                                               "              <xs:element name=""ShowToUser"" type=""xs:boolean"" />" &
                                               "              <xs:element name=""SourceTable"" type=""xs:string"" />" &
                                               "              <xs:element name=""KeyComponentMaster"" minOccurs=""0"" type=""xs:string"" />" &
                                               "              <xs:element name=""LookupField"" type=""xs:string"" />" &
                                               "              <xs:element name=""XAMLFile"" type=""xs:string"" />" &
                                               "              <xs:element name=""TriggerField"" type=""xs:string"" />" &
                                               "              <xs:element name=""RequiresRevisionLogs"" minOccurs=""0"" type=""xs:boolean"" />" &
                                               "              <xs:element name=""RecipeField"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""Source"" type=""xs:string"" />" &
                                               "                    <xs:element name=""Destination"" type=""xs:string"" />" &
                                               "                    <xs:element name=""Display"" type=""xs:string"" minOccurs=""0"" />" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "            </xs:sequence>" &
                                               "          </xs:complexType>" &
                                               "        </xs:element>" &
                                               "      </xs:sequence>" &
                                               "    </xs:complexType>" &
                                               " <xs:unique name=""Constraint2"">" & vbCrLf &
                                               "            <xs:selector xpath="".//RECIPE"" />" & vbCrLf &
                                               "            <xs:field xpath=""Name"" />" & vbCrLf &
                                               "            </xs:unique>  </xs:element></xs:schema>"))
                                           ' GetXml yields the data as XML without a schema, so
                                           ' the typed DataSet keeps the schema loaded above and
                                           ' only takes the rows.
                                           myReturnValue.dsRecipe.ReadXml(New StringReader(dsRemote.GetXml()))
                                       Case 1
                                           ' The output mapping XSD defines OUTPUTMAPPING with an
                                           ' unbounded nested Mapping list, linked by the
                                           ' generated OUTPUTMAPPING_Id that FillOutputFields
                                           ' filters on. Mapping names must be unique.
                                           myReturnValue.dsOutput = New DataSet()
                                           myReturnValue.dsOutput.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                               "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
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
                                               "              </xs:unique>  </xs:element></xs:schema>"))
                                           ' Same re-read as for recipes: rows from the inferred
                                           ' copy, shape from the fixed schema.
                                           myReturnValue.dsOutput.ReadXml(New StringReader(dsRemote.GetXml()))
                                       Case 2
                                           ' The circuit XSD defines CIRCUIT and its nested
                                           ' OUTPUTMAPPING, PRINTLINK, PRINTCONDITION,
                                           ' FILETEMPLATE, FILESAVECONDITION and SPAWNEDCIRCUIT
                                           ' tables. Only CIRCUIT and its OUTPUTMAPPING child,
                                           ' joined by CIRCUIT_Id, are read in this form. Declared
                                           ' defaults, such as CaptureManualCircuits false, fill
                                           ' elements the file omits.
                                           myReturnValue.dsCircuit = New DataSet()
                                           myReturnValue.dsCircuit.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                               "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                               "  <xs:element name=""CIRCUITS"">" &
                                               "    <xs:complexType>" &
                                               "      <xs:sequence>" &
                                               "        <xs:element name=""CIRCUIT"">" &
                                               "          <xs:complexType>" &
                                               "            <xs:sequence>" &
                                               "              <xs:element name=""Name"" type=""xs:string"" />" &
                                               "              <xs:element name=""Cycle"" type=""xs:string"" />" &
                                               "              <xs:element name=""StartOn"" type=""xs:string"" />" &
                                               "              <xs:element name=""FinalDataTrigger"" type=""xs:string"" />" &
                                               "              <xs:element name=""FinalDataWriteback"" type=""xs:string"" />" &
                                               "              <xs:element name=""StepNumberTag"" type=""xs:string"" />" &
                                               "              <xs:element name=""ErrorStepNumberTag"" type=""xs:string"" default="""" />" &
                                               "              <xs:element name=""CaptureManualCircuits"" type=""xs:boolean"" default=""false"" />" &
                                               "              <xs:element name=""SkipConditional"" type=""xs:string"" minOccurs=""0"" />" &
                                               "              <xs:element name=""Recipe"" type=""xs:string"" />" &
                                               "              <xs:element name=""SerialScanItem"" minOccurs=""0"" type=""xs:string"" />" &
                                               "              <xs:element name=""CircuitIDTag"" type=""xs:string"" default="""" />" &
                                               "              <xs:element name=""FailedToWriteHistoryPromptTag"" type=""xs:string"" default="""" />" &
                                               "              <xs:element name=""FailedToWriteHistoryPromptValue"" type=""xs:string"" default="""" />" &
                                               "              <xs:element name=""FailedToWriteHistoryPromptFunction"" type=""xs:string"" default="""" />" &
                                               "              <xs:element maxOccurs=""unbounded"" name=""OUTPUTMAPPING"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""Name"" type=""xs:string"" />" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "              <xs:element name=""PRINTLINK"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""name"" type=""xs:string"" />" &
                                               "                    <xs:element name=""PRINTCONDITION"">" &
                                               "                      <xs:complexType>" &
                                               "                        <xs:sequence>" &
                                               "                          <xs:element name=""condition"" type=""xs:string"" />" &
                                               "                        </xs:sequence>" &
                                               "                      </xs:complexType>" &
                                               "                    </xs:element>" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "              <xs:element name=""FILETEMPLATE"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""name"" type=""xs:string"" />" &
                                               "                    <xs:element name=""FILESAVECONDITION"">" &
                                               "                      <xs:complexType>" &
                                               "                        <xs:sequence>" &
                                               "                          <xs:element name=""condition"" type=""xs:string"" />" &
                                               "                        </xs:sequence>" &
                                               "                      </xs:complexType>" &
                                               "                    </xs:element>" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "              <xs:element maxOccurs=""unbounded"" name=""SPAWNEDCIRCUIT"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""Name"" type=""xs:string"" />" &
                                               "                    <xs:element name=""SpawnStyle"" type=""xs:int"" />" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "            </xs:sequence>" &
                                               "          </xs:complexType>" &
                                               "        </xs:element>" &
                                               "      </xs:sequence>" &
                                               "    </xs:complexType>" &
                                               " <xs:unique name=""Constraint2"">" & vbCrLf &
                                               "              <xs:selector xpath="".//CIRCUIT"" />" & vbCrLf &
                                               "              <xs:field xpath=""Name"" />" & vbCrLf &
                                               "              </xs:unique> </xs:element></xs:schema>"))
                                           ' Circuit names must be unique under the schema's
                                           ' constraint, or this read throws and the circuit file
                                           ' counts as failed.
                                           myReturnValue.dsCircuit.ReadXml(New StringReader(dsRemote.GetXml()))
                                       Case 3
                                           ' The table XSD defines Table with nested KeyField and
                                           ' Field lists under a generated Table_Id. OutputField
                                           ' uses Table and Field. Typed columns, such as the int
                                           ' and dateTime ones, make values that do not parse fail
                                           ' this file.
                                           myReturnValue.dsTable = New DataSet()
                                           myReturnValue.dsTable.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                                               "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                                               "  <xs:element name=""TABLES"">" &
                                               "    <xs:complexType>" &
                                               "      <xs:sequence>" &
                                               "        <xs:element maxOccurs=""unbounded"" name=""Table"">" &
                                               "          <xs:complexType>" &
                                               "            <xs:sequence>" &
                                               "              <xs:element name=""Name"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />" &
                                               "              <xs:element name=""Display"" type=""xs:string"" />" &
                                               "              <xs:element name=""StorageType"" type=""xs:int"" />" &
                                               "              <xs:element name=""CommandType"" type=""xs:int"" />" &
                                               "              <xs:element name=""IdentityColumn"" type=""xs:string"" />" &
                                               "              <xs:element name=""AppendMethod"" type=""xs:int"" />" &
                                               "              <xs:element name=""ConnectionString"" type=""xs:string"" />" &
                                               "              <xs:element name=""SchemaStyle"" type=""xs:int"" />" &
                                               "              <xs:element name=""SchemaLocation"" type=""xs:string"" />" &
                                               "              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />" &
                                               "              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />" &
                                               "              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />" &
                                               "              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />" &
                                               "              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />" &
                                               "              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />" &
                                               "              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />" &
                                               "              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />" &
                                               "              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />" &
                                               "              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />" &
                                               "              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />" &
                                               "              <xs:element maxOccurs=""unbounded"" name=""KeyField"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""Name"" type=""xs:string"" />" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "              <xs:element maxOccurs=""unbounded"" name=""Field"">" &
                                               "                <xs:complexType>" &
                                               "                  <xs:sequence>" &
                                               "                    <xs:element name=""Name"" type=""xs:string"" />" &
                                               "                    <xs:element name=""Display"" type=""xs:string"" />" &
                                               "                    <xs:element name=""DataType"" type=""xs:string"" />" &
                                               "                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />" &
                                               "                  </xs:sequence>" &
                                               "                </xs:complexType>" &
                                               "              </xs:element>" &
                                               "            </xs:sequence>" &
                                               "          </xs:complexType>" &
                                               "        </xs:element>" &
                                               "      </xs:sequence>" &
                                               "    </xs:complexType>" &
                                               " <xs:unique name=""Constraint2"">" & vbCrLf &
                                               "              <xs:selector xpath="".//Table"" />" & vbCrLf &
                                               "              <xs:field xpath=""Name"" />" & vbCrLf &
                                               "              </xs:unique> </xs:element></xs:schema>"))
                                           ' Last of the four re-reads. Once all four succeed,
                                           ' every field of myReturnValue is set.
                                           myReturnValue.dsTable.ReadXml(New StringReader(dsRemote.GetXml()))
                                   End Select
                               Catch ex As Exception
                                   ' Network, parse and constraint errors are all treated the
                                   ' same: only this file's flag is raised. The exception itself
                                   ' is not kept or shown.
                                   bFailed(index) = True
                               End Try
                           End Sub)
                       End Sub)

        ' A failed file, even one that left a partly read DataSet, drops the whole remote result.
        If bFailed.Contains(True) Then myReturnValue = New SystemInfo()
        ' When all four files load, the object carries four DataSets and no station object.
        ' SetCircuits attaches the station.
        Return myReturnValue
    End Function

    ''' <summary>
    ''' Relationship editing is enabled only with exactly one circuit selected, because
    ''' SetRelationships and the handlers below read SelectedItems(0).
    ''' </summary>
    Private Sub lstCircuits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCircuits.SelectedIndexChanged
        If lstCircuits.SelectedItems.Count = 1 Then
            ' SetRelationships runs before the group box is enabled, so the user never sees the
            ' group active with the previous circuit's lists.
            SetRelationships()
            gbRelations.Enabled = True
        Else
            ' Clears every list that depends on the circuit, so no stale recipe, output or
            ' relationship entries remain when the selection is empty or multiple.
            lstRecipe.Items.Clear()
            lstOutput.Items.Clear()
            lvRelationships.Items.Clear()
            gbRelations.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Also raised by the SelectedIndex assignment in SetRelationships when that assignment changes
    ''' the index, which is how the output fields fill after a circuit is picked.
    ''' </summary>
    Private Sub cboOutputMappings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboOutputMappings.SelectedIndexChanged
        FillOutputFields()
    End Sub

    ''' <summary>
    ''' Lists the destination fields of the selected output mapping as BeltadorData.Field objects.
    ''' It reads the selected circuit row and CurrentSystemInformation, so a station and a circuit
    ''' must already be selected.
    ''' </summary>
    Private Sub FillOutputFields()
        Dim myCircuitRow As DataRow = CType(lstCircuits.SelectedItems(0), ListViewItem).Tag
        ' Two nested lookups. The inner one finds the circuit's OUTPUTMAPPING child row with this
        ' CIRCUIT_Id and the combo's value as Name. Its Name then finds the OUTPUTMAPPING row in
        ' dsOutput, whose generated OUTPUTMAPPING_Id is returned. For example, CIRCUIT_Id 2 with
        ' child "M1", and dsOutput row "M1" with OUTPUTMAPPING_Id 5, gives "5". A name missing
        ' from either table throws at (0).
        Dim sMappingId As String = CurrentSystemInformation.dsOutput.Tables("OUTPUTMAPPING").Select("Name='" & CurrentSystemInformation.dsCircuit.Tables("OUTPUTMAPPING").Select("CIRCUIT_Id=" & myCircuitRow("CIRCUIT_Id").ToString() & " AND Name='" & CType(cboOutputMappings.SelectedItem, ObjectComboItem).Value.ToString() & "'")(0)("Name") & "'")(0)("OUTPUTMAPPING_Id").ToString()
        ' All Mapping rows belonging to that output mapping, in table order.
        Dim myOutputFields() As DataRow = CurrentSystemInformation.dsOutput.Tables("Mapping").Select("OUTPUTMAPPING_Id=" & sMappingId)

        lstOutput.Items.Clear()
        For Each myField As DataRow In myOutputFields
            ' Each Destination is resolved through OutputField to its table's field definition, so
            ' a Destination with no matching Field row throws and ends the fill.
            Dim myOpField As BeltadorData.Field = CurrentSystemInformation.OutputField(myField("Destination"), CType(cboOutputMappings.SelectedItem, ObjectComboItem).Value)
            ' Items are the Field objects themselves. mnuSelectOutput and mnuUpdateOutput cast
            ' SelectedItem back to Field to read its Name.
            lstOutput.Items.Add(myOpField)
        Next
    End Sub

    ''' <summary>
    ''' Fills everything under the relationships group for the selected circuit: the output mapping
    ''' combo, the recipe fields, and the stored relationships.
    ''' </summary>
    Private Sub SetRelationships()
        Dim myCircuitRow As DataRow = CType(lstCircuits.SelectedItems(0), ListViewItem).Tag
        ' The circuit's Recipe value holds two parts separated by "::", and the second part is the
        ' recipe name. For example, "A::R1" gives "R1". A value without "::" gives a one-element
        ' array, and index 1 throws.
        Dim sRecipe() As String = Split(myCircuitRow("Recipe"), "::")
        Dim sRecipeCode As String = sRecipe(1)


        ' The output mappings this circuit uses, taken from its OUTPUTMAPPING child rows.
        Dim myOutputMappings() As DataRow = CurrentSystemInformation.dsCircuit.Tables("OUTPUTMAPPING").Select("CIRCUIT_Id=" & myCircuitRow("CIRCUIT_Id").ToString())
        ' The combo is filled from those rows. FillOutputFields and cmdAddMapping later read each
        ' item's Value as the mapping name.
        BeltadorEngine3.[Global].Functions.FillObjectCombo(cboOutputMappings, myOutputMappings, "")
        ' Requires at least one output mapping, because SelectedIndex 0 on an empty combo throws
        ' ArgumentOutOfRangeException.
        cboOutputMappings.SelectedIndex = 0

        ' Recipe fields are filled before the relationships. FillRelations gets the first
        ' mapping's name, the same one selected in the combo above.
        FillRecipeFields(sRecipeCode)
        FillRelations(sRecipeCode, myOutputMappings(0)("Name"))
    End Sub

    ''' <summary>
    ''' Shows the stored relationships of the current station, found by the station's GUID in the
    ''' neighborhood's RecipeToOutputSystems. When no entry exists, an empty one is created and
    ''' registered, so later adds and deletes always have a system to work on.
    ''' </summary>
    Private Sub FillRelations(ByVal sRecipe As String, ByVal sOutput As String)
        lvRelationships.Items.Clear()

        ' A Nothing result is taken to mean the station has no mapping system yet.
        Dim myMappingSystem As RecipeToOutputMappingSystem = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems.Item(CurrentSystemInformation.BeltadorSystemObject.GUID)
        If myMappingSystem Is Nothing Then
            myMappingSystem = New RecipeToOutputMappingSystem(CurrentSystemInformation.BeltadorSystemObject.GUID)
            ' A newly registered system has no fields, so the relationship list stays empty.
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems.Add(myMappingSystem)
        Else
            ' Each relationship becomes a row with Max recipe field, Min recipe field and Output
            ' field columns. The Tag keeps the object so the update and delete handlers can change
            ' it in place.
            For Each myMapping As RecipeToOutputField In myMappingSystem.Fields
                Dim myLVI As New ListViewItem()
                myLVI.Tag = myMapping

                myLVI.Text = myMapping.MaxRecipeField
                myLVI.SubItems.Add(myMapping.MinRecipeField)
                myLVI.SubItems.Add(myMapping.OutputField)
                lvRelationships.Items.Add(myLVI)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Lists the fields of the named recipe. The RECIPE row with this Name supplies RECIPE_Id,
    ''' which selects its RecipeField rows. For example, recipe "R1" with RECIPE_Id 3 lists the
    ''' RecipeField rows having RECIPE_Id=3. An unknown name throws at (0).
    ''' </summary>
    Private Sub FillRecipeFields(ByVal sRecipe As String)
        lstRecipe.Items.Clear()
        Dim myFields() As DataRow = CurrentSystemInformation.dsRecipe.Tables("RecipeField").Select("RECIPE_Id=" & CurrentSystemInformation.dsRecipe.Tables("RECIPE").Select("Name='" & sRecipe & "'")(0)("RECIPE_Id").ToString())

        For Each myField As DataRow In myFields
            Dim myLVI As New ListViewItem()
            ' Display is optional in the recipe XSD, so a field without it shows its Source
            ' instead.
            If myField("Display") Is DBNull.Value Then
                myLVI.Text = myField("Source")
            Else
                myLVI.Text = myField("Display")
            End If

            ' The Tag keeps the DataRow. The recipe-field menu handlers read its Source column,
            ' not the displayed text.
            myLVI.Tag = myField
            lstRecipe.Items.Add(myLVI)
        Next
    End Sub

    ''' <summary>
    ''' Loads the four files written by CacheInfo. It returns Nothing as soon as any one of them
    ''' fails, so the caller gets either all four DataSets or none. The schema strings repeat the
    ''' ones in GetStationInfo and must stay identical to them. Otherwise cached data would get
    ''' different column types or lose the generated _Id relation columns that the lookups depend
    ''' on. BeltadorSystemObject is left for the caller to set.
    ''' </summary>
    Private Function GetCachedStationInformation(ByVal sStationFolder As String) As SystemInfo
        ' Files are read in the order circuit, output, recipe, table. Any failure returns Nothing
        ' and discards the DataSets already filled.
        Dim myReturnValue As New SystemInfo()
        Try
            ' Same circuit XSD as the remote path, applied before the rows are read, because
            ' CacheInfo wrote the file without a schema.
            myReturnValue.dsCircuit = New DataSet()
            myReturnValue.dsCircuit.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                "  <xs:element name=""CIRCUITS"">" &
                "    <xs:complexType>" &
                "      <xs:sequence>" &
                "        <xs:element name=""CIRCUIT"">" &
                "          <xs:complexType>" &
                "            <xs:sequence>" &
                "              <xs:element name=""Name"" type=""xs:string"" />" &
                "              <xs:element name=""Cycle"" type=""xs:string"" />" &
                "              <xs:element name=""StartOn"" type=""xs:string"" />" &
                "              <xs:element name=""FinalDataTrigger"" type=""xs:string"" />" &
                "              <xs:element name=""FinalDataWriteback"" type=""xs:string"" />" &
                "              <xs:element name=""StepNumberTag"" type=""xs:string"" />" &
                "              <xs:element name=""ErrorStepNumberTag"" type=""xs:string"" default="""" />" &
                "              <xs:element name=""CaptureManualCircuits"" type=""xs:boolean"" default=""false"" />" &
                "              <xs:element name=""SkipConditional"" type=""xs:string"" minOccurs=""0"" />" &
                "              <xs:element name=""Recipe"" type=""xs:string"" />" &
                "              <xs:element name=""SerialScanItem"" minOccurs=""0"" type=""xs:string"" />" &
                "              <xs:element name=""CircuitIDTag"" type=""xs:string"" default="""" />" &
                "              <xs:element name=""FailedToWriteHistoryPromptTag"" type=""xs:string"" default="""" />" &
                "              <xs:element name=""FailedToWriteHistoryPromptValue"" type=""xs:string"" default="""" />" &
                "              <xs:element name=""FailedToWriteHistoryPromptFunction"" type=""xs:string"" default="""" />" &
                "              <xs:element maxOccurs=""unbounded"" name=""OUTPUTMAPPING"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""Name"" type=""xs:string"" />" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "              <xs:element name=""PRINTLINK"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""name"" type=""xs:string"" />" &
                "                    <xs:element name=""PRINTCONDITION"">" &
                "                      <xs:complexType>" &
                "                        <xs:sequence>" &
                "                          <xs:element name=""condition"" type=""xs:string"" />" &
                "                        </xs:sequence>" &
                "                      </xs:complexType>" &
                "                    </xs:element>" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "              <xs:element name=""FILETEMPLATE"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""name"" type=""xs:string"" />" &
                "                    <xs:element name=""FILESAVECONDITION"">" &
                "                      <xs:complexType>" &
                "                        <xs:sequence>" &
                "                          <xs:element name=""condition"" type=""xs:string"" />" &
                "                        </xs:sequence>" &
                "                      </xs:complexType>" &
                "                    </xs:element>" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "              <xs:element maxOccurs=""unbounded"" name=""SPAWNEDCIRCUIT"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""Name"" type=""xs:string"" />" &
                "                    <xs:element name=""SpawnStyle"" type=""xs:int"" />" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "            </xs:sequence>" &
                "          </xs:complexType>" &
                "        </xs:element>" &
                "      </xs:sequence>" &
                "    </xs:complexType>" &
                " <xs:unique name=""Constraint2"">" & vbCrLf &
                "              <xs:selector xpath="".//CIRCUIT"" />" & vbCrLf &
                "              <xs:field xpath=""Name"" />" & vbCrLf &
                "              </xs:unique> </xs:element></xs:schema>"))
            ' Reads the file CacheInfo wrote. A missing file, for instance when the station never
            ' loaded remotely, throws and ends up in the Catch.
            Call myReturnValue.dsCircuit.ReadXml(sStationFolder & "CIRCUIT.XML")
        Catch ex As Exception
            Return Nothing
        End Try

        Try
            myReturnValue.dsOutput = New DataSet()
            ' Same output mapping XSD as the remote path, so OUTPUTMAPPING_Id exists for
            ' FillOutputFields.
            myReturnValue.dsOutput.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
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
                "              </xs:unique>  </xs:element></xs:schema>"))
            ' OUTPUTMAPPINGS.XML is the exact name CacheInfo writes the output mappings under.
            Call myReturnValue.dsOutput.ReadXml(sStationFolder & "OUTPUTMAPPINGS.XML")
        Catch ex As Exception
            Return Nothing
        End Try

        Try
            myReturnValue.dsRecipe = New DataSet()
            ' Same recipe XSD as the remote path, including the unique constraint on recipe Name.
            myReturnValue.dsRecipe.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                "  <xs:element name=""RECIPES"">" &
                "    <xs:complexType>" &
                "      <xs:sequence>" &
                "        <xs:element name=""RECIPE"">" &
                "          <xs:complexType>" &
                "            <xs:sequence>" &
                "              <xs:element name=""Name"" type=""xs:string"" />" &
                "              <xs:element name=""Display"" type=""xs:string"" />" &
                "              <xs:element name=""ShowToUser"" type=""xs:boolean"" />" &
                "              <xs:element name=""SourceTable"" type=""xs:string"" />" &
                "              <xs:element name=""KeyComponentMaster"" minOccurs=""0"" type=""xs:string"" />" &
                "              <xs:element name=""LookupField"" type=""xs:string"" />" &
                "              <xs:element name=""XAMLFile"" type=""xs:string"" />" &
                "              <xs:element name=""TriggerField"" type=""xs:string"" />" &
                "              <xs:element name=""RequiresRevisionLogs"" minOccurs=""0"" type=""xs:boolean"" />" &
                "              <xs:element name=""RecipeField"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""Source"" type=""xs:string"" />" &
                "                    <xs:element name=""Destination"" type=""xs:string"" />" &
                "                    <xs:element name=""Display"" type=""xs:string"" minOccurs=""0"" />" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "            </xs:sequence>" &
                "          </xs:complexType>" &
                "        </xs:element>" &
                "      </xs:sequence>" &
                "    </xs:complexType>" &
                " <xs:unique name=""Constraint2"">" & vbCrLf &
                "            <xs:selector xpath="".//RECIPE"" />" & vbCrLf &
                "            <xs:field xpath=""Name"" />" & vbCrLf &
                "            </xs:unique>  </xs:element></xs:schema>"))
            ' Reads RECIPE.XML as CacheInfo wrote it. A duplicate recipe name or a missing file
            ' returns Nothing.
            Call myReturnValue.dsRecipe.ReadXml(sStationFolder & "RECIPE.XML")
        Catch ex As Exception
            Return Nothing
        End Try

        Try
            myReturnValue.dsTable = New DataSet()
            ' Same table XSD as the remote path, so the cached columns keep their int, boolean and
            ' dateTime types.
            myReturnValue.dsTable.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">" &
                "  <xs:element name=""TABLES"">" &
                "    <xs:complexType>" &
                "      <xs:sequence>" &
                "        <xs:element maxOccurs=""unbounded"" name=""Table"">" &
                "          <xs:complexType>" &
                "            <xs:sequence>" &
                "              <xs:element name=""Name"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""DatabaseName"" type=""xs:string"" />" &
                "              <xs:element name=""Display"" type=""xs:string"" />" &
                "              <xs:element name=""StorageType"" type=""xs:int"" />" &
                "              <xs:element name=""CommandType"" type=""xs:int"" />" &
                "              <xs:element name=""IdentityColumn"" type=""xs:string"" />" &
                "              <xs:element name=""AppendMethod"" type=""xs:int"" />" &
                "              <xs:element name=""ConnectionString"" type=""xs:string"" />" &
                "              <xs:element name=""SchemaStyle"" type=""xs:int"" />" &
                "              <xs:element name=""SchemaLocation"" type=""xs:string"" />" &
                "              <xs:element name=""ShownInOutputView"" type=""xs:boolean"" />" &
                "              <xs:element name=""DisableProcessing"" type=""xs:boolean"" default=""false"" />" &
                "              <xs:element name=""DisableProcessing_User"" type=""xs:string"" default="""" />" &
                "              <xs:element name=""DisableProcessing_Date"" type=""xs:dateTime"" default=""1970-01-01T00:00:00"" />" &
                "              <xs:element name=""IsSnifferTable"" type=""xs:boolean"" default=""false"" />" &
                "              <xs:element name=""AutoLoad"" type=""xs:boolean"" default=""false"" />" &
                "              <xs:element name=""LoadRange"" type=""xs:int"" default=""30"" />" &
                "              <xs:element name=""UseUTC"" type=""xs:boolean"" default=""false"" />" &
                "              <xs:element minOccurs=""0"" name=""TemplateFile"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""CodeField"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""SerialField"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""ModelField"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""DateField"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""LocalCacheTable"" type=""xs:string"" />" &
                "              <xs:element minOccurs=""0"" name=""LocalCacheStyle"" type=""xs:int"" />" &
                "              <xs:element minOccurs=""0"" name=""LocalCacheFailoverStyle"" type=""xs:int"" />" &
                "              <xs:element maxOccurs=""unbounded"" name=""KeyField"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""Name"" type=""xs:string"" />" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "              <xs:element maxOccurs=""unbounded"" name=""Field"">" &
                "                <xs:complexType>" &
                "                  <xs:sequence>" &
                "                    <xs:element name=""Name"" type=""xs:string"" />" &
                "                    <xs:element name=""Display"" type=""xs:string"" />" &
                "                    <xs:element name=""DataType"" type=""xs:string"" />" &
                "                    <xs:element name=""DefaultValue"" type=""xs:string"" default="""" />" &
                "                  </xs:sequence>" &
                "                </xs:complexType>" &
                "              </xs:element>" &
                "            </xs:sequence>" &
                "          </xs:complexType>" &
                "        </xs:element>" &
                "      </xs:sequence>" &
                "    </xs:complexType>" &
                " <xs:unique name=""Constraint2"">" & vbCrLf &
                "              <xs:selector xpath="".//Table"" />" & vbCrLf &
                "              <xs:field xpath=""Name"" />" & vbCrLf &
                "              </xs:unique> </xs:element></xs:schema>"))
            ' Last of the four reads. Reaching the Return below means every DataSet is filled.
            Call myReturnValue.dsTable.ReadXml(sStationFolder & "TABLE.XML")
        Catch ex As Exception
            Return Nothing
        End Try

        Return myReturnValue
    End Function

    ''' <summary>
    ''' Copies the chosen output field's Name into the text box that cmdAddMapping stores and checks
    ''' for overlaps.
    ''' </summary>
    Private Sub mnuSelectOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelectOutput.Click
        If lstOutput.SelectedItems.Count = 1 Then
            txtOutputField.Text = CType(lstOutput.SelectedItem, BeltadorData.Field).Name
        End If
    End Sub

    ''' <summary>
    ''' Switches the editor between the two mapping types. TARGET uses one recipe field, so the Min
    ''' field and its menu are disabled. RANGE uses both, with the first labelled Max. In TARGET
    ''' mode the single field is still entered in txtMaxRecipeField.
    ''' </summary>
    Private Sub radTarget_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radTarget.CheckedChanged
        If radTarget.Checked = True Then
            lblRecipeField.Text = "Recipe Field"
            txtMinRecipeField.Enabled = False
            mnuRecipeField.Text = "Select Recipe Field"
            mnuMinRecipeField.Enabled = False
        Else
            mnuMinRecipeField.Enabled = True
            txtMinRecipeField.Enabled = True
            lblRecipeField.Text = "Max Recipe Field"
            mnuRecipeField.Text = "Select Max Recipe Field"
        End If
    End Sub

    ''' <summary>
    ''' Update menus follow the selected relationship's Type. A "TARGET" entry has no min field to
    ''' update, and any other Type is treated as a range.
    ''' </summary>
    Private Sub lvRelationships_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRelationships.SelectedIndexChanged
        If lvRelationships.SelectedItems.Count = 1 Then
            mnuUpdateRecipeField.Enabled = True
            If CType(lvRelationships.SelectedItems(0).Tag, RecipeToOutputField).Type = "TARGET" Then
                mnuUpdateRecipeField.Text = "Update Recipe Field"
                mnuUpdateMinRecipeField.Enabled = False
            Else
                mnuUpdateMinRecipeField.Enabled = True
                mnuUpdateRecipeField.Text = "Update Max Recipe Field"
            End If
        Else
            ' With no single relationship selected, neither update menu can apply, so both are
            ' disabled.
            mnuUpdateMinRecipeField.Enabled = False
            mnuUpdateRecipeField.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Stores the recipe field's Source column, not the Display text shown in the list, in the Max
    ''' field. That value is what the mapping records.
    ''' </summary>
    Private Sub mnuRecipeField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecipeField.Click
        If lstRecipe.SelectedItems.Count = 1 Then
            Dim myRecipeField As DataRow = CType(lstRecipe.SelectedItems(0), ListViewItem).Tag
            txtMaxRecipeField.Text = myRecipeField("Source")
        End If
    End Sub

    ''' <summary>
    ''' Same as mnuRecipeField_Click but fills the Min field. It is enabled only in range mode.
    ''' </summary>
    Private Sub mnuMinRecipeField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMinRecipeField.Click
        If lstRecipe.SelectedItems.Count = 1 Then
            Dim myRecipeField As DataRow = CType(lstRecipe.SelectedItems(0), ListViewItem).Tag
            txtMinRecipeField.Text = myRecipeField("Source")
        End If
    End Sub

    ''' <summary>
    ''' Adds one relationship for the current station. It ensures the station's mapping system
    ''' exists and resolves the recipe's SourceTable and the output mapping's Table. It runs the
    ''' overlap check, and adds the entry to both the mapping system and the list view.
    ''' </summary>
    Private Sub cmdAddMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddMapping.Click
        Dim sSelectedOutput As String = CType(cboOutputMappings.SelectedItem, ObjectComboItem).Value

        ' A missing system is created first, so the lookup below always returns one.
        If BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems.Item(CurrentSystemInformation.BeltadorSystemObject.GUID) Is Nothing Then
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems.Add(New RecipeToOutputMappingSystem(CurrentSystemInformation.BeltadorSystemObject.GUID))
        End If
        Dim myMappingSystem As RecipeToOutputMappingSystem = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems.Item(CurrentSystemInformation.BeltadorSystemObject.GUID)

        ' The recipe name comes from the selected circuit's Recipe value, after "::", as in
        ' SetRelationships.
        Dim sRecipe() As String = Split(CType(CType(lstCircuits.SelectedItem, ListViewItem).Tag, DataRow)("Recipe"), "::")
        Dim sRecipeCode As String = sRecipe(1)
        ' The recipe's SourceTable is stored with the mapping as its recipe table.
        Dim sRecipeTable As String = CurrentSystemInformation.dsRecipe.Tables("RECIPE").Select("Name='" & sRecipeCode & "'")(0)("SourceTable")
        ' The output mapping's Table is stored with the mapping as its output table.
        Dim sOutputTable As String = CurrentSystemInformation.dsOutput.Tables("OUTPUTMAPPING").Select("Name='" & sSelectedOutput & "'")(0)("Table")

        ' OrElse short-circuits, so the question is asked only when an overlap is found. Any
        ' answer other than No adds the mapping.
        If MappingIsOverlapped(sRecipeTable, sOutputTable, txtOutputField.Text, txtMaxRecipeField.Text, txtMinRecipeField.Text) = False OrElse MsgBox("There are possible overlaps with this mapping, would you still like to add it?", vbQuestion + vbYesNo, "Mapping Overlap") <> vbNo Then
            ' Arguments in constructor order: type, max field, min field, recipe table, output
            ' field, output table. In TARGET mode the Min text box is disabled, but its current
            ' text is still passed.
            Dim myMapping As New RecipeToOutputField(If(radRange.Checked, "RANGE", "TARGET"), txtMaxRecipeField.Text, txtMinRecipeField.Text, sRecipeTable, txtOutputField.Text, sOutputTable)
            myMappingSystem.Fields.Add(myMapping)

            ' The new row uses the same columns and Tag as the rows built in FillRelations.
            Dim myLVI As New ListViewItem()
            myLVI.Tag = myMapping

            myLVI.Text = myMapping.MaxRecipeField
            myLVI.SubItems.Add(myMapping.MinRecipeField)
            myLVI.SubItems.Add(myMapping.OutputField)
            lvRelationships.Items.Add(myLVI)
        End If
    End Sub

    ''' <summary>
    ''' Reports an overlap when any stored mapping, in every station's system and not only the
    ''' current one, shares the output field or the max recipe field. The min field is compared only
    ''' against existing RANGE mappings. For example, an existing RANGE entry with Min "A" overlaps
    ''' a new entry with Min "A", while a TARGET entry with Min "A" does not.
    ''' </summary>
    Private Function MappingIsOverlapped(ByVal sRecipeTable As String, ByVal sOutputTable As String, ByVal sOutputField As String, ByVal sMaxRecipe As String, ByVal sMinRecipe As String) As Boolean

        For Each myOtherSystem As RecipeToOutputMappingSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems
            For Each myMap As RecipeToOutputField In myOtherSystem.Fields
                ' Any matching output field or max field counts, whatever the type of the existing
                ' mapping.
                If myMap.OutputField = sOutputField OrElse myMap.MaxRecipeField = sMaxRecipe Then
                    Return True
                ElseIf myMap.Type = "RANGE" Then
                    If myMap.MinRecipeField = sMinRecipe Then Return True
                End If
            Next
        Next

        ' Reached only when no stored mapping in any system matched.
        Return False
    End Function

    ''' <summary>
    ''' Needs one selected relationship and one selected output field. It updates both the stored
    ''' object and the Output column, which is sub-item 2 after Max and Min.
    ''' </summary>
    Private Sub mnuUpdateOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdateOutput.Click
        If lvRelationships.SelectedItems.Count = 1 AndAlso lstOutput.SelectedItems.Count = 1 Then
            Dim myMapping As RecipeToOutputField = CType(lvRelationships.SelectedItems(0).Tag, RecipeToOutputField)
            myMapping.OutputField = CType(lstOutput.SelectedItem, BeltadorData.Field).Name
            lvRelationships.SelectedItems(0).SubItems(2).Text = CType(lstOutput.SelectedItem, BeltadorData.Field).Name
        End If
    End Sub

    ''' <summary>
    ''' Sets the selected relationship's Max field to the selected recipe field's Source. It needs
    ''' one item selected in each list.
    ''' </summary>
    Private Sub mnuUpdateRecipeField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdateRecipeField.Click
        If lvRelationships.SelectedItems.Count = 1 AndAlso lstRecipe.SelectedItems.Count = 1 Then
            Dim myMapping As RecipeToOutputField = CType(lvRelationships.SelectedItems(0).Tag, RecipeToOutputField)
            myMapping.MaxRecipeField = CType(CType(lstRecipe.SelectedItems(0), ListViewItem).Tag, DataRow)("Source")
        End If
    End Sub

    ''' <summary>
    ''' Sets the Min field from the selected recipe field's Source. It is enabled only for
    ''' non-TARGET relationships.
    ''' </summary>
    Private Sub mnuUpdateMinRecipeField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdateMinRecipeField.Click
        If lvRelationships.SelectedItems.Count = 1 AndAlso lstRecipe.SelectedItems.Count = 1 Then
            Dim myMapping As RecipeToOutputField = CType(lvRelationships.SelectedItems(0).Tag, RecipeToOutputField)
            myMapping.MinRecipeField = CType(CType(lstRecipe.SelectedItems(0), ListViewItem).Tag, DataRow)("Source")
        End If
    End Sub

    ''' <summary>
    ''' Removes every selected relationship from the station's mapping system and from the list.
    ''' </summary>
    Private Sub mnuDeleteMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteMapping.Click
        If lvRelationships.SelectedItems.Count > 0 Then
            ' Walks backwards so that RemoveAt does not shift items not yet visited. For example,
            ' with items 1 and 2 selected, removing 2 first leaves item 1 still at index 1.
            For indx As Integer = lvRelationships.Items.Count - 1 To 0 Step -1
                If lvRelationships.Items(indx).Selected Then
                    Dim myMapping As RecipeToOutputField = lvRelationships.Items(indx).Tag
                    ' The mapping system is found through the selected station's GUID. The
                    ' relationship rows were listed from that same system.
                    Dim mySelectedSystem As BeltadorSystem = lvStations.SelectedItems(0).Tag
                    BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.RecipeToOutputSystems.Item(mySelectedSystem.GUID).Fields.Remove(myMapping)
                    lvRelationships.Items.RemoveAt(indx)
                End If
            Next
        End If
    End Sub
End Class
