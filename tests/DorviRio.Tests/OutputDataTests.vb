' Exercises the output-data features of the dashboard against live stations: the multi-selection
' tile menu (restart, backup, update), viewing the engine log, remote file drop, screen
' recordings, viewing output data online or from an offline cache, and Copy Data exports. Each
' test first builds a station data folder with StationData, often editing it in a callback. It
' then starts the dashboard on that folder, drives menus and dialogs through the DashboardTest
' helpers, and checks the files the station writes or the forms the dashboard opens. Expected
' message boxes are queued with AnswerMessage before the click that raises them.
Imports DorviRio.Controls
Imports BeltadorNeighborhood

<TestFixture>
Public Class OutputDataTests
    Inherits DashboardTest

    ''' <summary>
    ''' Prefixes the path with Systems &gt; Groupings &gt; Charger 1, so StationMenu(form, "Output
    ''' Data", "Copy Data") resolves Systems &gt; Groupings &gt; Charger 1 &gt; Output Data &gt;
    ''' Copy Data.
    ''' </summary>
    Private Function StationMenu(form As Form, ParamArray path As String()) As ToolStripMenuItem
        Return MenuItem(form, {"Systems", "Groupings", "Charger 1"}.Concat(path).ToArray)
    End Function

    <Test>
    Public Sub SelectedTilesAreRestartedBackedUpAndUpdated()
        Dim data = StationData()
        ' Two more stations, each with its own data folder, back the Second and Third systems.
        ' Their ports go through StartStation before StartOn reads them.
        Dim others = {StationData(), StationData()}
        Dim ports = {0, 0}
        Dim stations = {StartStation(ports(0), others(0)), StartStation(ports(1), others(1))}
        ' The Finally kills the extra station processes even when an assertion fails partway.
        Try
            Dim form = StartOn(data, Tuple.Create("Second", ports(0)), Tuple.Create("Third", ports(1)))
            Dim tiles = Descendants(Of SystemDockPanel)(form)
            Dim tile = tiles.Single(Function(t) t.system.Display = "Charger 1")
            ' The multi-selection actions live on the menu held in the tile's Tag, not on its own
            ' ContextMenuStrip.
            Dim multiMenu = CType(tile.Tag, ContextMenuStrip).Items.Cast(Of ToolStripItem)
            Dim log = Path.Combine(data, "Requests.log")
            tile.isSelected = True
            ' The operator lacks the restart right, so the queued answer closes the refusal and
            ' the log must not gain the restart request. The same click then succeeds as admin.
            SignIn("operator")
            AnswerMessage()
            multiMenu.Single(Function(i) i.Text = "Restart Selected").PerformClick()
            Assert.That(Not File.Exists(log) OrElse Not File.ReadAllText(log).Contains("Restart KillHMI=true"), "not restarted for a user without the right")
            SignIn("admin")
            multiMenu.Single(Function(i) i.Text = "Restart Selected").PerformClick()
            Assert.That(File.ReadAllText(log), Does.Contain("Restart KillHMI=true"))

            Dim saved = FilesFolder(tile.system)
            ' Clearing the files folder first makes the count of exactly one zip refer to this
            ' backup alone.
            If Directory.Exists(saved) Then Directory.Delete(saved, True)
            tile.isSelected = True
            multiMenu.Single(Function(i) i.Text = "Backup Selected").PerformClick()
            Assert.That(WaitFor(Function() Directory.Exists(saved) AndAlso Directory.GetFiles(saved, "*.zip").Length = 1))

            ' Update Selected acts on every tile, so all three systems must be online before they
            ' are selected.
            Assert.That(WaitFor(Function() tiles.All(Function(t) t.system.Online)))
            tiles.ForEach(Sub(t) t.isSelected = True)
            multiMenu.Single(Function(i) i.Text = "Update Selected").PerformClick()
            Dim update = form.MdiChildren.OfType(Of Global.DorviRio.RestartForm).Single
            Descendants(Of Button)(update).Single(Function(b) b.Name = "cmdRestart").PerformClick()
            ' A station counts as updated when its own Requests.log shows the staged update sent
            ' without a zip file.
            Dim restarted = Function(d As String) File.Exists(Path.Combine(d, "Requests.log")) AndAlso File.ReadAllText(Path.Combine(d, "Requests.log")).Contains("UpdateStaged=TRUE ZipFile=false")
            Assert.That(WaitFor(Function() {data}.Concat(others).All(restarted)), "each selected station without a zip")
        Finally
            Array.ForEach(stations, Sub(p) p.Kill())
        End Try
    End Sub

    <Test>
    Public Sub EngineLogShowsTheNewestLogEachTimeItIsAsked()
        Dim data = StationData(Sub(d)
                                   ' Backdating the two named logs leaves the choice of log to
                                   ' write times rather than to file names.
                                   File.SetLastWriteTime(Path.Combine(d, "Configuration", "Log", "Engine_20261213.log"), Now.AddDays(-2))
                                   File.SetLastWriteTime(Path.Combine(d, "Configuration", "Log", "Engine_20261214.log"), Now.AddDays(-1))
                                   File.WriteAllText(Path.Combine(d, "Station.xml"), "<STATION><Name>Charger 1</Name><Version>4.0.0</Version></STATION>")
                               End Sub)
        Dim form = StartOn(data)
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        ' Gathers the text of each open log window. Windows that have no text box yet are skipped,
        ' so the count only rises as fetches finish.
        Dim logs = Function() form.MdiChildren.OfType(Of BeltadorEngine3.LogForm).Where(Function(l) Descendants(Of TextBox)(l).Any).Select(Function(l) Descendants(Of TextBox)(l).Single.Text)
        For i = 1 To 3
            StationMenu(form, "View Engine Log").PerformClick()
        Next
        Assert.That(WaitFor(Function() logs().Count = 3, 20), "each fetch gives its connection back")
        Assert.That(logs(), Has.All.Contain("1000000043").And.All.Not.Contain("1000000041"))

        ' With every log file deleted, the next request has nothing to return and must end in the
        ' failure message.
        Array.ForEach(Directory.GetFiles(Path.Combine(data, "Configuration", "Log")), AddressOf File.Delete)
        Dim told = AnswerMessage()
        StationMenu(form, "View Engine Log").PerformClick()
        Assert.That(WaitFor(Function() told() IsNot Nothing) AndAlso told().StartsWith("Failed to get the current log file"), "an empty log folder is told")
    End Sub

    <Test>
    Public Sub FileDropSendsTheDroppedFileAndAMissingVideoFileGivesTheMessage()
        Dim data = StationData(Sub(d)
                                   ' The station already holds Empty.txt with text. Dropping an
                                   ' empty local file of that name must overwrite it with zero
                                   ' bytes.
                                   File.WriteAllText(Path.Combine(d, "Configuration", "Empty.txt"), "old text")
                                   File.WriteAllText(Path.Combine(d, "Station.xml"), "<STATION><Name>Charger 1</Name><Version>4.0.0</Version></STATION>")
                               End Sub)
        Dim form = StartOn(data)
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        StationMenu(form, "Remote File Drop").PerformClick()
        Dim drop = form.MdiChildren.OfType(Of BeltadorComponents.Video.FileDropForm).Single
        ' A name with '#' and a space must reach the station unchanged.
        Dim dropped = Path.Combine(folder, "Batch#7 Dropped.txt")
        File.WriteAllText(dropped, "from the dashboard")
        File.WriteAllText(Path.Combine(folder, "Empty.txt"), "")
        ' OnDragDrop is protected, so it is called by reflection with a FileDrop payload of both
        ' paths, as a real drop from the shell would deliver.
        drop.GetType.GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(drop, {New DragEventArgs(New DataObject(DataFormats.FileDrop, {dropped, Path.Combine(folder, "Empty.txt")}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "Batch#7 Dropped.txt")), [Is].EqualTo("from the dashboard"))
        Assert.That(File.ReadAllText(Path.Combine(data, "Configuration", "Empty.txt")), [Is].Empty)

        CloseAll()
        ' A fresh dashboard runs on a station whose Video.xml is removed, so opening Screen
        ' Recordings has no video file to load.
        form = StartOn(StationData(Sub(d) File.Delete(Path.Combine(d, "Configuration", "Video.xml"))))
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        Dim told = AnswerMessage()
        StationMenu(form, "Screen Recordings").PerformClick()
        Assert.That(told(), Does.StartWith("Failed to load remote Video file"))
    End Sub

    <Test>
    Public Sub OutputDataShowsTheStationsRowsOrTheCacheOfAnOfflineSystem()
        ' No station is started for the Dead Station port, so only Charger 1 is reachable.
        Dim form = Start(Tuple.Create("Dead Station", FreePort()))
        Assert.That(WaitFor(Function() GetInstance.Systems(0).Online))
        StationMenu(form, "Output Data", "View Output Data").PerformClick()
        Dim output = Application.OpenForms.OfType(Of BeltadorHybridUI.Output).Single
        Assert.That(ShownRows(output), [Is].EqualTo(5), "3 rows of FinalData and 2 of Recipes")

        Dim dead = GetInstance.Systems(1)
        ' A cached FinalData table with one row, written with its schema into the offline system's
        ' localhost_<port> folder. Its single row tells the cache apart from the five rows served
        ' live.
        Dim cache As New DataSet
        cache.Tables.Add("FinalData").Columns.Add("SerialNumber")
        cache.Tables(0).Rows.Add("1000000099")
        Directory.CreateDirectory(Path.Combine(folder, "localhost_" & dead.ListenPort))
        cache.WriteXml(Path.Combine(folder, "localhost_" & dead.ListenPort, "FinalData.xml"), XmlWriteMode.WriteSchema)
        File.WriteAllText(Path.Combine(folder, "localhost_" & dead.ListenPort, "Mail.xml"), "<MAIL><SERVER>smtp</SERVER></MAIL>")
        ' Answering Yes to the prompt switches the unreachable system to working offline before
        ' its output data is shown.
        Dim asked = WhenShown(AddressOf IsMessageBox, Sub(f)
                                                          Click(f, "Yes")
                                                      End Sub)
        MenuItem(form, "Systems", "Groupings", "Dead Station", "Output Data", "View Output Data").PerformClick()
        Assert.That(asked() AndAlso dead.WorkingOffline)
        Assert.That(ShownRows(Application.OpenForms.OfType(Of BeltadorHybridUI.Output).Last), [Is].EqualTo(1), "the cached table, not the downloaded file")
    End Sub

    <Test>
    Public Sub CopyDataSavesEachTableWithItsOwnRowsAsCsvXmlOrExcel()
        ' Recipes.xml is deleted, yet two tables are still listed. The later XML export checks
        ' that the missing table adds no rows.
        Dim form = StartOn(StationData(Sub(d) File.Delete(Path.Combine(d, "Tables", "Recipes.xml"))))
        StationMenu(form, "Output Data", "Copy Data").PerformClick()
        Dim dump = form.MdiChildren.OfType(Of Global.DorviRio.DataDump).Single
        Dim tables = Descendants(Of ListView)(dump).Single
        Assert.That(WaitFor(Function() tables.Items.Count = 2))
        Dim format = Descendants(Of ComboBox)(dump).Single
        ' Unchecking OpenBox keeps the exported files from being opened after each save.
        Descendants(Of CheckBox)(dump).Single(Function(c) c.Name = "OpenBox").Checked = False

        Dim csv = Path.Combine(folder, "final.csv")
        tables.Items(0).Selected = True
        ChooseFile(csv, "Save")
        Click(dump, Descendants(Of Button)(dump).Single(Function(b) b.Name = "cmdDownload").Text)
        Assert.That(File.ReadAllLines(csv).Length, [Is].EqualTo(4), "a header and 3 rows")
        ' Include keeps CompletionCode and adds CompletionCode_Display after it. Replace puts the
        ' display text in place of the code, so "1" becomes "Pass" and the column order shifts to
        ' RunDate, CompletionCode, Model.
        For Each lookup In {"Include", "Replace"}
            Member(Of RadioButton)(dump, "rad" & lookup).Checked = True
            tables.Items(0).Selected = True
            Dim looked = Path.Combine(folder, lookup & ".csv")
            ChooseFile(looked, "Save")
            Click(dump, Descendants(Of Button)(dump).Single(Function(b) b.Name = "cmdDownload").Text)
            Dim lines = File.ReadAllLines(looked)
            Assert.That(lines(0), Does.Contain(If(lookup = "Include", "CompletionCode,CompletionCode_Display,Model", "RunDate,CompletionCode,Model")))
            Assert.That(lines(1), Does.Contain(If(lookup = "Include", """1"",""Pass"",""AC-100""", ":12"",""Pass"",""AC-100""")))
        Next

        ' Index 1 gives XML. The Replace choice from the last loop pass is still selected and must
        ' apply to both tables in one file.
        format.SelectedIndex = 1
        tables.Items(0).Selected = True
        tables.Items(1).Selected = True
        Dim xml = Path.Combine(folder, "both.xml")
        ChooseFile(xml, "Save")
        Dim messages = CollectMessages()
        Click(dump, Descendants(Of Button)(dump).Single(Function(b) b.Name = "cmdDownload").Text)
        Dim saved As New DataSet
        saved.ReadXml(xml)
        Assert.That(saved.Tables("FinalData").Rows.Count, [Is].EqualTo(3), "FinalData's rows once; the missing Recipes table adds none")
        Assert.That(saved.Tables("FinalData").Rows(0)("CompletionCode"), [Is].EqualTo("Pass"), "Replace holds for several tables")
        Member(Of RadioButton)(dump, "radExclude").Checked = True

        ' Index 2 gives Excel, written as DataDump_*.xlsx into the folder without a save dialog.
        ' Only the first table is selected here.
        format.SelectedIndex = 2
        tables.SelectedItems.Clear()
        tables.Items(0).Selected = True
        Click(dump, Descendants(Of Button)(dump).Single(Function(b) b.Name = "cmdDownload").Text)
        Assert.That(WaitFor(Function() Directory.GetFiles(folder, "DataDump_*.xlsx").Length = 1))
        ' An .xlsx file is a zip package, so its sheets are counted as the entries under
        ' xl/worksheets/sheet.
        Dim sheets = Function(file As String)
                         Using archive = IO.Compression.ZipFile.OpenRead(file)
                             Return archive.Entries.Where(Function(e) e.FullName.StartsWith("xl/worksheets/sheet")).Count
                         End Using
                     End Function
        Assert.That(sheets(Directory.GetFiles(folder, "DataDump_*.xlsx").Single), [Is].EqualTo(1))
        ' Old exports are deleted so the next wait for exactly one file sees only the new one.
        Directory.GetFiles(folder, "DataDump_*.xlsx").ToList.ForEach(AddressOf File.Delete)
        CloseAll()
        ' A full station with both tables present must give one sheet for each selected table.
        form = StartOn(StationData())
        StationMenu(form, "Output Data", "Copy Data").PerformClick()
        dump = form.MdiChildren.OfType(Of Global.DorviRio.DataDump).Single
        tables = Descendants(Of ListView)(dump).Single
        Assert.That(WaitFor(Function() tables.Items.Count = 2))
        Descendants(Of CheckBox)(dump).Single(Function(c) c.Name = "OpenBox").Checked = False
        Descendants(Of ComboBox)(dump).Single.SelectedIndex = 2
        tables.Items(0).Selected = True
        tables.Items(1).Selected = True
        Click(dump, Descendants(Of Button)(dump).Single(Function(b) b.Name = "cmdDownload").Text)
        Assert.That(WaitFor(Function() Directory.GetFiles(folder, "DataDump_*.xlsx").Length = 1))
        Assert.That(sheets(Directory.GetFiles(folder, "DataDump_*.xlsx").Single), [Is].EqualTo(2), "a sheet for each table, with no save dialog")
    End Sub
End Class
