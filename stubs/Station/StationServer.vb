' The stand-in station's requests and answers. HTTP requests get a BeltaDor_Response envelope (or a
' raw configuration file); raw "GET /..." lines with no HTTP version (the screen and input
' requests) share the port and keep their connection open.
Imports System.Drawing.Imaging
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Linq
Imports System.Data
Imports BeltadorEngine3.Global

''' <summary>
''' Handles one connection per call of Serve, which reads a request line. A line that carries an
''' HTTP version has its headers read, then a body of Content-Length bytes, and gets one answer
''' before the connection closes. A line without a version goes to AnswerRaw, and the loop reads the
''' next line on the same connection. Paths that begin with the configuration token, once Normalize
''' has unescaped it, read or write files of the Configuration folder directly. All other paths go
''' through Answer's command switch, where any exception becomes an envelope with status 0. DataFile
''' and StationPath give Nothing for a full path that does not start with DataFolder. Connections
''' share the recording flag and the frames list: READSCREEN adds to the list, and STOPRECORDING
''' zips it and clears it. They also share the pointer and the last input drawn on the screen, and
''' Requests.log, which Record appends to under a lock.
''' </summary>
Public Class StationServer
    Private Const CONFIG_TOKEN = "%%SPECIAL::CONFIGURATIONDATAPATH%%"

    Public ReadOnly Property DataFolder As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property Version As String

    Public Sub New(folder As String)
        DataFolder = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim station = XDocument.Load(DataFolder & "Station.xml").Root
        Name = station.Element("Name").Value
        Version = station.Element("Version").Value
    End Sub

    Public Sub Serve(client As TcpClient)
        Using client
            Try
                Dim stream = client.GetStream
                Do
                    Dim line = ReadLine(stream)
                    If line Is Nothing Then Return
                    If line = "" Then Continue Do
                    Dim parts = line.Split(" "c)
                    Dim target = If(parts.Length > 1, parts(1), "")
                    If parts.Length > 2 AndAlso parts(2).StartsWith("HTTP/") Then
                        Dim length = 0
                        Dim header = ReadLine(stream)
                        While header <> ""
                            If header.ToLower.StartsWith("content-length:") Then length = CInt(header.Substring(15).Trim)
                            header = ReadLine(stream)
                        End While
                        Dim sent(length - 1) As Byte
                        Dim read = 0
                        While read < length
                            read += stream.Read(sent, read, length - read)
                        End While
                        AnswerHttp(stream, parts(0), target, sent)
                        Return
                    End If
                    AnswerRaw(stream, target)
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    Private Shared Function ReadLine(stream As NetworkStream) As String
        Dim bytes As New List(Of Byte)
        Do
            Dim b = stream.ReadByte
            If b < 0 Then Return If(bytes.Count = 0, Nothing, Encoding.ASCII.GetString(bytes.ToArray))
            If b = 10 Then Exit Do
            If b <> 13 Then bytes.Add(CByte(b))
        Loop
        Return Encoding.ASCII.GetString(bytes.ToArray)
    End Function

    ''' <summary>The request's path with the configuration token made plain, however its % signs and colons arrive escaped; "+" is left as it is.</summary>
    Private Shared Function Normalize(target As String) As String
        Return RegularExpressions.Regex.Replace(target, "(%25|%){2}SPECIAL(:|%3A){2}CONFIGURATIONDATAPATH(%25|%){2}", CONFIG_TOKEN, RegularExpressions.RegexOptions.IgnoreCase).TrimStart("/"c)
    End Function

    Private Shared Function Query(target As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim q = target.IndexOf("?"c)
        If q < 0 Then Return result
        For Each pair In target.Substring(q + 1).Split("&"c)
            Dim eq = pair.IndexOf("="c)
            If eq > 0 Then result(pair.Substring(0, eq)) = Uri.UnescapeDataString(pair.Substring(eq + 1))
        Next
        Return result
    End Function

    ''' <summary>A file of the data folder by a name relative to it, matched case-insensitively; Nothing outside it or missing.</summary>
    Private Function DataFile(relative As String) As String
        Dim full = Path.GetFullPath(Path.Combine(DataFolder, relative.Replace("\"c, Path.DirectorySeparatorChar)))
        If Not full.StartsWith(DataFolder) Then Return Nothing
        Dim dir = Path.GetDirectoryName(full)
        If Not Directory.Exists(dir) Then Return Nothing
        Return Directory.GetFiles(dir).FirstOrDefault(Function(f) String.Equals(Path.GetFileName(f), Path.GetFileName(full), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Answers a request; what a request sends (a configuration file sent back with PUT, rows to keep) is handed on.</summary>
    Private Sub AnswerHttp(stream As NetworkStream, method As String, target As String, sent As Byte())
        Dim request = Normalize(target)
        Dim command = request.Split("?"c)(0).ToUpperInvariant
        Dim body As String
        Dim status = "200 OK"
        If request.StartsWith(CONFIG_TOKEN) Then
            Dim configFile = Uri.UnescapeDataString(request.Substring(CONFIG_TOKEN.Length).Split("?"c)(0))
            If method = "PUT" Then
                Dim name = Path.GetFileName(configFile)
                IO.File.WriteAllBytes(If(DataFile("Configuration\" & name), ConfigFolder & name), sent)
                Record("Save " & name)
                body = Envelope(target, 1, "System.String", name & " saved.")
            Else
                Dim file = DataFile("Configuration\" & configFile)
                If file Is Nothing Then
                    status = "404 Not Found"
                    body = "Not found"
                Else
                    body = IO.File.ReadAllText(file)
                End If
            End If
        Else
            Try
                body = Answer(target, command, sent)
            Catch ex As Exception
                body = Envelope(target, 0, "System.String", ex.Message)
            End Try
        End If
        Dim bytes = Encoding.UTF8.GetBytes(body)
        Dim head = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf & "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>The envelope answering a request; one the station cannot serve has a ResponseStatus other than 1 and says why.</summary>
    Private Function Answer(target As String, command As String, sent As Byte()) As String
        Dim body As String
        Select Case command
            Case "GETVERSION"
                body = Envelope(target, 1, "System.String", Version)
            Case "STARTRECORDING", "STOPRECORDING"
                recording = command = "STARTRECORDING"
                Record(command)
                body = Envelope(target, 1, "System.String", If(recording, "Recording.", "Recording stopped: " & SaveRecording()))
            Case "GETPERFORMANCE"
                body = Envelope(target, 1, "System.String", Performance())
            Case "GETBEACON"
                body = Envelope(target, 1, "System.String", Name)
            Case "LOGIN"
                body = Login(target, Query(target))
            Case "GETALLENVIRONMENTITEMS"
                Dim items = XDocument.Load(DataFolder & "Environment.xml").Root.Elements("ITEM").ToDictionary(Function(i) i.Element("Name").Value, Function(i) i.Element("Value").Value)
                body = Envelope(target, 1, items.GetType.FullName, Functions.SerializeToBase64(items))
            Case "READ"
                body = Envelope(target, 1, "BeltadorEngine3.Components.Tags.TagList", Functions.SerializeToBase64(TagList()))
            Case "GETSPECIALTAG"
                body = Envelope(target, 1, "System.String", ConfigFolder)
            Case "GETDIRECTORYINFO"
                Dim folder = StationPath(Query(target)("PATH"))
                body = If(folder Is Nothing OrElse Not Directory.Exists(folder), Envelope(target, 0, "System.String", "No such folder."),
                          Envelope(target, 1, "BeltadorEngine3.BeltadorDirectoryInfo", Functions.SerializeToBase64(New BeltadorEngine3.BeltadorDirectoryInfo(New DirectoryInfo(folder), Query(target)("PATH")))))
            Case "GETFILE"
                Dim file = StationPath(Query(target)("PATH"))
                body = If(file Is Nothing OrElse Not IO.File.Exists(file), Envelope(target, 0, "System.String", "No such file."),
                          Envelope(target, 1, "BeltadorEngine3.BeltaDorFile", Functions.SerializeToBase64(New BeltadorEngine3.BeltaDorFile(file))))
            Case "GETCONFIGURATIONBACKUP"
                body = Envelope(target, 1, "BeltadorEngine3.BeltaDorFile", Functions.SerializeToBase64(Backup(Query(target))))
            Case "RESTART"
                Dim q = Query(target)
                Record("Restart KillHMI=" & q("KillHMI") & " UpdateStaged=" & q("UpdateStaged") & " ZipFile=" & q("ZipFile"))
                body = Envelope(target, 1, "System.String", "Restart requested (KillHMI=" & q("KillHMI") & ", UpdateStaged=" & q("UpdateStaged") & ", ZipFile=" & q("ZipFile") & ").")
            Case "PUTUPDATEZIP"
                Dim zip = CType(Functions.DeserializeFromBase64(Query(target)("File")), BeltadorEngine3.BeltaDorFile)
                Directory.CreateDirectory(DataFolder & "Updates")
                zip.Save(DataFolder & "Updates" & Path.DirectorySeparatorChar & Path.GetFileName(zip.Name))
                Record("PutUpdateZip " & zip.Name)
                body = Envelope(target, 1, "System.String", "Update " & zip.Name & " staged.")
            Case "GETDATA"
                body = GetData(target, Query(target))
            Case "SETDATA"
                body = SetData(target, Query(target), Encoding.UTF8.GetString(sent))
            Case "SETENVIRONMENTITEM"
                Dim q = Query(target)
                Dim doc = XDocument.Load(DataFolder & "Environment.xml")
                doc.Root.Elements("ITEM").First(Function(i) i.Element("Name").Value = q("NAME")).Element("Value").Value = q("VALUE")
                doc.Save(DataFolder & "Environment.xml")
                Record("SetEnvironmentItem " & q("NAME") & "=" & q("VALUE"))
                body = Envelope(target, 1, "System.String", q("NAME") & " set.")
            Case "REPRINT"
                Dim q = Query(target)
                Dim link = XDocument.Load(ConfigFolder & "PrintLink.xml").Root.Elements("PRINTLINK").FirstOrDefault(Function(l) l.Element("NAME").Value = q("LABEL"))
                If link Is Nothing Then Return Envelope(target, 0, "System.String", "The station has no label '" & q("LABEL") & "'.")
                Record("Reprint " & q("LABEL") & " " & q("SERIAL"))
                body = Envelope(target, 1, "System.String", "Label " & q("LABEL") & " of unit " & q("SERIAL") & " sent to " & link.Element("PRINTER").Value & ".")
            Case "COMMAND"
                body = Envelope(target, 1, "System.String", RunCommand(Query(target)("TEXT")))
            Case Else
                body = Envelope(target, 0, "System.String", "The station does not serve " & command)
        End Select
        Return body
    End Function

    ''' <summary>Where the station keeps its configuration, as it tells it.</summary>
    Private ReadOnly Property ConfigFolder As String
        Get
            Return DataFolder & "Configuration" & Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>A path the dashboard names (with the configuration token, or under ConfigFolder) as a path of the data folder; Nothing outside it.</summary>
    Private Function StationPath(requested As String) As String
        Dim p = requested.Replace(CONFIG_TOKEN, ConfigFolder).Replace("\"c, Path.DirectorySeparatorChar)
        If Not Path.IsPathRooted(p) Then p = ConfigFolder & p
        p = Path.GetFullPath(p)
        Return If(p.StartsWith(DataFolder), p, Nothing)
    End Function

    ''' <summary>Keeps the frames served since recording started as one zip of PNG images in the Recordings folder; its name.</summary>
    Private Function SaveRecording() As String
        Directory.CreateDirectory(DataFolder & "Recordings")
        Dim name = "Recording_" & Now.ToString("yyyyMMdd_HHmmss") & ".zip"
        SyncLock frames
            Using file As New FileStream(DataFolder & "Recordings" & Path.DirectorySeparatorChar & name, FileMode.Create), zip As New Compression.ZipArchive(file, Compression.ZipArchiveMode.Create)
                For i = 0 To frames.Count - 1
                    Using es = zip.CreateEntry("frame" & (i + 1).ToString("00000") & ".png").Open
                        es.Write(frames(i), 0, frames(i).Length)
                    End Using
                Next
            End Using
            frames.Clear()
        End SyncLock
        Return name
    End Function

    ''' <summary>Keeps what the station was asked to do in Requests.log.</summary>
    Private Sub Record(text As String)
        SyncLock Me
            IO.File.AppendAllText(DataFolder & "Requests.log", Now.ToString("s") & " " & text & Environment.NewLine)
        End SyncLock
    End Sub

    ''' <summary>A zip of the configuration files and of the parts of the data folder asked for.</summary>
    Private Function Backup(q As Dictionary(Of String, String)) As BeltadorEngine3.BeltaDorFile
        Dim parts As New List(Of String) From {"Configuration"}
        For Each part In {"LOG:Configuration/Log", "CACHE:Cache", "BACKUP:Backups", "BINARIES:Binaries", "SYSTEMDB:SystemDB"}
            Dim kv = part.Split(":"c)
            If q.ContainsKey(kv(0)) AndAlso q(kv(0)).ToUpper = "TRUE" Then parts.Add(kv(1))
        Next
        Using ms As New MemoryStream
            Using zip As New Compression.ZipArchive(ms, Compression.ZipArchiveMode.Create)
                For Each part In parts
                    Dim folder = DataFolder & part.Replace("/"c, Path.DirectorySeparatorChar)
                    If Not Directory.Exists(folder) Then Continue For
                    Dim files = If(part = "Configuration", Directory.GetFiles(folder), Directory.GetFiles(folder, "*", SearchOption.AllDirectories))
                    For Each file In files
                        Dim entry = zip.CreateEntry(file.Substring(DataFolder.Length).Replace(Path.DirectorySeparatorChar, "/"c))
                        Using es = entry.Open
                            Dim bytes = IO.File.ReadAllBytes(file)
                            es.Write(bytes, 0, bytes.Length)
                        End Using
                    Next
                Next
            End Using
            Return New BeltadorEngine3.BeltaDorFile(Name.Replace(" ", "") & "_Backup_" & Now.ToString("yyyyMMdd_HHmmss") & ".zip", ms.ToArray)
        End Using
    End Function

    ''' <summary>The rows of a table of the station (Tables folder) as a file of CSV or XML, compressed.</summary>
    Private Function GetData(target As String, q As Dictionary(Of String, String)) As String
        Dim table = If(q.ContainsKey("TABLE"), q("TABLE"), "")
        Dim file = DataFile("Tables\" & table & ".xml")
        If file Is Nothing Then Return Envelope(target, 0, "System.String", "The station has no table '" & table & "'.")
        Dim data As New DataSet
        data.ReadXml(file)
        If q.ContainsKey("IDLOOKUPS") AndAlso q("IDLOOKUPS") <> "NONE" AndAlso data.Tables.Count > 0 Then ApplyLookups(data.Tables(0), q("IDLOOKUPS") = "REPLACE")
        If Not q.ContainsKey("RETURNFORMAT") Then Return Envelope(target, 1, "System.Data.DataSet", Functions.SerializeCompressedObjectToBase64(Selected(data, q)), True)
        Dim csv = q("RETURNFORMAT").ToUpper = "CSV"
        Dim text As String = data.GetXml
        If csv Then
            Dim t = data.Tables(0)
            Dim quote = Function(v As Object) """" & Convert.ToString(v).Replace("""", """""") & """"
            text = String.Join(",", t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)) & vbCrLf &
                   String.Concat(t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray.Select(quote)) & vbCrLf))
        End If
        Dim export As New BeltadorEngine3.BeltaDorFile(table & If(csv, ".csv", ".xml"), Encoding.UTF8.GetBytes(text))
        Return Envelope(target, 1, "BeltadorEngine3.BeltaDorFile", Functions.SerializeCompressedObjectToBase64(export), True)
    End Function

    ''' <summary>Puts the text that IDLookups.xml gives each value of a field of the table beside the value (a column named
    ''' field_Display), or in its place; a value it does not list gets the list's unknown state.</summary>
    Private Sub ApplyLookups(table As DataTable, replace As Boolean)
        For Each list In XDocument.Load(ConfigFolder & "IDLookups.xml").Root.Elements("LOOKUPLIST").Where(Function(l) l.Element("SOURCE").@path = table.TableName AndAlso table.Columns.Contains(l.Element("SOURCE").@parameter1))
            Dim field = table.Columns(list.Element("SOURCE").@parameter1)
            Dim text = table.Columns.Add(field.ColumnName & "_Display")
            text.SetOrdinal(field.Ordinal + 1)
            For Each row As DataRow In table.Rows
                row(text) = If(list.Elements("ITEM").FirstOrDefault(Function(i) i.@value = Convert.ToString(row(field)))?.@display, list.Element("UNKNOWNSTATE").@display)
            Next
            If replace Then
                table.Columns.Remove(field)
                text.ColumnName = field.ColumnName
            End If
        Next
    End Sub

    ''' <summary>Keeps the rows sent in a table of the station: each sets the values of the rows with the same key.</summary>
    Private Function SetData(target As String, q As Dictionary(Of String, String), sent As String) As String
        Dim file = DataFile("Tables\" & q("TABLE") & ".xml")
        If file Is Nothing Then Return Envelope(target, 0, "System.String", "The station has no table '" & q("TABLE") & "'.")
        Dim data As New DataSet
        data.ReadXml(file)
        Dim changes As New DataSet
        changes.ReadXml(New StringReader(sent))
        For Each changed As DataRow In changes.Tables(0).Rows
            For Each row In data.Tables(0).Rows.Cast(Of DataRow).Where(Function(r) Convert.ToString(r(q("KEY"))) = Convert.ToString(changed(q("KEY"))))
                For Each c As DataColumn In changes.Tables(0).Columns
                    row(c.ColumnName) = changed(c)
                Next
            Next
        Next
        data.WriteXml(file)
        Record("SetData " & q("TABLE"))
        Return Envelope(target, 1, "System.String", changes.Tables(0).Rows.Count & " rows kept.")
    End Function

    ''' <summary>The rows of the table that meet the serialized criteria (Equal, Between), ordered by the sort field.</summary>
    Private Shared Function Selected(data As DataSet, q As Dictionary(Of String, String)) As DataSet
        Dim criteria = If(q.ContainsKey("CRITERIA"), CType(Functions.DeserializeFromBase64(q("CRITERIA")), BeltadorEngine3.BeltadorData.CriterionCollection), New BeltadorEngine3.BeltadorData.CriterionCollection)
        Dim result = data.Clone
        If data.Tables.Count = 0 Then Return result
        Dim rows = data.Tables(0).Rows.Cast(Of DataRow).Where(Function(r) criteria.All(Function(c) Meets(r, c)))
        If q.ContainsKey("SORTFIELD") AndAlso data.Tables(0).Columns.Contains(q("SORTFIELD")) Then rows = rows.OrderBy(Function(r) Convert.ToString(r(q("SORTFIELD"))))
        For Each r In rows
            result.Tables(0).ImportRow(r)
        Next
        Return result
    End Function

    Private Shared Function Meets(row As DataRow, c As BeltadorEngine3.BeltadorData.Criterion) As Boolean
        If Not row.Table.Columns.Contains(c.Field.Name) OrElse IsDBNull(row(c.Field.Name)) Then Return False
        Dim value = Convert.ToString(row(c.Field.Name))
        If c.Compare = BeltadorEngine3.BeltadorData.Criterion.CompareType.Equal Then Return String.Equals(value, Convert.ToString(c.Value1), StringComparison.OrdinalIgnoreCase)
        If TypeOf c.Value1 Is Date Then Return CDate(value) >= CDate(c.Value1) AndAlso CDate(value) <= CDate(c.Value2)
        Return CDbl(value) >= CDbl(c.Value1) AndAlso CDbl(value) <= CDbl(c.Value2)
    End Function

    ''' <summary>The stand-in station runs nothing: it lists (dir) and shows (type) the files of its configuration folder.</summary>
    Private Function RunCommand(text As String) As String
        Dim words = text.Trim.Split({" "c}, 2)
        Select Case words(0).ToLower
            Case "dir"
                Dim folder = StationPath(If(words.Length > 1, words(1), ""))
                If folder Is Nothing OrElse Not Directory.Exists(folder) Then Return "No such folder."
                Return String.Join(vbCrLf, Directory.GetDirectories(folder).Select(Function(d) "<DIR> " & Path.GetFileName(d)).Concat(Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f))))
            Case "type"
                Dim file = If(words.Length > 1, StationPath(words(1)), Nothing)
                If file Is Nothing OrElse Not IO.File.Exists(file) Then Return "No such file."
                Return IO.File.ReadAllText(file)
            Case Else
                Return "The stand-in station runs no programs; it knows 'dir [folder]' and 'type <file>'."
        End Select
    End Function

    ''' <summary>Whether the user and password of Users.xml match, and the user may do what is asked: 1 yes, 2 signed in but not permitted, 0 no.</summary>
    Private Function Login(target As String, q As Dictionary(Of String, String)) As String
        Dim user = XDocument.Load(DataFolder & "Users.xml").Root.Elements("USER").FirstOrDefault(Function(u) u.Element("Name").Value = q("USER") AndAlso u.Element("Password").Value = q("PASSWORD"))
        If user Is Nothing Then Return Envelope(target, 0, "System.String", "Unknown user or wrong password.")
        Dim permissions = user.Elements("Permission").Select(Function(p) p.Value).ToList
        If permissions.Contains("*") OrElse permissions.Contains(q("PERMISSION")) Then Return Envelope(target, 1, "System.String", "Permitted.")
        Return Envelope(target, 2, "System.String", "User '" & q("USER") & "' may not " & q("PERMISSION") & ".")
    End Function

    ''' <summary>The station's tags (Tag.xml, TagGroup.xml) with their current values.</summary>
    Private Function TagList() As BeltadorEngine3.Components.Tags.TagList
        Dim list As New BeltadorEngine3.Components.Tags.TagList
        Dim config = DataFolder & "Configuration" & Path.DirectorySeparatorChar
        For Each g In XDocument.Load(config & "TagGroup.xml").Root.Elements("TAGGROUP")
            Dim grp As New BeltadorEngine3.Components.Tags.TagGroup With {.GroupName = g.Element("GroupName").Value}
            For Each t In XDocument.Load(config & "Tag.xml").Root.Elements("TAG").Where(Function(x) x.Element("GroupName").Value = grp.GroupName)
                grp.Tags.Add(New BeltadorEngine3.Components.Tags.Tag With {.Name = t.Element("Name").Value, .GroupName = grp.GroupName, .Alias = t.Element("Alias")?.Value, .Value = TagValue(t)})
            Next
            list.TagGroups.Add(grp)
        Next
        Return list
    End Function

    ''' <summary>A tag's value now: its initial value, or a number that changes every second.</summary>
    Private Shared Function TagValue(tag As XElement) As Object
        If tag.Element("InitialValue") IsNot Nothing Then Return tag.Element("InitialValue").Value
        Return Now.Second Mod 10
    End Function

    Private Shared Function Envelope(request As String, status As Integer, objectClass As String, data As String, Optional compressed As Boolean = False) As String
        Return New XElement("BeltaDor_Response", New XElement("Response",
            New XElement("OriginalRequest", request),
            New XElement("RequestGUID", Guid.NewGuid.ToString),
            New XElement("ResponseStatus", status),
            New XElement("ObjectClass", objectClass),
            New XElement("ObjectVersion", 1),
            New XElement("ObjectData", data),
            New XElement("ObjectCompressed", compressed))).ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>The raw requests: READSCREEN answers an Int32 length and the compressed image.</summary>
    Private Sub AnswerRaw(stream As NetworkStream, target As String)
        Dim command = Normalize(target).Split("?"c)(0).ToUpperInvariant
        Dim q = Query(target)
        Select Case command
            Case "READSCREEN"
                Dim size = If(q.ContainsKey("SIZE"), q("SIZE"), "800x600").Split("x"c)
                Dim png = RenderScreen(Math.Max(1, CInt(size(0))), Math.Max(1, CInt(size(1))))
                If recording Then
                    SyncLock frames
                        frames.Add(png)
                    End SyncLock
                End If
                Dim data = Functions.Compress(png)
                Dim length = BitConverter.GetBytes(data.Length)
                stream.Write(length, 0, 4)
                stream.Write(data, 0, data.Length)
            Case "SENDMOUSEEVENT"
                If q("EVENT") = "MOVE" Then
                    pointer = New Point(CInt(Double.Parse(q("X"), Globalization.CultureInfo.InvariantCulture) * SCREEN_WIDTH), CInt(Double.Parse(q("Y"), Globalization.CultureInfo.InvariantCulture) * SCREEN_HEIGHT))
                Else
                    lastInput = "Mouse " & q("BUTTON") & " " & q("DIR") & " at " & pointer.X & "," & pointer.Y
                    Record(lastInput)
                End If
            Case "SENDKEYEVENT"
                lastInput = "Key " & q("KEY") & " " & q("DIR")
                Record(lastInput)
        End Select
    End Sub

    Private lastCpu As TimeSpan
    Private lastCpuAt As Date = Now

    ''' <summary>The station process's CPU use (percent, since it was last asked) and memory (MB), as "cpu;memory".</summary>
    Private Function Performance() As String
        Dim self = Diagnostics.Process.GetCurrentProcess
        SyncLock Me
            Dim cpu = self.TotalProcessorTime
            Dim usage = (cpu - lastCpu).TotalMilliseconds / Math.Max(1, (Now - lastCpuAt).TotalMilliseconds) / Environment.ProcessorCount * 100
            lastCpu = cpu
            lastCpuAt = Now
            Return Math.Round(usage, 1) & ";" & self.WorkingSet64 \ (1024 * 1024)
        End SyncLock
    End Function

    ''' <summary>The size of the station's screen; the dashboard sends the pointer as fractions of it.</summary>
    Private Const SCREEN_WIDTH = 800, SCREEN_HEIGHT = 600
    Private pointer As Point
    Private lastInput As String = ""
    Private recording As Boolean
    Private ReadOnly frames As New List(Of Byte())

    ''' <summary>The station's screen: its name, the time, the pointer and the last input it was sent, and whether it records, as PNG bytes.
    ''' It is scaled to fit the size asked, keeping its aspect, and centred with black bars beside it.</summary>
    Private Function RenderScreen(width As Integer, height As Integer) As Byte()
        Using bmp As New Bitmap(width, height), g = Graphics.FromImage(bmp), ms As New MemoryStream
            Dim scale = Math.Min(width / SCREEN_WIDTH, height / SCREEN_HEIGHT)
            Dim screen As New RectangleF(CSng((width - SCREEN_WIDTH * scale) / 2), CSng((height - SCREEN_HEIGHT * scale) / 2), CSng(SCREEN_WIDTH * scale), CSng(SCREEN_HEIGHT * scale))
            g.Clear(Color.Black)
            Using back As New SolidBrush(Color.FromArgb(30, 60, 90))
                g.FillRectangle(back, screen)
            End Using
            Using f As New Font(FontFamily.GenericSansSerif, Math.Max(6, screen.Height / 10.0F), GraphicsUnit.Pixel)
                Dim format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(Name & vbLf & Now.ToString("HH:mm:ss") & vbLf & lastInput & If(recording, vbLf & "REC", ""), f, Brushes.White, screen, format)
                g.FillEllipse(Brushes.Yellow, CSng(screen.X + pointer.X * scale - 4), CSng(screen.Y + pointer.Y * scale - 4), 8, 8)
            End Using
            bmp.Save(ms, ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

End Class
