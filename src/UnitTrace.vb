Imports BeltadorEngine3
Imports BeltadorEngine3.Global

Public Class UnitTrace

    Dim bProcessesAndStationsLoaded As Boolean = False

    Dim AllBeltadorStations As BeltadorNeighborhood.NotifiableCollection(Of BeltadorNeighborhood.BeltadorSystem) = New BeltadorNeighborhood.NotifiableCollection(Of BeltadorNeighborhood.BeltadorSystem)
    Dim AllBeltadorProcesses As BeltadorNeighborhood.NotifiableCollection(Of BeltadorNeighborhood.Process) = New BeltadorNeighborhood.NotifiableCollection(Of BeltadorNeighborhood.Process)

    ''' <summary>The load of the processes and stations, which a trace waits for.</summary>
    Private loading As Task

    ''' <summary>
    ''' The serial is read from the text box before the Await, so the trace uses the value typed at
    ''' the moment of the click. Awaiting the load task makes sure both collections are filled
    ''' before GetUnitHistory walks them. The continuation resumes on the UI thread, so
    ''' GetUnitHistory can update the controls.
    ''' </summary>
    Private Async Sub cmdTrace_Click(sender As Object, e As EventArgs) Handles cmdTrace.Click
        Dim sSerial As String = txtSerial.Text
        Await loading
        GetUnitHistory(sSerial)
    End Sub

    ''' <summary>
    ''' The station and process load runs on a worker thread so showing the form is not held up. The
    ''' resulting task is kept in loading so that a trace can wait for it.
    ''' </summary>
    Private Sub UnitTrace_Load(sender As Object, e As EventArgs) Handles Me.Load
        ''The process of displaying this form is to load Processess and Stations in a seperate Thread. 
        loading = Task.Run(Sub() Me.LoadProcessAndStationInformation())
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so it fills only the two collections and touches no controls. It
    ''' reads the process and recipe mapping XML files from the neighborhood base path, then copies
    ''' the online systems and every process from the neighborhood singleton into this form's
    ''' collections.
    ''' </summary>
    Private Sub LoadProcessAndStationInformation()
        ''Load Stations
        DashboardGlobal.LoadStations()
        ''Load Processess
        Dim dsProcessSchema As New DataSet
        dsProcessSchema.ReadXmlSchema(New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""PROCESSSYSTEMS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""PROCESS"">          <xs:complexType>            <xs:sequence>              <xs:element name=""NAME"" type=""xs:string"" />              <xs:element name=""POSITION"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""GUID"" type=""xs:string"" />              <xs:element name=""SYSTEM"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""GUID"" type=""xs:string"" />                    <xs:element name=""RECIPETABLE"" type=""xs:string"" />                    <xs:element name=""RECIPEMODELFIELD"" type=""xs:string"" />                    <xs:element name=""OUTPUTTABLE"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        ' The file path is built by plain concatenation, so BasePath must already end with a
        ' directory separator for Process.xml to be found.
        dsProcessSchema.ReadXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & "Process.xml")

        Dim dsRecipeDetailSchema As New DataSet
        dsRecipeDetailSchema.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""RECIPETOPUTPUTMAPPINGS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""SYSTEM"">          <xs:complexType>            <xs:sequence>              <xs:element name=""GUID"" type=""xs:string"" />              <xs:element name=""FIELD"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""TYPE"" type=""xs:string"" />                    <xs:element name=""MAXRECIPE"" type=""xs:string"" />                    <xs:element minOccurs=""0"" name=""MINRECIPE"" type=""xs:string"" />                    <xs:element name=""RECIPETABLE"" type=""xs:string"" />                    <xs:element name=""OUTPUT"" type=""xs:string"" />                    <xs:element name=""OUTPUTTABLE"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        ' Read against the recipe-to-output schema given just above, from the same base path as
        ' Process.xml.
        dsRecipeDetailSchema.ReadXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & "RecipeToOutputMappings.xml")

        ''First collect all Stations
        For Each DS As BeltadorNeighborhood.BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            ' Only online systems are kept. A process system whose station was offline at this
            ' point has no entry here, so later lookups by its GUID find nothing and the trace
            ' reports that station as giving no data.
            If DS.Online Then
                If AllBeltadorStations Is Nothing Then
                    AllBeltadorStations = New BeltadorNeighborhood.NotifiableCollection(Of BeltadorNeighborhood.BeltadorSystem)
                End If
                AllBeltadorStations.Add(DS)
            End If
        Next
        ''Load All Processes
        For Each DP As BeltadorNeighborhood.Process In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes
            If AllBeltadorProcesses Is Nothing Then
                AllBeltadorProcesses = New BeltadorNeighborhood.NotifiableCollection(Of BeltadorNeighborhood.Process)
            End If
            AllBeltadorProcesses.Add(DP)
        Next
        ''Processess and Stations have been loaded. 
    End Sub

    ''' <summary>
    ''' For each process and each of its systems, this builds a GetData request, reads the XML
    ''' response and, when the status is Completed, decodes the base64 DataSet payload. It
    ''' normalizes that payload to the station's current table layout and turns each row into a
    ''' UnitTraceObject. Stations that give no query, a non-completed status or an exception are
    ''' collected by display name and shown in the label. The results are then sorted newest first
    ''' and shown in the list view.
    ''' </summary>
    Private Sub GetUnitHistory(sSerial As String)

        ' Clears the rows of any earlier trace so that results from different serials are not
        ' mixed.
        lvResults.Items.Clear()
        Dim aryUnitResults As New List(Of UnitTraceObject)
        Dim aryDisplay As New List(Of String)
        For Each DP As BeltadorNeighborhood.Process In AllBeltadorProcesses
            For Each DPS As BeltadorNeighborhood.ProcessSystem In DP.ProcessSystems

                Dim s As String = GenerateQuery(DP, DPS, sSerial)
                ' GenerateQuery returns an empty string when the station is missing or lacks the
                ' output table. Such a system is listed as having no data instead of being
                ' queried.
                If s = "" Then
                    ''It is possible that the Station went offline and never came back, 
                    ''That would mean that the data is still in our mappings, but the Station data was removed.
                    If AllBeltadorStations.Item(DPS.GUID) Is Nothing Then
                        aryDisplay.Add(DPS.GUID & " does not exist, it was probably offline at initilization.")
                    Else
                        aryDisplay.Add(AllBeltadorStations.Item(DPS.GUID).Display)
                    End If
                    Continue For
                End If

                Dim dsResponseSchema As New DataSet
                dsResponseSchema.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))

                Try
                    ' DataSet.ReadXml with a string argument treats it as a URL, so this line
                    ' performs the HTTP GetData request. A network, parse or schema error, or a
                    ' response with no Response row, lands in the Catch below.
                    dsResponseSchema.ReadXml(s)
                    ' Only a status equal to ResponseCodes.Completed is decoded. Any other status
                    ' lists the station as giving no data.
                    If dsResponseSchema.Tables(0).Rows(0).Item("ResponseStatus") = BeltadorNeighborhood.ResponseCodes.Completed Then
                        Dim dsObject As New DataSet
                        Dim sObjectData As String = CType(dsResponseSchema.Tables(0).Rows(0).Item("ObjectData"), String)
                        ' The ObjectCompressed flag chooses the decoder for the base64 payload.
                        ' Both paths expect a serialized DataSet whose first table holds the rows.
                        If CType(dsResponseSchema.Tables(0).Rows(0).Item("ObjectCompressed"), Boolean) Then
                            dsObject = CType(Functions.DeserializeCompressedObjectFromBase64(sObjectData), DataSet)
                        Else
                            dsObject = CType(Functions.DeserializeFromBase64(sObjectData), DataSet)
                        End If

                        ' The station's current table definition is used to normalize the returned
                        ' table. The loop below therefore reads the SerialNumber, RunDate and
                        ' CompletionCode columns by those names from the normalized table.
                        Dim DT As BeltadorData.Table = AllBeltadorStations(DPS.GUID).Tables(DPS.OutputTable)
                        ''Parse into the current Table structure
                        Dim dt2 As DataTable = BeltadorData.BeltadorSPC.Normalization.GetNormalizedDataTable(DT, dsObject.Tables(0))
                        For Each DR As DataRow In dt2.Rows
                            Dim SerialNumber As String = CStr(DR.Item("SerialNumber"))
                            Dim RunDate As DateTime = CDate(DR("RunDate"))
                            Dim CompletionCode As Integer = CInt(DR.Item("CompletionCode"))
                            Dim SystemDisplay As String = AllBeltadorStations.Item(DPS.GUID).Display
                            ' The station GUID and table name are stored with each result so the
                            ' detailed record menu can reopen the same table on the same station.
                            aryUnitResults.Add(New UnitTraceObject(DPS.GUID, SerialNumber, RunDate, DT.Name, CompletionCode, SystemDisplay, DP.Name))
                        Next
                    Else
                        aryDisplay.Add(AllBeltadorStations.Item(DPS.GUID).Display)
                    End If
                Catch ex As Exception
                    ' A station whose request or decoding throws is reported in the same way as
                    ' one with no query. The trace then moves on to the next process system.
                    aryDisplay.Add(AllBeltadorStations.Item(DPS.GUID).Display)
                    Continue For
                End Try

            Next
        Next

        ' The failing stations are joined with commas. For example, a list of A and B gives "No
        ' data from Systems: A, B".
        If aryDisplay.Count > 0 Then
            lblResults.Text = "No data from Systems: "
            For i As Integer = 0 To aryDisplay.Count - 1
                lblResults.Text += aryDisplay(i)
                If i <> aryDisplay.Count - 1 Then
                    lblResults.Text += ", "
                End If
            Next
        End If

        ''Sort Unit Results based on Date..
        aryUnitResults.Sort(Function(x As UnitTraceObject, y As UnitTraceObject) y.RunDate.CompareTo(x.RunDate))

        For Each UT As UnitTraceObject In aryUnitResults
            ' Columns are, in order, the run date text, process name, station display and the Pass
            ' or Fail verdict.
            Dim LVI As ListViewItem = lvResults.Items.Add(UT.RunDate.ToString)
            LVI.SubItems.Add(UT.ProcessName)
            LVI.SubItems.Add(UT.StationDisplay)
            ' A completion code of exactly 1 counts as Pass. Every other value, including 0 or a
            ' negative number, is shown as Fail.
            If UT.CompletionCode = 1 Then
                LVI.SubItems.Add("Pass")
            Else
                LVI.SubItems.Add("Fail")
            End If
            ' The Tag keeps the whole result object, which is where the detailed record handler
            ' gets the station GUID, table, serial and run date.
            LVI.Tag = UT

            ' Failed runs get a violet-red background so they stand out from passing rows.
            If UT.CompletionCode = 1 Then
                LVI.ForeColor = Color.Black
                LVI.BackColor = Color.White
            Else
                LVI.ForeColor = Color.LightYellow
                LVI.BackColor = Color.MediumVioletRed
            End If
        Next
    End Sub

    ''' <summary>
    ''' Holds one row of a unit's history. It carries both what the list view shows and the keys
    ''' needed to look the record up again.
    ''' </summary>
    Private Class UnitTraceObject
        Private sSystemGUID As String
        Private sSerialNumber As String
        Private dtRunDate As DateTime
        Private sTableName As String
        Private iCompletionCode As Integer
        Private sStationDisplay As String
        Private sProcessName As String

        ''' <summary>
        ''' Parameters arrive in the order GUID, serial, run date, table name, completion code,
        ''' station display and process name, which matches the call in GetUnitHistory.
        ''' </summary>
        Public Sub New(ByVal GUID As String, ByVal SN As String, ByVal RD As DateTime, ByVal TN As String, ByVal CC As Integer, ByVal SD As String, ByVal PN As String)
            sSystemGUID = GUID
            sSerialNumber = SN
            dtRunDate = RD
            sTableName = TN
            iCompletionCode = CC
            sStationDisplay = SD
            sProcessName = PN
        End Sub

        Public Property ProcessName As String
            Get
                Return sProcessName
            End Get
            Set(value As String)
                sProcessName = value
            End Set
        End Property

        Public Property StationDisplay As String
            Get
                Return sStationDisplay
            End Get
            Set(value As String)
                sStationDisplay = value
            End Set
        End Property

        Public Property CompletionCode As Integer
            Get
                Return iCompletionCode
            End Get
            Set(value As Integer)
                iCompletionCode = value
            End Set
        End Property

        Public Property TableName As String
            Get
                Return sTableName
            End Get
            Set(value As String)
                sTableName = value
            End Set
        End Property

        Public Property RunDate As DateTime
            Get
                Return dtRunDate
            End Get
            Set(value As DateTime)
                dtRunDate = value
            End Set
        End Property

        Public Property SerialNumber As String
            Get
                Return sSerialNumber
            End Get
            Set(value As String)
                sSerialNumber = value
            End Set
        End Property

        Public Property SystemGUID As String
            Get
                Return sSystemGUID
            End Get
            Set(value As String)
                sSystemGUID = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Builds the GetData request URL for a process system. It takes the host and listen port from
    ''' the station, names the output table, adds a base64-serialized criteria collection holding a
    ''' single serial-equals condition, and asks for sorting by the table's date field. It returns
    ''' an empty string when the station, its tables or the output table is absent, and
    ''' GetUnitHistory reads that as no data.
    ''' </summary>
    Private Function GenerateQuery(P As BeltadorNeighborhood.Process, PS As BeltadorNeighborhood.ProcessSystem, ByVal sSerial As String) As String
        ''Using a GUID, this routine builds the GetData query for the System and Table that match that GUID. 
        Dim System As BeltadorNeighborhood.BeltadorSystem = AllBeltadorStations(PS.GUID)
        Dim ret As String = ""

        ' OrElse short-circuits, so Tables is only read once System is known to exist, and the
        ' output table only once Tables exists.
        If System Is Nothing OrElse System.Tables Is Nothing OrElse System.Tables(PS.OutputTable) Is Nothing Then
            ret = ""
        Else
            ret = "http://" & System.HostToRead & ":" & System.ListenPort & "/GetData?Table=" & PS.OutputTable
            Dim crits As New BeltadorData.CriterionCollection
            ' The table's SerialField is a field name, so it is resolved here to the field object
            ' that the criterion needs.
            Dim SF As BeltadorData.Field = System.Tables(PS.OutputTable).Fields(System.Tables(PS.OutputTable).SerialField)
            crits.Add(New BeltadorData.Criterion(SF, BeltadorData.Criterion.CompareType.Equal, sSerial, Nothing))

            ret &= "&Criteria=" & Functions.SerializeToBase64(crits)
            ret &= "&SortField=" & System.Tables(PS.OutputTable).DateField
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Acts only when exactly one row is selected. It reopens that run's full record by matching
    ''' the serial exactly and the date field within one minute either side of the stored run date.
    ''' For example, a run at 10:30:00 is searched between 10:29:00 and 10:31:00.
    ''' </summary>
    Private Sub DetailedRecordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DetailedRecordToolStripMenuItem.Click
        If lvResults.SelectedItems.Count = 1 Then
            Dim UT As UnitTraceObject = CType(lvResults.SelectedItems(0).Tag, UnitTraceObject)
            Dim criteria As New BeltadorData.CriterionCollection
            ' The station is looked up by the GUID stored in the result, in the collection filled
            ' at load.
            Dim DS As BeltadorNeighborhood.BeltadorSystem = AllBeltadorStations(UT.SystemGUID)
            Dim DT As BeltadorData.Table = DS.Tables(UT.TableName)

            Dim SerialField As BeltadorData.Field = DT.Fields(DT.SerialField)
            Dim DateField As BeltadorData.Field = DT.Fields(DT.DateField)

            criteria.Add(New BeltadorData.Criterion(SerialField, BeltadorData.Criterion.CompareType.Equal, UT.SerialNumber, Nothing))
            criteria.Add(New BeltadorData.Criterion(DateField, BeltadorData.Criterion.CompareType.Between, UT.RunDate.AddMinutes(-1), UT.RunDate.AddMinutes(1)))
            Dim frmOutput As New BeltadorHybridUI.Output
            ' The output form shares this form's MDI parent, so it opens as a sibling window in
            ' the same container.
            frmOutput.MdiParent = Me.MdiParent
            frmOutput.DisplayForm(DS, UT.TableName, criteria)
        End If
    End Sub
End Class
