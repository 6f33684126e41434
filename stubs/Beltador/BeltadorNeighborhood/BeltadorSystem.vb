' Stand-in for the maker's BeltadorNeighborhood library, which can't be had.
Imports System.ComponentModel
Imports BeltadorEngine3
Imports BeltadorEngine3.BeltadorData

Namespace BeltadorNeighborhood

    Public Class OnlineStateChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Online As Boolean
        Public Sub New(online As Boolean)
            Me.Online = online
        End Sub
    End Class

    ''' <summary>One station ("system") of the dashboard. Made with watch = True it asks its station
    ''' in the background whether it answers, and raises OnlineStateChanged when that changes.</summary>
    Public Class BeltadorSystem
        Implements INotifyPropertyChanged, IKeyed

        Public Enum SystemGeneration
            Beltador_ThreeZero = 1
            Beltador_TwoFive = 2
            DataView = 3
        End Enum

        ''' <summary>A table's rows as cached from the station.</summary>
        Public Class CachedSystemDataTable
            Public ReadOnly Property DataSet As DataSet
            Public Sub New(ds As DataSet)
                DataSet = ds
            End Sub
            Public ReadOnly Property HasValidData As Boolean
                Get
                    Return DataSet IsNot Nothing AndAlso DataSet.Tables.Count > 0 AndAlso DataSet.Tables(0).Rows.Count > 0
                End Get
            End Property
        End Class

        ''' <summary>How often (milliseconds) the station is asked whether it answers.</summary>
        Public Shared WatchInterval As Integer = 2000

        Public Delegate Sub OnlineStateChangedHandler(sender As Object, e As OnlineStateChangedEventArgs)
        Private onlineHandlers As OnlineStateChangedHandler
        Private listenerAdded As Boolean

        ''' <summary>Raised when the station starts or stops answering; a handler added is also told the state at the next check.</summary>
        Public Custom Event OnlineStateChanged As OnlineStateChangedHandler
            AddHandler(value As OnlineStateChangedHandler)
                onlineHandlers = CType([Delegate].Combine(onlineHandlers, value), OnlineStateChangedHandler)
                listenerAdded = True
            End AddHandler
            RemoveHandler(value As OnlineStateChangedHandler)
                onlineHandlers = CType([Delegate].Remove(onlineHandlers, value), OnlineStateChangedHandler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As OnlineStateChangedEventArgs)
                onlineHandlers?.Invoke(sender, e)
            End RaiseEvent
        End Event
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Display As String = ""
        Public Property GUID As String = System.Guid.NewGuid.ToString
        Public Property SerialNumber As String = ""
        Public Property HostName As String = ""
        Public Property IP As String = ""
        Public Property ListenPort As String = ""
        Public Property SystemType As String = ""
        Public Property Line As String = ""
        Public Property Generation As SystemGeneration = SystemGeneration.Beltador_ThreeZero
        Public Property WorkingOffline As Boolean
        Public Property isCaching As Boolean
        Public Property FirstTimeCache As Boolean
        Public Property PercentCached As Integer
        Public ReadOnly Property AssemblyVersion As String
        Public ReadOnly Property Online As Boolean
        Public ReadOnly Property Tables As New TableCollection
        ''' <summary>Whether the station's tables are known and their data is in the cache (cached when AutoCacheData is set).</summary>
        Public ReadOnly Property TablesReady As Boolean
        Private _environmentItems As NotifiableCollection(Of BeltadorEnvironmentItem)

        Private watcher As Threading.Thread
        Private watching As Boolean

        Public Sub New()
        End Sub

        Public Sub New(row As DataRow, Optional watch As Boolean = True)
            Display = Field(row, "Display")
            GUID = Field(row, "GUID")
            If GUID = "" Then GUID = System.Guid.NewGuid.ToString
            SerialNumber = Field(row, "SIQSerial")
            HostName = Field(row, "HostName")
            IP = Field(row, "IP")
            ListenPort = Field(row, "ListenPort")
            SystemType = Field(row, "SystemType")
            Line = Field(row, "Line")
            Dim gen = Field(row, "Generation")
            If gen <> "" Then Generation = CType(CInt(gen), SystemGeneration)
            If watch Then
                StartWatching()
                BeltadorNeighborhood.GetInstance.Join(Me)
            End If
        End Sub

        Private Shared Function Field(row As DataRow, name As String) As String
            If row.Table.Columns.Contains(name) AndAlso Not IsDBNull(row(name)) Then Return CStr(row(name))
            Return ""
        End Function

        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return GUID
            End Get
        End Property

        Public ReadOnly Property Identity As String
            Get
                Return GUID
            End Get
        End Property

        ''' <summary>The address the station is reached at: its IP where one is set, else its host name.</summary>
        Public ReadOnly Property HostToRead As String
            Get
                Return If(String.IsNullOrWhiteSpace(IP), HostName, IP)
            End Get
        End Property

        ''' <summary>The system as a row of System.xml's SYSTEM table.</summary>
        Public ReadOnly Property DataRow As DataRow
            Get
                Dim row = NeighborhoodManager.NewSystemTable().NewRow
                row("Display") = Display
                row("GUID") = GUID
                row("SIQSerial") = SerialNumber
                row("HostName") = HostName
                row("IP") = IP
                row("ListenPort") = ListenPort
                row("SystemType") = SystemType
                row("Line") = Line
                row("Generation") = CInt(Generation)
                Return row
            End Get
        End Property

        ''' <summary>The folder the system's cached data is kept in.</summary>
        Friend ReadOnly Property CacheFolder As String
            Get
                Return BeltadorNeighborhood.GetInstance.BasePath & HostName & "_" & ListenPort & "\"
            End Get
        End Property

        ''' <summary>Starts asking the station every WatchInterval whether it answers, on a thread of its own (the thread pool is busy with the tiles' screens).</summary>
        Friend Sub StartWatching()
            If watching Then Return
            watching = True
            watcher = New Threading.Thread(Sub()
                                               While watching
                                                   CheckStation()
                                                   Threading.Thread.Sleep(WatchInterval)
                                               End While
                                           End Sub) With {.IsBackground = True, .Name = "Watch " & Display}
            watcher.Start()
        End Sub

        Friend Sub StopWatching()
            watching = False
        End Sub

        Private Sub CheckStation()
            Dim answers As Boolean = False
            Try
                Dim response = StationClient.Request(HostToRead, ListenPort, "/GETVERSION", 1500)
                If CInt(response("ResponseStatus")) = 1 Then
                    _AssemblyVersion = CStr(response("ObjectData"))
                    answers = True
                End If
            Catch ex As Exception
            End Try
            If answers AndAlso Tables.Count = 0 Then
                Try
                    LoadTables()
                    If CBool(BeltadorNeighborhood.GetInstance.EnvironmentItems("AutoCacheData")?.Value) Then
                        CacheOutputData()
                    ElseIf CachedTables.Length > 0 Then
                        SetTablesReady()
                    End If
                Catch ex As Exception
                End Try
            End If
            If answers <> _Online OrElse listenerAdded Then
                listenerAdded = False
                _Online = answers
                RaiseEvent OnlineStateChanged(Me, New OnlineStateChangedEventArgs(answers))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Online"))
            End If
        End Sub

        ''' <summary>The station's environment items, asked for the first time they are wanted (none while it does not answer).</summary>
        Public ReadOnly Property EnvironmentItems As NotifiableCollection(Of BeltadorEnvironmentItem)
            Get
                If _environmentItems IsNot Nothing Then Return _environmentItems
                Dim items As New NotifiableCollection(Of BeltadorEnvironmentItem)
                Try
                    For Each item In CType(StationClient.RequestObject(HostToRead, ListenPort, "/GETALLENVIRONMENTITEMS"), Dictionary(Of String, String))
                        items.Add(New BeltadorEnvironmentItem(item.Key, item.Value))
                    Next
                    _environmentItems = items
                Catch ex As Exception
                End Try
                Return items
            End Get
        End Property

        ''' <summary>The time the newest of the system's cached tables was written.</summary>
        Public Function GetLastCacheDateTime() As String
            Dim cached = CachedTables()
            If cached.Length = 0 Then Return "Never"
            Return cached.Max(Function(f) File.GetLastWriteTime(f)).ToString
        End Function

        ''' <summary>The files of the cache folder that hold a cached table (written with its schema by CacheOutputData), not the
        ''' files downloaded beside them.</summary>
        Friend Function CachedTables() As String()
            If Not Directory.Exists(CacheFolder) Then Return {}
            Return Directory.GetFiles(CacheFolder, "*.xml").Where(Function(f)
                                                                       Using reader = Xml.XmlReader.Create(f)
                                                                           reader.MoveToContent()
                                                                           reader.Read()
                                                                           Return reader.MoveToContent = Xml.XmlNodeType.Element AndAlso reader.LocalName = "schema"
                                                                       End Using
                                                                   End Function).ToArray
        End Function

        ''' <summary>The cached rows of a table, read from the cache folder.</summary>
        Public Function SystemData(tableName As String) As CachedSystemDataTable
            Dim ds As New DataSet
            Dim path = CacheFolder & tableName & ".xml"
            If File.Exists(path) Then ds.ReadXml(path)
            Return New CachedSystemDataTable(ds)
        End Function

        ''' <summary>A table's rows as the station sends them (its GetData as XML), typed as its fields say; Nothing when it refuses.</summary>
        Friend Function FetchTable(name As String) As DataSet
            Dim row = StationClient.Request(HostToRead, ListenPort, "/GetData?RETURNFORMAT=XML&TABLE=" & Uri.EscapeDataString(name))
            If CInt(row("ResponseStatus")) <> 1 Then Return Nothing
            Dim file = CType([Global].Functions.DeserializeCompressedObjectFromBase64(CStr(row("ObjectData"))), BeltaDorFile)
            Dim ds As New DataSet
            Dim definition = Tables(name)
            If definition IsNot Nothing Then
                Dim typed = ds.Tables.Add(definition.DatabaseName)
                For Each f In definition.Fields
                    typed.Columns.Add(f.Name, If(Type.GetType(f.DataType), GetType(String)))
                Next
            End If
            ds.ReadXml(New MemoryStream(file.FileBytes))
            Return ds
        End Function

        ''' <summary>Keeps the rows of each of the station's tables in the cache folder, for working offline.</summary>
        Public Sub CacheOutputData()
            FirstTimeCache = CachedTables.Length = 0
            isCaching = True
            PercentCached = 0
            Directory.CreateDirectory(CacheFolder)
            For i = 0 To Tables.Count - 1
                FetchTable(Tables(i).Name)?.WriteXml(CacheFolder & Tables(i).Name & ".xml", XmlWriteMode.WriteSchema)
                PercentCached = (i + 1) * 100 \ Tables.Count
            Next
            isCaching = False
            If Tables.Count > 0 Then SetTablesReady()
        End Sub

        ''' <summary>The tables are known and their data is in the cache.</summary>
        Private Sub SetTablesReady()
            _TablesReady = True
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TablesReady"))
        End Sub

        ''' <summary>Reads the station's table definitions (its Table.xml) into Tables.</summary>
        Private Sub LoadTables()
            Directory.CreateDirectory(CacheFolder)
            Dim definitions As New DataSet
            definitions.ReadBeltadorEngineXML("http://" & HostToRead & ":" & ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Table.xml")
            Dim text = Function(r As DataRow, c As String) If(r.Table.Columns.Contains(c) AndAlso Not IsDBNull(r(c)), CStr(r(c)), "")
            Dim loaded As New List(Of Table)
            For Each t As DataRow In definitions.Tables("Table").Rows
                Dim table As New Table With {.Name = text(t, "Name"), .DatabaseName = text(t, "DatabaseName"), .Display = text(t, "Display"),
                    .CodeField = text(t, "CodeField"), .SerialField = text(t, "SerialField"), .ModelField = text(t, "ModelField"), .DateField = text(t, "DateField")}
                If table.DatabaseName = "" Then table.DatabaseName = table.Name
                For Each f In t.GetChildRows("Table_Field")
                    table.Fields.Add(New Field(f))
                Next
                loaded.Add(table)
            Next
            Tables.AddRange(loaded)
        End Sub
    End Class

    ''' <summary>A Generation 2 (2.5) system: reached through its web page, not watched.</summary>
    Public Class BeltadorSystem_Legacy_2_5
        Inherits BeltadorSystem
        Public Sub New(row As DataRow)
            MyBase.New(row, False)
            Generation = SystemGeneration.Beltador_TwoFive
        End Sub
    End Class

    ''' <summary>A group of systems; a change of its name or members is told through Changed.</summary>
    Public Class BeltadorSystemGroup
        Implements IKeyed, IChanging
        Private _groupName As String
        Friend Event Changed() Implements IChanging.Changed
        Public Property GroupName As String
            Get
                Return _groupName
            End Get
            Set(value As String)
                _groupName = value
                RaiseEvent Changed()
            End Set
        End Property
        Public ReadOnly Property Systems As New NotifiableCollection(Of BeltadorSystem)
        Public Sub New(name As String)
            GroupName = name
            Systems.OnAnyChange(Sub() RaiseEvent Changed())
        End Sub
        Private ReadOnly Property Key As String Implements IKeyed.Key
            Get
                Return GroupName
            End Get
        End Property
        Public Function Contains(sys As BeltadorSystem) As Boolean
            Return Systems.Contains(sys)
        End Function
    End Class

End Namespace
