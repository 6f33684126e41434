' Stand-in for the maker's BeltadorMessaging library, which can't be had: a themed message box.

Namespace BeltadorMessaging

    Public Enum ButtonType
        Okay
        YesNo
    End Enum

    Public Class Theme
        Public Enum Themes
            Question
            [Error]
        End Enum
    End Class

    ''' <summary>Shows its message at once, modally; DialogResult holds the user's answer.</summary>
    Public Class MessageDisplay
        Public ReadOnly Property DialogResult As DialogResult

        Public Sub New(message As String, title As String, look As Theme.Themes, buttons As ButtonType, owner As Object)
            DialogResult = MessageBox.Show(message, title, If(buttons = ButtonType.YesNo, MessageBoxButtons.YesNo, MessageBoxButtons.OK),
                                           If(look = Theme.Themes.Question, MessageBoxIcon.Question, MessageBoxIcon.Error))
        End Sub

        Public Sub New(message As String, look As Theme.Themes, buttons As ButtonType)
            Me.New(message, "", look, buttons, Nothing)
        End Sub
    End Class

End Namespace
