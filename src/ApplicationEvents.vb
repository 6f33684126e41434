Namespace My

    Partial Friend Class MyApplication

        ''' <summary>An error in a window's handler is told to the user, and the main window goes on, as WinForms does by default.</summary>
        Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MsgBox(e.Exception.Message, MsgBoxStyle.Critical, e.Exception.GetType.Name)
            e.ExitApplication = False
        End Sub
    End Class
End Namespace
