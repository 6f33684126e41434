''' <summary>
''' The dashboard's menu images, and the tray icon whose menu shows and hides its windows.
''' The images are blank placeholders (the online dots green and red) at the SystemIconSize environment item's size.
''' </summary>
Public Module Mod_DashboardMain
    Public imgAdd, imgAdminTools, imgAdministration, imgBackup, imgBroadcast, imgConsole, imgCyretorIcon, imgData,
        imgDetails, imgDocumentation, imgEnvironment, imgFolder, imgGreenDot, imgGroup, imgLive, imgLog, imgMail,
        imgPrinting, imgRecipie, imgRedDot, imgRedX, imgRestart, imgSaveData, imgSecurity, imgSniffer,
        imgSnifferHistory, imgTag, imgTrash, imgVersion As Image

    Private ReadOnly trayMenu As New ContextMenu
    Private ReadOnly trayIcon As New NotifyIcon With {.Text = "DorviRio", .ContextMenu = trayMenu}

    Sub New()
        LoadImages()
        AddHandler trayMenu.Popup, Sub() AddWindowItems()
        trayIcon.Icon = DorviRio.dash?.Icon
        trayIcon.Visible = True
    End Sub

    ''' <summary>The tray icon's menu: an item for each open window, tagged with it, that shows or hides it.</summary>
    Public ReadOnly Property myShowHideMenu As ContextMenu
        Get
            AddWindowItems()
            Return trayMenu
        End Get
    End Property

    ''' <summary>(Re)makes the menu images at the SystemIconSize environment item's size; the online dots are their colour.</summary>
    Public Sub LoadImages()
        Dim item = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems(ENVIRONMENT_ITEM_ICON_SIZE_NAME)
        Dim size As Integer = If(item Is Nothing, 16, CInt(item.Value))
        Dim blank = Function() New Bitmap(size, size)
        Dim dot = Function(colour As Color)
                      Dim image As New Bitmap(size, size)
                      Using g = Graphics.FromImage(image), brush As New SolidBrush(colour)
                          g.FillEllipse(brush, size \ 4, size \ 4, size \ 2, size \ 2)
                      End Using
                      Return image
                  End Function
        imgAdd = blank() : imgAdminTools = blank() : imgAdministration = blank() : imgBackup = blank()
        imgBroadcast = blank() : imgConsole = blank() : imgCyretorIcon = blank() : imgData = blank()
        imgDetails = blank() : imgDocumentation = blank() : imgEnvironment = blank() : imgFolder = blank()
        imgGreenDot = dot(Color.Green) : imgGroup = blank() : imgLive = blank() : imgLog = blank() : imgMail = blank()
        imgPrinting = blank() : imgRecipie = blank() : imgRedDot = dot(Color.Red) : imgRedX = blank()
        imgRestart = blank() : imgSaveData = blank() : imgSecurity = blank() : imgSniffer = blank()
        imgSnifferHistory = blank() : imgTag = blank() : imgTrash = blank() : imgVersion = blank()
    End Sub

    ''' <summary>Gives each open top-level window an item in the tray menu, named for what a click does.</summary>
    Private Sub AddWindowItems()
        For Each f As Form In Application.OpenForms
            If f.IsMdiChild OrElse f.Name = "Toast" OrElse f.GetType.Assembly Is GetType(Form).Assembly Then Continue For
            Dim item = trayMenu.MenuItems.Cast(Of MenuItem).FirstOrDefault(Function(m) m.Tag Is f)
            If item Is Nothing Then
                item = New MenuItem With {.Tag = f}
                AddHandler item.Click, Sub()
                                           If f.Visible Then f.Hide() Else f.Show() : f.Activate()
                                       End Sub
                AddHandler f.VisibleChanged, Sub() item.Text = If(f.Visible, "Hide '", "Show '") & f.Text & "'"
                AddHandler f.FormClosed, Sub() trayMenu.MenuItems.Remove(item)
                trayMenu.MenuItems.Add(item)
                If trayIcon.Icon Is Nothing Then trayIcon.Icon = f.Icon
            End If
            item.Text = If(f.Visible, "Hide '", "Show '") & f.Text & "'"
        Next
    End Sub

    ''' <summary>Tells the user that the window went on running in the tray.</summary>
    Public Sub NotifyUser()
        trayIcon.ShowBalloonTip(5000, "DorviRio", "DorviRio is still running. Use its tray icon to show the window again.", ToolTipIcon.Info)
    End Sub
End Module
