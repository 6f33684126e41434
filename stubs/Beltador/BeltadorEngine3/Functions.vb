' Stand-in for the maker's BeltadorEngine3 library, which can't be had.
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary

Namespace BeltadorEngine3.Global

    ''' <summary>The serialization and compression the station envelope uses, and combo box fillers.</summary>
    Public Module Functions

        Public Function SerializeToBase64(obj As Object) As String
            Using ms As New MemoryStream
                Dim bf As New BinaryFormatter
                bf.Serialize(ms, obj)
                Return Convert.ToBase64String(ms.ToArray)
            End Using
        End Function

        Public Function DeserializeFromBase64(data As String) As Object
            Using ms As New MemoryStream(Convert.FromBase64String(data))
                Dim bf As New BinaryFormatter
                Return bf.Deserialize(ms)
            End Using
        End Function

        Public Function SerializeCompressedObjectToBase64(obj As Object) As String
            Using ms As New MemoryStream
                Dim bf As New BinaryFormatter
                bf.Serialize(ms, obj)
                Return Convert.ToBase64String(Compress(ms.ToArray))
            End Using
        End Function

        Public Function DeserializeCompressedObjectFromBase64(data As String) As Object
            Dim bf As New BinaryFormatter
            Return bf.Deserialize(Decompress(Convert.FromBase64String(data)))
        End Function

        ''' <summary>GZip-compresses bytes.</summary>
        Public Function Compress(data As Byte()) As Byte()
            Using ms As New MemoryStream
                Using gz As New GZipStream(ms, CompressionMode.Compress)
                    gz.Write(data, 0, data.Length)
                End Using
                Return ms.ToArray
            End Using
        End Function

        ''' <summary>The bytes that Compress made, as a readable stream.</summary>
        Public Function Decompress(data As Byte()) As Stream
            Dim result As New MemoryStream
            Using gz As New GZipStream(New MemoryStream(data), CompressionMode.Decompress)
                gz.CopyTo(result)
            End Using
            result.Position = 0
            Return result
        End Function

        ''' <summary>Fills a combo box with the values of an enumeration and selects the one given.</summary>
        Public Sub FillEnumCombo(cbo As ComboBox, enumValue As [Enum], selectedValue As Integer)
            cbo.Items.Clear()
            For Each v As [Enum] In [Enum].GetValues(enumValue.GetType)
                Dim item As New ComboItem(v.ToString, v)
                cbo.Items.Add(item)
                If Convert.ToInt32(v) = selectedValue Then cbo.SelectedItem = item
            Next
        End Sub

        ''' <summary>Fills a combo box with rows by their Name, selecting the one named.</summary>
        Public Sub FillObjectCombo(cbo As ComboBox, rows As DataRow(), selectedName As String)
            cbo.Items.Clear()
            For Each row In rows
                Dim item As New ObjectComboItem(CStr(row("Name")), CStr(row("Name")))
                cbo.Items.Add(item)
                If CStr(row("Name")) = selectedName Then cbo.SelectedItem = item
            Next
        End Sub
    End Module

End Namespace
