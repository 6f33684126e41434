' Stand-in for the maker's BeltadorEngine3 library, which can't be had: the station administration forms,
' each an editor of the station configuration it is handed, which Save sends back to the station.
Imports BeltadorEngine3.Components.Tags

Namespace BeltadorEngine3

    ''' <summary>The shared base of the administration forms: an editor of the station files it shows, which Save sends back to DataPath.</summary>
    Public MustInherit Class AdministrationForm
        Inherits Form
        Public Property DataPath As String
        ''' <summary>Each station file the form edits, by its name in the configuration folder, with the data set that holds it.</summary>
        Protected MustOverride Function Files() As Dictionary(Of String, DataSet)
        ''' <summary>The data sets the form shows: its files.</summary>
        Protected Overridable Function ShownSets() As DataSet()
            Return Files.Values.ToArray
        End Function
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, ShownSets)
            Dim button As New Button With {.Text = "Save", .Name = "save", .Dock = DockStyle.Bottom}
            AddHandler button.Click, Sub() Save()
            Controls.Add(button)
            MyBase.OnLoad(e)
        End Sub
        ''' <summary>The file, loaded from DataPath into the data set when it has none yet.</summary>
        Protected Function FromDataPath(ByRef data As DataSet, file As String) As Dictionary(Of String, DataSet)
            If data Is Nothing Then
                data = New DataSet
                data.ReadBeltadorEngineXML(DataPath & file)
            End If
            Return New Dictionary(Of String, DataSet) From {{file, data}}
        End Function
        ''' <summary>Ends the edit under way and sends each file to DataPath, where the station keeps it.</summary>
        Public Sub Save()
            EndEdits(Me)
            For Each file In Files()
                StationClient.Send(DataPath & file.Key, System.Text.Encoding.UTF8.GetBytes(file.Value.GetXml))
            Next
        End Sub
    End Class

    Public Class AdministrationAnalogCalibration
        Inherits AdministrationForm
        Private data As DataSet
        Public Sub New()
            Text = "AnalogCalibration"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return FromDataPath(data, "AnalogCalibration.xml")
        End Function
    End Class

    Public Class AdministrationCircuit
        Inherits AdministrationForm
        Public Property CircuitDataset As DataSet
        Public Sub New(path As String)
            DataPath = path
            Text = "Circuit"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"Circuit.xml", CircuitDataset}}
        End Function
    End Class

    Public Class AdministrationCycle
        Inherits AdministrationForm
        Public Property CycleDataset As DataSet
        Public Sub New(path As String)
            DataPath = path
            Text = "Cycle"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"Cycle.xml", CycleDataset}}
        End Function
    End Class

    Public Class AdministrationIDLookups
        Inherits AdministrationForm
        Public Property IDLookupDataset As DataSet
        Public Shared Property BeltadorTagList As TagList
        Public Sub New()
            Text = "IDLookups"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"IDLookups.xml", IDLookupDataset}}
        End Function
    End Class

    Public Class AdministrationManualOperation
        Inherits AdministrationForm
        Public Property ManualOperationDataset As DataSet
        Public Sub New()
            Text = "ManualOperation"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"ManualOperation.xml", ManualOperationDataset}}
        End Function
    End Class

    Public Class AdministrationOutputMapping
        Inherits AdministrationForm
        Public Property OutputMappingDataset As DataSet
        Public Sub New(path As String)
            DataPath = path
            Text = "OutputMapping"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"OutputMapping.xml", OutputMappingDataset}}
        End Function
    End Class

    Public Class AdministrationPLC
        Inherits AdministrationForm
        Public Property PLCDataset As DataSet
        Public Sub New()
            Text = "PLC"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"PLC.xml", PLCDataset}}
        End Function
    End Class

    Public Class AdministrationPrintLayout
        Inherits AdministrationForm
        Public Property LayoutDataset As DataSet
        Public Sub New()
            Text = "PrintLayout"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"PrintLayout.xml", LayoutDataset}}
        End Function
    End Class

    Public Class AdministrationPrintLink
        Inherits AdministrationForm
        Public Property PrintLinkDataset As DataSet
        Public Sub New()
            Text = "PrintLink"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"PrintLink.xml", PrintLinkDataset}}
        End Function
    End Class

    Public Class AdministrationPrintMapping
        Inherits AdministrationForm
        Public Property PrintMappingDataset As DataSet
        Public Sub New()
            Text = "PrintMapping"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"PrintMapping.xml", PrintMappingDataset}}
        End Function
    End Class

    Public Class AdministrationRecipe
        Inherits AdministrationForm
        Public Property RecipeDataset As DataSet
        Public Sub New()
            Text = "Recipe"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"Recipe.xml", RecipeDataset}}
        End Function
    End Class

    Public Class AdministrationScannerConfiguration
        Inherits AdministrationForm
        Public Property ScannerDataset As DataSet
        Public Sub New()
            Text = "ScannerConfiguration"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"ScannerConfig.xml", ScannerDataset}}
        End Function
    End Class

    Public Class AdministrationStreamSample
        Inherits AdministrationForm
        Public Property StreamSampleDataset As DataSet
        Public Sub New()
            Text = "StreamSample"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"StreamSampling.xml", StreamSampleDataset}}
        End Function
    End Class

    Public Class AdministrationTable
        Inherits AdministrationForm
        Public Property TableDataset As DataSet
        Public Sub New()
            Text = "Table"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"Table.xml", TableDataset}}
        End Function
    End Class

    Public Class AdministrationTag
        Inherits AdministrationForm
        Public Property TagGroupDataset As DataSet
        Public Property TaglistDataset As DataSet
        Public Sub New()
            Text = "Tag"
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"TagGroup.xml", TagGroupDataset}, {"Tag.xml", TaglistDataset}}
        End Function
    End Class

End Namespace

Namespace BeltadorEngine3

    ''' <summary>A form that loads one of the station's files itself, from the configuration path it is made with, and shows it.</summary>
    Public MustInherit Class StationFileForm
        Inherits AdministrationForm
        Private ReadOnly data As New DataSet
        Private ReadOnly file As String
        Protected Sub New(title As String, path As String, file As String)
            Text = title
            Me.file = file
            data.ReadXml(path & file)
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{file, data}}
        End Function
    End Class

    Public Class AdministrationLeakPrompts
        Inherits StationFileForm
        Public Sub New(path As String)
            MyBase.New("Leak Prompts", path, "LeakPrompt.xml")
        End Sub
    End Class

    Public Class AdministrationPeriodicBackups
        Inherits StationFileForm
        Public Sub New(path As String)
            MyBase.New("Periodic Backups", path, "Backup.xml")
        End Sub
    End Class

    Public Class AdministrationModbus
        Inherits AdministrationForm
        Private ReadOnly devices As List(Of BeltadorPLC.Transport.Modbus.ModbusDevice)
        Private data As DataSet
        Public Sub New(devices As List(Of BeltadorPLC.Transport.Modbus.ModbusDevice))
            Text = "Modbus"
            Me.devices = devices
        End Sub
        ''' <summary>Modbus.xml, with the fields the program reads as numbers typed Integer (Address UShort, as the program reads it), so the grid refuses what the program can't read.</summary>
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            If data Is Nothing Then
                Dim loaded As DataSet = Nothing
                FromDataPath(loaded, "Modbus.xml")
                data = loaded.Clone
                For Each column In data.Tables.Cast(Of DataTable).SelectMany(Function(t) t.Columns.Cast(Of DataColumn))
                    If {"PortType", "DataBits", "StopBits", "Parity", "BaudRate", "SlaveId", "Address", "Length", "ReadInterval"}.Contains(column.ColumnName) Then column.DataType = If(column.ColumnName = "Address", GetType(UShort), GetType(Integer))
                Next
                data.ReadXml(New StringReader(loaded.GetXml), XmlReadMode.IgnoreSchema)
            End If
            Return FromDataPath(data, "Modbus.xml")
        End Function
        ''' <summary>Shows the file, with the tree of the devices and registers it was handed beside it.</summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Dim tree As New TreeView With {.Dock = DockStyle.Left, .Width = 260, .Name = "devices"}
            For Each d In devices
                Dim node = tree.Nodes.Add(d.Name)
                For Each r In d.Registers
                    node.Nodes.Add(r.Name & " @" & r.Address & " (" & If(r.DataType Is Nothing, "?", r.DataType.Name) & ", every " & r.ReadInterval & " ms)")
                Next
            Next
            Controls.Add(tree)
        End Sub
    End Class

    Public Class AdministrationWatchdog
        Inherits AdministrationForm
        Private sets As DataSet()
        Public Sub New()
            Text = "Watchdog"
        End Sub
        ''' <summary>Shows the rules (Watchdog.xml) beside the scan items (ScannerConfig.xml) and tables (Table.xml) they name; Save keeps all three.</summary>
        Public Sub DisplayForm(rules As DataSet, scanItems As DataSet, tables As DataSet)
            sets = {rules, scanItems, tables}
            Show()
        End Sub
        Protected Overrides Function Files() As Dictionary(Of String, DataSet)
            Return New Dictionary(Of String, DataSet) From {{"Watchdog.xml", sets(0)}, {"ScannerConfig.xml", sets(1)}, {"Table.xml", sets(2)}}
        End Function
        Protected Overrides Function ShownSets() As DataSet()
            Return sets
        End Function
    End Class

End Namespace
