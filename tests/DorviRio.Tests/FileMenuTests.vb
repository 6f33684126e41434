Imports BeltadorHybridUI

<TestFixture>
Public Class FileMenuTests
    Inherits DashboardTest

    <Test>
    Public Sub ClosedOrHiddenWindowShowsAgainFromTheTray()
        Dim form = Start()
        ' Or evaluates both sides. The assertion holds only when the window is neither visible nor
        ' disposed, which means hidden.
        MenuItem(form, "File", "Close This Window").PerformClick()
        Assert.That(form.Visible Or form.IsDisposed, [Is].False, "closing hides the window")
        ' The tray entry is found by its Tag pointing at this form, and exactly one entry may
        ' point at it.
        Dim item = Mod_DashboardMain.myShowHideMenu.MenuItems.Cast(Of MenuItem).Single(Function(m) m.Tag Is form)
        Assert.That(item.Text, [Is].EqualTo("Show 'DorviRio'"))
        item.PerformClick()
        Assert.That(form.Visible)

        MenuItem(form, "File", "Hide This Window").PerformClick()
        Assert.That(form.Visible, [Is].False)
        ' The same tray item captured after closing also serves after hiding, so the entry has to
        ' outlive both.
        item.PerformClick()
        Assert.That(form.Visible)
    End Sub

    <Test>
    Public Sub EnvironmentSettingsAreShownKeptAndTakenByTheMenuImagesAndTheStart()
        Dim form = Start()
        MenuItem(form, "File", "Dashboard Environment Settings").PerformClick()
        Dim env = form.MdiChildren.OfType(Of Global.DorviRio.DashboardEnvironment).Single
        Dim fps = CType(env.Controls.Find("fpsUpDown", True).Single, NumericUpDown)
        ' A new settings window is expected to show 4 frames per second.
        Assert.That(fps.Value, [Is].EqualTo(4))
        ' No save button is clicked. The next lines show that changing the controls applies and
        ' stores the values at once, and the shared add image is already 40 pixels wide.
        fps.Value = 12
        CType(env.Controls.Find("udIconSize", True).Single, NumericUpDown).Value = 40
        CType(env.Controls.Find("chkSingleInstance", True).Single, CheckBox).Checked = True
        Assert.That(Mod_DashboardMain.imgAdd.Width, [Is].EqualTo(40))
        ' The menu must use the very image object that the icon size rebuilt, not a copy.
        Assert.That(MenuItem(form, "Systems", "Groupings", "Add Grouping...").Image, [Is].SameAs(Mod_DashboardMain.imgAdd))

        ' Reloading from the data folder reads back what the settings window wrote, so 12 and 40
        ' here prove the values were stored.
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.ReloadNeighborhood(folder)
        Assert.That(CInt(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("LiveFPS").Value), [Is].EqualTo(12))
        Assert.That(CInt(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("SystemIconSize").Value), [Is].EqualTo(40))
        MenuItem(form, "File", "Dashboard Environment Settings").PerformClick()
        ' Reopening adds a second settings child; Last takes the newest, whose checkbox must load
        ' as checked.
        Assert.That(CType(form.MdiChildren.OfType(Of Global.DorviRio.DashboardEnvironment).Last.Controls.Find("chkSingleInstance", True).Single, CheckBox).Checked, "one dashboard, as kept")
        ' MyApplication has a non-public constructor, hence the True. IsSingleInstance is read
        ' with both public and non-public flags because the application framework declares it
        ' Protected.
        Dim app = Activator.CreateInstance(GetType(Global.DorviRio.DorviRio).Assembly.GetType("DorviRio.My.MyApplication"), True)
        Assert.That(CBool(app.GetType.GetProperty("IsSingleInstance", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(app)), "the start keeps one dashboard")
    End Sub

    <Test>
    Public Sub OpenImageShowsThePictureOrTheErrorOfAFileThatIsNone()
        Dim form = Start()
        Dim picture = Path.Combine(folder, "picture.png")
        ' Using disposes the bitmap after saving, so the file is not held open.
        Using bmp As New Bitmap(30, 20)
            bmp.Save(picture, Imaging.ImageFormat.Png)
        End Using
        ' The answer is set up before the click because the dialog is modal and PerformClick
        ' blocks. The harness timer fills the dialog in while its loop pumps messages.
        Dim answered = ChooseFile(picture)
        MenuItem(form, "File", "Open Image").PerformClick()
        Assert.That(answered())
        Dim shown = form.MdiChildren.OfType(Of PrintImage).Single
        ' A picture of 30 by 20 proves the file chosen is the one shown.
        Assert.That(Descendants(Of PictureBox)(shown).Single.Image.Size, [Is].EqualTo(New Size(30, 20)))

        Dim notAnImage = Path.Combine(folder, "notes.txt")
        File.WriteAllText(notAnImage, "no picture here")
        Dim message As String = Nothing
        ' Both answers are set up before the click: the file dialog first, then the message box
        ' that follows it.
        ChooseFile(notAnImage)
        Dim told = WhenShown(Function(f) IsMessageBox(f), Sub(f)
                                                                                  message = MessageText(f)
                                                                                  f.Close()
                                                                              End Sub)
        MenuItem(form, "File", "Open Image").PerformClick()
        Assert.That(told(), "a message tells that the file is no image")
        ' A file that is not an image must not open a second viewer.
        Assert.That(form.MdiChildren.OfType(Of PrintImage).Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub ExitClosesTheWindow()
        Dim form = Start()
        MenuItem(form, "File", "Exit").PerformClick()
        ' WaitFor pumps messages for up to 15 seconds and accepts a form that was either disposed
        ' or hidden.
        Assert.That(WaitFor(Function() form.IsDisposed OrElse Not form.Visible))
    End Sub
End Class
