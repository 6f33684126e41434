' Hosts a vertical stack of system panels, offers a right-click menu to add systems and can be
' resized from a bottom-right grip. Both add paths build a BeltadorSystem, pass it through the
' dashboard's edit dialog, and only if that returns True add a panel and show a toast. Add stacks
' each new child below the last using the running Y offset. OnMouseDown, OnMouseMove and OnMouseUp
' share mDragging and mDragPos to carry out a grip drag. OrderByLocation sorts the children by
' their top edge and writes that order back to the neighborhood's system list.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports System.Drawing
Imports BeltadorPLC
Imports BeltadorNeighborhood
Imports BeltadorComponents

Namespace Controls

Public Class SizeablePanel

    ''' <summary>
    ''' Side length in pixels of the square resize grip, used both to paint it and to hit-test it.
    ''' </summary>
    Private Const cGripSize As Integer = 20
    Private mDragging As Boolean
    Private mDragPos As Point
    ''' <summary>
    ''' Top edge for the next control that Add places; it grows by each placed control's height plus
    ''' a 2 pixel gap.
    ''' </summary>
    Private Y As Integer = 5
    Public resize As PanelResizeButton
    Public menu As ContextMenuStrip

    Public Sub New()
        MyBase.New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.BackColor = Color.White
        menu = New ContextMenuStrip
        Dim systems As ToolStripMenuItem = New ToolStripMenuItem("Add System")
        Dim auto As ToolStripItem = systems.DropDownItems.Add("Auto Discover")
        Dim manu As ToolStripItem = systems.DropDownItems.Add("Manual Entry")
        menu.Items.Add(systems)
        systems.Image = My.Resources.plus
        AddHandler auto.Click, Sub() DiscoverSystem()
        AddHandler manu.Click, Sub() AddSystem()
        Me.ContextMenuStrip = menu
        ' The scroll settings are changed while AutoScroll is off, and then AutoScroll is switched
        ' back on.
        HorizontalScroll.Maximum = 0
        AutoScroll = False
        VerticalScroll.Visible = False
        AutoScroll = True
    End Sub

    'prevents scrolling when a control is clicked
    Protected Overrides Function ScrollToControl(
                                            ByVal activeControl As Control) As Point

        ' Returning the current display origin keeps the existing scroll offset when a child gets
        ' focus.
        Return DisplayRectangle.Location

    End Function

    Private Sub DiscoverSystem()
        Dim probeform As BeltadorAutoDiscovery.ProbeForm = New BeltadorAutoDiscovery.ProbeForm
        ' A result of Nothing means the probe was closed or found no beacon, which leads to the
        ' message box below.
        Dim beaconLocation As BeltadorAutoDiscovery.BeaconLocation = probeform.SelectBeacon()
        If beaconLocation IsNot Nothing Then
            ' The beacon's data string serves as both the display name and the serial number, and
            ' its endpoint supplies the IP and port.
            Dim system As BeltadorSystem = New BeltadorSystem With {
                                            .Display = beaconLocation.Data,
                                            .SerialNumber = beaconLocation.Data,
                                            .HostName = "",
                                            .IP = beaconLocation.Address.Address.ToString(),
                                            .ListenPort = beaconLocation.Address.Port,
                                            .SystemType = "Refrigerant Charger"}
            system.GUID = Guid.NewGuid.ToString
            system.Generation = BeltadorSystem.SystemGeneration.Beltador_ThreeZero


            ' Nothing is added when the edit dialog does not return True.
            If Not DorviRio.dash.EditSystem(system) OrElse system Is Nothing Then Exit Sub
            DorviRio.dash.AddUngroupedStations()
            DorviRio.dash.AddSystemPanel(system)
            AddHandler system.PropertyChanged, AddressOf DorviRio.dash.CheckTablesDone
            Dim toast As Toasts.ToastNotification = New Toasts.ToastNotification(Me, "System added!")
            toast.SetType(Toasts.NotificationType.Informative)
            Toasts.ToastManager.AddToast(toast)

        Else
            MsgBox("Autodiscover was exited or not able to locate any systems on the current network.")
        End If
    End Sub

    Private Sub AddSystem()
        Dim system As BeltadorSystem = New BeltadorSystem()
        With system
            ' The name takes the first three digits of the absolute hash of the current time.
            .Display = "New System " & Math.Abs(Now.GetHashCode).ToString.Substring(0, 3)
            .SerialNumber = Now.Ticks.ToString
            .HostName = "S" & .SerialNumber
            .IP = ""
            .ListenPort = "19336"
            .SystemType = "Refrigerant Charger"
            .GUID = Guid.NewGuid.ToString
            .Generation = BeltadorSystem.SystemGeneration.Beltador_ThreeZero
        End With
        Dim results As Object = DorviRio.dash.EditSystem(system)
        ' If the editor returns False, or the system is Nothing, nothing is added.
        If Not results OrElse system Is Nothing Then Exit Sub
        If results Then
            ' The generation picked in the editor decides the class used to rebuild the system
            ' from its DataRow; TwoFive gets the legacy class.
            Select Case system.Generation
                Case BeltadorNeighborhood.BeltadorSystem.SystemGeneration.Beltador_TwoFive
                    system = New BeltadorSystem_Legacy_2_5(system.DataRow)
                Case Else
                    system = New BeltadorSystem(system.DataRow, True)
            End Select
        End If

        DorviRio.dash.AddUngroupedStations()
        DorviRio.dash.AddSystemPanel(system)
        AddHandler system.PropertyChanged, AddressOf DorviRio.dash.CheckTablesDone
        Dim toast As Toasts.ToastNotification = New Toasts.ToastNotification(Me, "System added!")
        toast.SetType(Toasts.NotificationType.Informative)
        Toasts.ToastManager.AddToast(toast)
        ' Only the manual path refreshes the dashboard menus after adding.
        DorviRio.dash.ReplaceMenus()
    End Sub

    ''' <summary>
    ''' Every child must be a SystemDockPanel because both loops cast each one. The first loop
    ''' removes one entry from the front of Systems per panel, and the second appends the panels'
    ''' systems in their sorted order before the list is saved as XML.
    ''' </summary>
    Public Sub OrderByLocation()
        Dim list As List(Of Control) = Me.Controls.Cast(Of Control).ToList()
        list.Sort(New ControlComparator())
        Me.Controls.Clear()
        Me.Controls.AddRange(list.ToArray())
        For Each x As SystemDockPanel In list
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.RemoveAt(0)
        Next
        For Each x As SystemDockPanel In list
            BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Add(x.system)
        Next
        BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.WriteSystemXml()
    End Sub

    Public Sub Add(control As Control)
        Me.Controls.Add(control)
        ' Only controls still at (0,0) are auto-placed. With Y = 5 and a control 100 pixels high,
        ' it lands at (5,5) and Y becomes 107.
        If control.Location = New Point(0, 0) Then
            control.Width = MyBase.Width - 10
            control.Location = New Point(5, Y)
            Y = Y + control.Height + 2
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        ' The grip is drawn before the base paint runs.
        ControlPaint.DrawSizeGrip(e.Graphics, Me.BackColor, New Rectangle(Me.ClientSize.Width - cGripSize, Me.ClientSize.Height - cGripSize, cGripSize, cGripSize))
        MyBase.OnPaint(e)
    End Sub

    Private Function IsOnGrip(pos As System.Drawing.Point) As Boolean
        ' With a 300x200 client area, only points where X >= 280 and Y >= 180 count as being on
        ' the grip.
        If pos.X < Me.ClientSize.Width - cGripSize OrElse pos.Y < Me.ClientSize.Height - cGripSize Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
        ' A drag starts only when the press lands on the grip.
        mDragging = IsOnGrip(e.Location)
        mDragPos = e.Location
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As System.Windows.Forms.MouseEventArgs)
        mDragging = False
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(e As System.Windows.Forms.MouseEventArgs)
        If mDragging Then
            ' The size changes by the mouse movement since the last event, so moving from X=290 to
            ' X=295 makes the panel 5 pixels wider.
            Me.Size = New System.Drawing.Size(Me.Width + e.X - mDragPos.X, Me.Height + e.Y - mDragPos.Y)
            resize.Location = New Point(Width - resize.Width, Height / 2)
            resize.BringToFront()
            ' Children are restacked in collection order: the first at (5,2) and each later one 2
            ' pixels below the previous one. Each child's height is half the panel width, so a
            ' width of 305 gives 152.5, which rounds to 152.
            For i As Integer = 0 To Controls.Count - 1
                Dim control As Control = Controls.Item(i)
                If i > 0 Then
                    Dim previousControl As Control = Controls.Item(i - 1)
                    control.Location = New Point(5, previousControl.Location.Y + previousControl.Height + 2)
                Else
                    control.Location = New Point(5, 2)
                End If
                control.Width = Size.Width - 10
                control.Height = Size.Width * 0.5
            Next
            ' Resetting the anchor keeps the next delta incremental.
            mDragPos = e.Location
        ElseIf IsOnGrip(e.Location) Then
            Me.Cursor = Cursors.SizeNWSE
        Else
            Me.Cursor = Cursors.Default
        End If
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' This runs when the base OnMouseDown raises MouseDown, and it clears the selection on every
    ''' child panel.
    ''' </summary>
    Private Sub SizeablePanel_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        For Each x As SystemDockPanel In Me.Controls
            x.isSelected = False
        Next
    End Sub

    Public Class ControlComparator
        Implements IComparer(Of Control)

        Public Function Compare(ByVal x As Control, ByVal y As Control) As Integer Implements IComparer(Of Control).Compare
            ' A negative result puts x before y when x sits higher in the panel.
            Return x.Location.Y - y.Location.Y
        End Function
    End Class

End Class
End Namespace
