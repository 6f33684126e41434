' Builds the production report tab of this form along with its R chart, its compensation scatter
' plot and its histogram. Date and source handlers store the chosen range, stations and process in
' shared fields, then queue RefreshProductionReport on the thread pool. That refresh filters and
' normalizes each station's cached output rows by date and merges them into one table. Holding
' productionReportLock, it passes the table to SetProductionReportSource, which counts serials per
' model and adds ListView rows through Invoke. The other handlers export those rows, or filter
' dpSPC output rows by a time frame to draw graphs.
Imports BeltadorEngine3
Imports BeltadorHMI
Imports BeltadorNeighborhood
Imports BeltadorGraphics
Imports BeltadorMessaging
Imports LiveCharts
Imports LiveCharts.Wpf
Imports BeltadorWPFInterfaces.BeltadorSPC
Imports BeltadorWPFInterfaces
Imports BeltadorComponents

Partial Public Class ProcessEvaluation
    Inherits System.Windows.Forms.Form

    'For SPS Charting

    Private Sub SetupRBAR()

        ' One row per subgroup of the XbarR data, with the subgroup's symbol as the X value and
        ' its range as the Y value, becomes the series' source.
        Dim data As New DataSet
        data.Tables.Add("DATA")
        data.Tables("DATA").Columns.Add("XCOLUMN")
        data.Tables("DATA").Columns.Add("YCOLUMN")
        Dim dr As DataRow
        For Each sg As BeltadorGraphics.SubGroup In Me.dpSPC.XbarR.SubGroups
            dr = data.Tables("DATA").NewRow
            dr.Item("XCOLUMN") = sg.Symbol
            dr.Item("YCOLUMN") = sg.Range
            data.Tables("DATA").Rows.Add(dr)
        Next

        Me.myRBAR = New BeltadorGraphics.FlexGraph
        Me.myRBAR.XAxisLegend = "This is X Axis"
        Dim Serie As New BeltadorGraphics.GraphSeries

        Serie.DataSource = data
        Serie.PlotYAxis = True

        Serie.YAxisLegend = "This is y Axis"
        ' The Y axis runs from the R chart's own graph bounds, except that a negative R lower
        ' control limit pins the bottom at zero, since a range cannot be negative.
        Serie.YMaxValue = CDec(Me.dpSPC.XbarR.MaxGraphValue(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar))
        If Me.dpSPC.XbarR.LCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar) < 0 Then
            Serie.YMinValue = 0
        Else
            Serie.YMinValue = CDec(Me.dpSPC.XbarR.MinGraphValue(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar))
        End If

        Serie.YLabelStep = CDec(BeltadorGraphics.FlexGraph.GetStepSize(Math.Abs(Serie.YMaxValue - Serie.YMinValue), 10))
        Serie.YAxisType = BeltadorGraphics.mGlobals_Graphing.YAxisType.Arithmatic

        Serie.TableName = "DATA"
        Serie.YColumn = "YCOLUMN"

        Serie.XColumn = "XCOLUMN"
        ' If the plotted maximum would cut off the upper control limit, the top is raised to UCL
        ' plus a tenth of the series' YRange, so the UCL line stays inside the plot.
        If Serie.YMaxValue < Me.dpSPC.XbarR.UCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar) Then
            Serie.YMaxValue = CDec(CType(Me.dpSPC.XbarR.UCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar), Double) + (Serie.YRange * 0.1))
        End If
        ' The dashed UCL line is always HorizontalLines(0), which the next line relies on; the
        ' label shows its value, as in "UCL (4.2)".
        Serie.HorizontalLines.Add(New BeltadorGraphics.HorizontalLine(Me.dpSPC.XbarR.UCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar), "UCL (" & CStr(Me.dpSPC.XbarR.UCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar)) & ")"))
        Serie.HorizontalLines(0).LineType = BeltadorGraphics.HorizontalLine.HorizontalLineType.Dashed
        ' An LCL line is added as index 1 only when the limit is above zero; at or below zero it
        ' would sit on or under the zero floor set above.
        If Me.dpSPC.XbarR.LCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar) > 0 Then
            Serie.HorizontalLines.Add(New BeltadorGraphics.HorizontalLine(Me.dpSPC.XbarR.LCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar), "LCL (" & CStr(Me.dpSPC.XbarR.LCL(BeltadorGraphics.XBarRBar.XBarRBarMode.RBar)) & ")"))
            Serie.HorizontalLines(1).LineType = BeltadorGraphics.HorizontalLine.HorizontalLineType.Dashed
        End If
        Serie.CorrectYRange()
        Me.myRBAR.XAxisType = BeltadorGraphics.mGlobals_Graphing.XAxisType.Ordinal
        Me.myRBAR.Series.Add(Serie)

        Me.myRBAR.Size = Me.pnlRBar.Size

        Me.myRBAR.Title = "Dispersion R Chart"

        ' The plot is posted to the UI thread's message queue, and any plotting error is shown in
        ' a message box with its stack trace.
        Me.BeginInvoke(Sub()
                           Try
                               Me.pnlRBar.BackgroundImage = myRBAR.Plot()
                           Catch ex As Exception
                               MsgBox(ex.Message & vbNewLine & ex.StackTrace)
                           End Try
                       End Sub)

    End Sub

    ''' <summary>
    ''' The sender is the TimeFrameDropdown. For a Custom time frame, the dates in the event are
    ''' ignored and a modal date picker supplies them. Its handler applies the chosen range and then
    ''' closes the picker. If the picker is closed without choosing, nothing is applied.
    ''' </summary>
    Private Sub ProductionReportDateChanged(sender As Object, dtStart As Date, dtStop As Date)
        Dim tftt As SPCTimeFrame.SPCTimeFrameTypes = DirectCast(DirectCast(sender, TimeFrameDropdown).SelectedItem, SPCTimeFrame).TimeFrameType
        If tftt = SPCTimeFrame.SPCTimeFrameTypes.Custom Then
            Dim dp As New BeltadorEngine3.DatePicker
            AddHandler dp.DatesChosen, Sub(senderL As Object, dtStartL As Date, dtStopL As Date)
                                           Call ApplyProductionReportDateChange(dtStartL, dtStopL)
                                           DirectCast(senderL, BeltadorEngine3.DatePicker).Close()
                                       End Sub
            dp.ShowDialog()
        Else
            Call ApplyProductionReportDateChange(dtStart, dtStop)
        End If

    End Sub
    ''' <summary>
    ''' The range is stored before the refresh is queued, because RefreshProductionReport reads
    ''' these fields on a pool thread instead of taking them as arguments.
    ''' </summary>
    Private Sub ApplyProductionReportDateChange(dtStart As Date, dtStop As Date)
        Me.dtProductionReportStart = dtStart
        Me.dtProductionReportStop = dtStop
        Threading.ThreadPool.QueueUserWorkItem(AddressOf RefreshProductionReport)
    End Sub
    ''' <summary>
    ''' The list is cleared at once on the UI thread, through Invoke when called from another
    ''' thread, so stale rows from the old source are never shown while the new refresh runs.
    ''' </summary>
    Private Sub ProductionReportSourceChange(StationGUIDs As List(Of String), P As BeltadorNeighborhood.Process)
        If Me.lvProduction.InvokeRequired Then
            Me.Invoke(Sub() Me.lvProduction.Items.Clear())
        Else
            Me.lvProduction.Items.Clear()
        End If
        Me.sProductionReportStationsGUIDs = StationGUIDs
        Me.pProductionReportProcess = P
        Threading.ThreadPool.QueueUserWorkItem(AddressOf RefreshProductionReport)
    End Sub
    Private Sub RefreshProductionReport()
        ' A stop date still equal to #12:00:00 AM# is Date's default value, meaning no range has
        ' been chosen yet. The refresh runs only once a range, a process and at least one station
        ' are all set.
        If Me.dtProductionReportStop <> #12:00:00 AM# AndAlso Me.pProductionReportProcess IsNot Nothing AndAlso Me.sProductionReportStationsGUIDs IsNot Nothing AndAlso Me.sProductionReportStationsGUIDs.Count > 0 Then
            'Get the definitive system dataset to it's normalized form.
            Dim dictDataTablesByGUID As New Dictionary(Of String, DataTable)
            For Each sys_guid As String In Me.sProductionReportStationsGUIDs
                Dim s As BeltadorSystem = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(sys_guid)
                Dim ps As ProcessSystem = Me.pProductionReportProcess.ProcessSystems(s.GUID)
                ' Each station's output table for this process is read from the system's cache.
                ' Stations whose cache has no valid data add nothing to the merged report.
                Dim fDateField As BeltadorEngine3.BeltadorData.Field = s.Tables(ps.OutputTable).Fields(s.Tables(ps.OutputTable).DateField)
                Dim cache As BeltadorSystem.CachedSystemDataTable = s.SystemData(ps.OutputTable)
                If cache.HasValidData Then
                    ' Both bounds are inclusive and are written as current-culture date and time
                    ' text inside the filter expression.
                    Dim rows() As DataRow = cache.DataSet.Tables(0).Select(fDateField.Name & ">='" & Me.dtProductionReportStart.ToShortDateString & " " & Me.dtProductionReportStart.ToLongTimeString & "' AND " & fDateField.Name & "<='" & Me.dtProductionReportStop.ToShortDateString & " " & Me.dtProductionReportStop.ToLongTimeString & "'")

                    ' Clone copies only the schema, so DatasetCopy holds just the rows in range.
                    ' ImportRow keeps each row's values and state.
                    Dim DatasetCopy As DataSet = cache.DataSet.Clone
                    For Each dr As DataRow In rows
                        DatasetCopy.Tables(0).ImportRow(dr)
                    Next

                    Dim dt As DataTable = BeltadorEngine3.BeltadorData.BeltadorSPC.Normalization.GetNormalizedDataTable(s.Tables(ps.OutputTable), DatasetCopy.Tables(0))
                    ' Add throws on a repeated key, so the station list must not name the same
                    ' GUID twice.
                    dictDataTablesByGUID.Add(s.GUID, dt)
                End If
            Next

            Dim dtMergedData As DataTable = Nothing
            If dictDataTablesByGUID IsNot Nothing AndAlso dictDataTablesByGUID.Count > 0 Then
                'Grab any datatable and clone it, then insert the data from everyDatatable there.
                Try
                    ' The merged table takes the schema of the first normalized table. ImportRow
                    ' then fills values from every station's table into columns of the same name.
                    dtMergedData = dictDataTablesByGUID.Values(0).Clone
                Catch ex As Exception
                    Console.WriteLine("?")
                End Try

                For Each data_table As DataTable In dictDataTablesByGUID.Values
                    For Each dr As DataRow In data_table.Rows
                        dtMergedData.ImportRow(dr)
                    Next
                Next

                Try
                    Me.Invoke(Sub()
                                  Cursor = Cursors.WaitCursor
                              End Sub)

                    ' Several queued refreshes can run at once. The lock keeps one from clearing
                    ' or filling lvProduction while another is part-way through.
                    SyncLock productionReportLock
                        Call Me.SetProductionReportSource(dtMergedData)
                    End SyncLock

                    Me.Invoke(Sub()
                                  Cursor = Cursors.Default
                              End Sub)
                Catch ex As ObjectDisposedException
                    'The form was disposed, so just end the thread here.

                End Try

            End If

        End If
    End Sub
    ''' <summary>
    ''' Rows are filtered again on RunDate, converted to DateTime, and sorted by model, then newest
    ''' run first. Each model's rows therefore form one unbroken block, which the flush-on-change
    ''' loop below depends on.
    ''' </summary>
    Private Sub SetProductionReportSource(dtSourceData As DataTable)
        Dim rows() As DataRow = dtSourceData.Select("Convert(RunDate,'System.DateTime') >= '" & dtProductionReportStart.ToString & "' AND Convert(RunDate,'System.DateTime') <= '" & dtProductionReportStop.ToString & "'", "ModelNumber ASC, RunDate DESC")
        If rows.Length > 0 Then
            Dim list_requests As New List(Of String)
            Dim list_ready As New List(Of String)
            Dim list_running As New List(Of String)
            Dim list_complete As New List(Of String)
            ' Model numbers are compared in upper case, so "ab1" and "AB1" are counted as one
            ' model.
            Dim current_model As String = rows(0).Item("ModelNumber").ToString.ToUpper
            Dim current_model_total_runs As Integer = 0

            If lvProduction.InvokeRequired Then
                Me.Invoke(Sub() lvProduction.Items.Clear())
            Else
                Me.lvProduction.Items.Clear()
            End If

            For Each row As DataRow In rows
                ' A new model in the sorted rows ends the previous block. One ListView row is
                ' written for it: model, unique serials seen, total runs, serials with code 1, FPY
                ' and FTY.
                If row.Item("ModelNumber").ToString.ToUpper <> current_model Then 'Flush to Lv
                    Dim lvi As New ListViewItem(current_model)
                    lvi.SubItems.Add(list_complete.Count.ToString)
                    lvi.SubItems.Add(current_model_total_runs.ToString)
                    lvi.SubItems.Add(list_ready.Count)
                    ' FPY is requests divided by requests plus running. For example, 3 and 1 give
                    ' 0.75, shown as "0.75". The format keeps at most two decimals, so 2/3 shows
                    ' as "0.67".
                    lvi.SubItems.Add((list_requests.Count / (list_requests.Count + list_running.Count)).ToString("###,##0.##"))
                    ' FTY is unique serials with code 1 divided by unique serials seen. For
                    ' example, 3 of 4 gives "0.75".
                    lvi.SubItems.Add((list_ready.Count / list_complete.Count).ToString("###,##0.##"))
                    ' Rows are shaded cyan in alternating order, based on how many rows are
                    ' already in the list.
                    If lvProduction.Items.Count Mod 2 = 0 Then lvi.BackColor = Color.Cyan
                    ' The item is built on the worker thread but added on the UI thread through
                    ' Invoke.
                    Me.Invoke(Sub() Me.lvProduction.Items.Add(lvi))
                    list_requests.Clear()
                    list_ready.Clear()
                    list_running.Clear()
                    list_complete.Clear()
                    current_model = row.Item("ModelNumber").ToString.ToUpper
                    current_model_total_runs = 0
                End If
                ' Every row counts as a run, including rows whose CompletionCode is DBNull, which
                ' the counting below skips.
                current_model_total_runs += 1

                'Determine if it was a request, or complete
                If Not IsDBNull(row.Item("CompletionCode")) Then
                    ' Rows come newest first. For serial A with a code 1 row and then an older
                    ' code 2 row, the first adds A to ready, requests and complete, and the second
                    ' adds A to running. The result is requests 1, running 1, ready 1, complete 1,
                    ' so FPY is 0.5 and FTY is 1.
                    If Not list_ready.Contains(row.Item("SerialNumber").ToString.ToUpper) AndAlso row.Item("CompletionCode") = 1 Then
                        list_ready.Add(row.Item("SerialNumber").ToString.ToUpper)
                    End If
                    ' Requests has no duplicate check of its own. Each code 1 row of a serial not
                    ' yet in running adds it again.
                    If Not list_running.Contains(row.Item("SerialNumber").ToString.ToUpper) AndAlso row.Item("CompletionCode") = 1 Then
                        list_requests.Add(row.Item("SerialNumber").ToString.ToUpper)
                    ElseIf Not list_running.Contains(row.Item("SerialNumber").ToString.ToUpper) AndAlso row.Item("CompletionCode") <> 1 Then
                        list_running.Add(row.Item("SerialNumber").ToString.ToUpper)
                    End If
                    If Not list_complete.Contains(row.Item("SerialNumber").ToString.ToUpper) Then
                        list_complete.Add(row.Item("SerialNumber").ToString.ToUpper)
                    End If
                End If
            Next


            'Flush the last line
            If list_requests.Count > 0 OrElse list_running.Count > 0 OrElse list_ready.Count > 0 OrElse list_complete.Count > 0 Then
                ' The loop only writes a model when the next model starts, so the last model's
                ' block is written here with the same columns and shading.
                Dim lvi As New ListViewItem(current_model)
                lvi.SubItems.Add(list_complete.Count.ToString)
                lvi.SubItems.Add(current_model_total_runs.ToString)
                lvi.SubItems.Add(list_ready.Count)
                lvi.SubItems.Add((list_requests.Count / (list_requests.Count + list_running.Count)).ToString("###,##0.##"))
                lvi.SubItems.Add((list_ready.Count / list_complete.Count).ToString("###,##0.##"))
                If lvProduction.Items.Count Mod 2 = 0 Then lvi.BackColor = Color.Cyan
                Me.Invoke(Sub() Me.lvProduction.Items.Add(lvi))
            End If

            Me.Invoke(Sub()
                      End Sub)


        End If
    End Sub

    ''' <summary>
    ''' Once the form is disposed, a refresh still running hits ObjectDisposedException on its next
    ''' Invoke, which RefreshProductionReport catches to end that thread.
    ''' </summary>
    Private Sub ProcessEvaluation_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub ProcessEvaluation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The flag is raised while FillControls fills the combo boxes, so GetCompensationData
        ' ignores the selection events this causes. Remote data then loads on a pool thread, so
        ' Load does not wait for it.
        bFormChanging = True


        Call FillControls()
        bFormChanging = False
        Threading.ThreadPool.QueueUserWorkItem(AddressOf LoadRemoteSystemAndProcessData)
    End Sub


    Private Sub CopyAsExcelCellsToClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyAsExcelCellsToClipboardToolStripMenuItem.Click
        Dim Data As New System.Text.StringBuilder("Model" & vbTab & "Seen (Unique Serial)" & vbTab & "Run (Total Cycles)" & vbTab & "Produced" & vbTab & "FPY" & vbTab & "FTY" & vbCrLf)

        ' Each row becomes tab-separated cells ending in CRLF, so the text pastes into spreadsheet
        ' cells. With no rows there is nothing to copy, since the last-row block indexes Count - 1.
        If Me.lvProduction.Items.Count = 0 Then Return
        For i As Integer = 0 To Me.lvProduction.Items.Count - 2 'The last line is appended separately below.
            For j As Integer = 0 To Me.lvProduction.Items(i).SubItems.Count - 2
                Data.Append(Me.lvProduction.Items(i).SubItems(j).Text & vbTab)
            Next
            ' The last cell of each row ends with CRLF instead of a tab, so each ListView row
            ' becomes one spreadsheet row.
            Data.Append(Me.lvProduction.Items(i).SubItems(Me.lvProduction.Items(i).SubItems.Count - 1).Text & vbCrLf)
        Next
        ' The final row is written the same way as the rows in the loop.
        Dim i2 As Integer = Me.lvProduction.Items.Count - 1
        For j As Integer = 0 To Me.lvProduction.Items(i2).SubItems.Count - 2
            Data.Append(Me.lvProduction.Items(i2).SubItems(j).Text & vbTab)
        Next
        Data.Append(Me.lvProduction.Items(i2).SubItems(Me.lvProduction.Items(i2).SubItems.Count - 1).Text & vbCrLf)
        Clipboard.SetText(Data.ToString)
        Toasts.ToastManager.AddToast(New Toasts.ToastNotification(Me, "Copied Cells!"))
    End Sub

    Private Async Sub GenerateExcelReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GenerateExcelReportToolStripMenuItem.Click
        ' The production report's rows, one column a header, saved as an Excel workbook the user names.
        Dim report As New DataTable("Production")
        For Each column As ColumnHeader In Me.lvProduction.Columns
            report.Columns.Add(column.Text)
        Next
        For Each item As ListViewItem In Me.lvProduction.Items
            ' Take trims any sub-items beyond the number of column headers, so Rows.Add never
            ' receives more values than the table has columns.
            report.Rows.Add(item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(report.Columns.Count).Select(Function(s) s.Text).ToArray)
        Next
        Using save As New SaveFileDialog With {.Filter = "Excel Files (*.xlsx)|*.xlsx", .FileName = "Production Report.xlsx"}
            If save.ShowDialog = DialogResult.OK Then
                Dim ds As New DataSet
                ds.Tables.Add(report)
                ' The workbook is built at a path returned by the awaited call, then moved to the
                ' chosen name. The existing file is deleted first, because Move fails when the
                ' destination exists. Delete does nothing if there is no file.
                Dim workbook As String = Await BeltadorData.modGenerateExcelReport.SingleSheetExcelDocument(ds)
                IO.File.Delete(save.FileName)
                IO.File.Move(workbook, save.FileName)
                Toasts.ToastManager.AddToast(New Toasts.ToastNotification(Me, "Report Saved!"))
            End If
        End Using
    End Sub

