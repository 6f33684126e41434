' Menu-click handlers that open remote-system tools from the main MDI form. Each handler reads the
' target BeltadorSystem from the clicked ToolStripMenuItem's Tag, usually awaits CheckSecurity
' with a permission name, logs an analytics event and opens a child form aimed at that system's
' host and listen port. The recipe and environment handlers first fetch XML over HTTP into a
' DataSet shaped by an inline schema. The security handler reuses one SecurityConfigForm field
' across clicks, so only one such form can be shown at a time.
Imports BeltadorAnalytics
Imports BeltadorCommandLine
Imports System.IO
Imports BeltadorComponents
Imports BeltadorCustomizations
Imports BeltadorHMI
Imports BeltadorHybridUI
Imports BeltadorNeighborhood
Imports BeltadorSecurity
Imports BeltadorMessaging
Imports BeltadorCommunications
Imports BeltadorCycle
Imports DorviRio.Controls
Imports BeltadorEngine3
Imports BeltadorEngine3.Controls
Imports BeltadorGraphics
Imports BeltadorEngine3.ComputerSet

Partial Public Class DorviRio
    Inherits Form


    ''' <summary>
    ''' Reprints are gated only when the system's "EnablePrinting_PasswordProtected" environment
    ''' item exists and converts to True; otherwise the dialog opens with no permission check.
    ''' </summary>
    Private Async Sub mnuSpecialReprints_Click(sender As Object, e As EventArgs)

        Analytics.Instance.Event("Reprint Labels")

        Dim clickedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        Dim rprintsForm As New frmReprints

        ' When this lookup returns Nothing, printing counts as unprotected and the Else branch
        ' opens the dialog directly.
        Dim isPasswordProtected As BeltadorEnvironmentItem = clickedSystem.EnvironmentItems.Item("EnablePrinting_PasswordProtected")

        If isPasswordProtected IsNot Nothing AndAlso CType(isPasswordProtected.Value, Boolean) = True Then
            If Await CheckSecurity(clickedSystem, "CanPrintingReprint", Me) Then
                rprintsForm.DisplayDialog(clickedSystem.HostToRead, clickedSystem.ListenPort)
            End If
        Else
            rprintsForm.DisplayDialog(clickedSystem.HostToRead, clickedSystem.ListenPort)
        End If
    End Sub


    ''' <summary>
    ''' The whole handler sits in one Try, so a failed cast, HTTP read or schema mismatch all end in
    ''' the same message box, which includes the stack trace.
    ''' </summary>
    Private Async Sub mnuRecipes_Click(sender As Object, e As EventArgs)
        Try
            Dim clickedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)
            ' The shared tag list is set before the permission check, so it is refreshed even when
            ' the user is then denied.
            BeltadorEngine3.Controls.AutoFillTextBox.BeltadorTags = GatherTagList(clickedSystem)


            'this will need to consider multiple recipes, whenever they happen, in the future.
            If Await CheckSecurity(clickedSystem, "EditRecipe", Me) Then
                Dim recipes As New DataSet
                Dim myRecipes As New RecipeCollection
                ' Loading the schema before the data makes ADO.NET build the RECIPE and
                ' RecipeField tables, link them through a generated RECIPE_Id column and enforce
                ' unique recipe Names.
                recipes.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""RECIPES"">    <xs:complexType>      <xs:sequence>        <xs:element name=""RECIPE"">          <xs:complexType>            <xs:sequence>              <xs:element name=""Name"" type=""xs:string"" />              <xs:element name=""Display"" type=""xs:string"" />              <xs:element name=""ShowToUser"" type=""xs:boolean"" />              <xs:element name=""SourceTable"" type=""xs:string"" />              <xs:element name=""KeyComponentMaster"" minOccurs=""0"" type=""xs:string"" />              <xs:element name=""LookupField"" type=""xs:string"" />              <xs:element name=""XAMLFile"" type=""xs:string"" />              <xs:element name=""TriggerField"" type=""xs:string"" />              <xs:element name=""RequiresRevisionLogs"" minOccurs=""0"" type=""xs:boolean"" />              <xs:element name=""RecipeField"">                <xs:complexType>                  <xs:sequence>                    <xs:element name=""Source"" type=""xs:string"" />                    <xs:element name=""Destination"" type=""xs:string"" />                    <xs:element name=""Display"" type=""xs:string"" minOccurs=""0"" />                  </xs:sequence>                </xs:complexType>              </xs:element>            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType> <xs:unique name=""Constraint2"">
            <xs:selector xpath="".//RECIPE"" />
            <xs:field xpath=""Name"" />
            </xs:unique>  </xs:element></xs:schema>"))
                ' The configuration-path token is sent verbatim in the URL; nothing in this
                ' handler substitutes it.
                recipes.ReadXml("http://" & clickedSystem.HostToRead & ":" & clickedSystem.ListenPort & "/%%SPECIAL::CONFIGURATIONDATAPATH%%Recipe.xml")

                Dim runningRecipes() As DataRow = Nothing
                ' Only rows with ShowToUser set to True are kept, so hidden recipes never reach
                ' myRecipes and the count checks below ignore them.
                Dim shownRecipes() As DataRow = recipes.Tables("RECIPE").Select("ShowToUser=True")
                For recipeIndex As Integer = 0 To shownRecipes.Count - 1
                    ' Picks this recipe's field rows by the generated key; for example, a recipe
                    ' with RECIPE_Id 0 gives the filter "RECIPE_Id=0".
                    runningRecipes = recipes.Tables("RecipeField").Select("RECIPE_Id=" & shownRecipes(recipeIndex)("RECIPE_Id"))
                    ' RequiresRevisionLogs is optional in the schema, so an absent element reads
                    ' as DBNull and is replaced with False before the Recipe is built.
                    If shownRecipes(recipeIndex).Item("RequiresRevisionLogs") Is DBNull.Value Then shownRecipes(recipeIndex).Item("RequiresRevisionLogs") = False
                    myRecipes.Add(New BeltadorCycle.Recipe(shownRecipes(recipeIndex), runningRecipes))
                Next

                ' Exactly one visible recipe opens the editor; more than one shows a
                ' not-implemented notice, and none shows a configuration warning.
                If myRecipes.Count = 1 Then
                    Analytics.Instance.Event("Edit Single Recipe")
                    Dim recipeForm As New BeltadorHybridUI.Recipe With {
                        .SnifferRepo = GetSnifferTestsRepo(clickedSystem),
                        .MdiParent = Me
                    }
                    recipeForm.DisplayForm(clickedSystem.HostToRead, clickedSystem.ListenPort, myRecipes(0).Name, SecurityManager.getInstance.LoggedInUserName)
                ElseIf myRecipes.Count > 1 Then
                    MsgBox("Dashboard needs multiple recipe choosing implemented.", MsgBoxStyle.Exclamation, "Not Implemented")
                ElseIf myRecipes.Count = 0 Then
                    MsgBox("This system has no recipes configured.", MsgBoxStyle.Exclamation, "System Configuration Incomplete")
                End If
            End If

        Catch ex As Exception
            MsgBox("Failed to load recipe data from this system: " & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "Failure to Load")
        End Try
    End Sub
    Private Async Sub mnuEnvironment_Click(sender As Object, e As EventArgs)
        Dim clickedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        If Await CheckSecurity(clickedSystem, "EditEnvironment", Me) Then
            Analytics.Instance.Form("Environment")

            Dim environmentForm As New BeltadorHybridUI.Environment
            ' The GETALLENVIRONMENTITEMS command is appended as the URL path after the host and
            ' port.
            Dim url As String = "http://" & clickedSystem.HostToRead & ":" & clickedSystem.ListenPort & "/" & "GETALLENVIRONMENTITEMS"
            Dim envData As New DataSet()
            ' The schema matches the response envelope, in which ObjectClass and ObjectVersion may
            ' be nil; it is loaded before the Try, so a failure here is not caught by the handler
            ' below.
            envData.ReadXmlSchema(New StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>"))


            Try

                ' Only the fetch, the local save and the form display are guarded; any failure
                ' among them shows one communication message and skips the rest.
                envData.ReadBeltadorEngineXML(url)
                ' The local cache folder is BasePath with "HostName_ListenPort\" appended
                ' directly; it uses HostName, while the fetch uses HostToRead.
                If Not Directory.Exists(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & clickedSystem.HostName & "_" & clickedSystem.ListenPort & "\") Then
                    Directory.CreateDirectory(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & clickedSystem.HostName & "_" & clickedSystem.ListenPort & "\")
                End If
                ' Writing with the schema keeps the column types in the cached file, and because
                ' the save comes before DisplayForm, a failed write also stops the form from
                ' opening.
                envData.WriteXml(BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.BasePath & clickedSystem.HostName & "_" & clickedSystem.ListenPort & "\ENVIRONMENT_INFO.XML", XmlWriteMode.WriteSchema)
                environmentForm.MdiParent = Me
                environmentForm.DisplayForm(clickedSystem, envData)
            Catch ex As Exception
                MsgBox("Failed to retrieve Environment data: " & ex.Message, MsgBoxStyle.Exclamation, "Communication Failure")

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Log download has no permission check; it awaits the download form, which is given the system
    ''' and the log path token.
    ''' </summary>
    Private Async Sub mnuLogs_Click(sender As Object, e As EventArgs)
        Analytics.Instance.Event("Download Logs")

        Dim clickedSystem As BeltadorNeighborhood.BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorNeighborhood.BeltadorSystem)
        Dim logPath As String = "%%SPECIAL::CONFIGURATIONDATAPATH%%Log"

        Dim dlform As New DownloadForm With {
            .MdiParent = Me
        }
        Await dlform.DisplayForm(clickedSystem, logPath)

    End Sub

    ''' <summary>
    ''' Unlike the other handlers, the command prompt connects by the system's IP rather than
    ''' HostToRead.
    ''' </summary>
    Private Async Sub mnuCmdPrompt_Click(sender As Object, e As EventArgs)
        Dim clickedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        If Await CheckSecurity(clickedSystem, "CanOpenCommandPrompt", Me) Then
            Analytics.Instance.Form("Command Prompt")

            Dim cmdfrm As New CommandLineForm With {
                       .MdiParent = Me
                   }
            cmdfrm.DisplayForm(clickedSystem.IP, clickedSystem.ListenPort)
        End If
    End Sub
    Private Async Sub mnuFileManager_Click(sender As Object, e As EventArgs)
        Dim clickedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' The file browser receives the whole system object rather than a host and port.
        If Await CheckSecurity(clickedSystem, "CanOpenRemoteFileBrowser", Me) Then
            Analytics.Instance.Form("File Browser")

            Dim fb As New RemoteFileBrowser With {
                   .MdiParent = Me
               }
            fb.DisplayForm(clickedSystem)
        End If
    End Sub

    ''' <summary>
    ''' Only one security form may be shown at a time; the SecurityConfigForm field holds it between
    ''' clicks.
    ''' </summary>
    Private Async Sub mnuSecurity_Click(sender As Object, e As EventArgs)
        Dim clickedSystem As BeltadorSystem = CType(CType(sender, ToolStripMenuItem).Tag, BeltadorSystem)

        ' The form is created on first use and kept in the field, so later clicks test and reuse
        ' the same instance.
        If SecurityConfigForm Is Nothing Then
            SecurityConfigForm = New BeltadorSecurity.SecurityConfigForm
        End If
        ' Visibility is checked before the permission prompt, so a second open attempt is refused
        ' without asking for credentials.
        If SecurityConfigForm.Visible Then
            MsgBox("You can not have multiple security config forms open at once. Please save and close the current config form and try again.")
            Exit Sub
        End If
        ' The MDI parent and, further down, the caption are set before the user answers the
        ' prompts, so a denial or a No still leaves them changed on the kept instance.
        SecurityConfigForm.MdiParent = Me
        If Await CheckSecurity(clickedSystem, "OpenSecurityForm", Me) Then
            SecurityConfigForm.Text = "Security Config Form Connected To: " & clickedSystem.Display
            ' With a cached security database, edits would not persist; answering No stops before
            ' the analytics event and before the form is shown.
            If SecurityManager.getInstance.GetIsUsingCached Then
                Dim ans = MsgBox("The current instance of Security is using a cached security database, any changes will not persist once the proper security database connection can be established." & vbNewLine &
                        "Would you like to conintue loading the security form?", MsgBoxStyle.YesNo, Nothing)
                If ans = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
            Analytics.Instance.Form("Security")
            SecurityConfigForm.Show()
        End If

    End Sub


End Class
