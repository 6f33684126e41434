Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Threading
Imports BeltadorEngine3
Imports BeltadorEngine3.[Global]
Imports System.Collections.Concurrent
Imports BeltadorGraphics

''' <summary>
''' Shows a continuously refreshed image of a remote system's screen and, once the user passes a
''' security check, forwards local mouse and keyboard input to that system as GET lines over raw
''' TCP. DisplayForm reads the host and port from the system and probes one frame to learn the
''' remote screen size. OpenConnection then picks a path by the host's AssemblyVersion. Hosts older
''' than 3.0.6, or with no version, get one persistent socket that CheckClient polls every 50 ms and
''' ParseIncomming decodes; newer hosts get a thread-pool timer that calls GetScreen to request and
''' read length-prefixed compressed frames. Input handlers only enqueue command strings into
''' _MouseCommandQueue, which ProcessMouseCommandCollections drains on a separate socket every 20
''' ms, with _clientScreenLock guarding the shared screen socket and _clientCommandLock the command
''' socket.
''' </summary>
Public Class LiveScreen

    ''' <summary>
    ''' Default endpoint. DisplayForm overwrites both values from the system's HostToRead and
    ''' ListenPort before any connection is opened, and the port is kept as text and parsed with
    ''' Integer.Parse at every connect.
    ''' </summary>
    Private myHost As String = "localhost"
    Private myPort As String = "19336"
    ''' <summary>
    ''' Drives CheckClient for the pre-3.0.6 path only; it is created in OpenConnection.
    ''' </summary>
    Private screenTimer As System.Timers.Timer
    ''' <summary>
    ''' Drives GetScreen for hosts at 3.0.6 or later, at an interval derived from the LiveFPS
    ''' setting.
    ''' </summary>
    Private newScreenTimer As Threading.Timer
    ''' <summary>
    ''' Most recent decoded frame, and also the surface that ParseIncomming's sector updates are
    ''' drawn onto through gr.
    ''' </summary>
    Private backroundImage As Image
    Private tmrSendEvents As System.Timers.Timer
    ''' <summary>
    ''' bWantControl is set once the security check passes. bInControl is the live flag that gates
    ''' input forwarding: it is cleared whenever the pointer leaves the panel and set again on
    ''' re-entry only if bWantControl is true.
    ''' </summary>
    Private bInControl As Boolean = False
    Private bWantControl As Boolean = False
    Private dsSystem As BeltadorNeighborhood.BeltadorSystem
    Private bKilling As Boolean = False
    Private recording As Boolean = False
    ''' <summary>
    ''' Graphics over the last full screenshot received in ParseIncomming. Later sector collections
    ''' paint their tiles through it, so it must exist before any sector arrives.
    ''' </summary>
    Private gr As Graphics
    ''' <summary>
    ''' The guid of this live view. Internal so other forms within the dashboard can locate this live view easily to receive their updates.
    ''' </summary>
    ''' <remarks></remarks>
    Friend guid As String

#Region "Mouselock"
    ''' <summary>
    ''' Time of the last queued mouse move, used to throttle moves to at most one per 20 ms.
    ''' </summary>
    Private LastMouseInput As Date = DateTime.Now
