' Fills the pickers on the ProcessEvaluation form from a station's process data and draws SPC
' results as bitmaps on panels. SetRecipeToOutputRelations creates dpSPC, so it must run before
' the selection handlers use it. Those handlers push a mapping field, recipe row, date group or
' date range into dpSPC. A range change fetches data through GetDataByRange, then RedrawSPCValues
' calls ShowGraphs. ShowGraphs fills the figure labels, blanks the three panels and builds the
' scatter chart, plus R-bar and X-bar charts when there are enough subgroups. The graph and myXBAR
' fields keep the last built charts so the up-down handlers can plot them again with new Y bounds.
Imports System.Windows.Forms
Imports BeltadorAdministration
Imports BeltadorCommandLine
Imports BeltadorComponents
Imports BeltadorData
Imports BeltadorEngine3
Imports BeltadorEngine3.Commands
Imports BeltadorEngine3.Global
Imports BeltadorGraphics
Imports BeltadorGraphics.mGlobals_Graphing
Imports BeltadorNeighborhood
Imports BeltadorPLC
Imports BeltadorSecurity
Imports BeltadorTag
Imports BeltadorWPFInterfaces
Imports System.Windows

Partial Public Class ProcessEvaluation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' While True, each selection handler below skips its work, so combos can be filled or reset in
    ''' code without loading data or redrawing.
    ''' </summary>
    Private bFormChanging As Boolean = False

    ''' <summary>
    ''' Keyed by system GUID, and each entry is read per process through ProcessData(process name).
    ''' SetRecipeToOutputRelations adds a missing entry through AddProcessSub.
    ''' </summary>
    Private dictProcessEvaluationData As New Dictionary(Of String, SPCProcessEvaluationData)

    ''' <summary>
    ''' The scatter chart last built by ShowGraphs, which PlotScatter and UpdateScatterYAxis plot
    ''' again; it is Nothing until ShowGraphs finds output data.
    ''' </summary>
    Dim graph As FlexGraph

    ''' <summary>
    ''' The X-bar chart last built by SetupXBAR, which UpdateDispersionYAxis plots again with new
    ''' bounds.
    ''' </summary>
    Dim myXBAR As FlexGraph

    ''' <summary>
    ''' ShowGraphs locks on this object, so two redraws can't build and swap charts at the same
    ''' time.
    ''' </summary>
    Dim objRendering As New Object

    Private components As System.ComponentModel.IContainer

    Private dtProductionReportStart As Date = DateTime.MinValue
    Private dtProductionReportStop As Date = DateTime.MinValue
    ''' <summary>Held while a refresh fills the production report, so two refreshes don't interleave.</summary>
    Private ReadOnly productionReportLock As New Object
    ''' <summary>The start and stop dates last chosen in a custom time range's date picker.</summary>
    Private customDates As Date()

    Private pProductionReportProcess As Process = Nothing
    ''' <summary>
    ''' ShowGraphs uses element 0 to find the system whose output table gives the scatter chart's
    ''' title, Y legend and X date column, so it must hold at least one GUID before a redraw with
    ''' data.
    ''' </summary>
    Private sProductionReportStationsGUIDs As List(Of String) = Nothing


    ''' <summary>
    ''' Lists as compensation models only the recipe models that have at least one output row, and
    ''' offers every output-table field for both the X and Y relation. For example, recipe models A
    ''' and B with output rows only for A add just A.
    ''' </summary>
    Private Sub SetCompensationValues(ByVal sys As BeltadorSystem, ByVal P As Process)
        Dim sRelationData As SPCProcessEvaluationData

        If dictProcessEvaluationData.ContainsKey(sys.GUID) Then
            sRelationData = dictProcessEvaluationData(sys.GUID)
        End If

        If sRelationData IsNot Nothing Then

            Dim pd As SPCProcessEvaluation_StationProcess = sRelationData.ProcessData(P.Name)
            Dim psys As ProcessSystem = P.ProcessSystems(0)
            ' A Select with an empty filter returns every row, sorted ascending by the model
            ' field; each model is then matched as a quoted literal, so model M1 gives the filter
            ' OutputModelField='M1'.
            For Each dr As DataRow In pd.RecipeDataSet.Tables(0).Select("", psys.RecipeModelField & " ASC")
                If pd.OutputDataSet.Tables(0).Select(pd.OutputModelField & "='" & dr(psys.RecipeModelField) & "'").Length > 0 Then
                    cboCompensationModel.Items.Add(New ObjectComboItem(dr(psys.RecipeModelField), dr))
                End If
            Next

            CompRelXFieldCB.Items.Clear()
            CompRelYFieldCB.Items.Clear()
            Dim tbl As BeltadorEngine3.BeltadorData.Table = sys.Tables(P.ProcessSystems(sys.GUID).OutputTable)

            ' The items are Field objects, so each entry shows its Display property while Name
            ' serves as the value.
            CompRelXFieldCB.ValueMember = "Name"
            CompRelXFieldCB.DisplayMember = "Display"

            CompRelYFieldCB.ValueMember = "Name"
            CompRelYFieldCB.DisplayMember = "Display"

            For Each F As BeltadorEngine3.BeltadorData.Field In tbl.Fields
                CompRelXFieldCB.Items.Add(F)
                CompRelYFieldCB.Items.Add(F)
            Next

        End If

    End Sub

    ''' <summary>
    ''' For each process system of P, finds the neighborhood's recipe-to-output mappings for sys and
    ''' makes sure sys has an entry in dictProcessEvaluationData. It then binds a new dpSPC to the
    ''' process data, fills cboRelations with the mapping fields whose output table is this process
    ''' system's, and adds to cboModels the models that have output rows. dpSPC and cboRelations are
    ''' replaced for every matching mapping, so the last match wins. An exception is written to the
    ''' console and the loop moves on to the next process system.
    ''' </summary>
    Private Sub SetRecipeToOutputRelations(ByVal sys As BeltadorSystem, ByVal P As Process)
        For Each ps As ProcessSystem In P.ProcessSystems

            Try
                For Each rto As RecipeToOutputMappingSystem In BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().RecipeToOutputSystems
                    If rto.SystemGUID = sys.GUID Then

                        Dim theseFields = rto.Fields.Cast(Of RecipeToOutputField)()

                        Dim listCurrentFields = From thisField In theseFields Where thisField.OutputTable = ps.OutputTable

                        If dictProcessEvaluationData.Keys.Contains(sys.GUID) = False Then
                            AddProcessSub(sys)
                        End If

                        Dim pdproc As SPCProcessEvaluation_StationProcess = dictProcessEvaluationData(sys.GUID).ProcessData(P.Name)
                        dpSPC = New BeltadorSPC.SPCEvaluationDataPoints(sys, P, Nothing, Nothing, pdproc)


                        cboRelations.Items.Clear()
                        For Each fld As RecipeToOutputField In listCurrentFields
                            Dim sOutputDisplay As String = pdproc.GetFieldDescriptionByTableAndField(fld.OutputTable, fld.OutputField)
                            Dim sMaxRecipeDisplay As String = pdproc.GetFieldDescriptionByTableAndField(fld.RecipeTable, fld.MaxRecipeField)
                            Dim sMinRecipeDisplay As String = ""

                            If fld.MinRecipeField <> "" Then
                                sMinRecipeDisplay = pdproc.GetFieldDescriptionByTableAndField(fld.RecipeTable, fld.MinRecipeField)
                            End If

                            ' For example, an output Width with max field Width Max and min field
                            ' Width Min shows "Width (Width Max - Width Min)"; with no min field
                            ' it shows "Width (Width Max)".
                            Dim sDisplay As String = sOutputDisplay & " (" & sMaxRecipeDisplay & IIf(sMinRecipeDisplay = "", "", " - " & sMinRecipeDisplay) & ")"
                            cboRelations.Items.Add(New ObjectComboItem(sDisplay, fld))
                        Next

                        For Each dr As DataRow In pdproc.RecipeDataSet.Tables(0).Select("", ps.RecipeModelField & " ASC")
                            If pdproc.OutputDataSet.Tables(0).Select(pdproc.OutputModelField & "='" & dr(ps.RecipeModelField) & "'").Length > 0 Then
                                cboModels.Items.Add(New ObjectComboItem(dr(ps.RecipeModelField), dr))
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                Console.WriteLine(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        Next
    End Sub

    Private Sub SetProcess(ByVal sProcessID As String)


    End Sub

    Private Sub ClearSpecs()
        smSystemMonitor.DataContext = Nothing
    End Sub

    Public Sub New()
        InitializeComponent()
        AddHandler TimeFrameDropdown1.DateSelectionChanged, AddressOf ProductionReportDateChanged
    End Sub

    ''' <summary>
    ''' ShowGraphs reads this field to choose the scatter chart's Y column and title.
    ''' </summary>
    Private Sub cboRelations_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboRelations.SelectedIndexChanged
        If Not bFormChanging Then
            Dim fld As RecipeToOutputField = DirectCast(DirectCast(cboRelations.SelectedItem, ObjectComboItem).Value, RecipeToOutputField)
            dpSPC.RecipeOutputRowInformation = fld

            RedrawSPCValues()
        End If
    End Sub


    ''' <summary>
    ''' With no selection, SelectedItem is Nothing and reading Value throws, which ends in the Catch
    ''' below without a redraw.
    ''' </summary>
    Private Sub cboModels_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboModels.SelectedIndexChanged
        If Not bFormChanging Then

            Try
                Dim dr As DataRow = DirectCast(DirectCast(cboModels.SelectedItem, ObjectComboItem).Value, DataRow)
                dpSPC.Recipe = dr
                RedrawSPCValues()
            Catch ex As Exception
                Console.WriteLine("Error")

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Only the date group is stored; nothing is fetched or redrawn until the next range change or
    ''' redraw.
    ''' </summary>
    Private Sub cboGroupSelection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboGroupSelection.SelectedIndexChanged
        If Not bFormChanging Then
            dpSPC.DateGroup = cboGroupSelection.SelectedItem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Both bounds are set before GetDataByRange, so the fetch uses the new pair, and the redraw
    ''' then shows the fetched data.
    ''' </summary>
    Private Sub ApplyDateRange(ByVal dtStart As DateTime, ByVal dtStop As DateTime)
        dpSPC.StartDate = dtStart
        dpSPC.StopDate = dtStop
        dpSPC.GetDataByRange()
        RedrawSPCValues()
    End Sub

    ''' <summary>Redraws the SPC figures and graphs from dpSPC.</summary>
    Private Sub RedrawSPCValues()
        ShowGraphs()
    End Sub


    ''' <summary>
    ''' A custom range opens a modal DatePicker whose DatesChosen handler applies the range and
    ''' closes the picker, which ends ShowDialog. Any other type lets SPCTimeFrame work out both
    ''' dates through RefreshDates.
    ''' </summary>
    Private Sub cboTimeFrame_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTimeFrame.SelectedIndexChanged
        If Not bFormChanging Then
            Dim etft As SPCTimeFrame.SPCTimeFrameTypes = DirectCast(DirectCast(cboTimeFrame.SelectedItem, ComboItem).Value, SPCTimeFrame.SPCTimeFrameTypes)
            If etft = SPCTimeFrame.SPCTimeFrameTypes.Custom Then
                Dim dp As New DatePicker
                AddHandler dp.DatesChosen, Sub(senderL, dtStartL, dtStopL)
                                               ApplyDateRange(dtStartL, dtStopL)
                                               DirectCast(senderL, DatePicker).Close()
                                           End Sub
                dp.ShowDialog()
            Else
                Dim sctf As New SPCTimeFrame("", etft)
                sctf.RefreshDates()
                ApplyDateRange(sctf.StartDate, sctf.StopDate)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the figure labels, clears every chart panel, and rebuilds the charts from
    ''' dpSPC.LastOutputData when it exists.
    ''' </summary>
    Private Sub ShowGraphs()
        SyncLock objRendering
            ' BeginInvoke queues the label update on the UI thread and returns at once, so the
            ' labels may change after the charts are built below.
            BeginInvoke(Sub()
                            lblAverageValue.Text = dpSPC.Average
                            lblCpValue.Text = dpSPC.Cp
                            lblCpkValue.Text = dpSPC.Cpk
                            lblSTDValue.Text = dpSPC.StandardDeviation
                            lblSTDVariance.Text = dpSPC.Variance

                            lblUSLValue.Text = dpSPC.USL
                            lblUCLValue.Text = dpSPC.UCL
                            lblLSLValue.Text = dpSPC.LSL
                            lblLCLValue.Text = dpSPC.LCL
                            lblRecordCount.Text = "Records: " & dpSPC.Records
                        End Sub)

            ' Blanking first means stale charts don't stay visible when there is no output data or
            ' too few subgroups.
            BlankTheGraphs()

            If dpSPC.LastOutputData IsNot Nothing Then

                Dim rowOutputRowInformation As RecipeToOutputField = Nothing

                ' Invoke reads the mapping field on the UI thread and waits, so
                ' rowOutputRowInformation is set before the title is built.
                Invoke(Sub()
                           rowOutputRowInformation = dpSPC.RecipeOutputRowInformation
                       End Sub)
                graph = New FlexGraph
                graph.XAxisType = XAxisType.Ordinal

                graph.Size = pnlScatter.Size
                graph.PlotOrdinalXLabels = False
                graph.PlotVerticalLines = False
                graph.PointSize = 3

                graph.Title = "Scatter Plot of " & BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(sProductionReportStationsGUIDs(0)).Tables(rowOutputRowInformation.OutputTable).Fields(rowOutputRowInformation.OutputField).Display & ", " & dpSPC.ModelNumber


                Dim gs As New GraphSeries

                gs.YAxisLegend = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(sProductionReportStationsGUIDs(0)).Tables(rowOutputRowInformation.OutputTable).Fields(rowOutputRowInformation.OutputField).Display
                gs.DrawLines = False
                gs.DrawPoints = True

                Dim tempDS As New DataSet
                ' Copy gives the chart its own table, and a DataTable already held by another
                ' DataSet can't be added to a second one.
                tempDS.Tables.Add(dpSPC.LastOutputData.Copy())

                gs.DataSource = tempDS
                gs.TableName = tempDS.Tables(0).TableName
                gs.YColumn = rowOutputRowInformation.OutputField
                gs.XColumn = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance().Systems(sProductionReportStationsGUIDs(0)).Tables(rowOutputRowInformation.OutputTable).DateField

                ' The Y bounds widen the control limits by three times their own value. For UCL 10
                ' and LCL 2 this gives a max of 40, a min of -4 and a label step of 44 / 5 = 8.8.
                gs.YMaxValue = Math.Ceiling(dpSPC.UCL + dpSPC.UCL * 3)
                gs.YMinValue = Math.Floor(dpSPC.LCL - (dpSPC.LCL * 3))

                Dim stepSize As Decimal

                ' Both limits at 0 give bounds of 0 and 0, which this widens to 1 and -1 for a
                ' step of 0.4.
                If gs.YMaxValue - gs.YMinValue = 0 Then
                    gs.YMaxValue += 1
                    gs.YMinValue -= 1
                End If

                stepSize = CDec((gs.YMaxValue - gs.YMinValue) / 5)
                If stepSize = 0 Then stepSize = 1
                gs.YLabelStep = stepSize
                graph.Series.Add(gs)

                ' PlotScatter runs CorrectYRange first, so the bounds set above may still change
                ' before drawing.
                PlotScatter()


                ' Subgroup charts are built only when there are at least two subgroups.
                If dpSPC.XbarR.SubGroups.Count > 1 Then

                    SetupRBAR()

                    Try
                        SetupXBAR()
                    Catch ex As Exception
                        ' If the X-bar chart can't be built, its panel gets a blank bitmap in the
                        ' form's background colour.
                        Dim bm As New Bitmap(pnlXBar.Width, pnlXBar.Height)
                        Dim g As Graphics = Graphics.FromImage(bm)
                        g.Clear(Me.BackColor)
                        pnlXBar.BackgroundImage = bm
                    End Try

                End If

            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Fills HistogramColumn with the fields of the output table and fills HistogramRange from the
    ''' SPCTimeFrameTypes values, then selects the first field. That selection throws if the table
    ''' has no fields.
    ''' </summary>
    Private Sub SetHistogramValues(ByVal sys As BeltadorSystem, ByVal P As Process)
        Dim sRelationData As SPCProcessEvaluationData

        If dictProcessEvaluationData.ContainsKey(sys.GUID) Then
            sRelationData = dictProcessEvaluationData(sys.GUID)
        End If

        If sRelationData IsNot Nothing Then

            Dim pd As SPCProcessEvaluation_StationProcess = sRelationData.ProcessData(P.Name)
            Dim psys As ProcessSystem = P.ProcessSystems(0)

            HistogramColumn.Items.Clear()
            Dim tbl As BeltadorEngine3.BeltadorData.Table = sys.Tables(P.ProcessSystems(sys.GUID).OutputTable)

            HistogramColumn.ValueMember = "Name"
            HistogramColumn.DisplayMember = "Display"

            For Each F As BeltadorEngine3.BeltadorData.Field In tbl.Fields
                HistogramColumn.Items.Add(F)
            Next

            Functions.FillEnumCombo(HistogramRange, New SPCTimeFrame.SPCTimeFrameTypes, 13)
            HistogramColumn.SelectedIndex = 0

        End If

    End Sub

    Private Sub UpdateScatterYAxis(sender As Object, e As EventArgs) Handles udScatterMin.ValueChanged, udScatterMax.ValueChanged
        ' No scatter chart is built yet, for example while the form is set up.
        If graph Is Nothing Then Return
        graph.Series(0).YMinValue = udScatterMin.Value
        graph.Series(0).YMaxValue = udScatterMax.Value
        ' The label step comes from FlexGraph.GetStepSize over the chosen span split into 5 parts.
        ' PlotScatter then runs CorrectYRange, which may adjust the bounds just set.
        graph.Series(0).YLabelStep = CDec(FlexGraph.GetStepSize(udScatterMax.Value - udScatterMin.Value, 5))
        graph.Refresh()

        PlotScatter()
    End Sub

    ''' <summary>
    ''' Any exception is swallowed, so before SetupXBAR has built a chart, myXBAR is Nothing and
    ''' changing these values does nothing.
    ''' </summary>
    Private Sub UpdateDispersionYAxis(sender As Object, e As EventArgs) Handles udDispersionMin.ValueChanged, udDispersionMax.ValueChanged
        Try
            myXBAR.Series(0).YMinValue = udDispersionMin.Value
            myXBAR.Series(0).YMaxValue = udDispersionMax.Value
            myXBAR.Series(0).YLabelStep = CDec(FlexGraph.GetStepSize(udDispersionMax.Value - udDispersionMin.Value, 5))
            myXBAR.Refresh()
            pnlXBar.BackgroundImage = myXBAR.Plot()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as the X-bar handler for the R-bar chart, swallowing any exception, for
    ''' example when no R-bar chart exists yet.
    ''' </summary>
    Private Sub UpdateRBarYAxis(sender As Object, e As EventArgs) Handles udRbarMax.ValueChanged, udRbarMin.ValueChanged
        Try
            myRBAR.Series(0).YMinValue = udRbarMin.Value
            myRBAR.Series(0).YMaxValue = udRbarMax.Value
            myRBAR.Series(0).YLabelStep = CDec(FlexGraph.GetStepSize(udRbarMax.Value - udRbarMin.Value, 5))
            myRBAR.Refresh()
            pnlRBar.BackgroundImage = myRBAR.Plot()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A failed plot is shown to the user in a message box with its stack trace, and the panel
    ''' keeps its previous image.
    ''' </summary>
    Private Sub PlotXbar()
        Try
            pnlXBar.BackgroundImage = myXBAR.Plot()
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The Y range is corrected before plotting so the bitmap uses the adjusted bounds; a failure
    ''' is shown in a message box.
    ''' </summary>
    Private Sub PlotScatter()
        Try
            graph.Series(0).CorrectYRange()
            Dim bm As Bitmap = graph.Plot

            pnlScatter.BackgroundImage = bm
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Each panel gets a new bitmap of its current size, cleared to the form's background colour. A
    ''' panel of zero width or height makes the Bitmap constructor throw.
    ''' </summary>
    Private Sub BlankTheGraphs()
        Dim bm As Bitmap
        Dim g As Graphics
        bm = New Bitmap(pnlRBar.Width, pnlRBar.Height)
        g = Graphics.FromImage(bm)
        g.Clear(Me.BackColor)
        pnlRBar.BackgroundImage = bm
        bm = New Bitmap(pnlXBar.Width, pnlXBar.Height)
        g = Graphics.FromImage(bm)
        g.Clear(Me.BackColor)
        pnlXBar.BackgroundImage = bm
        bm = New Bitmap(pnlScatter.Width, pnlScatter.Height)
        g = Graphics.FromImage(bm)
        g.Clear(Me.BackColor)
        pnlScatter.BackgroundImage = bm
    End Sub


    ''' <summary>
    ''' Builds one row per subgroup, with its symbol as X and its average as Y. The columns are
    ''' added without a type, so they hold string values.
    ''' </summary>
    Private Sub SetupXBAR()
        Dim tblData As New DataSet
        tblData.Tables.Add("DATA")
        tblData.Tables("DATA").Columns.Add("XCOLUMN")
        tblData.Tables("DATA").Columns.Add("YCOLUMN")
        For Each sg As SubGroup In dpSPC.XbarR.SubGroups
            Dim drBAR As DataRow = tblData.Tables("DATA").NewRow
            drBAR("XCOLUMN") = sg.Symbol
            drBAR("YCOLUMN") = sg.Average
            tblData.Tables("DATA").Rows.Add(drBAR)
        Next

        myXBAR = New FlexGraph
        myXBAR.XAxisLegend = "X axis Legend"

        Dim gs As New GraphSeries
        gs.DataSource = tblData
        gs.PlotYAxis = True
        gs.YAxisLegend = "Y axis legend"

        ' The bounds come from XbarR in XBar mode, and the label step splits their absolute span
        ' into 10 parts.
        gs.YMaxValue = dpSPC.XbarR.MaxGraphValue(XBarRBar.XBarRBarMode.XBar)
        gs.YMinValue = dpSPC.XbarR.MinGraphValue(XBarRBar.XBarRBarMode.XBar)
        gs.YLabelStep = FlexGraph.GetStepSize(Math.Abs(gs.YMaxValue - gs.YMinValue), 10)
        gs.YAxisType = YAxisType.Arithmatic
        gs.TableName = "DATA"
        gs.YColumn = "YCOLUMN"
        gs.XColumn = "XCOLUMN"

        ' The dashed UCL and LCL lines sit at indices 0 and 1, and their labels show the limit
        ' value, for example "UCL (12.5)".
        gs.HorizontalLines.Add(New HorizontalLine(dpSPC.XbarR.UCL(XBarRBar.XBarRBarMode.XBar), "UCL (" & dpSPC.XbarR.UCL(XBarRBar.XBarRBarMode.XBar) & ")"))
        gs.HorizontalLines(0).LineType = HorizontalLine.HorizontalLineType.Dashed
        gs.HorizontalLines.Add(New HorizontalLine(dpSPC.XbarR.LCL(XBarRBar.XBarRBarMode.XBar), "LCL (" & dpSPC.XbarR.LCL(XBarRBar.XBarRBarMode.XBar) & ")"))
        gs.HorizontalLines(1).LineType = HorizontalLine.HorizontalLineType.Dashed
        gs.CorrectYRange()

        myXBAR.XAxisType = XAxisType.Ordinal
        myXBAR.Series.Add(gs)
        myXBAR.Size = pnlXBar.Size
        myXBAR.Title = "X-Bar Chart"
        ' Plotting is queued on the UI thread, so the panel image changes after this method has
        ' returned.
        BeginInvoke(Sub()
                        pnlXBar.BackgroundImage = myXBAR.Plot()
                    End Sub)
    End Sub

End Class
