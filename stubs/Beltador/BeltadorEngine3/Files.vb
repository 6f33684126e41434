' Stand-in for the maker's BeltadorEngine3 library, which can't be had.

Namespace BeltadorEngine3

    ''' <summary>A file and its bytes, as a station sends or receives it.</summary>
    <Serializable>
    Public Class BeltaDorFile
        Public Property Name As String
        Public ReadOnly Property FileBytes As Byte()

        Public Sub New(path As String)
            Name = IO.Path.GetFileName(path)
            FileBytes = File.ReadAllBytes(path)
        End Sub

        Public Sub New(name As String, bytes As Byte())
            Me.Name = name
            FileBytes = bytes
        End Sub

        Public ReadOnly Property Length As Long
            Get
                Return FileBytes.LongLength
            End Get
        End Property

        ''' <summary>Writes the file, making its folder where there is none.</summary>
        Public Sub Save(path As String)
            Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)))
            File.WriteAllBytes(path, FileBytes)
        End Sub
    End Class

    <Serializable>
    Public Class BeltadorFileInfo
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Length As Long
        Public ReadOnly Property CreationTime As Date
        Public Sub New(info As FileInfo, fullName As String)
            Me.FullName = fullName
            Length = info.Length
            CreationTime = info.CreationTime
        End Sub
    End Class

    ''' <summary>A folder's files and folders. Made with the name the files are to be asked for under.</summary>
    <Serializable>
    Public Class BeltadorDirectoryInfo
        Private ReadOnly files As BeltadorFileInfo()
        Private ReadOnly folders As String()
        Public Sub New(folder As DirectoryInfo, requestPath As String)
            If Not requestPath.EndsWith("\") Then requestPath &= "\"
            files = folder.GetFiles.Select(Function(f) New BeltadorFileInfo(f, requestPath & f.Name)).ToArray
            folders = folder.GetDirectories.Select(Function(d) requestPath & d.Name & "\").ToArray
        End Sub
        ''' <summary>The folder's folders, by the names they are to be asked for under (ending in "\").</summary>
        Public Function GetDirectories() As String()
            Return folders
        End Function
        Public Function GetFiles() As BeltadorFileInfo()
            Return files
        End Function
    End Class

End Namespace
