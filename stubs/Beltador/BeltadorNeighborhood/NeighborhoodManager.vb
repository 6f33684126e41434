' Stand-in for the maker's BeltadorNeighborhood library, which can't be had.
Imports System.Xml.Linq
Imports BeltadorEngine3

Namespace BeltadorNeighborhood

    Public Module BeltadorNeighborhood
        Private instance As NeighborhoodManager

        ''' <summary>The one neighbourhood of the program, read from its data folder the first time it is asked for.</summary>
        Public Function GetInstance() As NeighborhoodManager
            If instance Is Nothing Then instance = New NeighborhoodManager(AppDomain.CurrentDomain.BaseDirectory & "Files\")
            Return instance
        End Function
    End Module

    ''' <summary>The dashboard's systems, groups, processes, mappings and settings, kept as XML files in BasePath.</summary>
    Public Class NeighborhoodManager
        Private Const SYSTEM_FILE = "System.xml"
        Private Const GROUP_FILE = "SystemGroups.xml"
        Private Const ENVIRONMENT_FILE = "Environment.xml"
        Private Const DEFAULT_ENVIRONMENT_FILE = "DashboardEnvironment.xml"
        Private Const LINE_FILE = "Lines.xml"
        Private Const PROCESS_FILE = "Process.xml"
        Private Const MAPPING_FILE = "RecipeToOutputMappings.xml"
        Private Const RECIPE_GROUP_FILE = "RecipeGroups.xml"

        Public ReadOnly Property BasePath As String
        Public ReadOnly Property Systems As NotifiableCollection(Of BeltadorSystem)
        Public ReadOnly Property SystemGroups As NotifiableCollection(Of BeltadorSystemGroup)
        Public ReadOnly Property EnvironmentItems As NotifiableCollection(Of BeltadorEnvironmentItem)
        Public ReadOnly Property Processes As NotifiableCollection(Of Process)
        Public ReadOnly Property RecipeToOutputSystems As NotifiableCollection(Of RecipeToOutputMappingSystem)
        Public ReadOnly Property RecipeGroups As NotifiableCollection(Of RecipeGroup)
        Public ReadOnly Property Lines As NotifiableCollection(Of Line)

        Friend Sub New(path As String)
            Load(path)
        End Sub

        ''' <summary>Reads the neighbourhood again from another data folder.</summary>
        Public Sub ReloadNeighborhood(path As String)
            Load(path)
        End Sub

        Private Sub Load(path As String)
            If Not path.EndsWith("\") AndAlso Not path.EndsWith("/") Then path &= "\"
            _BasePath = path
            Directory.CreateDirectory(path)
            If _Systems IsNot Nothing Then
                For Each s In _Systems
                    s.StopWatching()
                Next
            End If
            _Systems = LoadSystems()
            AddHandler _Systems.CollectionChanged, Sub()
                                                       WriteSystemXml()
                                                       LeaveGroups()
                                                   End Sub
            _SystemGroups = LoadItems(GROUP_FILE, "GROUP", AddressOf GroupOf)
            SystemGroups.OnAnyChange(AddressOf WriteGroupXml)
            _EnvironmentItems = LoadEnvironment()
            _Lines = LoadItems(LINE_FILE, "LINE", AddressOf LineOf)
            Lines.OnAnyChange(AddressOf WriteLineXml)
            _Processes = LoadItems(PROCESS_FILE, "PROCESS", AddressOf ProcessOf)
            _RecipeToOutputSystems = LoadItems(MAPPING_FILE, "SYSTEM", AddressOf MappingOf)
            RecipeToOutputSystems.OnAnyChange(AddressOf WriteMappingXml)
            _RecipeGroups = LoadItems(RECIPE_GROUP_FILE, "GROUP", AddressOf RecipeGroupOf)
            RecipeGroups.OnAnyChange(AddressOf WriteRecipeGroupXml)
            ' Unit Trace reads the processes and mappings files itself, so they are there from the start.
            If Not File.Exists(BasePath & PROCESS_FILE) Then WriteProcessXml()
            If Not File.Exists(BasePath & MAPPING_FILE) Then WriteMappingXml()
        End Sub

        ''' <summary>The items made from each element of that name in a file of the data folder; none when there is no file.</summary>
        Private Function LoadItems(Of T)(file As String, element As String, make As Func(Of XElement, T)) As NotifiableCollection(Of T)
            Dim result As New NotifiableCollection(Of T)
            If Not IO.File.Exists(BasePath & file) Then Return result
            For Each e In XDocument.Load(BasePath & file).Root.Elements(element)
                result.Add(make(e))
            Next
            Return result
        End Function

        Private Shared Function ProcessOf(p As XElement) As Process
            Dim process As New Process(p.Element("NAME").Value, CInt(p.Element("POSITION").Value))
            If p.Element("GUID") IsNot Nothing Then process.GUID = p.Element("GUID").Value
            For Each ps In p.Elements("SYSTEM")
                process.ProcessSystems.Add(New ProcessSystem(ps.Element("RECIPETABLE").Value, ps.Element("RECIPEMODELFIELD").Value, ps.Element("OUTPUTTABLE").Value, ps.Element("GUID").Value))
            Next
            Return process
        End Function

        ''' <summary>Writes the processes and their member systems to Process.xml.</summary>
        Public Sub WriteProcessXml()
            Dim root As New XElement("PROCESSSYSTEMS", Processes.Select(Function(p) New XElement("PROCESS", New XElement("NAME", p.Name), New XElement("POSITION", p.Position), New XElement("GUID", p.GUID),
                p.ProcessSystems.Select(Function(ps) New XElement("SYSTEM", New XElement("GUID", ps.GUID), New XElement("RECIPETABLE", ps.RecipeTable),
                    New XElement("RECIPEMODELFIELD", ps.RecipeModelField), New XElement("OUTPUTTABLE", ps.OutputTable))))))
            root.Save(BasePath & PROCESS_FILE)
        End Sub

        Private Shared Function MappingOf(s As XElement) As RecipeToOutputMappingSystem
            Dim mapping As New RecipeToOutputMappingSystem(s.Element("GUID").Value)
            For Each f In s.Elements("FIELD")
                mapping.Fields.Add(New RecipeToOutputField(f.Element("TYPE").Value, f.Element("MAXRECIPE").Value, If(f.Element("MINRECIPE")?.Value, ""),
                    f.Element("RECIPETABLE").Value, f.Element("OUTPUT").Value, f.Element("OUTPUTTABLE").Value))
            Next
            Return mapping
        End Function

        ''' <summary>Writes the recipe-to-output mappings to RecipeToOutputMappings.xml.</summary>
        Private Sub WriteMappingXml()
            Dim root As New XElement("RECIPETOPUTPUTMAPPINGS", RecipeToOutputSystems.Select(Function(s) New XElement("SYSTEM", New XElement("GUID", s.SystemGUID),
                s.Fields.Select(Function(f) New XElement("FIELD", New XElement("TYPE", f.Type), New XElement("MAXRECIPE", f.MaxRecipeField), New XElement("MINRECIPE", f.MinRecipeField),
                    New XElement("RECIPETABLE", f.RecipeTable), New XElement("OUTPUT", f.OutputField), New XElement("OUTPUTTABLE", f.OutputTable))))))
            root.Save(BasePath & MAPPING_FILE)
        End Sub

        Private Shared Function RecipeGroupOf(g As XElement) As RecipeGroup
            Dim group As New RecipeGroup(g.Element("NAME").Value) With {.MasterSystem = g.Element("MASTER")?.Value}
            For Each m In g.Elements("MEMBER")
                group.Members.Add(New RecipeGroupMember(m.Element("SYSTEM").Value, m.Element("PROCESS").Value))
            Next
            Return group
        End Function

        ''' <summary>Writes the recipe groups, their masters and members to RecipeGroups.xml.</summary>
        Private Sub WriteRecipeGroupXml()
            Dim root As New XElement("RECIPEGROUPS", RecipeGroups.Select(Function(g) New XElement("GROUP", New XElement("NAME", g.Name), New XElement("MASTER", g.MasterSystem),
                g.Members.Select(Function(m) New XElement("MEMBER", New XElement("SYSTEM", m.SystemGUID), New XElement("PROCESS", m.ProcessGUID))))))
            root.Save(BasePath & RECIPE_GROUP_FILE)
        End Sub

        Private Shared Function LineOf(l As XElement) As Line
            Dim line As New Line(l.Element("NAME").Value)
            For Each sh In l.Elements("SHIFT")
                line.Shifts.Add(New Shift(sh.Element("NAME").Value, sh.Element("START").Value, sh.Element("END").Value))
            Next
            Return line
        End Function

        ''' <summary>Writes the lines and their shifts to Lines.xml.</summary>
        Private Sub WriteLineXml()
            Dim root As New XElement("LINES", Lines.Select(Function(l) New XElement("LINE", New XElement("NAME", l.Name),
                l.Shifts.Select(Function(sh) New XElement("SHIFT", New XElement("NAME", sh.Name), New XElement("START", sh.StartTime), New XElement("END", sh.EndTime))))))
            root.Save(BasePath & LINE_FILE)
        End Sub

        Friend Shared Function NewSystemTable() As DataTable
            Dim ds As New DataSet("SYSTEMS")
            Dim t = ds.Tables.Add("SYSTEM")
            For Each c In {"Display", "GUID", "SIQSerial", "HostName", "IP", "ListenPort", "SystemType", "Line"}
                t.Columns.Add(c)
            Next
            t.Columns.Add("Generation", GetType(Integer))
            Return t
        End Function

        Private Function LoadSystems() As NotifiableCollection(Of BeltadorSystem)
            Dim result As New NotifiableCollection(Of BeltadorSystem)
            If Not File.Exists(BasePath & SYSTEM_FILE) Then Return result
            Dim ds As New DataSet
            ds.ReadXml(BasePath & SYSTEM_FILE)
            If Not ds.Tables.Contains("SYSTEM") Then Return result
            For Each row As DataRow In ds.Tables("SYSTEM").Rows
                If row.Table.Columns.Contains("Generation") AndAlso Not IsDBNull(row("Generation")) AndAlso CInt(row("Generation")) = 2 Then
                    result.Add(New BeltadorSystem_Legacy_2_5(row))
                Else
                    Dim sys As New BeltadorSystem(row, False)
                    sys.StartWatching()
                    result.Add(sys)
                End If
            Next
            Return result
        End Function

        ''' <summary>Makes a system part of the neighbourhood: it takes the place of the system with its GUID, in the
        ''' systems and the groups, or else is added. System.xml and the groups follow.</summary>
        Friend Sub Join(sys As BeltadorSystem)
            Dim old = Systems(sys.GUID)
            If old Is sys Then Return
            If old Is Nothing Then
                Systems.Add(sys)
                Return
            End If
            old.StopWatching()
            For Each grp In SystemGroups.Where(Function(g) g.Systems.Contains(old))
                grp.Systems(grp.Systems.IndexOf(old)) = sys
            Next
            Systems(Systems.IndexOf(old)) = sys
        End Sub

        ''' <summary>Takes the systems the neighbourhood no longer has out of every group, so SystemGroups.xml follows.</summary>
        Private Sub LeaveGroups()
            For Each grp In SystemGroups
                For Each gone In grp.Systems.Where(Function(s) Not Systems.Contains(s)).ToList()
                    grp.Systems.Remove(gone)
                Next
            Next
        End Sub

        ''' <summary>Writes the systems, in their order, to System.xml.</summary>
        Public Sub WriteSystemXml()
            Dim t = NewSystemTable()
            For Each s In Systems
                t.Rows.Add(s.DataRow.ItemArray)
            Next
            t.DataSet.WriteXml(BasePath & SYSTEM_FILE)
        End Sub

        ''' <summary>A group of the systems the element names (by GUID) that the neighbourhood has.</summary>
        Private Function GroupOf(g As XElement) As BeltadorSystemGroup
            Dim grp As New BeltadorSystemGroup(g.Element("NAME").Value)
            For Each guid In g.Elements("SYSTEM")
                Dim sys = Systems(guid.Value)
                If sys IsNot Nothing Then grp.Systems.Add(sys)
            Next
            Return grp
        End Function

        ''' <summary>Writes the groups and the GUIDs of their members to SystemGroups.xml.</summary>
        Friend Sub WriteGroupXml()
            Dim root As New XElement("GROUPS")
            For Each grp In SystemGroups
                root.Add(New XElement("GROUP", New XElement("NAME", grp.GroupName), grp.Systems.Select(Function(s) New XElement("SYSTEM", s.GUID))))
            Next
            root.Save(BasePath & GROUP_FILE)
        End Sub

        Private Function LoadEnvironment() As NotifiableCollection(Of BeltadorEnvironmentItem)
            Dim result As New NotifiableCollection(Of BeltadorEnvironmentItem)
            For Each file In {AppDomain.CurrentDomain.BaseDirectory & DEFAULT_ENVIRONMENT_FILE, BasePath & ENVIRONMENT_FILE}
                If Not IO.File.Exists(file) Then Continue For
                For Each el In XDocument.Load(file).Root.Elements("ITEM")
                    Dim name = el.Element("Name").Value
                    Dim item = result(name)
                    If item Is Nothing Then
                        result.Add(New BeltadorEnvironmentItem(name, el.Element("Value").Value))
                    Else
                        item.Value = el.Element("Value").Value
                    End If
                Next
            Next
            For Each item In result
                AddHandler item.ValueChanged, AddressOf WriteEnvironmentXml
            Next
            Return result
        End Function

        ''' <summary>Keeps the environment items' values in Environment.xml.</summary>
        Private Sub WriteEnvironmentXml()
            Dim root As New XElement("ENVIRONMENT")
            For Each item In EnvironmentItems
                root.Add(New XElement("ITEM", New XElement("Name", item.Name), New XElement("Value", item.Value)))
            Next
            root.Save(BasePath & ENVIRONMENT_FILE)
        End Sub
    End Class

End Namespace
