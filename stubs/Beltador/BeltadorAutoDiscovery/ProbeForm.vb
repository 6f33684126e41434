' Stand-in for the maker's BeltadorAutoDiscovery library, which can't be had. It sends no broadcast:
' it asks the addresses that the AutoDiscoveryAddresses environment item names
' ("host:port" or "host:firstport-lastport", separated by commas) and lists the stations that answer.
Imports System.Net

Namespace BeltadorAutoDiscovery

    Public Class BeaconLocation
        Public ReadOnly Property Address As IPEndPoint
        Public ReadOnly Property Data As String
        Public Sub New(address As IPEndPoint, data As String)
            Me.Address = address
            Me.Data = data
        End Sub
    End Class

    Public Class ProbeForm
        Inherits Form
        Private ReadOnly found As New ListBox With {.Dock = DockStyle.Fill, .Name = "found"}

        Public Sub New()
            Text = "Auto Discovery"
            Size = New Size(360, 300)
            StartPosition = FormStartPosition.CenterParent
            Dim ok As New Button With {.Text = "Add", .Name = "ok", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Dim cancel As New Button With {.Text = "Cancel", .Name = "cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
            Controls.AddRange({found, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        ''' <summary>The endpoints the setting names.</summary>
        Private Shared Function Endpoints() As List(Of Tuple(Of String, Integer))
            Dim result As New List(Of Tuple(Of String, Integer))
            Dim item = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("AutoDiscoveryAddresses")
            If item Is Nothing Then Return result
            For Each entry In CStr(item.Value).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim hostPort = entry.Trim.Split(":"c)
                Dim ports = hostPort(1).Split("-"c)
                For p = CInt(ports(0)) To CInt(ports(ports.Length - 1))
                    result.Add(Tuple.Create(hostPort(0), p))
                Next
            Next
            Return result
        End Function

        ''' <summary>Asks each address (a thread each: the thread pool is busy with the tiles' screens), shows the stations
        ''' that answer, and returns the one chosen (Nothing on Cancel).</summary>
        Public Function SelectBeacon() As BeaconLocation
            AddHandler Shown, Sub()
                                  For Each ep In Endpoints()
                                      Dim t As New Threading.Thread(Sub()
                                                                        Dim beacon = Probe(ep.Item1, ep.Item2)
                                                                        If beacon IsNot Nothing AndAlso Not IsDisposed Then BeginInvoke(Sub() found.Items.Add(beacon))
                                                                    End Sub) With {.IsBackground = True}
                                      t.Start()
                                  Next
                              End Sub
            If ShowDialog() = DialogResult.OK AndAlso found.SelectedItem IsNot Nothing Then Return CType(found.SelectedItem, Beacon).Location
            Return Nothing
        End Function

        Private Shared Function Probe(host As String, port As Integer) As Beacon
            Try
                Dim row = BeltadorEngine3.StationClient.Request(host, port.ToString, "/GETBEACON", 1000)
                If CInt(row("ResponseStatus")) <> 1 Then Return Nothing
                Dim address = Dns.GetHostAddresses(host).First(Function(a) a.AddressFamily = Sockets.AddressFamily.InterNetwork)
                Return New Beacon With {.Location = New BeaconLocation(New IPEndPoint(address, port), CStr(row("ObjectData")))}
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Class Beacon
            Public Location As BeaconLocation
            Public Overrides Function ToString() As String
                Return Location.Data & " (" & Location.Address.ToString & ")"
            End Function
        End Class
    End Class

End Namespace
