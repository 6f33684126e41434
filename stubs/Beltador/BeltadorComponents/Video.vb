' Stand-in for the maker's BeltadorComponents library, which can't be had.

Namespace BeltadorComponents.Video
    ''' <summary>The screen recordings a station keeps.</summary>
    Public Class RecordingViewer
        Inherits Form
        Public Property Address As String
        Public Sub New(configurationPath As String, triggers As DataSet)
            Text = "Screen Recordings"
            BeltadorEngine3.FormView.ShowDataSets(Me, triggers)
        End Sub
    End Class

    Public Class FileDropForm
        Inherits Form
        Public Property Address As String
        Public Sub New(configurationPath As String)
            Text = "Remote File Drop"
            Controls.Add(New Label With {.Dock = DockStyle.Fill, .Name = "path", .Text = "Files dropped here go to " & configurationPath})
        End Sub
    End Class
End Namespace