#End Region
#Region "input queues"

    ''' <summary>
    ''' Remote screen size in pixels at full resolution. Both are Integer.MinValue until
    ''' GetBaseAspect sets them from a probe frame or falls back to 1920x1080, and SendMousePosition
    ''' divides by them to map the pointer.
    ''' </summary>
    Private _rawHeight As Integer = Integer.MinValue
    Private _rawWidth As Integer = Integer.MinValue
    Private _MousePointStack As New Stack(Of String)
    Private _stackLock As New Object
    ''' <summary>
    ''' Outgoing command lines, filled on the UI thread by the input handlers and drained in FIFO
    ''' order by ProcessMouseCommandCollections on a timer thread.
    ''' </summary>
    Private _MouseCommandQueue As New ConcurrentQueue(Of String)
    Private _queueLock As New Object
    ''' <summary>
    ''' Socket for input commands, kept apart from the screen socket so commands don't interleave
    ''' with frame traffic; it is opened lazily.
    ''' </summary>
    Private clientCommand As TcpClient
    Private _clientCommandLock As New Object
    ''' <summary>
    ''' Socket for frames. It is replaced whenever it is found disconnected, so code that reads or
    ''' writes it holds _clientScreenLock.
    ''' </summary>
    Private clientScreen As TcpClient
    Private _clientScreenLock As New Object ' changed from TcpClient due to uncertainty while using a reference type to lock, the underlying object could change instantly with new().
    Private _MouseCommandTimer As Threading.Timer
    ''' <summary>
    ''' Reset to 0 after each successful frame read in GetScreen and incremented on each empty wait
    ''' or failed read.
    ''' </summary>
    Private consecutiveFails As Integer

#End Region
#Region "Inputs"


    ''' <summary>
    ''' Timestamped record of a single input action. The timestamp comes from Now.Ticks at
    ''' construction, and the Undefined type is rejected with NotSupportedException.
    ''' </summary>
    Private Class InputEvent
        Enum InputType
            Undefined
            Keyboard
            MouseMove 'MouseType
            MouseClick 'MouseType
        End Enum

        Enum Direction
            None
            Up
            Down
            Both
        End Enum

        Private lTicks As Long
        Private sItemCode As String
        Private itEventType As InputType
        Private dInputDirection As Direction

        Private bSent As Boolean = False
        Public Property Sent() As Boolean
            Get
                Return bSent
            End Get
            Set(ByVal value As Boolean)
                bSent = value
            End Set
        End Property

        Public Sub New(ByVal Type As InputType, ByVal Code As String, ByVal Dir As Direction)
            lTicks = Now.Ticks
            If Type = InputType.Undefined Then Throw New NotSupportedException("Undefined input type not surrported.")
            sItemCode = Code
            itEventType = Type
            dInputDirection = Dir
        End Sub

        Public ReadOnly Property Ticks() As Long
            Get
                Return lTicks
            End Get
        End Property

        ''' <summary>
        ''' Declared without a type, so ItemCode and EventType return Object and callers must cast.
        ''' </summary>
        Public ReadOnly Property ItemCode()
            Get
                Return Me.sItemCode
            End Get
        End Property

        Public ReadOnly Property EventType()
            Get
                Return itEventType
            End Get
        End Property

        Public ReadOnly Property InputDirection() As Direction
            Get
                Return dInputDirection
            End Get
        End Property
    End Class

#End Region

#Region "Form Controls"

#Region "Security"

    ''' <summary>
    ''' Returning True for Tab marks it handled before focus navigation, so Tab doesn't move focus
    ''' off the form; every other key returns the default False.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Tab Then Return True 'hide the tab key
    End Function

    ''' <summary>
    ''' PreviewKeyDown fires for every key, including navigation keys that may not raise KeyDown, so
    ''' the DOWN message is queued here. The key is sent as the integer value of its Keys member,
    ''' e.g. A as 65.
    ''' </summary>
    Private Sub MePreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        Try
            If bInControl Then
                SendKeyMessage("DOWN", CInt(e.KeyCode).ToString)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only marks the key handled while in control; the DOWN message was already queued by
    ''' MePreviewKeyDown.
    ''' </summary>
    Private Sub MeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If bInControl Then
                e.Handled = True
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Queues the UP message that pairs with the DOWN queued in MePreviewKeyDown.
    ''' </summary>
    Private Sub MeKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Try
            If bInControl Then
                e.Handled = True
                SendKeyMessage("UP", CInt(e.KeyCode).ToString)
            End If
        Catch
        End Try
    End Sub


#End Region

#Region "Mouse Control"

    ''' <summary>
    ''' After Take Control has succeeded once, regaining control only requires re-entering the
    ''' panel.
    ''' </summary>
    Private Sub VNCPanel1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VNCPanel1.MouseEnter
        Try
            If bWantControl Then bInControl = True
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Leaving the panel stops forwarding at once. Queued commands stay in the queue and are sent
    ''' when control resumes, because the drain loop also checks bInControl.
    ''' </summary>
    Private Sub VNCPanel1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VNCPanel1.MouseLeave
        bInControl = False
    End Sub

    Private Sub VNCPanel1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VNCPanel1.MouseMove
        Try
            If bInControl Then SendMousePosition()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Converts the pointer position into fractions of the remote screen, 0 to 1 on each axis
    ''' inside the image, and queues a MOVE command. It reads Control.MousePosition directly rather
    ''' than the event arguments.
    ''' </summary>
    Private Sub SendMousePosition()

        Try
            ' Skips moves within 20 ms of the last queued one. LastMouseInput is only updated once
            ' a frame exists, so no moves are queued before the first image is shown.
            If Now.Subtract(LastMouseInput).TotalMilliseconds < 20 Then Exit Sub 'under 20ms, don't resend a command.
