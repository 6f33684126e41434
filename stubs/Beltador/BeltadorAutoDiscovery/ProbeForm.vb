' Stand-in for the maker's BeltadorAutoDiscovery library, which can't be had.

Namespace BeltadorAutoDiscovery
    Public Class BeaconLocation
        Public ReadOnly Property Address As Net.IPEndPoint
        Public ReadOnly Property Data As String
        Public Sub New(address As Net.IPEndPoint, data As String)
            Me.Address = address
            Me.Data = data
        End Sub
    End Class

    Public Class ProbeForm
        Inherits Form
        Public Function SelectBeacon() As BeaconLocation
            Throw New NotImplementedException("Auto discovery comes with the systems and groups jobs.")
        End Function
    End Class
End Namespace
