Imports System.Net
Imports BeltadorComponents
Imports BeltadorEngine3
Imports BeltadorNeighborhood
Imports BeltadorSecurity

''' <summary>
''' Shared helpers for the dashboard. They fetch remote files over HTTP and save them, prune old
''' files, point the security singleton at a station before a permission check, and load or create
''' the XML stores for stations, recipe-to-output mappings and processes under BasePath.
''' </summary>
Public Module DashboardGlobal
	''' <summary>
	''' Names of environment item keys. Of these, only the security timeout key is read in this
	''' module, by CheckSecurity through BeltadorNeighborhood.EnvironmentItems.
	''' </summary>
	Public Const ENVIRONMENT_ITEM_AUTOCACHE_NAME = "AutoCacheData"
	Public Const ENVIRONMENT_ITEM_ICON_SIZE_NAME = "SystemIconSize"
	Public Const ENVIRONMENT_ITEM_MONITOR_INCLUDES_GROUPS_NAME = "MonitorIncludesGroups"
	Public Const ENVIRONMENT_ITEM_MONITOR_INCLUDES_PROCESSES_NAME = "MonitorIncludesProcesses"
	Public Const ENVIRONMENT_ITEM_MONITOR_INCLUDES_STATIONS_NAME = "MonitorIncludesStations"
	Public Const ENVIRONMENT_ITEM_MONITOR_TIMEFRAME_NAME = "MonitorTimeFrame"
	Public Const ENVIRONMENT_ITEM_SECURITY_TIMEOUT_NAME = "SecurityTimeout"
	Public Const ENVIRONMENT_ITEM_SINGLE_INSTANCE = "SingleInstance"
	Public Const ENVIRONMENT_ITEM_SKIP_TIME_NAME = "UnitSkipTime"
	Public Const ENVIRONMENT_LIVE_FPS = "LiveFPS"
	Public Const ENVIRONMENT_IGNORE_VERSION = "IgnoreVersion"
    Public Const ENVIRONMENT_ITEM_CACHE_USE_SQLITE_NAME = "CacheUseSQLite"
    Public Const ENVIRONMENT_ITEM_CACHE_MONTHS_TO_KEEP_NAME = "CacheMonthsToKeep"

    ''' <summary>
    ''' Downloads a response envelope and returns the BeltaDorFile held in it. When no DataSet is
    ''' supplied, one is built from the inline schema so that ReadXml maps the Response element into
    ''' a table with typed columns.
    ''' </summary>
    Public Function FetchFile(sRetreivalCommand As String, Optional dsGetFile As DataSet = Nothing) As BeltaDorFile
        If dsGetFile Is Nothing Then
            dsGetFile = New DataSet
            dsGetFile.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        End If

        ' WebRequest.Create picks the protocol handler from the URI scheme, so sRetreivalCommand
        ' must be a complete absolute URI rather than a bare path.
        Dim wr As WebRequest = WebRequest.Create(sRetreivalCommand)
        wr.Timeout = 120000 'Get your file in 2 min or we give up

        ' The Using block disposes the response, and with it the stream, once ReadXml has loaded
        ' the envelope into the DataSet.
        Using response As WebResponse = wr.GetResponse
            Dim rdRemote As Xml.XmlReader
            rdRemote = Xml.XmlReader.Create(response.GetResponseStream)
            dsGetFile.ReadXml(rdRemote)
        End Using

        ' The first row of the first table carries the payload as a Base64 string, which is
        ' deserialized and cast to BeltaDorFile. "OBJECTDATA" still finds the schema's ObjectData
        ' column because DataSet column lookup falls back to a case-insensitive match. An empty
        ' response or a non-BeltaDorFile payload throws here.
        FetchFile = CType(Global.BeltadorEngine3.Global.Functions.DeserializeFromBase64(CType(dsGetFile.Tables(0).Rows(0).Item("OBJECTDATA"), String)), Global.BeltadorEngine3.BeltaDorFile)
    End Function
    ''' <summary>
    ''' Wraps the synchronous fetch-and-save in Task.Run so callers can await it off the UI thread.
    ''' The result is True whenever the work finishes, and any exception from the download or save
    ''' surfaces as a faulted task instead of False.
    ''' </summary>
    Public Function FetchAndSaveFileAsync(sRetreivalCommand As String, sLocalSavePath As String, Optional dsGetFile As DataSet = Nothing) As Task(Of Boolean)
        Return Task.Run(Function()
                            FetchAndSaveFile(sRetreivalCommand, sLocalSavePath, dsGetFile)
                            Return True
                        End Function)
    End Function
    ''' <summary>
    ''' Fetch and save run in sequence, so nothing is written if the download or deserialization
    ''' throws.
    ''' </summary>
    Public Sub FetchAndSaveFile(sRetreivalCommand As String, sLocalSavePath As String, Optional dsGetFile As DataSet = Nothing)
        Dim myFile As BeltaDorFile = FetchFile(sRetreivalCommand, dsGetFile)
        SaveFile(sLocalSavePath, myFile)
    End Sub
    Public Sub SaveFile(sLocalSavePath As String, dsFile As BeltaDorFile)
        ' The file name is appended by plain string concatenation, so sLocalSavePath must end with
        ' a path separator. For example, "C:\Cache\" with Name "a.bdf" gives "C:\Cache\a.bdf", but
        ' "C:\Cache" would give "C:\Cachea.bdf".
        dsFile.Save(sLocalSavePath + dsFile.Name)
    End Sub
	''' <summary>
	''' Deletes files in the top level of path whose last write is at least dayLimit days before
	''' now. Subfolders are not visited, because GetFiles is called without search options.
	''' </summary>
	Public Sub CleanOldFiles(path As String, dayLimit As Integer)
		Dim myFolder As IO.DirectoryInfo = New IO.DirectoryInfo(path)
		For Each myFile As IO.FileInfo In myFolder.GetFiles
			' With a dayLimit of 0, every file whose last write time is not later than now is
			' deleted.
			If DateDiff(DateInterval.Day, myFile.LastWriteTime, Now) >= dayLimit Then IO.File.Delete(myFile.FullName)
		Next
	End Sub
    ''' <summary>
    ''' Points the shared SecurityManager at the given station and then asks LoginScreen whether the
    ''' user holds sPermission. The permission result is passed straight back to the caller.
    ''' </summary>
    Public Async Function CheckSecurity(mySystem As BeltadorSystem, sPermission As String, frmUI As Form) As Task(Of Boolean)
        Dim bReturn As Boolean = False
        ' The singleton is reconfigured only when host, port or mode differ from the station.
        ' Repeated checks against the same station therefore keep the existing remote session
        ' instead of resetting it.
        If SecurityManager.getInstance.RemoteHost <> mySystem.HostToRead OrElse SecurityManager.getInstance.RemotePort <> mySystem.ListenPort OrElse SecurityManager.getInstance.Mode <> SecurityManager.Location_Mode.Remote Then
            SecurityManager.getInstance.Mode = SecurityManager.Location_Mode.Remote
            SecurityManager.getInstance.RemoteHost = mySystem.HostToRead
            SecurityManager.getInstance.RemotePort = CInt(mySystem.ListenPort)
            ' ResetForRemote runs after host and port are set, so the reset uses the new target.
            SecurityManager.getInstance.ResetForRemote()
            ' The logout time comes from the SecurityTimeout environment item. CInt throws if that
            ' item's value is not numeric.
            SecurityManager.getInstance.LogoutTime = CInt(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems(ENVIRONMENT_ITEM_SECURITY_TIMEOUT_NAME).Value)
        Else
            Console.WriteLine("This is wrong...")
        End If
        If Await LoginScreen.HasPermissions(sPermission, frmUI) Then bReturn = True
        Return bReturn
    End Function
    ''' <summary>
    ''' Builds the station list from System.xml. The Generation column chooses the wrapper type, and
    ''' the station folders are checked afterwards.
    ''' </summary>
    Public Function GetStationCollection() As NotifiableCollection(Of BeltadorSystem)
        Dim dsSystem As DataSet = LoadStations()
        Dim retVal = New NotifiableCollection(Of BeltadorSystem)
        For Each dr As DataRow In dsSystem.Tables("SYSTEM").Rows
            ' A missing column or a null Generation falls through to the Generation 1 path. Any
            ' other number, such as 3, matches no Case and the row is skipped, so no station
            ' object is created for it.
            If dr.Table.Columns.Contains("Generation") AndAlso Not IsDBNull(dr("Generation")) Then
                Select Case dr("Generation")
                    Case 1
                        retVal.Add(New BeltadorSystem(dr, True)) 'This is for version 3.0 Software and hardware
                    Case 2
                        retVal.Add(New BeltadorSystem_Legacy_2_5(dr)) 'Put in here so that the code doesn't explode, but there's no place to push new commands via the object
                End Select
            Else
                retVal.Add(New BeltadorSystem(dr, True))
            End If
        Next
        ' Folders are created for the stations in BeltadorNeighborhood.Systems, not for retVal.
        ' The folders therefore follow the neighborhood's current list.
        VerifyStationFolders()
        Return retVal
    End Function
    ''' <summary>
    ''' Loads System.xml under BasePath using the inline schema. If the file is absent, it writes an
    ''' empty document with that schema's root, so the next call finds the file and reads it.
    ''' </summary>
    Public Function LoadStations() As DataSet
        Dim retVal As New DataSet
        ' In the schema, Generation defaults to 1, and GUID and Line are the only optional
        ' elements of a SYSTEM entry.
        retVal.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""SYSTEMS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""SYSTEM"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Display"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""GUID"" type=""xs:string"" />              <xs:element name=""SIQSerial"" type=""xs:string"" />              <xs:element name=""HostName"" type=""xs:string"" />              <xs:element name=""IP"" type=""xs:string"" />              <xs:element name=""ListenPort"" type=""xs:string"" />              <xs:element name=""SystemType"" type=""xs:string"" />              <xs:element minOccurs=""0"" name=""Line"" type=""xs:string"" />              <xs:element name=""Generation"" type=""xs:int"" default=""1"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        If IO.File.Exists(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "System.xml") Then
            retVal.ReadXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "System.xml")
        Else
            retVal.WriteXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "System.xml")
        End If
        Return retVal
    End Function
    Private Sub VerifyStationFolders()
        For Each ds As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
            ' Each folder name is the host name and the listen port joined by an underscore. For
            ' example, host "press1" on port "5000" gives BasePath + "press1_5000\".
            Dim sFolder As String = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + ds.HostName + "_" + ds.ListenPort + "\"
            If Not IO.Directory.Exists(sFolder) Then IO.Directory.CreateDirectory(sFolder)
        Next
    End Sub
	''' <summary>
	''' Follows the same load-or-create pattern as LoadStations for RecipeToOutputMappings.xml. Each
	''' SYSTEM holds a GUID and FIELD entries that map a recipe table and its range to an output
	''' table, and MINRECIPE is the only optional field.
	''' </summary>
	Public Function LoadRecipeToOutputRelations() As DataSet
		Dim retVal As New DataSet
		retVal.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""RECIPETOPUTPUTMAPPINGS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""SYSTEM"">          <xs:complexType>            <xs:sequence>              <xs:element name=""GUID"" type=""xs:string"" />              <xs:element name=""FIELD"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""TYPE"" type=""xs:string"" />                    <xs:element name=""MAXRECIPE"" type=""xs:string"" />                    <xs:element minOccurs=""0"" name=""MINRECIPE"" type=""xs:string"" />                    <xs:element name=""RECIPETABLE"" type=""xs:string"" />                    <xs:element name=""OUTPUT"" type=""xs:string"" />                    <xs:element name=""OUTPUTTABLE"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
		If IO.File.Exists(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "RecipeToOutputMappings.xml") Then
			retVal.ReadXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "RecipeToOutputMappings.xml")
		Else
			retVal.WriteXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "RecipeToOutputMappings.xml")
		End If
		Return retVal
	End Function
	''' <summary>
	''' Loads Process.xml, where each PROCESS has a name, position, optional GUID and one nested
	''' SYSTEM mapping. Any process read without a GUID is given one.
	''' </summary>
	Public Function LoadProcesses() As DataSet
		Dim retVal As New DataSet
		retVal.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""PROCESSSYSTEMS"">    <xs:complexType>      <xs:sequence>        <xs:element name=""PROCESS"">          <xs:complexType>            <xs:sequence>              <xs:element name=""NAME"" type=""xs:string"" />              <xs:element name=""POSITION"" type=""xs:int"" />              <xs:element minOccurs=""0"" name=""GUID"" type=""xs:string"" />              <xs:element name=""SYSTEM"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""GUID"" type=""xs:string"" />                    <xs:element name=""RECIPETABLE"" type=""xs:string"" />                    <xs:element name=""RECIPEMODELFIELD"" type=""xs:string"" />                    <xs:element name=""OUTPUTTABLE"" type=""xs:string"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
		If IO.File.Exists(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "Process.xml") Then
			retVal.ReadXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "Process.xml")
            For Each dr As DataRow In retVal.Tables("PROCESS").Rows
                ' OrElse short-circuits, so the comparison with "" runs only on non-null values.
                ' An empty string is treated the same as a missing GUID.
                If dr("GUID") Is DBNull.Value OrElse dr("GUID") = "" Then
                    dr("GUID") = System.Guid.NewGuid.ToString
                    ' The file is rewritten right after each new GUID is assigned. The GUIDs
                    ' therefore persist, and later loads return the same identifiers instead of
                    ' generating fresh ones.
                    retVal.WriteXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "Process.xml")
                End If
            Next
		Else
			' A new empty file is created when none exists, as in the other loaders.
			retVal.WriteXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath + "Process.xml")
		End If
		Return retVal
	End Function
End Module
