Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports BeltadorAnalytics
Imports BeltadorComponents.HMI
Imports BeltadorComponents.Performance
Imports BeltadorEngine3
Imports BeltadorGraphics
Imports BeltadorNeighborhood
Namespace Controls
''' <summary>
''' Panel that shows a live thumbnail of a remote system's screen together with status overlays. For
''' the 3.0 generation, a background loop fetches the screen over TCP into a cached image, and
''' OnPaint draws that image. The 2.5 generation shows a fixed dashboard image, and DataView shows
''' no image at all. Hovering shows performance figures, middle-drag moves the panel vertically, and
''' Ctrl-click toggles selection.
''' </summary>
Public Class SystemDockPanel
    Inherits Panel
    ''' <summary>
    ''' The fonts and brushes are shared by every instance. XFont is replaced on each paint with a
    ''' size scaled for the screen's DPI.
    ''' </summary>
    Shared XFont As New Font("Arial", 18, FontStyle.Regular)
    Shared SmallFont As New Font("Arial", 12, FontStyle.Bold)
    Shared SmallerFont As New Font("Arial", 10, FontStyle.Regular)
    Shared DarkBrush As New SolidBrush(Color.FromArgb(220, 50, 50, 50))
    Shared DarkBlueBrush As New SolidBrush(Color.FromArgb(179, 34, 66, 242))
    Shared GreenBrush As New SolidBrush(Color.FromArgb(100, 46, 204, 113))
    Shared RedBrush As New SolidBrush(Color.Red)
    Shared WhiteBrush As New SolidBrush(Color.White)
    ''' <summary>
    ''' This format is shared, so the center alignment set in the constructor of any 3.0 panel
    ''' applies to every panel that draws with it.
    ''' </summary>
    Shared TextFormat As New StringFormat
    Private mouseLocation As Point
    Private dragging As Boolean = False
    ''' <summary>
    ''' host and port are defaults that the 3.0 constructor replaces from the system. The port stays
    ''' a string and is parsed only when a connection is opened.
    ''' </summary>
    Private host As String = "localhost"
    Private port As String = "19336"
    ''' <summary>
    ''' One connection is reused across requests, and RequestScreen opens a new one whenever it is
    ''' missing or no longer connected.
    ''' </summary>
    Private client As TcpClient
    Private ready As Boolean = False
    ''' <summary>
    ''' Graphics over the current cachedImage, created when a full screenshot arrives, so that later
    ''' sector patches can be drawn onto that image.
    ''' </summary>
    Private imageGraphics As Graphics
    ''' <summary>Held while the cached image is drawn into (screen loop) or drawn (paint).</summary>
    Private ReadOnly imageLock As New Object
    ''' <summary>
    ''' Last received screen. While it is Nothing, paint shows "Screen Unavailable" and the startup
    ''' loop in Start keeps repainting.
    ''' </summary>
    Private cachedImage As Image
    Public system As BeltadorSystem
    ''' <summary>
    ''' Counts fetch attempts that failed or got no answer, and is reset to 0 on success. Paint
    ''' shows "Screen Unavailable" once it passes 15 and the system's tables are ready.
    ''' </summary>
    Private consecutiveFails As Integer = 0
    Shared warn As Image = ResizeImage(My.Resources.warn_icon, 24, 24)
    Dim wheel As Bitmap = My.Resources.wheel
    ''' <summary>
    ''' Set when the remote version is below 3.0.2, or when a screenshot had to be shrunk. It adds
    ''' "*" to the caption and, unless IgnoreVersion is set, replaces the view with "Thumbnails
    ''' unsupported".
    ''' </summary>
    Dim backwardsCompatibility As Boolean = False
    Dim showInfo As Boolean
    ''' <summary>
    ''' Response time in milliseconds, shown in the hover footer. It reads "100" until the first
    ''' timed reply.
    ''' </summary>
    Dim ping As String = "100"
    Public isSelected As Boolean
    Friend MainMenu As ContextMenuStrip
    Friend guid As String
    Public PerformanceClient As DataClient
    Public IgnoreVersion As Boolean
    Private _newScreenTimer As Threading.Timer
    ''' <summary>
    ''' Reads the IgnoreVersion environment setting, then sets up the panel according to the
    ''' system's generation. Only the 3.0 branch opens network state and starts the fetch loops.
    ''' </summary>
    Sub New(dsStation As BeltadorSystem)
        Dim setting = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("IgnoreVersion")
        ' Only a setting that is present and true changes IgnoreVersion. A missing or false
        ' setting leaves it False.
        If setting IsNot Nothing AndAlso CBool(setting.Value) Then
            IgnoreVersion = CBool(setting.Value)
        End If
        BorderStyle = BorderStyle.None
        Select Case dsStation.Generation
            Case BeltadorSystem.SystemGeneration.Beltador_ThreeZero
                DoubleBuffered = True
                host = dsStation.HostToRead
                port = dsStation.ListenPort
                system = dsStation
                AddHandler MouseEnter, Sub() EnterMouse()
                AddHandler MouseLeave, Sub() LeaveMouse()
                TextFormat.Alignment = StringAlignment.Center
                TextFormat.LineAlignment = StringAlignment.Center
                ImageAnimator.Animate(wheel, Nothing)
                guid = Global.System.Guid.NewGuid.ToString
                PerformanceClient = New DataClient(host)
                ' Start runs last because its loops read host, port and system, which are set just
                ' above.
                Start()
            Case BeltadorSystem.SystemGeneration.Beltador_TwoFive
                system = dsStation
                cachedImage = New Bitmap(My.Resources.dashboard)
            Case BeltadorSystem.SystemGeneration.DataView
                system = dsStation
        End Select
    End Sub
    ''' <summary>
    ''' The checks run in a fixed order: cache progress, then unsupported version, then offline,
    ''' then image or unavailable. The selection or drag tint is drawn last, over whichever view was
    ''' chosen.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Panels narrower than 15 pixels draw nothing, and GetScreen skips fetching at the same
        ' width.
        If Width < 15 Then Exit Sub
        With e.Graphics
            ' Scales the font against 96 DPI. For example, at 144 DPI the factor is 96/144, about
            ' 0.667, so the 18-point font becomes 12 points.
            Dim increase = 96 / .DpiX
            XFont = New Font("Arial", increase * 18, FontStyle.Regular)
            ' The progress bar appears only during the first cache pass, while the panel is
            ' online.
            If system.isCaching AndAlso Not system.WorkingOffline AndAlso system.FirstTimeCache Then
                Dim captionBounds As New Rectangle(0, 0, Width, 20)
                .FillRectangle(DarkBrush, captionBounds)
                .DrawString("Verifying Cache", SmallFont, WhiteBrush, captionBounds, TextFormat)
                ' The bar sits a third of the way down and is a quarter of the height tall. For a
                ' 100-pixel panel that gives Y = 33 and a height of 25.
                Dim pbBounds As New Rectangle(20, Height / 3, Width - 40, Height / 4)
                If system.PercentCached < 100 Then
                    ExtendedGraphics.DrawRoundRectangle(e.Graphics, New Pen(Color.FromArgb(255, 41, 128, 185)), pbBounds.X, pbBounds.Y, pbBounds.Width, pbBounds.Height, 4)
                    pbBounds.Inflate(-5, -3)
                    Dim hatch As New HatchBrush(HatchStyle.WideDownwardDiagonal, Color.FromArgb(255, 41, 128, 185), Color.FromArgb(52, 152, 219))
                    ' The fill width is proportional to the percentage. For example, an inner
                    ' width of 150 at 40% fills 60 pixels.
                    ExtendedGraphics.FillRoundRectangle(e.Graphics, hatch, pbBounds.X, pbBounds.Y, pbBounds.Width * (system.PercentCached / 100), pbBounds.Height, 4)
                    e.Graphics.DrawString($"{Math.Ceiling(system.PercentCached)}%", SmallFont, DarkBrush, pbBounds.X + pbBounds.Width / 2 - 5, pbBounds.Y + pbBounds.Height / 2 - 8)
                    ' Below 100% nothing else is drawn. At exactly 100% painting falls through to
                    ' the normal views.
                    Exit Sub
                End If
            End If
            If Not IgnoreVersion AndAlso backwardsCompatibility Then
                Dim viewBounds As New Rectangle(35, 0, Width - 60, Height)
                Dim panelBounds As New Rectangle(0, 0, Width, Height)
                .FillRectangle(DarkBrush, panelBounds)
                .DrawString("Thumbnails unsupported", XFont, New SolidBrush(Color.Gainsboro), viewBounds, TextFormat)
                Dim captionBounds As New Rectangle(0, 0, Width, 20)
                .FillRectangle(DarkBrush, captionBounds)
                .DrawString(system.Display & If(backwardsCompatibility, "*", ""), SmallFont, WhiteBrush, captionBounds, TextFormat)
                Exit Sub
            ElseIf Not system.Online Or system.WorkingOffline Then
                Dim captionBounds As New Rectangle(0, 0, Width, 20)
                .FillRectangle(DarkBrush, captionBounds)
                .DrawString(system.Display & If(backwardsCompatibility, "*", ""), SmallFont, WhiteBrush, captionBounds, TextFormat)
                Dim viewBounds As New Rectangle(35, 0, Width - 60, Height)
                If system.WorkingOffline Then
                    .DrawString("Working Offline", XFont, DarkBlueBrush, viewBounds, TextFormat)
                Else
                    .DrawImageUnscaled(warn, 50, Height / 2 - 18)
                    .DrawString("Offline", XFont, RedBrush, viewBounds, TextFormat)
                End If
            Else
                Dim captionBounds As New Rectangle(0, 0, Width, 20)
                .FillRectangle(DarkBrush, captionBounds)
                .DrawString(system.Display & If(backwardsCompatibility, "*", ""), SmallFont, WhiteBrush, captionBounds, TextFormat)
                ' The view shows unavailable when no image exists yet, or, for example, on the
                ' 16th failure in a row once tables are ready.
                If cachedImage Is Nothing Or system Is Nothing Or (consecutiveFails > 15 AndAlso system.TablesReady) Then
                    Dim viewBounds As New Rectangle(35, 0, Width - 60, Height)
                    .DrawImageUnscaled(warn, 20, Height / 2 - 12)
                    .DrawString("Screen Unavailable", XFont, DarkBlueBrush, viewBounds, TextFormat)
                Else
                    Dim panelBounds As New Rectangle(0, 0, Width, Height)
                    .FillRectangle(DarkBrush, panelBounds)
                    ' Takes the same lock that guards drawing sector patches into the image, so
                    ' the image is not drawn while it is being modified.
                    SyncLock imageLock
                        ' The image is centered without scaling. For example, a 200-pixel-wide
                        ' image in a 300-pixel panel is drawn at X = 50.
                        .DrawImageUnscaled(cachedImage, Width / 2 - cachedImage.Width / 2, Height / 2 - cachedImage.Height / 2)
                    End SyncLock
                    ' The caption is redrawn because the centered image can cover the top strip.
                    .FillRectangle(DarkBrush, captionBounds)
                    .DrawString(system.Display & If(backwardsCompatibility, "*", ""), SmallFont, WhiteBrush, captionBounds, TextFormat)
                    ' While hovering, a dark layer covers the image, and CPU, memory and response
                    ' time are drawn on top of it.
                    If showInfo AndAlso PerformanceClient IsNot Nothing Then
                        Dim infoBounds As New Rectangle(0, Height - 20, Width, 20)
                        .FillRectangle(DarkBrush, infoBounds)
                        .DrawString("Response Time: " & ping, SmallerFont, WhiteBrush, infoBounds, TextFormat)

                        Dim coreInfoBounds As New Rectangle(0, 19, Width, Height - 38)
                        .FillRectangle(DarkBrush, coreInfoBounds)
                        Dim c As Queue(Of PerformanceData) = PerformanceClient.CpuData
                        Dim m As Queue(Of PerformanceData) = PerformanceClient.MemoryData
                        Dim cval As String = "N/A"
                        Dim mval As String = "N/A"

                        ' Each queue may be empty, in which case "N/A" is shown. Otherwise the
                        ' newest sample, the last in the queue, is used.
                        If c.Count > 0 Then
                            Dim li As PerformanceData = c.Last
                            If li IsNot Nothing Then cval = If(CStr(li.Value), "")
                        End If
                        If m.Count > 0 Then
                            Dim li As PerformanceData = m.Last
                            If li IsNot Nothing Then mval = If(CStr(li.MemoryValue), "")
                        End If
                        Dim cpuBounds As New Rectangle(0, 20, Width, Height / 2 - 20)
                        .DrawString("CPU Usage: " & cval & "%", SmallFont, WhiteBrush, cpuBounds, TextFormat)
                        Dim memBounds As New Rectangle(0, Height / 2, Width, Height / 2 - 20)
                        .DrawString("Memory Usage: " & mval & "MB", SmallFont, WhiteBrush, memBounds, TextFormat)
                    End If
                End If
            End If
            ' The tints are semi-transparent and cover the whole panel, and selection takes
            ' precedence over dragging.
            If isSelected Then
                Dim panelBounds As New Rectangle(0, 0, Width, Height)
                .FillRectangle(DarkBlueBrush, panelBounds)
            ElseIf dragging Then
                Dim panelBounds As New Rectangle(0, 0, Width, Height)
                .FillRectangle(GreenBrush, panelBounds)
            End If
        End With
    End Sub
    Private Sub EnterMouse()
        showInfo = True
    End Sub
    Private Sub LeaveMouse()
        showInfo = False
    End Sub
    ''' <summary>
    ''' Handles OnlineStateChanged, which may be raised off the UI thread. BeginInvoke moves the
    ''' repaint to the UI thread, and nothing happens before the window handle exists.
    ''' </summary>
    Private Sub Online()
        If IsHandleCreated Then BeginInvoke(Sub() Invalidate())
    End Sub
    Function VersionString() As String
        Dim entryVersion As Version = Reflection.Assembly.GetEntryAssembly.GetName.Version
        Return $"{entryVersion.Major}.{entryVersion.Minor}.{entryVersion.Build}"
    End Function
    ''' <summary>
    ''' Starts two background tasks. The first repaints every 500 ms until an image exists, so
    ''' status and progress stay current. The second loops forever, fetching a screen every 500 ms
    ''' while the system is online.
    ''' </summary>
    Private Sub Start()
        Try
            AddHandler system.OnlineStateChanged, Sub(s, e) Online()
            Task.Run(Sub()
                         Try
                             While cachedImage Is Nothing OrElse system Is Nothing
                                 ' Invoke waits for the repaint to be queued on the UI thread
                                 ' before sleeping.
                                 If IsHandleCreated Then Invoke(Sub() Invalidate())
                                 Threading.Thread.Sleep(500)
                             End While
                         Catch ex As Exception
                         End Try
                     End Sub)
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            Task.Run(Sub()
                         Do While True
                             If system IsNot Nothing AndAlso system.Online Then
                                 GetScreen()
                                 If IsHandleCreated Then BeginInvoke(Sub() Invalidate())
                             End If
                             Thread.Sleep(500)
                         Loop
                     End Sub)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks up the parent chain and returns the first Form it finds, or Nothing when the top is
    ''' reached without one.
    ''' </summary>
    Shared Function GetParentForm(parent As Control) As Form
        Dim asForm As Form = TryCast(parent, Form)
        If asForm IsNot Nothing Then Return asForm
        If parent IsNot Nothing Then Return GetParentForm(parent.Parent)
        Return Nothing
    End Function
    ''' <summary>
    ''' Sends a request line carrying the panel size and the local version, ended by a blank line,
    ''' and opens the connection lazily.
    ''' </summary>
    Private Sub RequestScreen()
        ' For example, a 300x200 panel on version 3.1.7 sends "GET
        ' /READSCREEN?SIZE=300x200&AssemblyVersion=3.1.7" followed by CRLF CRLF. Math.Max keeps
        ' both sizes at 1 or more.
        Dim command As String = $"GET /READSCREEN?SIZE={Math.Max(1, Width)}x{Math.Max(1, Height)}&AssemblyVersion={VersionString()}" & vbCrLf & vbCrLf
        Dim cd = Encoding.UTF8.GetBytes(command)
        If Me.client Is Nothing OrElse Not Me.client.Connected Then
            Me.client = New TcpClient
            Me.client.Connect(host, Integer.Parse(port))
            Me.client.ReceiveBufferSize = 4096
            Me.client.SendTimeout = 3000
            Me.client.ReceiveTimeout = 3000
        End If
        Me.client.GetStream.Write(cd, 0, cd.Length)
    End Sub
    ''' <summary>
    ''' A system that reports no version is treated as 3.0.0, which is below 3.0.2. A malformed
    ''' version string throws, and GetScreen counts that as a failure.
    ''' </summary>
    Private Function GetVersion()
        Dim dsVersion As String = system.AssemblyVersion
        If dsVersion Is Nothing Then Return New Version("3.0.0") Else Return New Version(dsVersion)
    End Function
    ''' <summary>
    ''' Runs on the background loop. It chooses the protocol by remote version: below 3.0.2 nothing
    ''' is fetched, 3.0.2 to 3.0.5 use text XML replies, and 3.0.6 and above use length-prefixed
    ''' binary.
    ''' </summary>
    Private Sub GetScreen()
        If Width < 15 Or system.WorkingOffline Then Return
        Try
            Dim asmVer = GetVersion()
            ' Returns before any request is sent, so old systems only get the
            ' backward-compatibility flag.
            If Not IgnoreVersion AndAlso asmVer < New Version(3, 0, 2) Then
                backwardsCompatibility = True
                Return
            End If
            Me.RequestScreen()
            ' With IgnoreVersion set, versions below 3.0.2 also take this text path.
            If asmVer < New Version(3, 0, 6) AndAlso (asmVer >= New Version(3, 0, 2) Or IgnoreVersion) Then
                Try
                    client.ReceiveBufferSize = 1131072
                    Dim sw As Stopwatch = Stopwatch.StartNew
                    Dim incommingBuffer As String = ""
                    Dim i As Integer = 0
                    ' Waits up to 50 × 100 ms, which is 5 seconds, for the first bytes. The
                    ' measured ping is therefore rounded up to the 100 ms sleep steps.
                    While client.Client.Available = 0 And i < 50
                        Thread.Sleep(100)
                        i += 1
                    End While
                    If client.Available > 0 Then
                        sw.Stop()
                        ping = sw.ElapsedMilliseconds
                        ' A large answer comes in several segments: read until its end is in.
                        Do
                            ' The buffer is sized to the bytes already available, but at least 1,
                            ' so Read waits for more data when none has arrived yet.
                            Dim buffer = New Byte(Math.Max(client.Available, 1) - 1) {}
                            Dim count = client.GetStream.Read(buffer, 0, buffer.Length)
                            If count = 0 Then Exit Do
                            incommingBuffer &= Encoding.UTF8.GetString(buffer, 0, count)
                        Loop Until incommingBuffer.IndexOf(vbCrLf & vbCrLf) > -1
                        If incommingBuffer.IndexOf(vbCrLf & vbCrLf) > -1 Then
                            ParseIncomming(incommingBuffer)
                        End If
                        consecutiveFails = 0
                    Else
                        consecutiveFails += 1
                    End If
                Catch ex As Exception
                    consecutiveFails += 1
                End Try
            Else
                If asmVer >= New Version(3, 0, 6) Then
                    ' If no data is waiting yet, this returns without counting a failure, and the
                    ' reply can be read on a later pass.
                    If client Is Nothing OrElse client.GetStream Is Nothing OrElse Not client.GetStream.DataAvailable Then Return
                    Dim br As New BinaryReader(client.GetStream)
                    ' The reply is a 4-byte little-endian length followed by that many compressed
                    ' image bytes.
                    Dim dataLength = br.ReadInt32
                    If dataLength <= 0 Then Return
                    Dim arc = br.ReadBytes(dataLength)
                    cachedImage = Image.FromStream(BeltadorEngine3.Global.Functions.Decompress(arc))
                    consecutiveFails = 0
                End If
            End If
        Catch ex As Exception
            consecutiveFails += 1
        End Try
        ' Repaints after every attempt, whether it succeeded or failed.
        If IsHandleCreated Then BeginInvoke(Sub() Invalidate())
    End Sub
    ''' <summary>
    ''' Splits the text on CRLF CRLF. Each chunk is a DataSet XML with schema, and the first
    ''' Response row holds ObjectClass and a base64 compressed object. A Screenshot replaces the
    ''' image, while a SectorCollection patches regions onto it. Processed text is removed from the
    ''' caller's string.
    ''' </summary>
    Private Sub ParseIncomming(ByRef sIncomming As String)
        Dim oIndex As Integer = -1
        Dim oRequest As String = ""
        Dim outer As DataSet = Nothing
        While sIncomming.IndexOf(vbCrLf & vbCrLf) <> -1
            oIndex = sIncomming.IndexOf(vbCrLf & vbCrLf)
            ' Mid is 1-based, so taking oIndex characters from position 1 gives everything before
            ' the terminator.
            oRequest = Mid(sIncomming, 1, oIndex)
            ' For "ab" CRLF CRLF "cd", oIndex is 2, and the next chunk starts at 1-based position
            ' 7, which is 2 + 5.
            sIncomming = Mid(sIncomming, oIndex + 5, sIncomming.Length - oIndex + 4)
            outer = New DataSet
            Try
                ' With XmlResolver set to Nothing, the reader does not fetch external resources
                ' while parsing.
                outer.ReadXml(XmlReader.Create(New StringReader(oRequest), New XmlReaderSettings With {.XmlResolver = Nothing}), XmlReadMode.ReadSchema)
                Dim objectData = BeltadorEngine3.Global.Functions.DeserializeCompressedObjectFromBase64(CStr(outer.Tables("Response").Rows(0).Item("ObjectData")))
                Dim objectClass = outer.Tables("Response").Rows(0).Item("ObjectClass")
                If objectClass = "BeltadorGraphics.Screenshot" Then
                    Dim ss As Screenshot = CType(objectData, Screenshot)
                    cachedImage = Image.FromStream(BeltadorEngine3.Global.Functions.Decompress(Convert.FromBase64String(ss.CompressedImageBase64)))
                    ' The image is shrunk only when both dimensions exceed the panel. For example,
                    ' 1920x1080 in a 300x200 panel is stretched to exactly 300x200, without
                    ' keeping the aspect ratio.
                    If cachedImage.Width > Width AndAlso cachedImage.Height > Height Then
                        backwardsCompatibility = Not IgnoreVersion
                        cachedImage = ResizeImage(cachedImage, Width, Height)
                    End If
                    ' Later sector patches draw through this Graphics, so they need a screenshot
                    ' to have arrived first.
                    imageGraphics = Graphics.FromImage(cachedImage)
                ElseIf objectClass = "BeltadorGraphics.SectorCollection" Then
                    Dim sc As SectorCollection = DirectCast(objectData, SectorCollection)
                    For Each s As Sector In sc
                        Try
                            SyncLock imageLock
                                ' Each patch is drawn unscaled at the top-left corner of its
                                ' bounds.
                                imageGraphics.DrawImage(s.Image, s.Bounds.Location)
                            End SyncLock
                        Catch ex As Exception
                            MsgBox(ex.Message)
                        End Try
                    Next
                End If
            Catch
                'Failure
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Stretches the image to exactly the given size and returns a new bitmap, leaving the source
    ''' untouched. SourceCopy replaces pixels instead of blending them, and TileFlipXY keeps edge
    ''' pixels from blending with empty space at the borders.
    ''' </summary>
    Public Shared Function ResizeImage(image As Image, width As Integer, height As Integer) As Bitmap
        Dim destRect = New Rectangle(0, 0, width, height)
        Dim destImage = New Bitmap(width, height)

        destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution)

        Using canvas = Graphics.FromImage(destImage)
            canvas.CompositingMode = CompositingMode.SourceCopy
            canvas.CompositingQuality = CompositingQuality.HighQuality
            canvas.InterpolationMode = InterpolationMode.HighQualityBicubic
            canvas.SmoothingMode = SmoothingMode.HighQuality
            canvas.PixelOffsetMode = PixelOffsetMode.HighQuality

            Using attributes = New ImageAttributes()
                attributes.SetWrapMode(WrapMode.TileFlipXY)
                canvas.DrawImage(image, destRect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
            End Using
        End Using

        Return destImage
    End Function

    ''' <summary>
    ''' showInfo becomes true only while the pointer is over the 20-pixel caption. Middle-button
    ''' dragging moves the panel vertically only, keeping X, relative to the grab point recorded on
    ''' MouseDown.
    ''' </summary>
    Private Sub SystemDockPanel_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        Dim caption As New Rectangle(0, 0, Width, 20)
        showInfo = caption.Contains(e.X, e.Y)
        If e.Button = MouseButtons.Middle Then
            ' Dragging is flagged only after the pointer leaves the grab point, so a plain middle
            ' click is not treated as a drag.
            If e.Location <> mouseLocation Then
                dragging = True
            End If
            ' For example, grabbed at Y = 10 and now at Y = 40, the panel moves down 30 pixels.
            Location = New Point(Location.X, Location.Y - mouseLocation.Y + e.Location.Y)
            Refresh()
        End If
    End Sub
    ''' <summary>
    ''' After a drag, the parent, which must be a SizeablePanel for the cast to succeed, reorders
    ''' its children by location before the panels are arranged again.
    ''' </summary>
    Private Sub MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        If dragging Then
            Analytics.Instance.[Event]("Panel Dragged")
            dragging = False
            CType(Parent, SizeablePanel).OrderByLocation()
            DorviRio.dash.ArrangeSystemPanels()
        End If
    End Sub
    ''' <summary>
    ''' Ctrl-click toggles this panel in a multi-selection. Any other non-right click clears the
    ''' selection, records the grab point and brings the panel forward. A right click picks Tag as
    ''' the menu when selected, otherwise MainMenu. Exceptions are ignored.
    ''' </summary>
    Private Sub SystemDockPanel_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        Try
            If ModifierKeys.HasFlag(Keys.Control) Then
                isSelected = Not isSelected
            ElseIf e.Button <> MouseButtons.Right Then
                isSelected = False
                mouseLocation = e.Location
                ' Index 0 puts the panel at the front of the z-order, so it draws above its
                ' siblings while being dragged.
                Parent.Controls.SetChildIndex(Me, 0)
                DorviRio.CenterPanel.SelectedDock = Me
            Else
                ContextMenuStrip = If(isSelected, Tag, MainMenu)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
