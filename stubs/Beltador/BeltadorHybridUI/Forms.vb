' Stand-in for the maker's BeltadorHybridUI library, which can't be had: the forms DorviRio opens,
' each showing what it is handed; the recipe, environment and reprint forms send the user's changes to the station.
Imports BeltadorNeighborhood
Imports BeltadorEngine3
Imports BeltadorEngine3.FormView

Namespace BeltadorHybridUI

    ''' <summary>Edits a system's fields. OK writes them to the system and keeps them in System.xml (a system new to the
    ''' neighbourhood joins it); Cancel sets its Display to "Nothing", which the callers read as cancelled.</summary>
    Public Class SystemForm
        Inherits Form
        Private ReadOnly grid As New PropertyGrid With {.Dock = DockStyle.Fill, .Name = "grid", .ToolbarVisible = False, .HelpVisible = False}
        Private ReadOnly fields As New SystemFields

        Public Sub New()
            Text = "System Details"
            Size = New Size(420, 360)
            StartPosition = FormStartPosition.CenterParent
            Dim ok As New Button With {.Text = "OK", .Name = "ok", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Dim cancel As New Button With {.Text = "Cancel", .Name = "cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
            Controls.AddRange({grid, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        Public Sub DisplayDialog(sys As BeltadorSystem)
            fields.Read(sys)
            grid.SelectedObject = fields
            If ShowDialog() = DialogResult.OK Then
                fields.Write(sys)
                Dim hood = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance
                If hood.Systems(sys.GUID) Is Nothing Then
                    sys.StartWatching()
                    hood.Join(sys)
                Else
                    hood.WriteSystemXml()
                End If
            Else
                sys.Display = "Nothing"
            End If
        End Sub

        ''' <summary>The fields of a system the form edits.</summary>
        Private Class SystemFields
            Public Property Display As String
            Public Property SerialNumber As String
            Public Property HostName As String
            Public Property IP As String
            Public Property ListenPort As String
            Public Property SystemType As String
            Public Property Line As String
            Public Property Generation As BeltadorSystem.SystemGeneration
            Sub Read(s As BeltadorSystem)
                Display = s.Display : SerialNumber = s.SerialNumber : HostName = s.HostName : IP = s.IP
                ListenPort = s.ListenPort : SystemType = s.SystemType : Line = s.Line : Generation = s.Generation
            End Sub
            Sub Write(s As BeltadorSystem)
                s.Display = Display : s.SerialNumber = SerialNumber : s.HostName = HostName : s.IP = IP
                s.ListenPort = ListenPort : s.SystemType = SystemType : s.Line = Line : s.Generation = Generation
            End Sub
        End Class
    End Class

    ''' <summary>Shows a picture, to look at or print.</summary>
    Public Class PrintImage
        Inherits Form
        Public Sub New()
            Text = "Image"
        End Sub
        Public Sub DisplayForm(image As Image)
            Controls.Add(New PictureBox With {.Image = image, .Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .Name = "picture"})
            Show()
        End Sub
    End Class

    Public Class Documentation
        Inherits Form
        Public Sub New()
            Text = "Documentation"
        End Sub
        ''' <summary>Shows what the dashboard knows of the system.</summary>
        Public Sub DisplayForm(sys As BeltadorSystem)
            Text = "Documentation - " & sys.Display
            ShowText(Me, String.Join(vbCrLf, {"System: " & sys.Display, "Type: " & sys.SystemType, "Serial number: " & sys.SerialNumber,
                                               "Address: " & sys.HostToRead & ":" & sys.ListenPort, "Version: " & sys.AssemblyVersion}))
            Show()
        End Sub
    End Class

    ''' <summary>Shows a station's environment items; an edited value is sent to the station, which keeps it.</summary>
    Public Class Environment
        Inherits Form
        Public Sub New()
            Text = "Environment"
        End Sub
        ''' <summary>Shows the environment items that the station's answer carries.</summary>
        Public Sub DisplayForm(sys As BeltadorSystem, answer As DataSet)
            Text = "Environment - " & sys.Display
            Dim items = CType(BeltadorEngine3.Global.Functions.DeserializeFromBase64(CStr(answer.Tables("Response").Rows(0)("ObjectData"))), Dictionary(Of String, String))
            Dim table As New DataTable("ITEMS")
            table.Columns.Add("Name").ReadOnly = True
            table.Columns.Add("Value")
            For Each item In items
                table.Rows.Add(item.Key, item.Value)
            Next
            AddHandler table.ColumnChanged, Sub(sender, e) StationClient.RequestText(sys.HostToRead, sys.ListenPort, "/SetEnvironmentItem?Name=" & Uri.EscapeDataString(CStr(e.Row("Name"))) & "&Value=" & Uri.EscapeDataString(CStr(e.ProposedValue)))
            Dim data As New DataSet
            data.Tables.Add(table)
            ShowDataSets(Me, data)
            Show()
        End Sub
    End Class

    ''' <summary>The flowmeter values of each online station: the tags of its Flowmeter tag group, read as the Tag Viewer reads them.</summary>
    Public Class FlowmeterStats
        Inherits Form
        Public Sub New(systems As NotifiableCollection(Of BeltadorSystem))
            Text = "Flowmeters"
            Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .Name = "flowmeters"}
            list.Columns.Add("System", 160)
            list.Columns.Add("Flowmeter", 160)
            list.Columns.Add("Value", 120)
            For Each sys In systems.Where(Function(s) s.Online)
                Try
                    Dim tags = CType(StationClient.RequestObject(sys.HostToRead, sys.ListenPort, "/Read?TagScope=Taglist"), BeltadorEngine3.Components.Tags.TagList)
                    For Each meter In tags.TagGroups.Where(Function(g) g.GroupName = "Flowmeter").SelectMany(Function(g) g.Tags)
                        list.Items.Add(New ListViewItem({sys.Display, If(meter.Alias, meter.Name), Convert.ToString(meter.Value)}))
                    Next
                Catch ex As Exception
                    list.Items.Add(New ListViewItem({sys.Display, ex.Message, ""}))
                End Try
            Next
            Controls.Add(list)
        End Sub
    End Class

    ''' <summary>What the output view shows for a system that works offline.</summary>
    Public Class OutputControl
        Public Property OfflineSystem As BeltadorSystem
    End Class

    Public Class Output
        Inherits Form
        Public ReadOnly Property OutputControl As New OutputControl
        Public Sub New()
            Text = "Output"
        End Sub
        ''' <summary>Shows each of the system's tables and its rows: from the station (GetData), or from the cache when the system works offline.</summary>
        Public Sub DisplayForm(sys As BeltadorSystem)
            Text = "Output - " & sys.Display
            Dim tables As New List(Of DataSet)
            If OutputControl.OfflineSystem IsNot Nothing Then
                For Each file In sys.CachedTables
                    tables.Add(sys.SystemData(Path.GetFileNameWithoutExtension(file)).DataSet)
                Next
            Else
                Dim definitions As New DataSet
                definitions.ReadBeltadorEngineXML("http://" & sys.HostToRead & ":" & sys.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Table.xml")
                For Each table As DataRow In definitions.Tables("Table").Rows
                    Dim rows = sys.FetchTable(CStr(table("Name")))
                    If rows IsNot Nothing Then tables.Add(rows)
                Next
            End If
            ShowDataSets(Me, tables.ToArray)
        End Sub
        ''' <summary>Shows the rows of one table that meet the criteria, as the station selects them.</summary>
        Public Sub DisplayForm(sys As BeltadorSystem, table As String, criteria As BeltadorEngine3.BeltadorData.CriterionCollection)
            Text = "Output - " & sys.Display & " - " & table
            ShowDataSets(Me, CType(StationClient.RequestObject(sys.HostToRead, sys.ListenPort, "/GetData?Table=" & Uri.EscapeDataString(table) & "&Criteria=" & [Global].Functions.SerializeToBase64(criteria)), DataSet))
            Show()
        End Sub
    End Class

    Public Class Recipe
        Inherits Form
        Public Property SnifferRepo As BeltadorComponents.SnifferTests.SnifferTestRepoBase
        Public Sub New()
            Text = "Recipes"
        End Sub
        ''' <summary>Shows the recipe's values per model (its fields in the station's recipe table, as Recipe.xml defines them), for the
        ''' user signed in; Save sends the edited values to the station.</summary>
        Public Sub DisplayForm(host As String, port As String, recipeName As String, userName As String)
            Text = "Recipes - " & recipeName & " (" & userName & ")"
            Dim recipes As New DataSet
            recipes.ReadBeltadorEngineXML("http://" & host & ":" & port & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Recipe.xml")
            Dim recipe = recipes.Tables("RECIPE").Rows.Cast(Of DataRow).First(Function(r) CStr(r("Name")) = recipeName)
            Dim source = CStr(recipe("SourceTable"))
            Dim key = CStr(recipe("LookupField"))
            Dim fields = recipe.GetChildRows("RECIPE_RecipeField").Select(Function(f) CStr(f("Source")))
            Dim table = CType(StationClient.RequestObject(host, port, "/GetData?Table=" & Uri.EscapeDataString(source)), DataSet).Tables(0)
            Dim values As New DataSet
            values.Tables.Add(table.DefaultView.ToTable(source, False, {key}.Concat(fields).ToArray))
            ShowDataSets(Me, values)
            Dim save As New Button With {.Text = "Save", .Name = "save", .Dock = DockStyle.Bottom}
            AddHandler save.Click, Sub()
                                       EndEdits(Me)
                                       StationClient.Send("http://" & host & ":" & port & "/SetData?Table=" & Uri.EscapeDataString(source) & "&Key=" & Uri.EscapeDataString(key), System.Text.Encoding.UTF8.GetBytes(values.GetXml))
                                   End Sub
            Controls.Add(save)
            Show()
        End Sub
    End Class

    Public Class RecipeRevisionViewer
        Inherits Form
        ''' <summary>Loads the station's recipe revisions (RecipeRevisions.xml) to show them.</summary>
        Public Sub New(configurationPath As String)
            Text = "Recipe Revisions"
            Dim revisions As New DataSet
            revisions.ReadBeltadorEngineXML(configurationPath & "RecipeRevisions.xml")
            ShowDataSets(Me, revisions)
        End Sub
    End Class

    Public Class RegionTest
        Inherits Form
        Public Sub New()
            Text = "Region Test"
        End Sub
    End Class

    ''' <summary>Each station's state and its figures from its cached output (the tables with a serial and a code field):
    ''' units run, passed (code 1), failed, and the last unit by date.</summary>
    Public Class SystemMonitor
        Inherits Form
        Public Sub New()
            Text = "Station Monitor"
            Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .Name = "systems"}
            For Each column In {"System", "State", "Units", "Passed", "Failed", "Last Unit"}
                list.Columns.Add(column, 110)
            Next
            For Each sys In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems
                Dim units = 0, passed = 0
                Dim last As String = ""
                For Each table In sys.Tables.Where(Function(t) t.SerialField <> "" AndAlso t.CodeField <> "")
                    Dim cached = sys.SystemData(table.Name).DataSet
                    If cached.Tables.Count = 0 Then Continue For
                    Dim rows = cached.Tables(0).Rows.Cast(Of DataRow).ToList
                    units += rows.Count
                    passed += rows.Where(Function(r) Convert.ToString(r(table.CodeField)) = "1").Count
                    If table.DateField <> "" AndAlso rows.Count > 0 Then last = CStr(rows.OrderBy(Function(r) r(table.DateField)).Last()(table.SerialField))
                Next
                list.Items.Add(New ListViewItem({sys.Display, If(sys.Online, "Online", "Offline"), units.ToString, passed.ToString, (units - passed).ToString, last}))
            Next
            Controls.Add(list)
        End Sub
    End Class

    Public Class frmReprints
        Inherits Form
        Public Sub New()
            Text = "Reprint Labels"
        End Sub
        ''' <summary>Lists the station's units (the serials of its output tables) and the labels it can print (its PrintLink.xml);
        ''' Reprint asks the station to print the chosen label of the chosen unit again.</summary>
        Public Sub DisplayDialog(host As String, port As String)
            Text = "Reprint Labels - " & host & ":" & port
            Dim links As New DataSet
            links.ReadBeltadorEngineXML("http://" & host & ":" & port & "/%%SPECIAL::CONFIGURATIONDATAPATH%%PrintLink.xml")
            Dim definitions As New DataSet
            definitions.ReadBeltadorEngineXML("http://" & host & ":" & port & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Table.xml")
            Dim units As New ListBox With {.Dock = DockStyle.Fill, .Name = "units"}
            For Each table In definitions.Tables("Table").Rows.Cast(Of DataRow).Where(Function(t) t.Table.Columns.Contains("SerialField") AndAlso Not IsDBNull(t("SerialField")))
                Dim rows = CType(StationClient.RequestObject(host, port, "/GetData?Table=" & Uri.EscapeDataString(CStr(table("Name")))), DataSet).Tables(0)
                units.Items.AddRange(rows.Rows.Cast(Of DataRow).Select(Function(r) r(CStr(table("SerialField")))).ToArray)
            Next
            Dim labels As New ListBox With {.Dock = DockStyle.Right, .Name = "labels"}
            labels.Items.AddRange(links.Tables("PRINTLINK").Rows.Cast(Of DataRow).Select(Function(r) r("NAME")).ToArray)
            Dim reprint As New Button With {.Text = "Reprint", .Name = "reprint", .Dock = DockStyle.Bottom}
            AddHandler reprint.Click, Sub()
                                          If units.SelectedItem Is Nothing OrElse labels.SelectedItem Is Nothing Then Return
                                          MsgBox(StationClient.RequestText(host, port, "/Reprint?Serial=" & Uri.EscapeDataString(CStr(units.SelectedItem)) & "&Label=" & Uri.EscapeDataString(CStr(labels.SelectedItem))), MsgBoxStyle.Information, "Reprint Labels")
                                      End Sub
            Controls.AddRange({units, labels, reprint})
            ShowDialog()
        End Sub
    End Class

End Namespace
