' Stand-in for the maker's BeltadorAnalytics library, which can't be had. It sends nothing anywhere:
' it writes each event to Analytics.log in the dashboard's data folder.

Namespace BeltadorAnalytics

    Public Class Analytics
        Public Shared ReadOnly Property Instance As New Analytics

        Public Sub [Event](name As String)
            Write("Event", name)
        End Sub

        Public Sub [Event](name As String, key As String, value As String)
            Write("Event", name & " " & key & "=" & value)
        End Sub

        Public Sub [Event](name As String, properties As Dictionary(Of String, String))
            Write("Event", name & " " & String.Join(" ", properties.Select(Function(p) p.Key & "=" & p.Value)))
        End Sub

        Public Sub Form(name As String)
            Write("Form", name)
        End Sub

        Private Sub Write(kind As String, text As String)
            SyncLock Me
                Try
                    File.AppendAllText(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & "Analytics.log", Now.ToString("s") & " " & kind & ": " & text & Environment.NewLine)
                Catch ex As IOException
                End Try
            End SyncLock
        End Sub
    End Class

End Namespace