#Region "Mouselock"
            If VNCPanel1.BackgroundImage Is Nothing Then Exit Sub
            LastMouseInput = DateTime.Now

            ' Set scaling vars - either of these should work, but only one should be allowed due to aspect ratio
            Dim screenPointX As Single
            Dim screenPointY As Single
            ' The image is fitted to the panel keeping its aspect ratio, so the smaller factor is
            ' used. Example: a 960x600 panel and a 1920x1080 remote screen give 0.5 and about
            ' 0.556, so 0.5 is chosen.
            Dim dScaleX As Double = CDbl(VNCPanel1.Width) / _rawWidth 'scaling factor in x
            Dim dScaleY As Double = CDbl(VNCPanel1.Height) / _rawHeight ' scaling factor in y
            Dim dScale As Double = 0
            If dScaleX > dScaleY Then 'take on the smaller of the 2 factors
                'X scale was larger, so the Y factor is the lesser of the 2.
                dScale = dScaleY
            Else
                'Y scale was larger or equal, so the X factor is the lesser of the 2.
                dScale = dScaleX
            End If

            'this is the auto-generated image offset for centering within the picture.
            Dim dImagePixelXPositionOffset As Double = (VNCPanel1.Width - (_rawWidth * dScale)) / 2
            ' Continuing the example, the scaled image is 960x540, so the X offset is 0 and the Y
            ' offset is (600 - 540) / 2 = 30 letterbox pixels.
            Dim dImagePixelYPositionOffset As Double = (VNCPanel1.Height - (_rawHeight * dScale)) / 2

            ' Transform our physical mouse position to local screen position
            Dim mouseEventCoordinates As Point = VNCPanel1.PointToClient(Control.MousePosition)
            Dim vncScreenCoordinates As Point
            ' Subtracting the offsets makes the coordinates relative to the image's top-left
            ' corner. Positions in the letterbox bands become negative or exceed the image size.
            vncScreenCoordinates.X = mouseEventCoordinates.X - dImagePixelXPositionOffset
            vncScreenCoordinates.Y = mouseEventCoordinates.Y - dImagePixelYPositionOffset

            ' Convert to a fraction of the scaled image
            screenPointX = vncScreenCoordinates.X / (_rawWidth * dScale)
            ' In the example, a pointer at panel (480, 300) becomes (480, 270), then X = 480 / 960
            ' = 0.5 and Y = 270 / 540 = 0.5, the centre of the remote screen.
            screenPointY = vncScreenCoordinates.Y / (_rawHeight * dScale)

            ' Create new screen point object
            Dim newScreenPointFromMouse As New PointF(screenPointX, screenPointY)
            ' Two CRLF pairs end the command, as with every request line built in this class.
            Dim sCmdRemote As String = String.Format("GET /SENDMOUSEEVENT?EVENT=MOVE&X={0}&Y={1}{2}{3}", newScreenPointFromMouse.X, newScreenPointFromMouse.Y, vbCrLf, vbCrLf)
            _MouseCommandQueue.Enqueue(sCmdRemote)
