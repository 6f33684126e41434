' Stand-in for the maker's BeltadorSecurity library (a sign-in service), which can't be had.
' It asks the station that SecurityManager points at (its /LOGIN request) whether a user and
' password are right and whether that user may do a thing; the station keeps its accounts.

Namespace BeltadorSecurity

    Public Class SecurityManager
        Public Enum Location_Mode
            Local
            Remote
        End Enum

        Private Shared ReadOnly instance As New SecurityManager
        Private password As String
        Private signedInAt As Date

        Public Property Mode As Location_Mode = Location_Mode.Local
        Public Property RemoteHost As String = ""
        Public Property RemotePort As Integer
        ''' <summary>Milliseconds a sign-in holds.</summary>
        Public Property LogoutTime As Integer
        Public ReadOnly Property LoggedInUserName As String

        Public Shared Function getInstance() As SecurityManager
            Return instance
        End Function

        ''' <summary>Forgets the signed-in user, as the station changed.</summary>
        Public Sub ResetForRemote()
            _LoggedInUserName = Nothing
            password = Nothing
        End Sub

        ''' <summary>Whether the security data in use is a cached copy; the stand-in always asks the station.</summary>
        Public Function GetIsUsingCached() As Boolean
            Return False
        End Function

        ''' <summary>Whether a user signed in less than LogoutTime ago.</summary>
        Friend ReadOnly Property SignedIn As Boolean
            Get
                Return LoggedInUserName IsNot Nothing AndAlso Now < signedInAt.AddMilliseconds(LogoutTime)
            End Get
        End Property

        ''' <summary>Asks the station whether the user and password are right and the user may do the thing (then
        ''' the user is signed in, for LogoutTime); a refusal is told in a message box.</summary>
        Friend Function SignIn(user As String, pass As String, permission As String, owner As Form) As Boolean
            Dim row As DataRow
            Try
                row = BeltadorEngine3.StationClient.Request(RemoteHost, RemotePort.ToString, "/LOGIN?USER=" & Uri.EscapeDataString(user) & "&PASSWORD=" & Uri.EscapeDataString(pass) & "&PERMISSION=" & Uri.EscapeDataString(permission))
            Catch ex As Exception
                MessageBox.Show(owner, "The station did not answer: " & ex.Message, "Sign In", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            Dim status = CInt(row("ResponseStatus"))
            If status = 1 AndAlso Not SignedIn Then
                _LoggedInUserName = user
                password = pass
                signedInAt = Now
            End If
            If status <> 1 Then MessageBox.Show(owner, CStr(row("ObjectData")), "Sign In", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return status = 1
        End Function

        ''' <summary>Asks the station whether the signed-in user may do the thing.</summary>
        Friend Function Check(permission As String, owner As Form) As Boolean
            Return SignIn(LoggedInUserName, password, permission, owner)
        End Function
    End Class

    ''' <summary>Asks for a user and a password, unless one signed in within SecurityManager.LogoutTime.</summary>
    Public Class LoginScreen
        Inherits Form
        Private ReadOnly user As New TextBox With {.Name = "user", .Location = New Point(90, 12), .Width = 160}
        Private ReadOnly password As New TextBox With {.Name = "password", .Location = New Point(90, 42), .Width = 160, .UseSystemPasswordChar = True}

        Private Sub New()
            Text = "Sign In"
            ClientSize = New Size(270, 110)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Dim ok As New Button With {.Text = "OK", .Name = "ok", .DialogResult = DialogResult.OK, .Location = New Point(90, 75)}
            Dim cancel As New Button With {.Text = "Cancel", .Name = "cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(175, 75)}
            Controls.AddRange({New Label With {.Text = "User", .Location = New Point(10, 15)}, user,
                               New Label With {.Text = "Password", .Location = New Point(10, 45)}, password, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        Public Shared Function HasPermissions(permission As String, owner As Form) As Task(Of Boolean)
            Dim manager = SecurityManager.getInstance
            If manager.SignedIn Then Return Task.FromResult(manager.Check(permission, owner))
            Using dialog As New LoginScreen
                dialog.Text = "Sign In to " & manager.RemoteHost & ":" & manager.RemotePort
                If dialog.ShowDialog(owner) <> DialogResult.OK Then Return Task.FromResult(False)
                Return Task.FromResult(manager.SignIn(dialog.user.Text, dialog.password.Text, permission, owner))
            End Using
        End Function
    End Class

    ''' <summary>The station's security settings: where the sign-in goes and who is signed in.</summary>
    Public Class SecurityConfigForm
        Inherits Form
        Public Sub New()
            Text = "Security"
        End Sub
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            Dim manager = SecurityManager.getInstance
            Controls.Clear()
            BeltadorEngine3.FormView.ShowText(Me, "Station: " & manager.RemoteHost & ":" & manager.RemotePort & vbCrLf & "Signed in: " & manager.LoggedInUserName)
            MyBase.OnVisibleChanged(e)
            If Visible Then BeginInvoke(Sub() Activate())
        End Sub
        ''' <summary>The dashboard keeps one form and shows it again: closed by the user, it hides.</summary>
        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            If e.CloseReason = CloseReason.UserClosing OrElse e.CloseReason = CloseReason.None Then
                e.Cancel = True
                Hide()
            End If
            MyBase.OnFormClosing(e)
        End Sub
    End Class

End Namespace
