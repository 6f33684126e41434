' Stand-in for the maker's BeltadorEngine3 library, which can't be had.
Imports System.Net

Namespace BeltadorEngine3

    ''' <summary>The ResponseStatus of a station's answer that says it did what was asked.</summary>
    Public Enum ResponseStatus
        GeneralSuccess = 1
    End Enum

    ''' <summary>Reads a station's BeltaDor_Response envelopes over HTTP.</summary>
    Friend Module StationClient

        ''' <summary>The Response row of the station's answer to a request path.</summary>
        Function Request(host As String, port As String, path As String, Optional timeoutMs As Integer = 10000) As DataRow
            Dim wr = WebRequest.Create("http://" & host & ":" & port & If(path.StartsWith("/"), "", "/") & path)
            wr.Timeout = timeoutMs
            Using resp = wr.GetResponse, stream = resp.GetResponseStream
                Return ResponseRow(stream)
            End Using
        End Function

        ''' <summary>The Response row of a BeltaDor_Response envelope.</summary>
        Private Function ResponseRow(stream As Stream) As DataRow
            Dim ds As New DataSet
            ds.ReadXml(stream)
            Return ds.Tables("Response").Rows(0)
        End Function

        ''' <summary>Sends a file's bytes (rows as XML) to a station's URL; a failed answer throws with the station's message.</summary>
        Sub Send(url As String, data As Byte())
            Using client As New WebClient
                Checked(ResponseRow(New MemoryStream(client.UploadData(url, "PUT", data))))
            End Using
        End Sub

        ''' <summary>The answer's row if it succeeded; a failed one throws with the station's message.</summary>
        Private Function Checked(row As DataRow) As DataRow
            If CInt(row("ResponseStatus")) <> ResponseStatus.GeneralSuccess Then Throw New IOException(CStr(row("ObjectData")))
            Return row
        End Function

        ''' <summary>The text a successful answer carries; a failed one throws with the station's message.</summary>
        Function RequestText(host As String, port As String, path As String) As String
            Return CStr(Checked(Request(host, port, path))("ObjectData"))
        End Function

        ''' <summary>The object a successful answer carries; a failed one throws with the station's message.</summary>
        Function RequestObject(host As String, port As String, path As String) As Object
            Dim row = Checked(Request(host, port, path))
            If row.Table.Columns.Contains("ObjectCompressed") AndAlso CBool(row("ObjectCompressed")) Then
                Return [Global].Functions.DeserializeCompressedObjectFromBase64(CStr(row("ObjectData")))
            End If
            Return [Global].Functions.DeserializeFromBase64(CStr(row("ObjectData")))
        End Function
    End Module

End Namespace
