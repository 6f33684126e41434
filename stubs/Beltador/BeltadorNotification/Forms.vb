' Stand-in for the maker's BeltadorNotification library, which can't be had.

Namespace BeltadorNotification
    Public Class MailConfigForm
        Inherits Form
        Public Sub New()
            Text = "Mail"
        End Sub
        Public Sub DisplayFromRemote(host As String, port As String)
            Text &= " - " & host & ":" & port
            Show()
        End Sub
    End Class

    Public Class RuleConfigForm_Remote
        Inherits Form
        Public ReadOnly Property ErrorClose As Boolean
        Public Sub New(configurationPath As String)
            Text = "Notification Rules"
        End Sub
    End Class
End Namespace