#End Region

        Catch


        End Try
    End Sub

    ''' <summary>
    ''' Button names come from MouseButtons.ToString upper-cased, e.g. LEFT or RIGHT. When not in
    ''' control, a right-click opens ContextMenuStrip1 at the click point instead of being
    ''' forwarded.
    ''' </summary>
    Private Sub VNCPanel1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VNCPanel1.MouseDown
        Try
            If bInControl Then

                Dim sCmdRemote As String = "GET /SENDMOUSEEVENT?EVENT=BUTTON&BUTTON=" & e.Button.ToString.ToUpper & "&DIR=DOWN" & vbCrLf & vbCrLf
                _MouseCommandQueue.Enqueue(sCmdRemote)


            Else
                If e.Button = Windows.Forms.MouseButtons.Right Then ContextMenuStrip1.Show(Me.VNCPanel1, e.Location)

            End If
        Catch
        End Try
    End Sub

    Private Sub VNCPanel1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VNCPanel1.MouseUp
        Try
            If bInControl Then

                Dim sCmdRemote As String = "GET /SENDMOUSEEVENT?EVENT=BUTTON&BUTTON=" & e.Button.ToString.ToUpper & "&DIR=UP" & vbCrLf & vbCrLf
                _MouseCommandQueue.Enqueue(sCmdRemote)

            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Keyboard commands share the mouse queue, so key and mouse events reach the host in the order
    ''' they were queued.
    ''' </summary>
    Private Sub SendKeyMessage(ByVal sDir As String, ByVal sCode As String)
        Try
            'Message types:  KEY


            Dim sCmdRemote As String = "GET /SENDKEYEVENT?EVENT=KEYPRESS&KEY=" & sCode & "&DIR=" & sDir & vbCrLf & vbCrLf
            _MouseCommandQueue.Enqueue(sCmdRemote)

        Catch
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Toggles the local flag first, then sends a START or STOP RECORDING request. The reply is
    ''' read synchronously on the UI thread into a DataSet shaped by the inline response schema. The
    ''' red border drawn on frames depends only on the local flag.
    ''' </summary>
    Private Sub RecordScreenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecordScreenToolStripMenuItem.Click
        recording = Not recording
        Me.RecordScreenToolStripMenuItem.Text = If(recording, "Stop Recording", "Record Screen")
        Dim url As String = String.Format("HTTP://{0}:{1}/{2}RECORDING", myHost, myPort, If(recording, "START", "STOP"))
        Dim ds As New DataSet
        ' The schema describes a response envelope holding the original request, a request GUID, a
        ' status code and the object class, version, data and compressed flag.
        ds.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
        ds.ReadXml(url)
    End Sub

    ''' <summary>
    ''' Control is granted only if the AdministerRecipe security check passes for this system. Both
    ''' flags are set so forwarding starts without re-entering the panel.
    ''' </summary>
    Private Async Sub TakeControlToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TakeControlToolStripMenuItem.Click
        If Await DashboardGlobal.CheckSecurity(dsSystem, "AdministerRecipe", Me) Then
            bWantControl = True
            bInControl = True
            Me.Text = Me.Text & " - (In Control)"
        End If
    End Sub