#Region "Compensation Tab Code"
    Private Sub GetCompensationData(sender As Object, e As EventArgs) Handles cboCompensationModel.SelectedIndexChanged, CompRelXFieldCB.SelectedIndexChanged, CompRelYFieldCB.SelectedIndexChanged, cboCompensationTimeRange.SelectedIndexChanged
        If Not bFormChanging Then
            ' A graph is drawn only when the model, time range and both field combos all have a
            ' selection.
            If cboCompensationModel.SelectedIndex <> -1 AndAlso cboCompensationTimeRange.SelectedIndex <> -1 AndAlso CompRelXFieldCB.SelectedIndex <> -1 AndAlso CompRelYFieldCB.SelectedIndex <> -1 Then
                'Based on this information, I can pop up a choose dates or whatever if necesary.
                Dim outputRows As DataRow() = Nothing
                ' Only the first selected station's output table supplies the code and date field
                ' names.
                Dim ReportSystem As BeltadorSystem = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(sProductionReportStationsGUIDs(0))
                Dim OutputTable As BeltadorEngine3.BeltadorData.Table = ReportSystem.Tables(pProductionReportProcess.ProcessSystems(ReportSystem.GUID).OutputTable)

                Dim thisDataRow As DataRow = DirectCast(Me.cboCompensationModel.SelectedItem, BeltadorEngine3.ObjectComboItem).Value
                ' The model is read from the selected recipe row, then matched against the output
                ' table's model field.
                Dim modelValue As String = thisDataRow.Item(dpSPC.ProcessData.RecipeModelField)

                Dim ModelField As String = dpSPC.ProcessData.OutputModelField

                Dim CodeField As String = OutputTable.CodeField
                Dim DateField As String = OutputTable.DateField

                Dim TimeRange As SPCTimeFrame.SPCTimeFrameTypes = DirectCast(Me.cboCompensationTimeRange.SelectedItem, BeltadorEngine3.ComboItem).Value

                If TimeRange = SPCTimeFrame.SPCTimeFrameTypes.Custom Then
                    Dim dp As New BeltadorEngine3.DatePicker
                    AddHandler dp.DatesChosen, AddressOf CustomDatesChosen
                    customDates = Nothing
                    ' ShowDialog blocks until the picker closes. customDates stays Nothing unless
                    ' CustomDatesChosen ran, and in that case no rows are selected.
                    dp.ShowDialog()
                    ' Only rows of this model with a code field of 1 inside the range are kept.
                    ' Single quotes in the model are doubled so the filter expression stays valid.
                    If customDates IsNot Nothing Then outputRows = dpSPC.ProcessData.OutputDataSet.Tables(OutputTable.DatabaseName).Select(ModelField & "='" & modelValue.Replace("'", "''") & "' AND " & CodeField & "=1 AND " & DateField & " <= '" & customDates(1).ToString & "' AND " & DateField & " >= '" & customDates(0).ToString & "'")
                Else
                    Dim SpcTimeFrame As New SPCTimeFrame("", TimeRange)
                    SpcTimeFrame.RefreshDates()
                    outputRows = dpSPC.ProcessData.OutputDataSet.Tables(OutputTable.DatabaseName).Select(ModelField & "='" & modelValue.Replace("'", "''") & "' AND " & CodeField & "=1 AND " & DateField & " <= '" & SpcTimeFrame.StopDate.ToString & "' AND " & DateField & " >= '" & SpcTimeFrame.StartDate.ToString & "'")
                End If
                ' With no selection made, outputRows is Nothing and the label shows 0.
                Me.lblRecords.Text = CStr(If(outputRows?.Count, 0))


                Dim graph As New BeltadorGraphics.BeltadorGraph
                graph.Size = Me.CompRelGraphPanel.Size
                graph.GraphFont = New System.Drawing.Font("Arial", 16, FontStyle.Bold)
                graph.ScaleFont = New Font("Arial", 12, FontStyle.Bold)
                graph.GraphBackgroundColor = Color.FromArgb(&HFFEEEEEE)
                graph.GridColor = Color.FromArgb(&HFF475656)
                graph.GraphLabelColor = Color.FromArgb(&HFF303030)
                graph.ScalePrecision = 1
                Dim gs As New BeltadorGraphics.BeltadorGraphSeries()
                gs.AutoScaleX = False
                gs.AutoScaleY = False
                gs.Font = New Font("Arial", 12, FontStyle.Bold)
                gs.Color = Color.FromArgb(&HFF303030)


                Dim xfield As BeltadorEngine3.BeltadorData.Field = CType(Me.CompRelXFieldCB.SelectedItem, BeltadorEngine3.BeltadorData.Field)
                Dim yfield As BeltadorEngine3.BeltadorData.Field = CType(Me.CompRelYFieldCB.SelectedItem, BeltadorEngine3.BeltadorData.Field)
                If outputRows IsNot Nothing AndAlso outputRows.Count > 0 Then
                    For Each dr As DataRow In outputRows
                        ' A row is plotted only if its table has both chosen columns.
                        If dr.Table.Columns.Contains(xfield.Name) AndAlso dr.Table.Columns.Contains(yfield.Name) Then
                            Dim x As Double = CDbl(dr.Item(xfield.Name))
                            Dim y As Double = CDbl(dr.Item(yfield.Name))
                            gs.Add(x, y)
                        End If
                    Next
                End If
                Dim BestFit As BeltadorGraphics.BeltadorGraphFormula.BestFitResult = BeltadorGraphics.BeltadorGraphFormula.GenerateFormulaForLinearBestFit(gs, 3)
                ' Each axis is padded by 20% of the fitted data's span on both sides. For example,
                ' x from 10 to 20 gives an offset of 2 and a scale from 8 to 22.
                Dim xoffset As Double = (BestFit.xmax - BestFit.xmin) * 0.2
                Dim yoffset As Double = (BestFit.ymax - BestFit.ymin) * 0.2
                gs.XScaleMin = BestFit.xmin - xoffset
                gs.XScaleMax = BestFit.xmax + xoffset
                gs.YScaleMin = BestFit.ymin - yoffset
                gs.YScaleMax = BestFit.ymax + yoffset
                gs.AddFormula(BestFit.RegressionFormula, Color.DarkBlue, 3)
                ' The two green bands are drawn only when the fit reports a standard deviation
                ' above zero.
                If BestFit.StandardDeviationUsed > 0 Then
                    gs.AddFormula(BestFit.PositiveStandardDeviationFormula, Color.ForestGreen, 3)
                    gs.AddFormula(BestFit.NegativeStandardDeviationFormula, Color.ForestGreen, 3)
                End If
                graph.GraphLabel = xfield.Display & " vs. " & yfield.Display
                gs.XLabelText = xfield.Display
                gs.YLabelText = yfield.Display
                gs.ConnectPoints = False

                graph.AddSeries(gs)
                Me.CompRelGraphPanel.BackgroundImage = graph.GetImage(True)
                Me.CompRelGraphPanel.BackgroundImageLayout = ImageLayout.Center

            End If
        End If
    End Sub

    Private Sub pnlScatter_Resize(sender As Object, e As EventArgs) Handles pnlScatter.Resize
        Try
            ' A resize redraws only after output data exists, and any error during the redraw is
            ' ignored, so resizing never shows a message. The R and X bar handlers below follow
            ' the same pattern.
            If Me.dpSPC IsNot Nothing AndAlso Me.dpSPC.LastOutputData IsNot Nothing Then
                Me.graph.Size = Me.pnlScatter.ClientRectangle.Size
                Call Me.PlotScatter()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub pnlRBar_Resize(sender As Object, e As EventArgs) Handles pnlRBar.Resize
        Try
            If Me.dpSPC IsNot Nothing AndAlso Me.dpSPC.LastOutputData IsNot Nothing Then
                Me.myRBAR.Size = Me.pnlRBar.Size
                Me.pnlRBar.BackgroundImage = myRBAR.Plot()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub pnlXBar_Resize(sender As Object, e As EventArgs) Handles pnlXBar.Resize
        Try
            If Me.dpSPC IsNot Nothing AndAlso Me.dpSPC.LastOutputData IsNot Nothing Then
                Me.myXBAR.Size = Me.pnlXBar.Size
                Me.pnlXBar.BackgroundImage = myXBAR.Plot()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CopyImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyImageToolStripMenuItem.Click
        ' This copies the compensation graph's current image, which GetCompensationData set.
        Clipboard.SetImage(CompRelGraphPanel.BackgroundImage)
    End Sub
    Private Sub OpenContext_Click(sender As Control, mevents As MouseEventArgs) Handles CompRelGraphPanel.MouseClick
        ' A right click opens the graph's context menu at the click point.
        If mevents.Button = MouseButtons.Right Then
            Me.mnuGraphContextMenu.Show(sender, mevents.Location)
        End If
    End Sub

