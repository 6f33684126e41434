' Builds the per-system menu entries for the form: each Add helper creates one or more
' ToolStripMenuItem objects, copies the parent item's Tag onto them, gives them an unscaled image
' and a Click handler, and appends them to the parent's drop-down. Copying the Tag is what lets
' every handler recover the BeltadorSystem from sender.Tag without any other lookup. Entries
' appear in the order the helpers are called, and within a helper in the order the code adds them.
' The sniffer test entries share one cached SnifferTestHttpRepo, which is rebuilt whenever the
' target system's host or listen port differs from the cached one.
Imports BeltadorNeighborhood
Imports BeltadorComponents
Imports BeltadorComponents.SnifferTests
Imports BeltadorEngine3
Imports System.IO
Imports Microsoft.VisualBasic

Partial Public Class DorviRio
  Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Macros "

  ''' <summary>
  ''' The new item takes the parent's Tag so that OpenCommandPrompt, reading sender.Tag, acts on the
  ''' same system the parent menu was built for.
  ''' </summary>
  Private Sub AddOpenCommandLine(mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Open Command Prompt"
    mnu.Image = imgConsole
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf OpenCommandPrompt
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  ''' <summary>
  ''' Builds a nested "Administration" submenu whose leaf items each take mnuParent.Tag directly, so
  ''' every handler receives the system no matter how deeply the item sits.
  ''' </summary>
  Private Sub AddAdministration(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Administration"
    mnu.Image = imgAdministration
    mnu.ImageScaling = ToolStripItemImageScaling.None

    ' One variable is reused for every leaf, which is safe because each item is added to its
    ' drop-down before the variable is pointed at a new item.
    Dim mnuSub As ToolStripMenuItem = Nothing

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "PLC Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerPLC
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Tag Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerTags
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Table Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerTables
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "ID Lookup Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerIDLookups
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Circuit Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerCircuits
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Cycle Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerCycles
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Recipe Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerRecipes
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Output Mapping Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerOutputMappings
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Scan Item Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerScanItems
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Manual Operation Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerManualOperations
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Stream Sampling Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerStreamSamplings
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Modbus Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerModbus
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Analog Calibration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerAnalogCalibrations
    mnu.DropDownItems.Add(mnuSub)

    ' "Printing" gets no Tag and no Click handler; it only groups the three print items, and each
    ' of those carries the system itself.
    Dim mnuPrint As New ToolStripMenuItem("Printing")

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Print Layout Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerPrintLayouts
    mnuPrint.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Print Mapping Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerPrintMappings
    mnuPrint.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Print Link Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerPrintLinks
    mnuPrint.DropDownItems.Add(mnuSub)

    ' The Printing group is added after Analog Calibration and before Watchdog, so this line fixes
    ' where it appears in the submenu.
    mnu.DropDownItems.Add(mnuPrint)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Watchdog Administration"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerWatchdog
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Leak Prompts"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerLeakPrompts
    mnu.DropDownItems.Add(mnuSub)

    mnuSub = New ToolStripMenuItem
    mnuSub.Text = "Periodic Backups"
    mnuSub.Tag = mnuParent.Tag
    AddHandler mnuSub.Click, AddressOf AdministerPeriodicBackups
    mnu.DropDownItems.Add(mnuSub)

    ' The finished submenu is attached to the parent last, once every child and the Printing group
    ' are in place.
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddLog(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "View Engine Log"
    mnu.Image = imgLog
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf ShowLog
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddVersion(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "System Version"
    mnu.Image = imgVersion
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf GetSystemVersion
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  ''' <summary>
  ''' Adds a "Clear Cache" item; like the others, ClearCache finds the system through the Tag copied
  ''' here.
  ''' </summary>
  Private Sub AddClearCache(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    Dim mySystem As BeltadorSystem = mnuParent.Tag
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Clear Cache"
    mnu.Image = imgTrash
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf ClearCache
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddVideo(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Screen Recordings"
    mnu.Image = imgLive
    mnu.ImageScaling = ToolStripItemImageScaling.None
    Dim mySystem As BeltadorSystem = mnu.Tag
    AddHandler mnu.Click, AddressOf ShowScreenCaptureDirectory
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  ''' <summary>
  ''' Adds a "Remote File Drop" item that uses the same backup image as the cache-time and
  ''' configuration-backup items.
  ''' </summary>
  Private Sub AddFileDrop(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Remote File Drop"
    mnu.Image = imgBackup
    mnu.ImageScaling = ToolStripItemImageScaling.None
    Dim mySystem As BeltadorSystem = mnu.Tag
    AddHandler mnu.Click, AddressOf ShowRemoteFileDrop
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddLastCache(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Last Cache Date/Time"
    mnu.Image = imgBackup
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf LastCacheDate
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddWorkingOffline(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Work Offline"
    mnu.Image = imgFolder
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf WorkOffline
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddSystemDetails(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "System Details"
    mnu.Image = imgDetails
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf SystemClick
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  Private Sub AddOpenScreenStream(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Open Live Screen"
    mnu.Image = imgLive
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf OpenScreenStream
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  ''' <summary>
  ''' Adds two sibling items under the parent, the test editor first and then the sniffer history,
  ''' and both use the same system Tag.
  ''' </summary>
  Private Sub AddSnifferTestEditor(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Edit Sniffer Tests"
    mnu.Image = imgSniffer
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf EditSnifferTests
    mnuParent.DropDownItems.Add(mnu)
    Dim mnuHist As New ToolStripMenuItem
    mnuHist.Tag = mnuParent.Tag
    mnuHist.Text = "Sniffer History"
    mnuHist.Image = imgSnifferHistory
    mnuHist.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnuHist.Click, AddressOf ViewSniffHistory
    mnuParent.DropDownItems.Add(mnuHist)
  End Sub

  Private Async Sub ViewSniffHistory(sender As Object, e As EventArgs)
    ' The Tag must be a BeltadorSystem or Nothing. A Tag of any other type fails this conversion
    ' before the Nothing check runs.
    Dim sys As BeltadorSystem = sender.Tag
    If sys IsNot Nothing Then
      ' The repo comes from GetSnifferTestsRepo, so the picker reuses the cached repo when this
      ' system's host and port match it, and otherwise gets a rebuilt one.
      Dim picker As New HistoryPicker(sys, repo:=GetSnifferTestsRepo(sys), grpx:=imgSniffer)
      picker.Show()
    End If
  End Sub

  ''' <summary>
  ''' The handler is Async so it can await the predictive executive without blocking the UI thread;
  ''' the editor is only created and shown after that await completes.
  ''' </summary>
  Private Async Sub EditSnifferTests(sender As Object, e As EventArgs)
    Dim sys As BeltadorSystem = sender.Tag
    If sys IsNot Nothing Then
      ' The editor is constructed with this executive, so it cannot be built until the await
      ' returns.
      Dim predEx As PredictiveExecutive = Await PredictiveExecutive.GetPredictiveExec
      Dim testEditor As New SnifferTestEditor(sys, predEx, repo:=GetSnifferTestsRepo(sys), grpx:=imgSniffer)
      testEditor.Show()
    End If
  End Sub

  ''' <summary>
  ''' Returns the cached repo only when one exists and both its host and port match this system;
  ''' otherwise a new repo is built. Example: cached for host A and port 5000, a call for A:5000
  ''' returns it, but a call for A:5001 builds a new repo that replaces the cache, so only one repo
  ''' is ever held.
  ''' </summary>
  Private Function GetSnifferTestsRepo(mySystem As BeltadorSystem) As SnifferTestHttpRepo
    If snifferTestsRepo Is Nothing Then
      Return GetUpdatedSnifferTestsRepo(mySystem)
    ElseIf snifferTestsHostName <> mySystem.HostToRead Then
      Return GetUpdatedSnifferTestsRepo(mySystem)
    ElseIf snifferTestsListenPort <> mySystem.ListenPort Then
      Return GetUpdatedSnifferTestsRepo(mySystem)
    Else
      Return snifferTestsRepo
    End If
  End Function

  ''' <summary>
  ''' Creates a repo for the system, stores it in the shared cache, records the host and port that
  ''' GetSnifferTestsRepo compares against, and then tries to attach a file share path from the
  ''' environment.
  ''' </summary>
  Private Function GetUpdatedSnifferTestsRepo(mySystem As BeltadorSystem) As SnifferTestHttpRepo
    ' CUShort throws OverflowException for ports outside 0 to 65535; because that happens before
    ' the assignment, the previous cached repo and its host and port are left unchanged.
    snifferTestsRepo = New SnifferTestHttpRepo(mySystem.HostToRead, CUShort(mySystem.ListenPort))
    ' The host and port are stored once the repo is built, and later calls compare against them.
    snifferTestsHostName = mySystem.HostToRead
    snifferTestsListenPort = mySystem.ListenPort
    ' Any exception from the environment lookup is caught and ignored, so the repo is still
    ' returned, just without a path taken from the environment.
    Try
      Dim fileSharePathEnvItem As BeltadorEnvironmentItem = mySystem.EnvironmentItems("SnifferTestFileSharePath")
      ' A missing environment item leaves the path as the repo already has it.
      If fileSharePathEnvItem IsNot Nothing Then
        ' The environment value is used only when the repo does not already have a path, so a path
        ' set by the constructor is kept.
        If snifferTestsRepo.FileSharePath Is Nothing Then
          snifferTestsRepo.FileSharePath = fileSharePathEnvItem.Value.ToString
        End If
      End If
    Catch ex As Exception
    End Try
    Return snifferTestsRepo
  End Function

  ''' <summary>
  ''' Adds the "Environment Settings" item; EditEnvironment reads the system from the copied Tag.
  ''' </summary>
  Private Sub AddEnvironment(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Environment Settings"
    mnu.Image = imgEnvironment
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf EditEnvironment
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  ''' <summary>
  ''' Adds "Get Log Files", which uses the same log image as "View Engine Log" but calls the GetLogs
  ''' handler.
  ''' </summary>
  Private Sub AddGetLogs(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Get Log Files"
    mnu.Image = imgLog
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf GetLogs
    mnuParent.DropDownItems.Add(mnu)
  End Sub

  ''' <summary>
  ''' Adds the configuration backup item; GetBackup gets the target system from the Tag set here.
  ''' </summary>
  Private Sub AddGetBackup(ByVal mnuParent As ToolStripMenuItem)
    Dim mnu As New ToolStripMenuItem
    mnu.Tag = mnuParent.Tag
    mnu.Text = "Get Backup of Current Configuration"
    mnu.Image = imgBackup
    mnu.ImageScaling = ToolStripItemImageScaling.None
    AddHandler mnu.Click, AddressOf GetBackup
    mnuParent.DropDownItems.Add(mnu)
  End Sub

#End Region

End Class
