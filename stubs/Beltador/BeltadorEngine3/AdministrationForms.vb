' Stand-in for the maker's BeltadorEngine3 library, which can't be had: the station administration forms,
' each showing the station configuration it is handed.
Imports BeltadorEngine3.Components.Tags

Namespace BeltadorEngine3

    Public Class AdministrationAnalogCalibration
        Inherits Form
        Public Property DataPath As String
        Public Sub New()
            Text = "AnalogCalibration"
        End Sub
        ''' <summary>Loads AnalogCalibration.xml from DataPath and shows it.</summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            Dim data As New DataSet
            data.ReadBeltadorEngineXML(DataPath & "AnalogCalibration.xml")
            ShowDataSets(Me, data)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationCircuit
        Inherits Form
        Public Property DataPath As String
        Public Property CircuitDataset As DataSet
        Public Sub New(path As String)
            DataPath = path
            Text = "Circuit"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, CircuitDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationCycle
        Inherits Form
        Public Property DataPath As String
        Public Property CycleDataset As DataSet
        Public Sub New(path As String)
            DataPath = path
            Text = "Cycle"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, CycleDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationIDLookups
        Inherits Form
        Public Property DataPath As String
        Public Property IDLookupDataset As DataSet
        Public Shared Property BeltadorTagList As TagList
        Public Sub New()
            Text = "IDLookups"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, IDLookupDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationManualOperation
        Inherits Form
        Public Property DataPath As String
        Public Property ManualOperationDataset As DataSet
        Public Sub New()
            Text = "ManualOperation"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, ManualOperationDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationOutputMapping
        Inherits Form
        Public Property DataPath As String
        Public Property OutputMappingDataset As DataSet
        Public Sub New(path As String)
            DataPath = path
            Text = "OutputMapping"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, OutputMappingDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationPLC
        Inherits Form
        Public Property DataPath As String
        Public Property PLCDataset As DataSet
        Public Sub New()
            Text = "PLC"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, PLCDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationPrintLayout
        Inherits Form
        Public Property DataPath As String
        Public Property LayoutDataset As DataSet
        Public Sub New()
            Text = "PrintLayout"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, LayoutDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationPrintLink
        Inherits Form
        Public Property DataPath As String
        Public Property PrintLinkDataset As DataSet
        Public Sub New()
            Text = "PrintLink"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, PrintLinkDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationPrintMapping
        Inherits Form
        Public Property DataPath As String
        Public Property PrintMappingDataset As DataSet
        Public Sub New()
            Text = "PrintMapping"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, PrintMappingDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationRecipe
        Inherits Form
        Public Property DataPath As String
        Public Property RecipeDataset As DataSet
        Public Sub New()
            Text = "Recipe"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, RecipeDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationScannerConfiguration
        Inherits Form
        Public Property DataPath As String
        Public Property ScannerDataset As DataSet
        Public Sub New()
            Text = "ScannerConfiguration"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, ScannerDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationStreamSample
        Inherits Form
        Public Property DataPath As String
        Public Property StreamSampleDataset As DataSet
        Public Sub New()
            Text = "StreamSample"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, StreamSampleDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationTable
        Inherits Form
        Public Property DataPath As String
        Public Property TableDataset As DataSet
        Public Sub New()
            Text = "Table"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, TableDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationTag
        Inherits Form
        Public Property DataPath As String
        Public Property TagGroupDataset As DataSet
        Public Property TaglistDataset As DataSet
        Public Sub New()
            Text = "Tag"
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, TagGroupDataset, TaglistDataset)
            MyBase.OnLoad(e)
        End Sub
    End Class

End Namespace

Namespace BeltadorEngine3

    ''' <summary>A form that loads one of the station's files itself, from the configuration path it is made with, and shows it.</summary>
    Public MustInherit Class StationFileForm
        Inherits Form
        Public Property DataPath As String
        Private ReadOnly data As New DataSet
        Protected Sub New(title As String, path As String, file As String)
            Text = title
            data.ReadXml(path & file)
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            ShowDataSets(Me, data)
            MyBase.OnLoad(e)
        End Sub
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
        Inherits Form
        Public Property DataPath As String
        Private ReadOnly devices As List(Of BeltadorPLC.Transport.Modbus.ModbusDevice)
        Public Sub New(devices As List(Of BeltadorPLC.Transport.Modbus.ModbusDevice))
            Text = "Modbus"
            Me.devices = devices
        End Sub
        Protected Overrides Sub OnLoad(e As EventArgs)
            Dim tree As New TreeView With {.Dock = DockStyle.Fill, .Name = "devices"}
            For Each d In devices
                Dim node = tree.Nodes.Add(d.Name)
                For Each r In d.Registers
                    node.Nodes.Add(r.Name & " @" & r.Address & " (" & If(r.DataType Is Nothing, "?", r.DataType.Name) & ", every " & r.ReadInterval & " ms)")
                Next
            Next
            Controls.Add(tree)
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class AdministrationWatchdog
        Inherits Form
        Public Property DataPath As String
        Public Sub New()
            Text = "Watchdog"
        End Sub
        Public Sub DisplayForm(rules As DataSet, scanItems As DataSet, tables As DataSet)
            ShowDataSets(Me, rules, scanItems, tables)
            Show()
        End Sub
    End Class

End Namespace