#End Region


    ''' <summary>
    ''' GetBaseAspect must run before OpenConnection because input mapping divides by the raw screen
    ''' size, which is unset until the probe or its fallback completes.
    ''' </summary>
    Public Sub DisplayForm(ByVal dsStation As BeltadorNeighborhood.BeltadorSystem)
        myHost = dsStation.HostToRead
        myPort = dsStation.ListenPort
        dsSystem = dsStation
        Me.guid = System.Guid.NewGuid.ToString
        'ensure proper image dims before starting background processes
        GetBaseAspect()


        OpenConnection()
    End Sub

    ''' <summary>
    ''' bKilling is raised first. Then each timer is detached and disposed before the screen socket
    ''' is closed and the form is disposed.
    ''' </summary>
    Private Sub CleanUp(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyClass.FormClosing
        Try
            bKilling = True

            ' This will instruct all live screens to stop taking images, begin process of closing of RAW sockets
            If Not screenTimer Is Nothing Then
                RemoveHandler screenTimer.Elapsed, AddressOf CheckClient
                screenTimer.Stop()
                screenTimer.Dispose()
                screenTimer = Nothing
            End If


            If _MouseCommandTimer IsNot Nothing Then
                _MouseCommandTimer.Dispose()
                _MouseCommandTimer = Nothing
            End If

            If newScreenTimer IsNot Nothing Then newScreenTimer.Dispose() : newScreenTimer = Nothing

            If clientScreen IsNot Nothing Then clientScreen.Close()
            clientScreen = Nothing
            MyBase.Dispose()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Chooses the protocol by host version, and an unknown version is treated as older than 3.0.6.
    ''' The old path sends a single READSCREEN with AutoPoll=250 on one long-lived socket and
    ''' afterwards only reads. The new path sends a fresh request on every GetScreen tick.
    ''' </summary>
    Private Sub OpenConnection()

        Dim ver As String = dsSystem.AssemblyVersion
        If ver Is Nothing OrElse New Version(ver) < New Version(3, 0, 6) Then
            Monitor.Enter(_clientScreenLock)
            Try
                Dim sCmd As String = String.Format("GET /READSCREEN?AutoPoll=250&AssemblyVersion={0}", VersionString()) & vbCrLf & vbCrLf
                Dim bCmd() As Byte = Encoding.UTF8.GetBytes(sCmd)
                clientScreen = New TcpClient
                ' Larger receive buffer for the old path, which receives XML messages carrying
                ' base64 data rather than compressed binary frames.
                clientScreen.ReceiveBufferSize = 1131072
                clientScreen.Connect(myHost, Integer.Parse(myPort))

                Dim ns As NetworkStream = clientScreen.GetStream
                ns.Write(bCmd, 0, bCmd.Length)
                screenTimer = New Timers.Timer
                screenTimer.Interval = 50
                AddHandler screenTimer.Elapsed, AddressOf CheckClient
                ' SynchronizingObject makes Elapsed run on the form's UI thread, so CheckClient
                ' can set the panel image directly.
                screenTimer.SynchronizingObject = Me
                screenTimer.Start()
            Catch ex As Exception

            Finally
                ' Wake up anything waiting for access to this critical section.
                Monitor.Pulse(_clientScreenLock)
                ' Exit the critical section.
                Monitor.Exit(_clientScreenLock)
            End Try
            Me.Show()
        Else

            ' Frame interval in ms; e.g. LiveFPS = 10 gives 1000 / 10 = 100 ms. Both timers first
            ' fire after 100 ms.
            Dim speed As Integer = 1000 / CInt(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.EnvironmentItems("LiveFPS").Value)

            newScreenTimer = New Threading.Timer(Sub()
                                                     GetScreen()
                                                 End Sub, Nothing, 100, speed)

            ' The command-drain timer is created only on this branch, so queued input is sent only
            ' to hosts at 3.0.6 or later. Running every 20 ms gives up to 50 drains per second.
            _MouseCommandTimer = New Threading.Timer(Sub()
                                                         ProcessMouseCommandCollections()
                                                     End Sub, Nothing, 100, 20) '50 fps
            Me.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool timer thread. TryEnter makes an overlapping tick return at once
    ''' instead of blocking behind a slow send. The command socket is reconnected lazily, with 3 s
    ''' send and receive timeouts.
    ''' </summary>
    Private Sub ProcessMouseCommandCollections()
        If bInControl Then
            If Monitor.TryEnter(_clientCommandLock) Then
                Try
                    If clientCommand Is Nothing OrElse Not clientCommand.Connected Then
                        clientCommand = New TcpClient
                        clientCommand.Connect(myHost, Integer.Parse(myPort))
                        clientCommand.ReceiveBufferSize = 300000
                        clientCommand.SendTimeout = 3000
                        clientCommand.ReceiveTimeout = 3000
                    End If
                    Try
                        ' Each command is peeked, written and only then dequeued, so a command
                        ' whose write throws stays at the head and is tried again. Non-move
                        ' commands are followed by a 200 ms pause, while moves go back to back.
                        While _MouseCommandQueue.Count > 0
                            'For each command in the queue, send it, as fast as the pc stream sends it.
                            If clientCommand Is Nothing OrElse Not clientCommand.Connected Then Exit While
                            ' take a peek at the item - if it works, we process it.
                            Dim sToSend As String = ""
                            If _MouseCommandQueue.TryPeek(sToSend) Then
                                Try
                                    Dim bCmd() As Byte = Encoding.UTF8.GetBytes(sToSend)
                                    Dim ns As NetworkStream = clientCommand.GetStream
                                    ns.Write(bCmd, 0, bCmd.Length)
                                    If Not sToSend.Contains("MOVE") Then
                                        Thread.Sleep(200)
                                    End If
                                    ' Was the command sent? If yes, we can dequeue the item.
                                    Dim bResult As Boolean = False
                                    ' This is the only consumer and it holds the lock, so the item
                                    ' just peeked is still at the head and the first TryDequeue
                                    ' removes it.
                                    While Not bResult
                                        bResult = _MouseCommandQueue.TryDequeue(sToSend)
                                    End While
                                Catch ex As Exception
                                End Try
                            End If

                        End While
                    Catch ex As Exception

                    End Try


                Catch ex As Exception

                Finally
                    ' Exit the critical section.
                    Monitor.Exit(_clientCommandLock)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a one-off connection and requests a frame with no SIZE, whose dimensions are taken as
    ''' the raw screen size. The reply is an Int32 byte count followed by that many compressed image
    ''' bytes. Any failure, such as a refused connection or a 3 s timeout, leaves the 1920x1080
    ''' default.
    ''' </summary>
    Private Sub GetBaseAspect()
        Try
            Dim sCmd As String = String.Format("GET /READSCREEN?&AssemblyVersion={0}", VersionString()) & vbCrLf & vbCrLf
            'Version format typical:  3.0.3214.12772
            Dim bCmd() As Byte = Encoding.UTF8.GetBytes(sCmd)
            ' This local clientScreen shadows the field, so the probe never touches the shared
            ' screen socket. Both the reader and the client are disposed on leaving the Using
            ' blocks.
            Using clientScreen As New TcpClient
                clientScreen.Connect(myHost, Integer.Parse(myPort))
                clientScreen.ReceiveBufferSize = 300000
                clientScreen.SendTimeout = 3000
                clientScreen.ReceiveTimeout = 3000
                Dim ns As NetworkStream = clientScreen.GetStream
                ns.Write(bCmd, 0, bCmd.Length)
                Using br As New BinaryReader(ns)
                    Dim iRead As Integer = br.ReadInt32()
                    Dim bin As Byte() = br.ReadBytes(iRead)
                    Dim bImg As Bitmap = Image.FromStream(Functions.Decompress(bin))
                    _rawHeight = bImg.Height
                    _rawWidth = bImg.Width
                End Using
            End Using
        Catch ex As Exception
            'fall back to default image dims
            _rawHeight = 1080
            _rawWidth = 1920
        End Try


    End Sub
    ''' <summary>
    ''' Sends a request sized to the current panel, each side at least 1, so a 0x0 panel asks for
    ''' 1x1. Because of TryEnter, the request is skipped if another thread holds the screen socket.
    ''' A missing or dropped socket is replaced first.
    ''' </summary>
    Private Sub RequestScreen()
        'Version format typical:  3.0.3214.12772
        If Monitor.TryEnter(_clientScreenLock) Then
            Try
                Dim sCmd As String = String.Format("GET /READSCREEN?SIZE={0}x{1}&AssemblyVersion={2}", Math.Max(1, VNCPanel1.Width), Math.Max(1, VNCPanel1.Height), VersionString()) & vbCrLf & vbCrLf
                Dim bCmd() As Byte = Encoding.UTF8.GetBytes(sCmd)

                If clientScreen Is Nothing OrElse Not clientScreen.Connected Then
                    clientScreen = New TcpClient
                    clientScreen.Connect(myHost, Integer.Parse(myPort))
                    clientScreen.ReceiveBufferSize = 300000
                    clientScreen.SendTimeout = 3000
                    clientScreen.ReceiveTimeout = 3000

                End If
                Dim ns As NetworkStream = clientScreen.GetStream
                ns.Write(bCmd, 0, bCmd.Length)
            Catch ex As Exception
            Finally
                Monitor.Pulse(_clientScreenLock)
                Monitor.Exit(_clientScreenLock)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Posts the command on a background task and returns True as soon as the task is started;
    ''' failures inside the task don't change the result. False is returned only if starting the
    ''' task throws.
    ''' </summary>
    Private Function SendCommand(ByVal cmd As String) As Boolean
        Try
            'ver 3 - async
            Dim bw As Action = Sub()
                                   Dim ds As New DataSet
                                   ds.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                                   Extensions.ReadBeltadorEngineXML(ds, cmd)
                               End Sub
            Task.Run(bw)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A system with no reported version is treated as 3.0.0, which is below every threshold in
    ''' GetScreen, so GetScreen does nothing in that case.
    ''' </summary>
    Private Function GetVersion()

        Dim ver As String = dsSystem.AssemblyVersion
        If ver Is Nothing Then
            Return New Version("3.0.0")
        Else
            Return New Version(ver)
        End If
    End Function

    ''' <summary>
    ''' One frame cycle, called from the thread-pool timer, whose ticks can overlap. It first sends
    ''' a request, then reads by protocol: from 3.0.2 up to 3.0.6 it reads XML text, and from 3.0.6
    ''' on it reads a binary frame under _clientScreenLock.
    ''' </summary>
    Private Sub GetScreen()
        If Me.Width < 15 Or dsSystem.WorkingOffline Then Return
        Try
            Dim v As Object = GetVersion() 'change to object.  object v only used as version or string.  no need for specific types
            If v < New Version(3, 0, 2) Then Exit Sub

            RequestScreen()

            If v < New Version(3, 0, 6) AndAlso v >= New Version(3, 0, 2) Then
                Try
                    clientScreen.ReceiveBufferSize = 1131072
                    Dim sIncomming As String = "" 'stashed incomming message
                    Dim i As Integer = 0


                    ' Waits for data up to 50 times at 100 ms each, 5 s at most, then reads
                    ' whatever has arrived in one go.
                    While clientScreen.Client.Available = 0 And i < 50 '5 seconds max wait
                        Thread.Sleep(100)
                        i = i + 1
                    End While
                    If clientScreen.Available > 0 Then
                        Dim bRead(clientScreen.Available - 1) As Byte 'this is the RAW image
                        clientScreen.GetStream.Read(bRead, 0, bRead.Length)
                        ' This buffer is local, so text after the last complete message is not
                        ' carried into the next call, unlike the Static buffer in CheckClient.
                        sIncomming &= Encoding.UTF8.GetString(bRead)

                        If sIncomming.IndexOf(vbCrLf & vbCrLf) > -1 Then
                            ParseIncomming(sIncomming)
                        End If

                        consecutiveFails = 0
                    Else
                        consecutiveFails += 1
                    End If
                Catch ex As Exception
                    consecutiveFails += 1
                End Try
            End If


            If v >= New Version(3, 0, 6) Then

                If Monitor.TryEnter(_clientScreenLock) Then 'this is important -- the client read needs to happen on a single thread at a time, otherwise the clientscreen could be acted upon concurrently, killing the screen flashing.
                    Try
                        Dim br As BinaryReader
                        Dim bin As Byte()
                        Try

                            ' Returns without blocking when nothing has arrived yet, so a frame
                            ' requested on this tick may be read on a later one.
                            If clientScreen Is Nothing OrElse clientScreen.GetStream Is Nothing OrElse Not clientScreen.GetStream.DataAvailable Then Exit Sub

                            br = New BinaryReader(clientScreen.GetStream)
                            Dim iRead As Integer = br.ReadInt32()
                            ' The frame is an Int32 length followed by that many compressed bytes,
                            ' as in GetBaseAspect.
                            bin = br.ReadBytes(iRead)
                            backroundImage = Image.FromStream(Functions.Decompress(bin))
                            If recording Then

                                ' The border is drawn on the thread that owns DorviRio.dash, onto
                                ' the same image object that is handed to the panel on the
                                ' following line.
                                DorviRio.dash.BeginInvoke(
                                    Sub()
                                        If recording Then
                                            Dim gr As Graphics = Graphics.FromImage(backroundImage)
                                            gr.DrawRectangle(Pens.Red, New Rectangle(0, 0, backroundImage.Width - 1, backroundImage.Height - 1))
                                            gr.DrawRectangle(Pens.Red, New Rectangle(1, 1, backroundImage.Width - 3, backroundImage.Height - 3))
                                            gr.DrawRectangle(Pens.Red, New Rectangle(2, 2, backroundImage.Width - 5, backroundImage.Height - 5))
                                        End If
                                    End Sub)
                            End If
                            Me.VNCPanel1.BeginInvoke(Sub() Me.VNCPanel1.BackgroundImage = backroundImage)
                            consecutiveFails = 0
                        Catch ex As Exception
                        End Try

                    Finally
                        ' Wake up anything waiting for access to this critical section.
                        Monitor.Pulse(_clientScreenLock)
                        ' Exit the critical section.
                        Monitor.Exit(_clientScreenLock)
                    End Try

                End If

            End If


        Catch ex As Exception
            consecutiveFails += 1
        End Try


    End Sub

    ''' <summary>
    ''' Drops the revision, e.g. entry assembly 3.0.3214.12772 becomes "3.0.3214", which is sent
    ''' with each READSCREEN.
    ''' </summary>
    Public Function VersionString() As String
        Dim v As Version = System.Reflection.Assembly.GetEntryAssembly.GetName.Version
        Return String.Format("{0}.{1}.{2}", v.Major, v.Minor, v.Build)
    End Function

    ''' <summary>
    ''' Runs on the UI thread every 50 ms for the old path. sIncomming is Static, so a message split
    ''' across reads is completed on a later tick.
    ''' </summary>
    Private Sub CheckClient(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            Static sIncomming As String = ""
            Dim v As String = dsSystem.AssemblyVersion
            If v Is Nothing OrElse New Version(v) < New Version(3, 0, 6) Then

                If clientScreen.Available > 0 Then
                    Dim bRead(clientScreen.Available - 1) As Byte 'this is the RAW image
                    clientScreen.GetStream.Read(bRead, 0, bRead.Length)
                    sIncomming &= Encoding.UTF8.GetString(bRead)
                    If sIncomming.IndexOf(vbCrLf & vbCrLf) > -1 Then ParseIncomming(sIncomming)

                End If


            Else
                ' The timer is stopped during the blocking frame read so ticks can't re-enter,
                ' then restarted once the frame is shown.
                If clientScreen.Available > 0 Then 'was not reading from the socket, this will always return now that I've set the socket to always send.
                    screenTimer.Stop()
                    Dim br As New BinaryReader(clientScreen.GetStream)
                    Dim iRead As Integer = br.ReadInt32()
                    Dim bin As Byte() = br.ReadBytes(iRead)

                    backroundImage = Image.FromStream(Functions.Decompress(bin))
                    Me.VNCPanel1.BackgroundImage = backroundImage
                    Me.BeginInvoke(
                                    Sub()
                                        ' Three nested 1-pixel rectangles give a 3-pixel red
                                        ' border. Each is inset by 1 on every side, so width and
                                        ' height shrink by 2 per step (Width - 1, - 3, - 5), since
                                        ' DrawRectangle covers width + 1 pixels.
                                        If recording Then
                                            Dim gr As Graphics = Graphics.FromImage(backroundImage)
                                            gr.DrawRectangle(Pens.Red, New Rectangle(0, 0, backroundImage.Width - 1, backroundImage.Height - 1))
                                            gr.DrawRectangle(Pens.Red, New Rectangle(1, 1, backroundImage.Width - 3, backroundImage.Height - 3))
                                            gr.DrawRectangle(Pens.Red, New Rectangle(2, 2, backroundImage.Width - 5, backroundImage.Height - 5))
                                        End If
                                    End Sub)

                    screenTimer.Start()
                End If
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Splits buffered text on CRLFCRLF and handles each message in turn, and ByRef lets the caller
    ''' keep any trailing partial message. A Screenshot replaces the frame and creates a new gr; a
    ''' SectorCollection paints its tiles onto the current frame at their bounds. Messages that fail
    ''' to parse as XML are skipped.
    ''' </summary>
    Private Sub ParseIncomming(ByRef sIncomming As String)
        Dim iIndex As Integer = -1
        Dim xRead As String = ""
        Dim ds As DataSet = Nothing
        While sIncomming.IndexOf(vbCrLf & vbCrLf) <> -1
            iIndex = sIncomming.IndexOf(vbCrLf & vbCrLf)
            xRead = Mid(sIncomming, 1, iIndex)
            ' Mid is 1-based: for "AB" & CRLF & CRLF & "CD", iIndex is 2, xRead is "AB" and the
            ' rest starts at 2 + 5 = 7, giving "CD". Mid clamps the oversized length to the end of
            ' the string.
            sIncomming = Mid(sIncomming, iIndex + 5, sIncomming.Length - iIndex + 4)

            ds = New DataSet
            Try
                ds.ReadXml(New StringReader(xRead), XmlReadMode.ReadSchema)
            Catch ex As Exception
                ds = Nothing
                Continue While
            End Try
            ' ObjectData holds a compressed, base64-encoded object whose type is named by
            ' ObjectClass.
            Dim v As Object = Functions.DeserializeCompressedObjectFromBase64(ds.Tables("Response").Rows(0)("ObjectData"))
            Dim vClass As Object = ds.Tables("Response").Rows(0)("ObjectClass")
            If vClass = "BeltadorGraphics.Screenshot" Then
                backroundImage = Image.FromStream(Functions.Decompress(Convert.FromBase64String(DirectCast(v, Screenshot).CompressedImageBase64)))
                gr = Graphics.FromImage(backroundImage)
            ElseIf vClass = "BeltadorGraphics.SectorCollection" Then
                Dim collection As SectorCollection = v
                For Each sect As Sector In collection
                    Try
                        gr.DrawImage(sect.Image, sect.Bounds.Location)
                    Catch ex As Exception
                        ' A sector that fails to draw, for example before any screenshot has
                        ' created gr, shows its error in a message box, and the remaining sectors
                        ' are still drawn.
                        MsgBox(ex.Message)
                    End Try
                Next
            End If
            ' The panel is given a clone, so later sectors drawn through gr change backroundImage
            ' and not the image being displayed.
            Dim b As Image = backroundImage.Clone
            DorviRio.dash.BeginInvoke(
            Sub()
                If recording Then
                    Dim gr As Graphics = Graphics.FromImage(b)
                    gr.DrawRectangle(Pens.Red, New Rectangle(0, 0, b.Width - 1, b.Height - 1))
                    gr.DrawRectangle(Pens.Red, New Rectangle(1, 1, b.Width - 3, b.Height - 3))
                    gr.DrawRectangle(Pens.Red, New Rectangle(2, 2, b.Width - 5, b.Height - 5))
                End If
            End Sub)
            Me.VNCPanel1.BackgroundImage = b

        End While


    End Sub


End Class
