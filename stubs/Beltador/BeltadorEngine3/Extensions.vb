' Stand-in for the maker's BeltadorEngine3 library, which can't be had.
Imports System.Net
Imports System.Runtime.CompilerServices

Namespace BeltadorEngine3

    Public Module Extensions

        ''' <summary>Reads a station's XML answer at a URL into the data set (under any schema it already holds).</summary>
        <Extension>
        Public Sub ReadBeltadorEngineXML(ds As DataSet, url As String)
            ReadFrom(ds, url, 120000)
        End Sub

        ''' <summary>Sends a station a command ("GET /Read?...", or a bare path) and reads its answer into the data set.</summary>
        <Extension>
        Public Sub ReadBeltadorEngineXML(ds As DataSet, host As String, port As String, command As String, Optional timeout As Integer = 0)
            Dim path = command.Trim
            If path.StartsWith("GET ", StringComparison.OrdinalIgnoreCase) Then path = path.Substring(4).Trim
            ReadFrom(ds, "http://" & host & ":" & port & "/" & path.TrimStart("/"c), If(timeout > 0, timeout, 120000))
        End Sub

        Private Sub ReadFrom(ds As DataSet, url As String, timeout As Integer)
            Dim wr = WebRequest.Create(url)
            wr.Timeout = timeout
            Using resp = wr.GetResponse, stream = resp.GetResponseStream
                ds.ReadXml(stream)
            End Using
        End Sub
    End Module

End Namespace
