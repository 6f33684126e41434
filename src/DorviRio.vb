' Builds the items of a per-system drop-down menu and keeps one cached HTTP connection for sniffer
' tests. Each Add method creates one item or a small group, copies the parent item's Tag onto it,
' sets its text and an unscaled image, wires a click handler and appends it to the parent's
' drop-down, so the order of Add calls is the order shown. The copied Tag ties each click back to
' whatever the parent menu carries. GetSnifferTestsRepo reuses the connection held in three fields
' while its host and port still match, and GetUpdatedSnifferTestsRepo replaces it otherwise.
Imports BeltadorGraphics
Imports System.Data.SqlClient
Imports BeltadorComponents.SnifferTests

Partial Public Class DorviRio
    Inherits Form

#Region " Private vars "

    ''' <summary>
    ''' The one cached sniffer-test connection, shared by all systems this form serves; it is
    ''' replaced, not kept per system.
    ''' </summary>
    Dim snifferTestsRepo As SnifferTestHttpRepo
    ''' <summary>
    ''' Host the cached connection was built for, compared against HostToRead before reuse.
    ''' </summary>
    Dim snifferTestsHostName As String
    ''' <summary>
    ''' Port the cached connection was built for, kept as text and compared as text against
    ''' ListenPort before reuse.
    ''' </summary>
    Dim snifferTestsListenPort As String

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Appends one item; it has the same Tag as the parent, so the click handler can tell which
    ''' system to open a prompt for.
    ''' </summary>
    Private Sub AddOpenCommandLine(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuOpenCommandLine As New ToolStripMenuItem
        mnuOpenCommandLine.Tag = mnuParent.Tag
        mnuOpenCommandLine.Text = "Open Command Prompt"
        mnuOpenCommandLine.Image = imgConsole
        ' None draws the image at its own size instead of shrinking it to the menu's standard
        ' image size; every item in this file does the same.
        mnuOpenCommandLine.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuOpenCommandLine.Click, AddressOf OpenCommandPrompt
        mnuParent.DropDownItems.Add(mnuOpenCommandLine)

    End Sub

    ''' <summary>
    ''' Builds the Administration submenu and attaches it to the parent only after all of its
    ''' children are in place. Only the Administration item itself gets an image.
    ''' </summary>
    Private Sub AddAdministration(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuAdmin As New ToolStripMenuItem
        mnuAdmin.Tag = mnuParent.Tag
        mnuAdmin.Text = "Administration"
        mnuAdmin.Image = imgAdministration
        mnuAdmin.ImageScaling = ToolStripItemImageScaling.None

        ' One variable is reused for each child. Each New makes a fresh item, so items already
        ' added keep their own text, Tag and handler.
        Dim mnuChildAdmin As ToolStripMenuItem = Nothing

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "PLC Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        ' Each child carries the parent's Tag as well, because the click event's sender is the
        ' child, not the Administration item.
        AddHandler mnuChildAdmin.Click, AddressOf AdministerPLC
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Tag Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerTags
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Table Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerTables
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "ID Lookup Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerIDLookups
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Circuit Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerCircuits
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Cycle Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerCycles
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Recipe Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerRecipes
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Output Mapping Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerOutputMappings
        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Scan Item Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerScanItems

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Manual Operation Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerManualOperations

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Stream Sampling Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerStreamSamplings

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Modbus Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerModbus

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Analog Calibration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerAnalogCalibrations

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        ' A grouping item only: it has no Tag and no handler, so clicking it just opens its three
        ' print children.
        Dim dropDownPrinting As New ToolStripMenuItem("Printing")

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Print Layout Administration"
        mnuChildAdmin.Tag = mnuParent.Tag
        AddHandler mnuChildAdmin.Click, AddressOf AdministerPrintLayouts

        dropDownPrinting.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Print Mapping Administration"
        mnuChildAdmin.Tag = mnuParent.Tag
        AddHandler mnuChildAdmin.Click, AddressOf AdministerPrintMappings

        dropDownPrinting.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Print Link Administration"
        mnuChildAdmin.Tag = mnuParent.Tag
        AddHandler mnuChildAdmin.Click, AddressOf AdministerPrintLinks

        dropDownPrinting.DropDownItems.Add(mnuChildAdmin)

        ' Added after Analog Calibration and before Watchdog, which fixes the Printing group's
        ' position in the list.
        mnuAdmin.DropDownItems.Add(dropDownPrinting)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Watchdog Administration"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerWatchdog

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Leak Prompts"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerLeakPrompts

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        mnuChildAdmin = New ToolStripMenuItem
        mnuChildAdmin.Text = "Periodic Backups"
        mnuChildAdmin.Tag = mnuParent.Tag

        AddHandler mnuChildAdmin.Click, AddressOf AdministerPeriodicBackups

        mnuAdmin.DropDownItems.Add(mnuChildAdmin)

        ' Attached last, so the parent never shows a half-built Administration submenu.
        mnuParent.DropDownItems.Add(mnuAdmin)

    End Sub

    ''' <summary>
    ''' Adds the engine-log viewer. The same log image is used again by AddGetLogs.
    ''' </summary>
    Private Sub AddLog(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuLog As New ToolStripMenuItem
        mnuLog.Tag = mnuParent.Tag
        mnuLog.Text = "View Engine Log"
        mnuLog.Image = imgLog
        mnuLog.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuLog.Click, AddressOf ShowLog
        mnuParent.DropDownItems.Add(mnuLog)

    End Sub

    Private Sub AddVersion(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuVersion As New ToolStripMenuItem
        mnuVersion.Tag = mnuParent.Tag
        mnuVersion.Text = "System Version"
        mnuVersion.Image = imgVersion
        mnuVersion.ImageScaling = ToolStripItemImageScaling.None

        ' The lambda reads mnuVersion.Tag when the item is clicked, not when it is built, so a
        ' later change to the item's Tag is what ShowSystemVersion receives.
        AddHandler mnuVersion.Click, Sub() ShowSystemVersion(mnuVersion.Tag)

        mnuParent.DropDownItems.Add(mnuVersion)

    End Sub

    Private Sub AddClearCache(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuClearCache As New ToolStripMenuItem

        ' The parent's Tag is cast to BeltadorSystem here, while the menu is being built. A Tag of
        ' another type throws now rather than on click.
        Dim chosenSystem As BeltadorNeighborhood.BeltadorSystem = mnuParent.Tag

        mnuClearCache.Tag = mnuParent.Tag
        mnuClearCache.Text = "Clear Cache"
        mnuClearCache.Image = imgTrash
        mnuClearCache.ImageScaling = ToolStripItemImageScaling.None

        ' Unlike AddVersion, the lambda captures chosenSystem, which was read while building.
        ' Changing the item's Tag afterwards does not change which system's cache is cleared.
        AddHandler mnuClearCache.Click, Sub() ClearRemoteCache(chosenSystem)

        mnuParent.DropDownItems.Add(mnuClearCache)

    End Sub

    Private Sub AddVideo(ByVal mnuParent As ToolStripMenuItem)

        ' Screen recorder menu item.

        Dim mnuVideo As New ToolStripMenuItem
        mnuVideo.Tag = mnuParent.Tag
        mnuVideo.Text = "Screen Recordings"
        ' Shares the live-screen image with AddOpenScreenStream; only the text tells the two items
        ' apart.
        mnuVideo.Image = imgLive
        mnuVideo.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuVideo.Click, AddressOf ViewRemoteVideoRecorder

        mnuParent.DropDownItems.Add(mnuVideo)

    End Sub

    Private Sub AddFileDrop(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuFileDrop As New ToolStripMenuItem
        mnuFileDrop.Tag = mnuParent.Tag
        mnuFileDrop.Text = "Remote File Drop"
        ' The backup image is shared by this item, AddLastCache and AddGetBackup.
        mnuFileDrop.Image = imgBackup
        mnuFileDrop.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuFileDrop.Click, AddressOf LoadRemoteFileDrop

        mnuParent.DropDownItems.Add(mnuFileDrop)

    End Sub

    Private Sub AddLastCache(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuLastCache As New ToolStripMenuItem
        mnuLastCache.Tag = mnuParent.Tag
        mnuLastCache.Text = "Last Cache Date/Time"
        mnuLastCache.Image = imgBackup
        mnuLastCache.ImageScaling = ToolStripItemImageScaling.None

        AddHandler mnuLastCache.Click, AddressOf ShowLastCacheTime

        mnuParent.DropDownItems.Add(mnuLastCache)

    End Sub

    ''' <summary>
    ''' Adds the offline toggle. Its handler gets the item as sender and so has the system through
    ''' the item's Tag.
    ''' </summary>
    Private Sub AddWorkingOffline(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuWorkOffline As New ToolStripMenuItem
        mnuWorkOffline.Tag = mnuParent.Tag
        mnuWorkOffline.Text = "Work Offline"
        mnuWorkOffline.Image = imgFolder
        mnuWorkOffline.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuWorkOffline.Click, AddressOf SetWorkingOffline

        mnuParent.DropDownItems.Add(mnuWorkOffline)

    End Sub

    Private Sub AddSystemDetails(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuSystem As New ToolStripMenuItem
        mnuSystem.Tag = mnuParent.Tag
        mnuSystem.Text = "System Details"
        mnuSystem.Image = imgDetails
        mnuSystem.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuSystem.Click, AddressOf SystemClick
        mnuParent.DropDownItems.Add(mnuSystem)

    End Sub

    ''' <summary>
    ''' Adds the live-screen item, separate from the recordings item built by AddVideo.
    ''' </summary>
    Private Sub AddOpenScreenStream(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuScreenStream As New ToolStripMenuItem
        mnuScreenStream.Tag = mnuParent.Tag
        mnuScreenStream.Text = "Open Live Screen"
        mnuScreenStream.Image = imgLive
        mnuScreenStream.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuScreenStream.Click, AddressOf OpenScreenStream

        mnuParent.DropDownItems.Add(mnuScreenStream)

    End Sub

    ''' <summary>
    ''' Appends two items in a fixed order, editor first, then history; both carry the parent's Tag.
    ''' </summary>
    Private Sub AddSnifferTestEditor(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuEditSnifferTests As New ToolStripMenuItem()
        mnuEditSnifferTests.Tag = mnuParent.Tag
        mnuEditSnifferTests.Text = "Edit Sniffer Tests"
        mnuEditSnifferTests.Image = imgSniffer
        mnuEditSnifferTests.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuEditSnifferTests.Click, AddressOf EditSnifferTests
        mnuParent.DropDownItems.Add(mnuEditSnifferTests)

        Dim mnuViewSnifferHistory As New ToolStripMenuItem()
        mnuViewSnifferHistory.Tag = mnuParent.Tag
        mnuViewSnifferHistory.Text = "Sniffer History"
        mnuViewSnifferHistory.Image = imgSnifferHistory
        mnuViewSnifferHistory.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuViewSnifferHistory.Click, AddressOf ViewSniffHistory
        mnuParent.DropDownItems.Add(mnuViewSnifferHistory)

    End Sub

    ''' <summary>
    ''' Gives back the cached sniffer-test connection when it still matches this system, and
    ''' otherwise builds a new one. A match needs the stored host to equal mySystem.HostToRead and the
    ''' stored port to equal mySystem.ListenPort. With no cached connection yet, a new one is always
    ''' built.
    ''' </summary>
    Private Function GetSnifferTestsRepo(ByVal mySystem As BeltadorNeighborhood.BeltadorSystem) As SnifferTestHttpRepo

        ' The cache holds a single connection, so moving back and forth between two systems with
        ' different hosts or ports builds a new connection on every switch.
        If snifferTestsRepo Is Nothing Then Return GetUpdatedSnifferTestsRepo(mySystem)
        If Not snifferTestsHostName = mySystem.HostToRead Then Return GetUpdatedSnifferTestsRepo(mySystem)
        If Not snifferTestsListenPort = mySystem.ListenPort Then Return GetUpdatedSnifferTestsRepo(mySystem)

        ' Example: the cache was built for host h1 and port "5000". A system with host h1 and port
        ' "5000" reuses it, while port "5001" rebuilds it.
        Return snifferTestsRepo

    End Function

    ''' <summary>
    ''' Always builds a new connection and overwrites the cache fields, whatever they held before.
    ''' </summary>
    Private Function GetUpdatedSnifferTestsRepo(ByVal mySystem As BeltadorNeighborhood.BeltadorSystem) As SnifferTestHttpRepo
        ' CUShort needs ListenPort to be a whole number from 0 to 65535, or it throws. The host
        ' and port fields are set after this line, so they keep the cached connection's if it throws.
        snifferTestsRepo = New SnifferTestHttpRepo(mySystem.HostToRead, CUShort(mySystem.ListenPort))
        snifferTestsHostName = mySystem.HostToRead
        snifferTestsListenPort = mySystem.ListenPort

        Try
            ' The file-share path is optional. Any exception from the lookup or the conversion
            ' lands in the Catch, and the connection keeps whatever FileSharePath it has.
            Dim fileSharePathItem As BeltadorEngine3.BeltadorEnvironmentItem = mySystem.EnvironmentItems("SnifferTestFileSharePath")
            ' A path the new connection already has takes precedence; the environment value only
            ' fills an empty one.
            If fileSharePathItem IsNot Nothing AndAlso snifferTestsRepo.FileSharePath Is Nothing Then
                ' If Value is Nothing, ToString throws, the Catch swallows it, and the path stays
                ' unset.
                snifferTestsRepo.FileSharePath = fileSharePathItem.Value.ToString
            End If
        Catch ex As Exception
            ' Do nothing! Probably there's no option set! Use the default!
        End Try

        ' Returns the same object now held in snifferTestsRepo. If the path lookup failed, the
        ' connection is still cached without it, and it is not retried until the host or port
        ' changes.
        Return snifferTestsRepo
    End Function

    ''' <summary>
    ''' Adds the environment-settings editor; the handler finds the system through the item's Tag.
    ''' </summary>
    Private Sub AddEnvironment(ByVal mnuParent As ToolStripMenuItem)

        'environment settings
        Dim mnuSetEnvironment As New ToolStripMenuItem
        mnuSetEnvironment.Tag = mnuParent.Tag
        mnuSetEnvironment.Text = "Environment Settings"
        mnuSetEnvironment.Image = imgEnvironment
        mnuSetEnvironment.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuSetEnvironment.Click, AddressOf EditEnvironment

        mnuParent.DropDownItems.Add(mnuSetEnvironment)

    End Sub

    ''' <summary>
    ''' Adds the log-file download. Its text differs from AddLog's viewer item although both use the
    ''' same image.
    ''' </summary>
    Private Sub AddGetLogs(ByVal mnuParent As ToolStripMenuItem)

        'get logs
        Dim mnuGetLogs As New ToolStripMenuItem
        mnuGetLogs.Tag = mnuParent.Tag
        mnuGetLogs.Text = "Get Log Files"
        mnuGetLogs.Image = imgLog
        mnuGetLogs.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuGetLogs.Click, AddressOf GetLogs

        mnuParent.DropDownItems.Add(mnuGetLogs)

    End Sub

    ''' <summary>
    ''' Adds the configuration backup download; the item carries the parent's Tag like the rest.
    ''' </summary>
    Private Sub AddGetBackup(ByVal mnuParent As ToolStripMenuItem)

        Dim mnuGetBackup As New ToolStripMenuItem
        mnuGetBackup.Tag = mnuParent.Tag
        mnuGetBackup.Text = "Get Backup of Current Configuration"
        mnuGetBackup.Image = imgBackup
        mnuGetBackup.ImageScaling = ToolStripItemImageScaling.None
        AddHandler mnuGetBackup.Click, AddressOf GetBackup

        mnuParent.DropDownItems.Add(mnuGetBackup)

    End Sub

    ''' <summary>
    ''' A separator has no Tag or handler. It lands wherever the parent's list currently ends, so
    ''' its place depends on when it is called relative to the other Add methods.
    ''' </summary>
    Private Sub AddMenuSeparator(ByVal mnuParent As ToolStripMenuItem)
        Dim separator As New ToolStripSeparator
        mnuParent.DropDownItems.Add(separator)
    End Sub

#End Region

End Class
