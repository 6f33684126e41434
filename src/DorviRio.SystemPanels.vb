Imports DorviRio.Controls
Imports BeltadorComponents
Imports BeltadorData
Imports BeltadorEngine3.Components.Tags
Imports BeltadorEngine3.[Global]
Imports BeltadorGlobal
Imports BeltadorNeighborhood
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports BeltadorComponents.SnifferTests
Imports BeltadorEnvironment
Imports BeltadorEngine3.Components

Partial Public Class DorviRio
    Inherits System.Windows.Forms.Form

    Private SecurityConfigForm As BeltadorSecurity.SecurityConfigForm = Nothing

    ''' <summary>
    ''' Set and cleared by the drop-down open/close handlers below, and read only by MouseWheel.
    ''' </summary>
    Dim IsMenuStripOpen = False
    ''' <summary>
    ''' Assigned in Load, so any code holding no form reference can reach the running instance
    ''' through this shared field.
    ''' </summary>
    Public Shared dash As DorviRio
    Private groups As New Dictionary(Of BeltadorSystemGroup, ToolStripMenuItem)
    Private systems As New Dictionary(Of BeltadorSystem, ToolStripMenuItem)

    Public Shared CenterPanel As CenterSystemPanel

    Public Shared DisableCenterPanel As Boolean = False

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only while a drop-down is open does the wheel scroll it, by sending one arrow keystroke per
    ''' event: a positive Delta (wheel pushed away) becomes Up, and zero or negative becomes Down.
    ''' </summary>
    Private Sub MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseWheel

        If IsMenuStripOpen Then
            If e.Delta > 0 Then
                SendKeys.SendWait("{UP}")
            Else
                SendKeys.SendWait("{DOWN}")
            End If
        End If
    End Sub

    Private Sub DropDownOpenedEvent(sender As Object, e As EventArgs)
        IsMenuStripOpen = True
    End Sub

    Private Sub DropDownClosedEvent(sender As Object, e As EventArgs)
        IsMenuStripOpen = False
    End Sub

    ''' <summary>
    ''' Order matters here: dash is set first, then assemblies are preloaded, menus built, and a
    ''' panel added per station; the resize button is brought to the front only after every panel is
    ''' added so it stays above them, and the centre panel, half the form's width and two thirds its
    ''' height at Y = Height/6, is vertically centred, for example 600 tall at Y 150 on a 900-high
    ''' form.
    ''' </summary>
    Private Sub DorviRio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dash = Me
        For Each assembly As System.Reflection.Assembly In System.AppDomain.CurrentDomain.GetAssemblies
            LoadReferencedAssembly(assembly)
        Next

        AddSystemAndGroupMenuItems()

        Dim dsResize As New PanelResizeButton(Me.DockPanel)
        DockPanel.resize = dsResize
        Controls.Add(dsResize)
        ' X is the dock panel's right edge and Y its vertical middle, so the button sits against
        ' the side of the panel it resizes.
        dsResize.Location = New Point(DockPanel.Width, DockPanel.Height / 2)


        For Each sys As BeltadorSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems

            ' The handler is attached before the panel is built, so a TablesReady change raised
            ' during panel creation still clears isCaching.
            AddHandler sys.PropertyChanged, AddressOf CheckTablesDone
            AddSystemPanel(sys)
        Next

        dsResize.BringToFront()


        CenterPanel = New CenterSystemPanel
        CenterPanel.BackColor = Color.Gainsboro
        CenterPanel.Size = New Size(Width / 2, 2 * Height / 3)
        CenterPanel.Location = New Point(DockPanel.Width * 2, Height / 6)
        CenterPanel.Visible = False
        Me.Controls.Add(CenterPanel)

    End Sub


    ''' <summary>
    ''' Walks the reference graph depth first: each referenced assembly whose full name is not yet
    ''' loaded is loaded and then walked itself, and once loaded it matches by name and is not
    ''' visited again; a load failure is swallowed, so that assembly and its own references are
    ''' skipped.
    ''' </summary>
    Private Sub LoadReferencedAssembly(assembly As System.Reflection.Assembly)
        For Each asName As AssemblyName In assembly.GetReferencedAssemblies
            If Not AppDomain.CurrentDomain.GetAssemblies.Any(Function(a) a.FullName = asName.FullName) Then
                Try
                    LoadReferencedAssembly(System.Reflection.Assembly.Load(asName))
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fetches a response envelope from the station's Taglist read endpoint and, when the first
    ''' Response row declares a TagList, decodes its Base64 ObjectData into one; any other class, an
    ''' empty table, a missing Response table or any exception gives Nothing.
    ''' </summary>
    Public Function GatherTagList(_system As BeltadorSystem) As TagList
        Dim ds As New DataSet
        ds.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))

        Try
            ds.ReadXml("http://" & _system.HostToRead & ":" & _system.ListenPort & "/Read?TagScope=Taglist")
            Dim drc As DataRowCollection = ds.Tables("Response").Rows

            If drc IsNot Nothing And drc.Count > 0 Then
                Dim ob As Object = Nothing
                ' ObjectClass is nillable, and a DBNull value never equals the string, so such a
                ' row yields Nothing.
                If drc(0).Item("ObjectClass").Equals("BeltadorEngine3.Components.Tags.TagList") Then
                    ob = BeltadorEngine3.[Global].Functions.DeserializeFromBase64(CStr(drc(0).Item("ObjectData")))
                    ' When called off the UI thread, the layout call is posted to the form's
                    ' thread with BeginInvoke rather than run here, since controls may only be
                    ' touched from their own thread.
                    If Me.InvokeRequired Then
                        BeginInvoke(Sub()
                                        SuspendLayout()
                                    End Sub)
                    Else
                        SuspendLayout()
                    End If
                End If

                Return DirectCast(ob, TagList)
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' The station is put in both Tags before the drop-downs are built, and the legacy generation
    ''' gets its own menu builder; every other generation shares the default one.
    ''' </summary>
    Friend Sub AddSystemPanel(ByVal sys As BeltadorSystem)
        Dim tempPanel As New SystemDockPanel(sys)
        tempPanel.Tag = Me

        DockPanel.Add(tempPanel)

        Dim itemContext As New ContextMenuStrip
        Dim itemTemp As New ToolStripMenuItem("temp")
        itemContext.Tag = sys
        itemTemp.Tag = sys

        Select Case sys.Generation
            Case BeltadorSystem.SystemGeneration.Beltador_TwoFive
                AddSystemDropdowns_LegacyTwoFive(itemTemp, False)
            Case Else
                AddSystemDropdowns(itemTemp, False)
        End Select

        ' The items are copied to an array first because adding a ToolStripItem to another strip
        ' removes it from its current owner, which would shift DropDownItems while it is being
        ' walked; with 5 items the array has indexes 0 to 4, and with none it is empty.
        Dim menuItems(itemTemp.DropDownItems.Count - 1) As ToolStripItem
        itemTemp.DropDownItems.CopyTo(menuItems, 0)
        For i As Integer = 0 To menuItems.Count - 1
            itemContext.Items.Add(menuItems(i))
        Next

        tempPanel.MainMenu = itemContext
        tempPanel.ContextMenuStrip = itemContext

        ' This replaces the form reference set above, so the panel's Tag ends up holding its own
        ' multi-selection menu.
        tempPanel.Tag = GenerateMultiMenu()
        ArrangeSystemPanels()

        AddHandler tempPanel.ContextMenuStrip.Opening, AddressOf OpeningMenu

    End Sub

    ''' <summary>
    ''' Builds a new menu on each call, so every panel owns a separate instance; ImageScaling None
    ''' keeps each image at its own size.
    ''' </summary>
    Friend Function GenerateMultiMenu() As ContextMenuStrip
        Dim multiMenu As New ContextMenuStrip

        Dim itemRestart As New ToolStripMenuItem()
        itemRestart.ImageScaling = ToolStripItemImageScaling.None
        itemRestart.Text = "Restart Selected"
        itemRestart.Image = imgRestart
        AddHandler itemRestart.Click, AddressOf RestartStations
        multiMenu.Items.Add(itemRestart)

        Dim itemBackup As New ToolStripMenuItem
        itemBackup.Text = "Backup Selected"
        itemBackup.Image = imgBackup
        itemBackup.ImageScaling = ToolStripItemImageScaling.None
        AddHandler itemBackup.Click, AddressOf GetBackups
        multiMenu.Items.Add(itemBackup)


        Dim itemUpdate As New ToolStripMenuItem
        itemUpdate.Text = "Update Selected"
        itemUpdate.Image = imgDetails
        itemUpdate.ImageScaling = ToolStripItemImageScaling.None
        AddHandler itemUpdate.Click, AddressOf UpdateStations
        multiMenu.Items.Add(itemUpdate)

        Dim itemOffline As New ToolStripMenuItem
        itemOffline.Text = "Work Offline"
        itemOffline.Image = imgAdminTools
        itemOffline.ImageScaling = ToolStripItemImageScaling.None
        AddHandler itemOffline.Click, AddressOf SetWorkOffline
        multiMenu.Items.Add(itemOffline)
        Dim itemRemove As New ToolStripMenuItem
        itemRemove.Text = "Remove Systems"
        itemRemove.Image = imgRedX
        itemRemove.ImageScaling = ToolStripItemImageScaling.None
        AddHandler itemRemove.Click, AddressOf DeleteSelected
        multiMenu.Items.Add(itemRemove)

        Return multiMenu
    End Function

    ''' <summary>
    ''' Walks backwards so RemoveAt never shifts a control not yet visited; every control in
    ''' DockPanel must be a SystemDockPanel or DirectCast throws. Each removed station also leaves
    ''' the neighborhood and loses its items under Groupings, and the remaining panels are restacked
    ''' to close the gaps.
    ''' </summary>
    Friend Sub DeleteSelected()
        BeltadorAnalytics.Analytics.Instance.Event("System Removed")

        For iIdx As Integer = DockPanel.Controls.Count - 1 To 0 Step -1
            Dim control As SystemDockPanel = DirectCast(DockPanel.Controls(iIdx), SystemDockPanel)
            If control.isSelected Then
                Dim oSystem As BeltadorSystem = control.system
                DockPanel.Controls.RemoveAt(iIdx)
                control.Dispose()
                BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems.Remove(oSystem)
                SystemMenuItems(oSystem).ForEach(Sub(m) GroupingsToolStripMenuItem.DropDownItems.Remove(m))
            End If
        Next

        ArrangeSystemPanels()
    End Sub

    Friend Sub UpdateStations()

        ' Every panel is handed to the form, not only the selected ones.
        Dim lstControls As List(Of SystemDockPanel) = DockPanel.Controls.Cast(Of SystemDockPanel).ToList

        Dim updateForm As New RestartForm() With {.MdiParent = Me}
        updateForm.DisplayForm(lstControls)

    End Sub

    Friend Sub SetWorkOffline()
        BeltadorAnalytics.Analytics.Instance.Event("Work Offline")


        For Each control As SystemDockPanel In DockPanel.Controls
            If control.isSelected Then
                control.system.WorkingOffline = True
                ' Selection is cleared and the panel invalidated so it repaints without the
                ' selection.
                control.isSelected = False
                control.Invalidate()
            End If
        Next

    End Sub

    Friend Sub OpeningMenu(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim controlCount As Integer = 0
        For iIdx As Integer = 0 To DockPanel.Controls.Count - 1
            If DockPanel.Controls(iIdx) IsNot Nothing AndAlso DirectCast(DockPanel.Controls(iIdx), SystemDockPanel).isSelected Then
                controlCount += 1
            End If
        Next

        ' sender is typed Object, so SourceControl is resolved late-bound at run time on the menu
        ' that is opening.
        Dim control As SystemDockPanel = sender.SourceControl
        RemoveHandler control.ContextMenuStrip.Opening, AddressOf OpeningMenu
        AddHandler control.ContextMenuStrip.Opening, AddressOf OpeningMenu
    End Sub

    ''' <summary>
    ''' Stacks panels top-down in control order with a 5-pixel left margin and a 2-pixel gap; height
    ''' is half the dock panel's width. With a dock width of 300, each panel is 290 by 150, the
    ''' first at Y 2 and the second at Y 154.
    ''' </summary>
    Friend Sub ArrangeSystemPanels()
        For idx As Integer = 0 To DockPanel.Controls.Count - 1
            Dim tempControl As Control = DockPanel.Controls(idx)

            If idx > 0 Then
                Dim priorControl As Control = DockPanel.Controls(idx - 1)
                tempControl.Location = New Point(5, priorControl.Location.Y + priorControl.Height + 2)
            Else
                tempControl.Location = New Point(5, 2)
            End If

            tempControl.Width = DockPanel.Size.Width - 10
            tempControl.Height = DockPanel.Size.Width * 0.5
        Next
    End Sub


    ''' <summary>
    ''' Only a TablesReady change to True clears isCaching; False, or any other property, leaves it
    ''' unchanged.
    ''' </summary>
    Friend Sub CheckTablesDone(sender As Object, e As PropertyChangedEventArgs)
        Dim dsSystem = DirectCast(sender, BeltadorSystem)
        If e.PropertyName = "TablesReady" AndAlso dsSystem.TablesReady Then
            dsSystem.isCaching = False
        End If
    End Sub

    ''' <summary>
    ''' Refreshes existing menu items in place from the dictionaries; Union drops an item that
    ''' appears in both sources, so each item is updated once with indented text, a green or red dot
    ''' from Online, and the station as Tag.
    ''' </summary>
    Private Sub UpdateSystems()
        Dim kvpGroup As KeyValuePair(Of BeltadorSystemGroup, ToolStripMenuItem)
        Dim sysGroup As BeltadorSystemGroup
        For Each kvpGroup In groups
            sysGroup = kvpGroup.Key
            Dim existingMenuItem As ToolStripMenuItem = kvpGroup.Value
            existingMenuItem.Tag = sysGroup
            existingMenuItem.Text = sysGroup.GroupName
        Next

        For Each kvpSystem As KeyValuePair(Of BeltadorSystem, ToolStripMenuItem) In systems
            Dim oSystem As BeltadorSystem = kvpSystem.Key
            For Each existingMenuItem As ToolStripMenuItem In SystemMenuItems(oSystem).Union({kvpSystem.Value})

                existingMenuItem.Text = "    " & oSystem.Display
                existingMenuItem.Image = CType(IIf(oSystem.Online, imgGreenDot, imgRedDot), Image)
                existingMenuItem.Tag = oSystem
            Next

        Next kvpSystem
    End Sub

End Class
