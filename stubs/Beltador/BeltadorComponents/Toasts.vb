' Stand-in for the maker's BeltadorComponents library, which can't be had: short notices shown over a window.

Namespace BeltadorComponents.Toasts

    Public Enum NotificationType
        Informative
        Warning
    End Enum

    Public Class ToastNotification
        Public ReadOnly Property Owner As Control
        Public ReadOnly Property Message As String
        Public Property Type As NotificationType = NotificationType.Informative
        Public Sub New(owner As Control, message As String)
            Me.Owner = owner
            Me.Message = message
        End Sub
        Public Sub SetType(type As NotificationType)
            Me.Type = type
        End Sub
    End Class

    Public Class ToastManager
        ''' <summary>How long a toast stays up (milliseconds).</summary>
        Public Shared ShowFor As Integer = 3000

        ''' <summary>Shows the toast at the bottom right of its owner's window, for ShowFor milliseconds.</summary>
        Public Shared Sub AddToast(toast As ToastNotification)
            Dim owner = toast.Owner.FindForm
            Dim f As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .TopMost = True, .Name = "Toast",
                .Text = toast.Message, .StartPosition = FormStartPosition.Manual, .Size = New Size(260, 50),
                .BackColor = If(toast.Type = NotificationType.Warning, Color.Goldenrod, Color.SteelBlue)}
            f.Controls.Add(New Label With {.Text = toast.Message, .Dock = DockStyle.Fill, .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter})
            If owner IsNot Nothing Then f.Location = New Point(owner.Right - f.Width - 20, owner.Bottom - f.Height - 20)
            Dim t As New Timer With {.Interval = ShowFor}
            AddHandler t.Tick, Sub()
                                   t.Dispose()
                                   f.Close()
                               End Sub
            f.Show()
            t.Start()
        End Sub
    End Class

End Namespace
