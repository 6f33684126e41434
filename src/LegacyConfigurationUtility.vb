' Shows a given address in an embedded browser form, enabling Back only while history exists and
' offering to open the current page externally.
Imports System.Windows.Forms
Public Class LegacyConfigurationUtility

    Public Sub New(ByVal uri As Uri)
        InitializeComponent()

        ' Sets Back's initial state before navigating, when no history exists yet.
        WebBrowser1_CanGoBackChanged(Nothing, Nothing)
        WebBrowser1.Navigate(uri)

    End Sub

    Private Sub OpenInBrowserBTN_Click(sender As Object, e As EventArgs) Handles OpenInBrowserBTN.Click
        Try
            Process.Start(WebBrowser1.Url.AbsoluteUri)
        Catch ex As Exception
            ' Launch failures are shown, not rethrown.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub BackBTN_Click(sender As Object, e As EventArgs) Handles BackBTN.Click
        If WebBrowser1.CanGoBack Then
            WebBrowser1.GoBack()
        End If
    End Sub

    Private Sub WebBrowser1_CanGoBackChanged(sender As Object, e As EventArgs) Handles WebBrowser1.CanGoBackChanged
        If WebBrowser1.CanGoBack Then
            BackBTN.Enabled = True
        Else
            BackBTN.Enabled = False
        End If
    End Sub
End Class
