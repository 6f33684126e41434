' Stand-in for the maker's BeltadorCommandLine library, which can't be had.

Namespace BeltadorCommandLine
    Public Class CommandLineForm
        Inherits Form
        Public Sub New()
            Text = "Command Prompt"
        End Sub
        Public Sub DisplayForm(host As String, port As String)
            Text = "Command Prompt - " & host & ":" & port
            Show()
        End Sub
    End Class

    Public Class RemoteFileBrowser
        Inherits Form
        Public Sub New()
            Text = "File Explorer"
        End Sub
        Public Sub DisplayForm(sys As BeltadorNeighborhood.BeltadorSystem)
            Text = "File Explorer - " & sys.Display
            Show()
        End Sub
    End Class
End Namespace
