Imports BeltadorEngine3

Public Class DownloadForm
  Dim bFetchInProgress As Boolean = False
  Dim bCancelFetch As Boolean = False

  ''' <summary>
  ''' Started when LoadFiles begins. Workers read it to compute download rates, the completion
  ''' estimate and the elapsed-time label.
  ''' </summary>
  Dim timeElapsed As Stopwatch
  Dim lFileCount As Long = -1
  Dim lTotalBytesDownloaded As Long = -1
  ''' <summary>
  ''' Holds the form height from before the error box is expanded, so that cmdShowErrors can restore
  ''' it.
  ''' </summary>
  Dim iOriginalHeight As Integer = Me.Height
  ''' <summary>
  ''' Sum of the lengths of all files to fetch. DisplayForm sets it from the file list, or
  ''' GetDirectoryInfo sets it from the remote directory. LoadFiles divides it by the byte rate to
  ''' estimate the total duration.
  ''' </summary>
  Dim lTotalBytesToDownload As Long = -1
  Dim myBeltadorSystem As BeltadorNeighborhood.BeltadorSystem
  Dim sPath As String = ""
  Dim sLocalSavePath As String = ""
  ''' <summary>
  ''' Stays Nothing unless GetDirectoryInfo has run. LoadFiles uses this field to choose between the
  ''' directory's files and myFileList.
  ''' </summary>
  Dim myDirectoryInfo As BeltadorDirectoryInfo = Nothing
  Dim myFileList As BeltadorFileInfo() = Nothing


  ''' <summary>
  ''' Downloads an explicit file list into sSaveFolder. It shows the form, totals the byte sizes for
  ''' the labels and the estimate, and sizes the progress bar by file count. It then hands LoadFiles
  ''' to a thread-pool thread so the UI thread stays free while files download.
  ''' </summary>
  Public Sub DisplayForm(ByVal myStation As BeltadorNeighborhood.BeltadorSystem, ByVal Files As BeltadorFileInfo(), ByVal sSaveFolder As String)
    Me.Show()
    Me.WindowState = FormWindowState.Normal
    Me.myBeltadorSystem = myStation
    Me.myFileList = Files
    Me.sLocalSavePath = sSaveFolder
    ' Files are saved by concatenating this path with each file name, so it must end in a
    ' separator: "C:\Out" becomes "C:\Out\".
    If Not sLocalSavePath.EndsWith("\") Then sLocalSavePath &= "\"
    Me.Text = "Downloading " & Files.Length & " files from " & myStation.Display
    Me.lblStatus.Text = "Fetching Files..."

    lTotalBytesToDownload = 0
    For i As Integer = 0 To Files.Length - 1
      lTotalBytesToDownload += Files(i).Length
    Next
    Me.lblTotalFiles.Text = FormatNumber(Files.Length, 0)
    Me.lblTotalBytes.Text = FormatNumber(lTotalBytesToDownload, 0)

    ' The bar counts files, not bytes. LoadFiles sets its Value to the number of files completed
    ' so far.
    Me.ProgressBar1.Maximum = Files.Length

    System.Threading.ThreadPool.QueueUserWorkItem(Sub() LoadFiles())
  End Sub

    ''' <summary>
    ''' Formats a tick count as days, hours, minutes and seconds for lblElapsed by repeatedly
    ''' subtracting each unit's size in ticks. Days, hours or minutes that come out zero are
    ''' omitted. For example, 37,255,000,000 ticks leaves 1 hour, 2 minutes and 5 seconds with
    ''' 5,000,000 ticks over, which is 500 ms, so the text is "1 Hours, 2 Minutes, 5.5 Seconds". A
    ''' negative count leaves the label unchanged.
    ''' </summary>
    Private Sub SetElapsedTime(ByVal lElapsedTicks As Long)
        If lElapsedTicks >= 0 Then
            Dim iDays As Integer = 0
            Dim iHours As Integer = 0
            Dim iMinutes As Integer = 0
            Dim iSeconds As Integer = 0
            Dim iMilliseconds As Integer = 0

            Do While lElapsedTicks >= TimeSpan.TicksPerDay
                lElapsedTicks -= TimeSpan.TicksPerDay
                iDays += 1
            Loop

            Do While lElapsedTicks >= TimeSpan.TicksPerHour
                lElapsedTicks -= TimeSpan.TicksPerHour
                iHours += 1
            Loop

            Do While lElapsedTicks >= TimeSpan.TicksPerMinute
                lElapsedTicks -= TimeSpan.TicksPerMinute
                iMinutes += 1
            Loop

            Do While lElapsedTicks >= TimeSpan.TicksPerSecond
                lElapsedTicks -= TimeSpan.TicksPerSecond
                iSeconds += 1
            Loop

            ' The remaining ticks are under one second, so this gives 0 to 1000 milliseconds.
            ' Rounding up to 1000 shows as one more whole second.
            iMilliseconds = System.Math.Round(lElapsedTicks / TimeSpan.TicksPerMillisecond)

            Dim sTime As String = ""
            If iDays > 0 Then sTime = iDays.ToString & " Days, "
            If iHours > 0 Then sTime &= iHours.ToString & " Hours, "
            If iMinutes > 0 Then sTime &= iMinutes.ToString & " Minutes, "

            ' Seconds and milliseconds are merged into one decimal value shown to one place, so
            ' the seconds part appears even when it is zero.
            Dim sSeconds As String = CStr(iSeconds + iMilliseconds / 1000)
            sTime &= FormatNumber(sSeconds, 1) & " Seconds"

            Me.lblElapsed.Text = sTime
        End If
    End Sub

  ''' <summary>
  ''' Runs on a thread-pool thread and downloads the files in parallel, up to 50 at a time. Each
  ''' worker fetches one file and saves it under sLocalSavePath. It updates shared counters with
  ''' Interlocked and sends label changes to the UI thread through BeginInvoke. The status ends as
  ''' complete or aborted, and bFetchInProgress is cleared in Finally.
  ''' </summary>
  Private Sub LoadFiles()

    bFetchInProgress = True

    Dim iFilesInFlight As Integer = 0
    Dim iFilesInError As Integer = 0
    lFileCount = 0
    timeElapsed = Stopwatch.StartNew()
    ' Controls may only be changed on the UI thread, so this and every later label update goes
    ' through BeginInvoke.
    Me.lblTransferStartTime.BeginInvoke(Sub() Me.lblTransferStartTime.Text = Now.ToShortDateString & "   " & Now.ToLongTimeString)

    Dim cancelToken As New Threading.CancellationTokenSource()
    Dim parallelOptions As New Threading.Tasks.ParallelOptions
    parallelOptions.MaxDegreeOfParallelism = 50 ' max tasks executing in parallel
    parallelOptions.CancellationToken = cancelToken.Token ' Associate cancellation source with these options

    ' The directory overload fills myDirectoryInfo before queuing this method, so in that case the
    ' directory's files are used instead of myFileList.
    Dim collectionToProcess As BeltadorFileInfo() = Nothing
    If myDirectoryInfo Is Nothing Then ' Do this if this object is being initialized with a list of files, not a folder / directory
      collectionToProcess = myFileList
    Else ' This is executed if we are initializing this form with a folder / directory
      collectionToProcess = myDirectoryInfo.GetFiles
    End If

    Try ' Process files in parallel
      ' Cast turns the array into a typed sequence for ForEach. When the token is cancelled,
      ' ForEach ends with OperationCanceledException, which the Catch below handles.
      Parallel.ForEach(collectionToProcess.Cast(Of BeltadorFileInfo)(), parallelOptions, Sub(currentfile)

                                                               ' Set Estimated Completion Time
                                                               If timeElapsed.IsRunning Then
                                                                 ' Rates use the counters as they stand now, before
                                                                 ' this worker's own file is fetched. Example: after
                                                                 ' 10 s with 5,000,000 bytes received, the rate is
                                                                 ' 500,000 bytes/s; with 20,000,000 bytes in total,
                                                                 ' the estimated total duration is 40 s.
                                                                 Dim lElapsedSeconds As Double = timeElapsed.Elapsed.TotalSeconds
                                                                 Dim lFilesPerSecondDownloadRate As Double = lFileCount / lElapsedSeconds
                                                                 Dim lBytesPerSecondDownloadRate As Double = lTotalBytesDownloaded / lElapsedSeconds
                                                                 Dim lEstimatedSecondsToDownload As Double = lTotalBytesToDownload / lBytesPerSecondDownloadRate
                                                                 ' Now minus the elapsed time is the transfer start.
                                                                 ' Adding the estimated total duration gives the
                                                                 ' predicted finishing time of day.
                                                                 Dim dtEstimatedCompletionTime As DateTime = Now.Subtract(timeElapsed.Elapsed).Add(TimeSpan.FromTicks(lEstimatedSecondsToDownload * TimeSpan.TicksPerSecond))
                                                                 Me.BeginInvoke(Sub()
                                                                                  Me.lblFilesPerSecond.Text = FormatNumber(lFilesPerSecondDownloadRate.ToString, 0)
                                                                                  Me.lblBytesPerSecond.Text = FormatNumber(lBytesPerSecondDownloadRate.ToString, 0)
                                                                                  Me.lblEstimatedCompletion.Text = dtEstimatedCompletionTime.ToShortDateString & "   " & dtEstimatedCompletionTime.ToLongTimeString
                                                                                  SetElapsedTime(timeElapsed.Elapsed.Ticks)
                                                                                End Sub)
                                                               End If

                                                               ' Each file is requested by its remote full name,
                                                               ' passed as the PATH query parameter to the host on
                                                               ' its listen port.
                                                               Dim sFileLink As String = "http://" & Me.myBeltadorSystem.HostToRead & ":" & myBeltadorSystem.ListenPort & "/GETFILE?PATH=" & currentfile.FullName
                                                               Dim oConfig As New DataSet
                                                               ' Describes the reply envelope: a Response element
                                                               ' with the original request, a request GUID, a
                                                               ' status, the object class and version, the object
                                                               ' data as a string, and a compressed flag. Each
                                                               ' worker builds its own DataSet with this schema and
                                                               ' passes it to DashboardGlobal.FetchFile, so workers
                                                               ' never share one DataSet.
                                                               Dim oSS As New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>")
                                                               oConfig.ReadXmlSchema(oSS)

                                                               ' Counts requests that have started but not
                                                               ' finished. It is decremented once per file, either
                                                               ' on success or on the fifth failure.
                                                               Threading.Interlocked.Increment(iFilesInFlight)
                                                               Me.lblOpenRequests.BeginInvoke(Sub() Me.lblOpenRequests.Text = iFilesInFlight.ToString)

                                                               Dim i As Integer = 0
                                                               ' Each file gets up to five attempts. Every failed
                                                               ' attempt appends the URL to txtErrors, so a file
                                                               ' that fails twice and then succeeds appears twice
                                                               ' there.
                                                               Do
                                                                 Try
                                                                   i += 1
                                                                   Dim myFile As BeltaDorFile = DashboardGlobal.FetchFile(sFileLink, oConfig)
                                                                   myFile.Save(sLocalSavePath & myFile.Name)
                                                                   Threading.Interlocked.Decrement(iFilesInFlight)
                                                                   ' Interlocked is needed because up to 50 workers
                                                                   ' update these shared totals at the same time.
                                                                   Threading.Interlocked.Add(lTotalBytesDownloaded, myFile.Length)
                                                                   Threading.Interlocked.Increment(lFileCount)
                                                                   Me.BeginInvoke(Sub()
                                                                                    Me.lblOpenRequests.Text = iFilesInFlight.ToString
                                                                                    Me.lblReceivedBytes.Text = FormatNumber(lTotalBytesDownloaded + 1, 0)
                                                                                    Me.lblReceivedFiles.Text = FormatNumber(lFileCount, 0)
                                                                                    ' lFileCount never exceeds the number of files,
                                                                                    ' which is the bar's Maximum.
                                                                                    Me.ProgressBar1.Value = lFileCount
                                                                                  End Sub)
                                                                   Exit Do
                                                                 Catch ex As Exception
                                                                   Me.BeginInvoke(Sub() Me.txtErrors.Text &= sFileLink & vbNewLine)
                                                                   ' After the fifth failure the file is counted as an
                                                                   ' error and skipped. It never adds to lFileCount, so
                                                                   ' the progress bar stops short of full.
                                                                   If i = 5 Then ' After too many tries, count an error and exit the retry loop
                                                                     Threading.Interlocked.Increment(iFilesInError)
                                                                     Threading.Interlocked.Decrement(iFilesInFlight)
                                                                     Me.BeginInvoke(Sub()
                                                                                      Me.lblErrors.Text = iFilesInError.ToString
                                                                                      Me.lblOpenRequests.Text = iFilesInFlight.ToString
                                                                                    End Sub)
                                                                     Exit Do
                                                                   End If
                                                                 End Try
                                                               Loop

                                                               ' Checked only after this file has succeeded or been
                                                               ' given up. Cancel stops new iterations from
                                                               ' starting, and the throw makes ForEach end with
                                                               ' OperationCanceledException, so the status reads as
                                                               ' aborted.
                                                               If bCancelFetch Then
                                                                 cancelToken.Cancel()
                                                                 cancelToken.Token.ThrowIfCancellationRequested()
                                                               End If

                                                             End Sub)

      ' Loop Completed
      Me.lblStatus.BeginInvoke(Sub() Me.lblStatus.Text = "File Fetch Complete")
    Catch ex As OperationCanceledException
      Me.lblStatus.BeginInvoke(Sub() Me.lblStatus.Text = "File Fetch Aborted")
    Finally
      ' Cleared in Finally so that the wait loop in FormClosing ends however LoadFiles exits.
      bFetchInProgress = False
    End Try
  End Sub

  ''' <summary>
  ''' Runs the blocking HTTP lookup on a worker task so the Async DisplayForm can await it without
  ''' freezing the UI thread.
  ''' </summary>
  Private Function GetConfigurationDataPathAsync() As Task(Of String)
    Return Task.Run(Function() GetConfigurationDataPath())
  End Function

  ''' <summary>
  ''' Asks the remote host for its configuration data path. It returns the OBJECTDATA column of the
  ''' first row of the first table as the path string.
  ''' </summary>
  Private Function GetConfigurationDataPath() As String
    Dim surl As String = "http://" & Me.myBeltadorSystem.HostToRead & ":" & myBeltadorSystem.ListenPort & "/GETSPECIALTAG?SPECIALTAG=CONFIGURATIONDATAPATH"
    Dim oConfig As New DataSet
    Dim oSS As New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>")
    oConfig.ReadXmlSchema(oSS)
    ' ReadXml, given a URL string, downloads and parses the reply synchronously, shaping the table
    ' by the schema loaded above.
    oConfig.ReadXml(surl)
    Return oConfig.Tables(0).Rows(0).Item("OBJECTDATA")
  End Function

  ''' <summary>
  ''' Fetches the remote directory listing for sPath on a worker task and decodes its Base64
  ''' OBJECTDATA into myDirectoryInfo. It then sends the file count and byte total to the labels,
  ''' the estimate total and the progress bar maximum. The task's result is always True, and the
  ''' caller only awaits its completion.
  ''' </summary>
  Private Function GetDirectoryInfo()
    Return Task.Run(Function()
                      Dim surl As String = "http://" & Me.myBeltadorSystem.HostToRead & ":" & myBeltadorSystem.ListenPort & "/GETDIRECTORYINFO?PATH=" & sPath
                      Dim oConfig As New DataSet
                      Dim oSS As New System.IO.StringReader("<?xml version=""1.0"" encoding=""utf-8""?><xs:schema attributeFormDefault=""unqualified"" elementFormDefault=""qualified"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"">  <xs:element name=""BeltaDor_Response"">    <xs:complexType>      <xs:sequence>        <xs:element name=""Response"">          <xs:complexType>            <xs:sequence>              <xs:element name=""OriginalRequest"" type=""xs:string"" />              <xs:element name=""RequestGUID"" type=""xs:string"" />              <xs:element name=""ResponseStatus"" type=""xs:int"" />              <xs:element name=""ObjectClass"" type=""xs:string"" nillable=""true"" />              <xs:element name=""ObjectVersion"" type=""xs:decimal"" nillable=""true"" />              <xs:element name=""ObjectData"" type=""xs:string"" />              <xs:element name=""ObjectCompressed"" type=""xs:boolean"" />            </xs:sequence>          </xs:complexType>        </xs:element>      </xs:sequence>    </xs:complexType>  </xs:element></xs:schema>")
                      oConfig.ReadXmlSchema(oSS)
                      oConfig.ReadXml(surl)
                      ' Once this field is set, LoadFiles takes its files from the directory
                      ' instead of myFileList.
                      myDirectoryInfo = BeltadorEngine3.[Global].Functions.DeserializeFromBase64(oConfig.Tables(0).Rows(0).Item("OBJECTDATA"))

                      Dim lTotalBytes As Long = 0
                      lTotalBytes = myDirectoryInfo.GetFiles.Sum(Function(fi) fi.Length)

                      Me.BeginInvoke(Sub()
                                       Me.lblTotalFiles.Text = FormatNumber(myDirectoryInfo.GetFiles.Length, 0)
                                       Me.lblTotalBytes.Text = FormatNumber(lTotalBytes, 0)
                                       lTotalBytesToDownload = lTotalBytes
                                       ProgressBar1.Maximum = myDirectoryInfo.GetFiles.Length
                                     End Sub)

                      Return True
                    End Function)
  End Function

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    ' Opens the save folder through the shell. The quotes keep a path containing spaces together
    ' as one argument.
    System.Diagnostics.Process.Start("""" & sLocalSavePath & """")
  End Sub

  ''' <summary>
  ''' Toggles the error area, using the button text as the state. Before expanding, it saves the
  ''' current height so the form returns to that height later. Expanding sets the height to 45
  ''' pixels below the bottom of txtErrors.
  ''' </summary>
  Private Sub cmdShowErrors_Click(sender As Object, e As EventArgs) Handles cmdShowErrors.Click
    If cmdShowErrors.Text = "Show Errors" Then
      iOriginalHeight = Me.Height
      cmdShowErrors.Text = "Hide Errors"
      Me.Height = txtErrors.Bottom + 45
    Else
      cmdShowErrors.Text = "Show Errors"
      Me.Height = iOriginalHeight
    End If
  End Sub

  ''' <summary>
  ''' If a fetch is running, closing asks whether to cancel it. Yes sets bCancelFetch and waits
  ''' until LoadFiles clears bFetchInProgress before the close goes ahead. No cancels the close.
  ''' </summary>
  Private Sub DownloadForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    If bFetchInProgress Then
      If MsgBox("A File Fetch is in progress, would you like to cancel now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Abort File Fetch?") = MsgBoxResult.Yes Then
        bCancelFetch = True
        ' DoEvents keeps the message loop running, so the workers' BeginInvoke updates are still
        ' processed while the form waits.
        Do Until bFetchInProgress = False
          Application.DoEvents()
        Loop
      Else
        e.Cancel = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Downloads every file of a remote directory. It resolves the special path placeholder if
  ''' present, awaits the directory listing, then queues LoadFiles. Files are saved under the
  ''' application's base directory in a folder named for the host name, or the IP when the name is
  ''' blank, plus the port. For example, host "srv1" on port 8080 gives Files\srv1_8080\.
  ''' </summary>
  Public Async Function DisplayForm(ByVal mySystem As BeltadorNeighborhood.BeltadorSystem, ByVal sDirectory As String) As Task

    Me.Show()
    myBeltadorSystem = mySystem
    sPath = sDirectory
    Dim sPathDescription As String = myBeltadorSystem.HostName.Trim
    If myBeltadorSystem.HostName.Trim = "" Then sPathDescription = myBeltadorSystem.IP
    sLocalSavePath = System.AppDomain.CurrentDomain.BaseDirectory & "Files\" & sPathDescription & "_" & myBeltadorSystem.ListenPort & "\"

    ' The placeholder is replaced with the configuration data path resolved from the remote host
    ' on a worker task.
    If sPath.ToUpper.Contains("%%SPECIAL::CONFIGURATIONDATAPATH%%") Then
      lblStatus.Text = "Resolving remote Configuration Data Path (main file repository)..."
      Dim sConfigDataPath As String = Await GetConfigurationDataPathAsync()
      Dim sNewPath As String = Replace(sPath, "%%SPECIAL::CONFIGURATIONDATAPATH%%", sConfigDataPath)
      ' Appends the resolved path to the window title.
      Me.Text &= sNewPath
      sPath = sNewPath
    End If

    lblStatus.Text = "Retreiving Directory Info..."
    ' Awaited so that myDirectoryInfo and the totals are requested before LoadFiles is queued.
    Await GetDirectoryInfo()

    lblStatus.Text = "Fetching Files..."
    ' LoadFiles runs on a thread-pool thread, as in the file-list overload.
    System.Threading.ThreadPool.QueueUserWorkItem(Sub() LoadFiles())
  End Function
End Class
