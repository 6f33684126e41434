' Toggle button that collapses a panel to zero width and restores the width it had, keeping itself
' at the panel's right edge at mid-height and swapping between the expand and collapse images.
Imports System.Windows.Forms
Imports DorviRio.Controls

Public Class PanelResizeButton
    Inherits Button

    Private parentPanel As Panel
    Private expanded As Boolean = True

    ''' <summary>
    ''' Width restored on expand; each collapse overwrites it with the panel's width, and the first
    ''' press always collapses, so 250 is only a starting value.
    ''' </summary>
    Private sizeCache As Integer = 250



    Private expand As Image
    Private collapse As Image

    Public Sub New(ByVal parentPanel As Panel)

        FlatAppearance.MouseDownBackColor = Color.Transparent
        FlatAppearance.MouseOverBackColor = Color.Transparent
        FlatAppearance.BorderSize = 0

        FlatAppearance.BorderColor = Color.FromArgb(0, 255, 255, 255)
        FlatStyle = FlatStyle.Flat

        Me.parentPanel = parentPanel
        Width = 26
        Height = 40

        expand = My.Resources.expanda
        collapse = My.Resources.collpase

        Image = My.Resources.collpase
    End Sub


    Public Sub Press() Handles Me.Click
        If expanded Then
            sizeCache = parentPanel.Width
            parentPanel.Size = New Drawing.Size(0, parentPanel.Height)
            ' The y position is half the panel height; x is 0 when collapsed and the restored
            ' width when expanded, so the button follows the panel's edge.
            Location = New Drawing.Point(0, parentPanel.Height / 2)
            Image = expand
        Else
            parentPanel.Size = New Drawing.Size(sizeCache, parentPanel.Height)
            Location = New Drawing.Point(sizeCache, parentPanel.Height / 2)
            Image = collapse
        End If
        expanded = Not expanded
    End Sub


End Class
