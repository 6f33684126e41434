Imports System.Collections.Concurrent
Imports BeltadorTag
Imports BeltadorWPFInterfaces
Imports BeltadorHybridUI

Partial Public Class DorviRio
    Inherits Form

    ''' <summary>
    ''' Each control in Me.DockPanel.Controls is cast to SystemDockPanel by the typed For Each, so
    ''' any other control type placed in that panel makes this loop throw. Selected stations are
    ''' restarted one after another on the UI thread.
    ''' </summary>
    Private Async Sub RestartStations(ByVal sender As Object, ByVal e As EventArgs)

        ' This event is logged once per click, before any station is looked at, even when no panel
        ' is selected.
        BeltadorAnalytics.Analytics.Instance.Event("System Restarted")
        For Each entry As Controls.SystemDockPanel In Me.DockPanel.Controls

            If entry.isSelected Then

                Dim tmpHost As BeltadorNeighborhood.BeltadorSystem = entry.system

                ' When the check returns False, Continue For skips the deselect below, so that
                ' station stays selected.
                If Not Await CheckSecurity(tmpHost, "RestartAndUpdate", Me) Then Continue For
                Dim tmpX As New DataSet
                ' Loading the schema first gives the reply typed columns, such as ResponseStatus
                ' as Int, instead of inferred strings. A reply of any other shape or type throws
                ' into the Catch.
                tmpX.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))
                Try

                    ' ReadXml with a URL does a blocking HTTP GET, so the form waits on each
                    ' station in turn. The query options are fixed here and are not taken from the
                    ' station.
                    tmpX.ReadXml("http://" & tmpHost.HostToRead & ":" & tmpHost.ListenPort & "/Restart?KillHMI=true&UpdateStaged=false&ZipFile=false")
                    ' If the reply parses but holds no Response row, Rows(0) throws and the
                    ' station is reported as a failed restart.
                    Console.WriteLine(tmpX.Tables(0).Rows(0).Item("ObjectData"))
                Catch ex As Exception
                    MsgBox("Restart of '" & tmpHost.Display & "' failed: " & ex.Message, MsgBoxStyle.Exclamation, "Restart Failure")
                End Try

                ' Deselecting runs after success and after failure alike, so a failed station is
                ' not retried on the next click unless it is selected again.
                entry.isSelected = False
                entry.Invalidate()
            End If
        Next

    End Sub
    Private Async Sub RestartStation(ByVal sender As Object, ByVal e As EventArgs)

        Dim newHost = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        ' Unlike RestartStations, the analytics event is logged only after the check passes.
        Dim allowed As Boolean = Await CheckSecurity(newHost, "RestartAndUpdate", Me)
        If allowed = True Then
            BeltadorAnalytics.Analytics.Instance.Event("System Restarted")
            Dim tmpForm As New RestartForm
            tmpForm.Text &= ": " & newHost.Display
            tmpForm.MdiParent = Me
            ' This handler only sets up and shows the MDI child, titled with the station's
            ' Display. The restart request itself is left to RestartForm.
            tmpForm.DisplayForm(newHost)
        End If

    End Sub
    Private Async Sub ReprintLabels(ByVal sender As Object, ByVal e As EventArgs)

        BeltadorAnalytics.Analytics.Instance.Event("Reprint Labels")

        Dim newHost = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        Dim tmpForm As New frmReprints
        ' This item decides whether the security check applies at all. If the item is Nothing or
        ' its value is False, the reprint dialog opens with no check.
        Dim environmentItem As BeltadorEngine3.BeltadorEnvironmentItem = newHost.EnvironmentItems("EnablePrinting_PasswordProtected")


        If environmentItem IsNot Nothing AndAlso CBool(environmentItem.Value) Then

            Dim allowed As Boolean = Await CheckSecurity(newHost, "CanPrintingReprint", Me)

            If allowed = True Then
                tmpForm.DisplayDialog(newHost.HostToRead, newHost.ListenPort)
            End If
        Else

            tmpForm.DisplayDialog(newHost.HostToRead, newHost.ListenPort)
        End If

    End Sub
    Private Async Sub EditRecipe(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim newHost = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

            ' This is assigned through the type name before the security check, so the tag list is
            ' replaced even when access is then refused.
            BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(newHost)

            Dim allowed As Boolean = Await CheckSecurity(newHost, "EditRecipe", Me)

            If allowed = True Then

                Dim tmpX As New DataSet
                Dim recipeData As New BeltadorCycle.RecipeCollection
                ' The unique constraint on RECIPE/Name makes ReadXml throw when two recipes share
                ' a Name. The nested RecipeField element gives that table a generated RECIPE_Id
                ' column linking it to its parent row.
                tmpX.ReadXmlSchema(New IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""RECIPES"">    <xs:complexType>      <xs:sequence>        <xs:element name=""RECIPE"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""ShowToUser"" type=""xs:boolean"" />              <xs:element name=""SourceTable"" type=""xs:string"" />              <xs:element name=""KeyComponentMaster"" minOccurs=""0"" type=""xs:string"" />              <xs:element name=""LookupField"" type=""xs:string"" />              <xs:element name=""XAMLFile"" type=""xs:string"" />              <xs:element name=""TriggerField"" type=""xs:string"" />              <xs:element name=""RequiresRevisionLogs"" minOccurs=""0"" type=""xs:boolean"" />              <xs:element name=""RecipeField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Source"" type=""xs:string"" />                    <xs:element name=""Destination"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" minOccurs=""0"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">" & vbCrLf & "            <xs:selector xpath="".//RECIPE"" />" & vbCrLf & "            <xs:field xpath=""Name"" />" & vbCrLf & "            </xs:unique>  </xs:element></xs:schema>"))

                tmpX.ReadXml("http://" & newHost.HostToRead & ":" & newHost.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%" & "Recipe.xml")
                Dim tmpRows() As DataRow = Nothing

                ' Only recipes with ShowToUser True are counted, so hidden recipes never affect
                ' the one, many or none choice below.
                Dim CurrentRows() As DataRow = tmpX.Tables("RECIPE").Select("ShowToUser=True")
                For x1 As Integer = 0 To CurrentRows.Count - 1
                    ' Fields are matched through the generated key. For example, a recipe row with
                    ' RECIPE_Id 2 gives the filter "RECIPE_Id=2".
                    tmpRows = tmpX.Tables("RecipeField").Select("RECIPE_Id=" & CurrentRows(x1).Item("RECIPE_Id"))

                    ' RequiresRevisionLogs may be absent from the file, so it can arrive as
                    ' DBNull. Setting it to False gives the Recipe constructor a boolean.
                    If CurrentRows(x1)("RequiresRevisionLogs") Is DBNull.Value Then

                        CurrentRows(x1)("RequiresRevisionLogs") = False

                    End If

                    recipeData.Add(New BeltadorCycle.Recipe(CurrentRows(x1), tmpRows))
                Next

                ' The count is of visible recipes only. For example, three recipes with two marked
                ' ShowToUser give a count of 2, which leads to the not-implemented message.
                If recipeData.Count = 1 Then 'just one, then activate it

                    BeltadorAnalytics.Analytics.Instance.Event("Edit Single Recipe")

                    Dim rcp As New Recipe
                    rcp.SnifferRepo = GetSnifferTestsRepo(newHost)
                    rcp.MdiParent = Me


                    ' Only the recipe's name, the address and the logged-in user's name are handed
                    ' over.
                    rcp.DisplayForm(newHost.HostToRead, newHost.ListenPort, recipeData(0).Name, BeltadorSecurity.SecurityManager.getInstance.LoggedInUserName)

                ElseIf recipeData.Count > 1 Then 'multiple, so you have to choose which one you'd like to work on.

                    MsgBox("Dashboard needs multiple recipe choosing implemented.", MsgBoxStyle.Exclamation, "Not Implemented")

                ElseIf recipeData.Count = 0 Then

                    MsgBox("This system has no recipes configured.", MsgBoxStyle.Exclamation, "System Configuration Incomplete")
                End If
            End If
        Catch ex As Exception
            ' This Catch covers the Tag cast, schema and network failures and malformed rows
            ' alike, and shows the stack trace to the user.
            MsgBox("Failed to load recipe data from this system: " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "Failure to Load")
        End Try
    End Sub

    Private Async Sub EditEnvironment(ByVal sender As Object, ByVal e As EventArgs)

        Dim newHost = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        Dim allowed As Boolean = Await CheckSecurity(newHost, "EditEnvironment", Me)

        If allowed = True Then

            BeltadorAnalytics.Analytics.Instance.Form("Environment")

            Dim tmpForm As New BeltadorHybridUI.Environment

            Dim envUrl As String = "http://" & newHost.HostToRead & ":" & newHost.ListenPort & "/GETALLENVIRONMENTITEMS"

            Dim data As New DataSet
            ' The reply is typed by the schema held in the VersionCheck resource rather than an
            ' inline string.
            data.ReadXmlSchema(New IO.StringReader(My.Resources.VersionCheck))
            Try


                BeltadorEngine3.Extensions.ReadBeltadorEngineXML(data, envUrl)

                ' The local cache folder is keyed by host name and port. For example, host "line1"
                ' with port 8080 gives "...\line1_8080\". The concatenation assumes BasePath
                ' already ends in a separator.
                If Not IO.Directory.Exists(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & newHost.HostName & "_" & newHost.ListenPort & "\") Then
                    IO.Directory.CreateDirectory(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & newHost.HostName & "_" & newHost.ListenPort & "\")
                End If

                ' The snapshot is written before the form opens, so a failed write keeps the form
                ' closed. Each successful read overwrites the previous file.
                data.WriteXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & newHost.HostName & "_" & newHost.ListenPort & "\ENVIRONMENT_INFO.XML")

                tmpForm.MdiParent = Me
                tmpForm.DisplayForm(newHost, data)

            Catch ex As Exception
                ' This reports any failure from the fetch, the folder creation, the file write or
                ' the form display, all under one "Communication Failure" title.
                MsgBox("Failed to retrieve Environment data: " & ex.Message, MsgBoxStyle.Exclamation, "Communication Failure")
            End Try


        End If

    End Sub

    Private Async Sub GetLogs(ByVal sender As Object, ByVal e As EventArgs)

        BeltadorAnalytics.Analytics.Instance.Event("Download Logs")

        Dim newHost = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)

        ' The token and "Log" are joined with no separator between them.
        Dim installPath As String = "%%SPECIAL::CONFIGURATIONDATAPATH%%Log"

        ' No security check is made before downloading. The call is awaited, so any exception from
        ' DisplayForm comes back into this Async Sub, which has no Try.
        Await New DownloadForm() With {.MdiParent = Me}.DisplayForm(newHost, installPath)


    End Sub

End Class