#End Region
    ''' <summary>Keeps the dates of a custom time range and closes the date picker once they are chosen.</summary>
    Private Sub CustomDatesChosen(sender As Object, dtStart As Date, dtStop As Date)
        customDates = {dtStart, dtStop}
        DirectCast(sender, BeltadorEngine3.DatePicker).Close()
    End Sub

#Region "Histogram"
    Private Sub HistogramGenerate_Click(sender As Object, e As EventArgs) Handles HistogramGenerate.Click
        Try

            Dim XAxisTitle As String = Me.xaxisLabel.Text
            Dim YAxisTitle As String = Me.yaxisLabel.Text
            Dim hcolumn As BeltadorEngine3.BeltadorData.Field = Me.HistogramColumn.SelectedItem
            Dim ViewOption As SPCTimeFrame.SPCTimeFrameTypes = DirectCast(Me.cboTimeFrame.SelectedItem, BeltadorEngine3.ComboItem).Value
            Dim InputSystem As BeltadorSystem = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(Me.sProductionReportStationsGUIDs(0))
            Dim InputTable As BeltadorEngine3.BeltadorData.Table = InputSystem.Tables(Me.pProductionReportProcess.ProcessSystems(InputSystem.GUID).OutputTable)
            Dim DateField As String = InputTable.DateField
            'Fine. This is now all resolved, to an Array of Datarows.
            Dim thisDataRows() As DataRow = Nothing

            ' The Custom choice works as in GetCompensationData: if the picker closes without
            ' dates, thisDataRows stays Nothing and the histogram is empty.
            If ViewOption = SPCTimeFrame.SPCTimeFrameTypes.Custom Then
                Dim dp As New BeltadorEngine3.DatePicker
                AddHandler dp.DatesChosen, AddressOf CustomDatesChosen
                customDates = Nothing
                dp.ShowDialog()
                If customDates IsNot Nothing Then thisDataRows = dpSPC.ProcessData.OutputDataSet.Tables(InputTable.DatabaseName).Select(DateField & " <= '" & customDates(1).ToString & "' AND " & DateField & " >= '" & customDates(0).ToString & "'")
            Else
                Dim SpcTimeFrame As New SPCTimeFrame("", ViewOption)
                SpcTimeFrame.RefreshDates()
                thisDataRows = dpSPC.ProcessData.OutputDataSet.Tables(InputTable.DatabaseName).Select(DateField & " <= '" & SpcTimeFrame.StopDate.ToString & "' AND " & DateField & " >= '" & SpcTimeFrame.StartDate.ToString & "'")
            End If

            Dim XAxis As New LiveCharts.Wpf.Axis With {.Title = XAxisTitle}
            Dim YAxis As New LiveCharts.Wpf.Axis With {.Title = YAxisTitle}
            Dim c As New LiveCharts.Wpf.ColumnSeries With {.Stroke = System.Windows.Media.Brushes.DarkBlue}

            'Now I must make a list of all of the compensation values as a collection of Doubles.
            Dim myColumnValues As New List(Of Double)

            ' A Nothing array gives Nothing here, which If treats as false, so no values are read.
            If thisDataRows?.Length > 0 Then
                Array.ForEach(Of DataRow)(thisDataRows, Sub(i) myColumnValues.Add(CDbl(i.Item(hcolumn.Name))))
            End If

            'At this point, we have everyvalue we need, it's time to organize this into easy to handle observablepoint values that wecan display.
            Dim pnts As New LiveCharts.ChartValues(Of LiveCharts.Defaults.ObservablePoint)
            'Now organize this into the specified intervals if applicable.

            Dim itms As IEnumerable(Of IGrouping(Of Double, Double)) = myColumnValues.GroupBy(Function(i) i)
            ' The bounds start at 0, so both axis ranges always include zero. Keys are converted
            ' to Integer when stored. For example, keys 3.4 and 7.6 leave MinX at 0 and set MaxX
            ' to 8. MinY stays 0 because every count is at least 1.
            Dim MinX As Integer = 0
            Dim MaxX As Integer = 0
            Dim MinY As Integer = 0
            Dim MaxY As Integer = 0
            itms.ToList.ForEach(Sub(x)
                                    pnts.Add(New LiveCharts.Defaults.ObservablePoint With {.X = x.Key, .Y = x.Count})
                                    If x.Key < MinX Then MinX = x.Key
                                    If x.Key > MaxX Then MaxX = x.Key
                                    If x.Count < MinY Then MinY = x.Count
                                    If x.Count > MaxY Then MaxY = x.Count
                                End Sub)

            c.Values = pnts
            XAxis.MinRange = MinX
            XAxis.MaxRange = MaxX
            YAxis.MinRange = MinY
            YAxis.MaxRange = MaxY

            ' The new chart replaces the last one in the panel, docked to fill it.
            HistogramPanel.Controls.Clear()
            Dim Histogram As New LiveCharts.WinForms.CartesianChart With {.Size = Me.HistogramPanel.Size, .Dock = DockStyle.Fill}
            Histogram.AxisX.Add(XAxis) 'Yes this actually works, but so little is documented it isn't obvious.
            Histogram.AxisY.Add(YAxis) 'From what I can tell, these axis will allow you to set the domain of the abscissa and ordinate axes.
            Histogram.Series.Add(c)

            'This is now all I need to do to add the histogram to my form.
            HistogramPanel.Controls.Add(Histogram)

        Catch ex As Exception
            ' Any error while building the histogram is passed, with its stack trace, to a
            ' MessageDisplay in the error theme with an Okay button.
            Dim md As New MessageDisplay(ex.Message, ex.StackTrace, Theme.Themes.Error, ButtonType.Okay, Nothing)
        End Try
    End Sub

#End Region
End Class
