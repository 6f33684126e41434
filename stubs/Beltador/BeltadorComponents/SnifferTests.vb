' Stand-in for the maker's BeltadorComponents library, which can't be had: sniffer tests of a station.

Namespace BeltadorComponents.SnifferTests

    Public MustInherit Class SnifferTestRepoBase
        Public MustOverride Sub Load()
    End Class

    ''' <summary>The sniffer tests a station keeps, reached over HTTP.</summary>
    Public Class SnifferTestHttpRepo
        Inherits SnifferTestRepoBase
        Public ReadOnly Property Host As String
        Public ReadOnly Property Port As UShort
        Public Property FileSharePath As String
        Public Sub New(host As String, port As UShort)
            Me.Host = host
            Me.Port = port
        End Sub
        ''' <summary>The station's sniffer tests, as Load read them.</summary>
        Friend ReadOnly Property Tests As New DataSet

        ''' <summary>Raised when Load has read the tests.</summary>
        Friend Event TestsLoaded()

        ''' <summary>Reads the station's sniffer tests (its SnifferTests.xml).</summary>
        Public Overrides Sub Load()
            Tests.Clear()
            BeltadorEngine3.Extensions.ReadBeltadorEngineXML(Tests, "http://" & Host & ":" & Port & "/%%SPECIAL::CONFIGURATIONDATAPATH%%SnifferTests.xml")
            RaiseEvent TestsLoaded()
        End Sub

        ''' <summary>A WPF grid of the tests Load has read (none before it has).</summary>
        Friend Function TestsGrid(editable As Boolean) As System.Windows.Controls.DataGrid
            Return New System.Windows.Controls.DataGrid With {.IsReadOnly = Not editable, .ItemsSource = If(Tests.Tables.Count > 0, Tests.Tables(0).DefaultView, Nothing)}
        End Function
    End Class

End Namespace

Namespace BeltadorComponents.SnifferTests.Viewer
    Public Class RecordViewer
        Public Shared Property Repo As SnifferTestRepoBase
    End Class

    ''' <summary>A WPF window (Mono here has no WPF): the sniffer tests of RecordViewer.Repo, as its Load has read them, also when
    ''' Load ends after the window has opened.</summary>
    Public Class ResultsViewer
        Inherits System.Windows.Window
        Public Sub New(host As String, port As String)
            Title = "Sniffer History - " & host & ":" & port
            Dim repo = CType(RecordViewer.Repo, SnifferTestHttpRepo)
            Dim showTests As Action = Sub() Content = repo.TestsGrid(False)
            AddHandler Loaded, Sub() showTests()
            AddHandler repo.TestsLoaded, Sub() Dispatcher.BeginInvoke(showTests)
        End Sub
    End Class
End Namespace

Namespace BeltadorComponents.SnifferTests.Ui
    ''' <summary>A WPF window (Mono here has no WPF): loads the repository's sniffer tests and shows them, editable when asked.</summary>
    Public Class TestsEditWindow
        Inherits System.Windows.Window
        Public Sub New(repo As SnifferTestRepoBase, editable As Boolean)
            Title = "Sniffer Tests"
            repo.Load()
            Content = CType(repo, SnifferTestHttpRepo).TestsGrid(editable)
        End Sub
    End Class
End Namespace
