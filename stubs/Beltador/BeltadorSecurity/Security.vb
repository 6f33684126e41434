' Stand-in for the maker's BeltadorSecurity library (a sign-in service), which can't be had.
' It asks the station that SecurityManager points at whether a user may do a thing.

Namespace BeltadorSecurity

    Public Class SecurityManager
        Public Enum Location_Mode
            Local
            Remote
        End Enum

        Private Shared ReadOnly instance As New SecurityManager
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
        End Sub

        Public Function GetIsUsingCached() As Boolean
            Return False
        End Function
    End Class

    Public Class LoginScreen
        Public Shared Function HasPermissions(permission As String, owner As Form) As Task(Of Boolean)
            Throw New NotImplementedException("Sign-in comes with the administration jobs.")
        End Function
    End Class

    Public Class SecurityConfigForm
        Inherits Form
        Public Sub New()
            Text = "Security"
        End Sub
    End Class

End Namespace
