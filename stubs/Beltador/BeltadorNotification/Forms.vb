' Stand-in for the maker's BeltadorNotification library, which can't be had.
Imports BeltadorEngine3
Imports BeltadorEngine3.FormView

Namespace BeltadorNotification
    Public Class MailConfigForm
        Inherits Form
        Public Sub New()
            Text = "Mail"
        End Sub
        ''' <summary>Loads the station's Mail.xml and shows it.</summary>
        Public Sub DisplayFromRemote(host As String, port As String)
            Dim mail As New DataSet
            mail.ReadBeltadorEngineXML("http://" & host & ":" & port & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Mail.xml")
            ShowDataSets(Me, mail)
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
