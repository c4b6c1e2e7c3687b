Imports System.Windows.Forms.DataVisualization.Charting
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

#Region "Graphs"

    ''' <summary>
    ''' Histogram in Chart1 of the samples of an input variable: the twin of graph_CDF. param is the
    ''' variable's name in DistributionClass, xtitle2 the axis title and mc_data the samples.
    ''' </summary>
    Private Sub graph_histogram(ByVal param, ByVal xtitle2, ByVal mc_data)
        Dim dist As String = ""
        oDistributions = DistributionClass.GetDistributions()
        For Each oDist As oDistribution In oDistributions
            If oDist.varname = param Then
                dist = oDist.distribution
                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next

        If mc_data Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        Try
            ReDim tempdatain(IterationsCompleted - 1)
            For j As Integer = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_data(j)
            Next

            ' The form's xtitle names the plot on screen, so the bin selector can redraw it.
            xtitle = xtitle2
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle2
            Chart1.Titles("Title1").Text = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & dist & " distribution"
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For j As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(tempdatain(j))
            Next

            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in graph_histogram")
        End Try
    End Sub

    ''' <summary>
    ''' Shows Chart2 for the CDF of an input variable: the series "Room " &amp; iroom, empty and
    ''' ready for the sorted samples, the axis title xtitle2 and the chart title, which is also
    ''' returned in title. x is not read. tempdatain and cdftempdata get room for the completed
    ''' iterations.
    ''' </summary>
    Private Sub cdf_include_input(ByVal xtitle2 As String, ByRef title As String, ByVal x As Double, ByVal iroom As Integer)
        title = "Input Data - Cumulative Distribution: " & IterationsCompleted & " iterations"
        show_cdf_chart(xtitle2, title, iroom)
        Chart2.Legends("Legend1").Enabled = True
        Chart2.Series("Room " & iroom).LegendText = "sample"
        Chart2.ChartAreas("ChartArea1").AxisY.Minimum = 0
        Chart2.ChartAreas("ChartArea1").AxisY.Maximum = 1
    End Sub

    ''' <summary>
    ''' Shows Chart2 for the CDF of an output at output step icounter in room iroom, with the time
    ''' and room selectors that Update_cdf reads. Istart and Iend bound the probability axis, and
    ''' xsize, where above 0, the value axis. The chart title is returned in title.
    ''' </summary>
    Private Sub cdf_include_output(ByVal xtitle2 As String, ByRef title As String, ByVal Istart As Double, ByVal Iend As Double, ByVal xsize As Double, ByVal icounter As Integer, ByVal iroom As Integer)
        Dim steps As Integer = 1
        If OutputInterval > 0 Then steps = Math.Ceiling(SimTime / OutputInterval)

        ' The selectors are set while the data arrays are sized, before the chart is rebuilt.
        ReDim tempdatain(IterationsCompleted - 1)
        NumericUpDown1.Minimum = 0
        NumericUpDown1.Maximum = steps * OutputInterval
        NumericUpDown1.Increment = OutputInterval
        NumericUpDown1.Value = Math.Min(icounter * OutputInterval, NumericUpDown1.Maximum)
        NumericUpDown1.Show()
        Label18.Visible = True
        NumericUpDownRoom.Minimum = 1
        NumericUpDownRoom.Maximum = Math.Max(1, NumberRooms)
        NumericUpDownRoom.Increment = 1
        NumericUpDownRoom.Value = Math.Min(iroom, NumericUpDownRoom.Maximum)
        NumericUpDownRoom.Show()
        Label19.Visible = True
        NumericUpDownCounter.Visible = False
        Label3.Visible = False

        title = "Output Data - Cumulative Distribution: " & IterationsCompleted & " iterations"
        If xtitle2 = " Sprinkler Activation Time (sec)" Then
            show_cdf_chart(xtitle2, title, iroom)
        Else
            show_cdf_chart("Room " & iroom & xtitle2 & " at " & icounter * OutputInterval & " sec", title, iroom)
        End If
        Chart2.Legends("Legend1").Enabled = False
        Chart2.ChartAreas("ChartArea1").AxisY.Minimum = Istart
        Chart2.ChartAreas("ChartArea1").AxisY.Maximum = Iend
        If xsize > 0 Then Chart2.ChartAreas("ChartArea1").AxisX.Maximum = xsize
    End Sub

    ''' <summary>Chart2 on screen with one empty FastLine series "Room " &amp; iroom.</summary>
    Private Sub show_cdf_chart(ByVal axistitle As String, ByVal charttitle As String, ByVal iroom As Integer)
        If cdftempdata Is Nothing OrElse cdftempdata.GetLength(2) < IterationsCompleted Then
            ReDim cdftempdata(Math.Max(1, NumberRooms), 1, Math.Max(0, IterationsCompleted - 1))
        End If

        Chart1.Visible = False
        Chart3.Visible = False
        Label4.Visible = False
        Label5.Visible = False
        NumericUpDown_Bins.Hide()
        Label45.Hide()
        IterationUpDown.Hide()
        Label40.Hide()
        PercentileUpDown.Visible = False
        Label2.Visible = False
        ToolStrip1.Visible = False
        PageToolStripMenuItem.Visible = True
        PrintPreviewToolStripMenuItem.Visible = True
        PrintToolStripMenuItem.Visible = True
        Panel1.BringToFront()

        Chart2.Series.Clear()
        Chart2.Series.Add("Room " & iroom)
        Chart2.Series("Room " & iroom).ChartType = SeriesChartType.FastLine
        Chart2.Dock = DockStyle.Fill
        Chart2.ChartAreas("ChartArea1").AxisX.Title = axistitle
        Chart2.ChartAreas("ChartArea1").AxisX.Minimum = Double.NaN
        Chart2.ChartAreas("ChartArea1").AxisX.Maximum = Double.NaN
        Chart2.ChartAreas("ChartArea1").AxisY.Title = "Cumulative Probability"
        Chart2.Titles("Title1").Text = charttitle
        Chart2.Titles("Title2").Text = String.Empty
        Chart2.Titles("Title3").Text = String.Empty
        Chart2.Visible = True
    End Sub

    ''' <summary>
    ''' Empirical CDF in Chart2 of row id - 1 of a component's samples (sprinkler, room, fan):
    ''' checks the distribution named varname, then plots the sorted samples against i/(n-1) with
    ''' the 90th percentile in Title2. xtitle is set by the caller.
    ''' </summary>
    Private Sub graph_component_CDF(ByVal oDists As List(Of oDistribution), ByVal varname As String, ByVal axistitle As String, ByVal mc_data(,) As Double, ByVal id As Integer, ByVal format As String)
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If oDists.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If
        If mc_data Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        For Each oDist In oDists
            If oDist.varname = varname AndAlso oDist.id = id Then
                If oDist.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next

        Try
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            counter = 1
            room = 1
            Dim title As String = ""
            cdf_include_input(axistitle, title, 0.0, room)
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = format

            ReDim tempdatain(IterationsCompleted - 1)
            For j As Integer = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_data(id - 1, j)
            Next
            plot_sample_cdf("{0:" & format & "}")

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in graph_component_CDF")
        End Try
    End Sub

    ''' <summary>
    ''' Sorts tempdatain and draws it in the series "Room " &amp; room of Chart2 against i/(n-1);
    ''' Title2 gets the 90th percentile in strFormat.
    ''' </summary>
    Private Sub plot_sample_cdf(ByVal strFormat As String)
        tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
        Chart2.Series("Room " & room).Points.Clear()
        For i As Integer = 0 To IterationsCompleted - 1
            cdftempdata(0, 0, i) = StatsFunctions.Percentile(tempdatain, i / Math.Max(IterationsCompleted - 1, 1))
            Chart2.Series("Room " & room).Points.AddXY(tempdatain(i), i / Math.Max(IterationsCompleted - 1, 1))
        Next
        Chart2.Titles("Title2").Text = "90-percentile for sample = " & String.Format(strFormat, StatsFunctions.Percentile(tempdatain, 0.9))
    End Sub

    ''' <summary>
    ''' Time-series plot in Chart3 of the output named by ytitle (one of the Y-axis titles that
    ''' Update_timeseries reads), one line per iteration, with the room and iteration selectors.
    ''' </summary>
    Private Sub show_timeseries(ByVal ytitle As String, ByVal mc_data As Array)
        NumericUpDown_Bins.Hide()
        Label45.Hide()

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If mc_data Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        Try
            Chart1.Visible = False
            Chart2.Visible = False
            Chart3.Visible = True
            Label4.Visible = False
            Label5.Visible = False
            ToolStrip1.Visible = False
            PageToolStripMenuItem.Visible = True
            PrintPreviewToolStripMenuItem.Visible = True
            PrintToolStripMenuItem.Visible = True
            PercentileUpDown.Visible = False
            Label2.Visible = False
            NumericUpDownCounter.Visible = False
            Label3.Visible = False

            xtitle = " Time (sec)"
            counter = 1
            If OutputInterval > 0 Then counter = Math.Ceiling(SimTime / OutputInterval)

            Chart3.Legends("Legend1").Enabled = False
            Chart3.Dock = DockStyle.Fill
            Chart3.ChartAreas("ChartArea1").BorderWidth = 1
            Chart3.ChartAreas("ChartArea1").BorderDashStyle = ChartDashStyle.Solid
            Chart3.ChartAreas("ChartArea1").AxisY.Title = ytitle
            Chart3.ChartAreas("ChartArea1").AxisY.LabelStyle.Format = "0.0"
            Chart3.ChartAreas("ChartArea1").AxisX.Maximum = Double.NaN
            Chart3.ChartAreas("ChartArea1").AxisY.Maximum = Double.NaN
            Chart3.ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"
            Chart3.ChartAreas("ChartArea1").AxisX.IsMarginVisible = False

            NumericUpDown1.Visible = False
            Label18.Visible = False
            Label19.Visible = True
            NumericUpDownRoom.Minimum = 1
            NumericUpDownRoom.Maximum = Math.Max(1, NumberRooms)
            NumericUpDownRoom.Increment = 1
            NumericUpDownRoom.Value = 1
            NumericUpDownRoom.Show()
            IterationUpDown.Show()
            IterationUpDown.Value = 0
            IterationUpDown.Maximum = NumberIterations
            Label40.Show()

            Update_timeseries(1, 0)
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in show_timeseries")
        End Try
    End Sub

    ''' <summary>
    ''' CDF in Chart2 of the output that xtitle2 names (one of the titles Update_cdf reads) at the
    ''' selected room and time.
    ''' </summary>
    Private Sub show_output_cdf(ByVal xtitle2 As String, ByVal mc_data As Array)
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If mc_data Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            xtitle = xtitle2
            counter = 1
            room = 1
            Dim chartTitle As String = ""
            cdf_include_output(xtitle, chartTitle, 0, 1, 0, counter, room)
            Update_cdf()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in show_output_cdf")
        End Try
    End Sub

    ''' <summary>The name that a time-equivalence row of timeequiv has in the titles.</summary>
    Private Function timeequiv_name(ByVal row As Integer) As String
        Select Case row
            Case 0 : Return " Time Equivalence (VM2) (min)"
            Case 1 : Return " Time Equivalence (NHL ceiling) (min)"
            Case 2 : Return " Time Equivalence (NHL wall) (min)"
            Case Else : Return " Time Equivalence (NHL floor) (min)"
        End Select
    End Function

    ''' <summary>Histogram in Chart1 of one row of timeequiv (0 VM2, 1 ceiling, 2 upper wall, 4 floor).</summary>
    Private Sub timeequiv_histogram(ByVal row As Integer)
        If timeequiv Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            xtitle = timeequiv_name(row)
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(timeequiv(row, i))
            Next
            ' One value per iteration: no room or time to choose.
            show_histogram_input()
            NumericUpDownCounter.Visible = False
            Label3.Visible = False
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in timeequiv_histogram")
        End Try
    End Sub

    ''' <summary>Empirical CDF in Chart2 of one row of timeequiv.</summary>
    Private Sub timeequiv_cdf(ByVal row As Integer)
        If NumberTimeSteps < 1 OrElse timeequiv Is Nothing Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Try
            xtitle = timeequiv_name(row)
            counter = 0
            room = 1
            Dim chartTitle As String = ""
            cdf_include_output(xtitle, chartTitle, 0, 1, 0, counter, room)
            Chart2.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"
            ReDim tempdatain(IterationsCompleted - 1)
            For i As Integer = 0 To IterationsCompleted - 1
                tempdatain(i) = timeequiv(row, i)
            Next
            plot_sample_cdf("{0:f1}")
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in timeequiv_cdf")
        End Try
    End Sub

    ''' <summary>
    ''' Sensitivity plot in Chart1: the Spearman rank correlation of each sampled input (those that
    ''' vary) with the peak of the output named by ytitle in room 1 (the lowest value for layer
    ''' height and visibility), one column per input, named in the legend.
    ''' </summary>
    Private Sub sensitivity_plot(ByVal ytitle As String)
        Dim mc_out(,,) As Double
        Select Case ytitle
            Case "Heat Release Rate (kW)" : mc_out = mc_HRR
            Case "Lower Layer Temperature (C)" : mc_out = mc_LLTemp
            Case "Layer Height (m)" : mc_out = mc_LayerHeight
            Case "FED gases (-)" : mc_out = mc_FEDgas
            Case "FED thermal (-)" : mc_out = mc_FEDheat
            Case "Visibility (m)" : mc_out = mc_visi
            Case Else
                ytitle = "Upper Layer Temperature (C)"
                mc_out = mc_ULTemp
        End Select
        If NumberTimeSteps < 1 OrElse mc_out Is Nothing OrElse IterationsCompleted < 3 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            Dim lowest As Boolean = (ytitle = "Layer Height (m)" Or ytitle = "Visibility (m)")
            Dim n As Integer = IterationsCompleted
            Dim outdata(n - 1) As Double
            For i As Integer = 0 To n - 1
                outdata(i) = mc_out(1, 0, i)
                For k As Integer = 1 To mc_out.GetUpperBound(1)
                    If lowest Then
                        outdata(i) = Math.Min(outdata(i), mc_out(1, k, i))
                    Else
                        outdata(i) = Math.Max(outdata(i), mc_out(1, k, i))
                    End If
                Next
            Next

            Dim peak As String = If(lowest, "lowest ", "peak ")
            If outdata.Min() = outdata.Max() Then
                MsgBox("The " & peak & ytitle & " in room 1 is the same in every iteration.")
                Exit Sub
            End If

            Dim inputs As New List(Of KeyValuePair(Of String, Array)) From {
                New KeyValuePair(Of String, Array)("Interior Temp", mc_InteriorTemp),
                New KeyValuePair(Of String, Array)("Exterior Temp", mc_ExteriorTemp),
                New KeyValuePair(Of String, Array)("Relative Humidity", mc_RelativeHumidity),
                New KeyValuePair(Of String, Array)("FLED", mc_FLED),
                New KeyValuePair(Of String, Array)("Heat of Combustion", mc_HoC_fuel),
                New KeyValuePair(Of String, Array)("Preflashover Soot Yield", mc_presoot),
                New KeyValuePair(Of String, Array)("Preflashover CO Yield", mc_preCO),
                New KeyValuePair(Of String, Array)("Sprinkler Reliability", mc_SprReliability),
                New KeyValuePair(Of String, Array)("Suppression Probability", mc_SprSuppressProb),
                New KeyValuePair(Of String, Array)("Sprinkler Cooling Coefficient", mc_SprCooling),
                New KeyValuePair(Of String, Array)("Smoke Detector Reliability", mc_SDReliability),
                New KeyValuePair(Of String, Array)("Mech. Vent. System Reliability", mc_FanReliability),
                New KeyValuePair(Of String, Array)("Power Law Alpha", mc_AlphaT),
                New KeyValuePair(Of String, Array)("Power Law Peak HRR", mc_PeakHRR),
                New KeyValuePair(Of String, Array)("Sprinkler 1 Activation Temperature", mc_acttemp),
                New KeyValuePair(Of String, Array)("Sprinkler 1 Response Time Index", mc_RTI),
                New KeyValuePair(Of String, Array)("Room 1 Length", mc_room_length),
                New KeyValuePair(Of String, Array)("Room 1 Width", mc_room_width)}

            Chart1.Series.Clear()
            Dim x As Integer = 0
            For Each item In inputs
                If item.Value Is Nothing OrElse item.Value.GetLength(item.Value.Rank - 1) < n Then Continue For
                Dim indata(n - 1) As Double
                For i As Integer = 0 To n - 1
                    indata(i) = If(item.Value.Rank = 1, item.Value.GetValue(i), item.Value.GetValue(0, i))
                Next
                ' A constant input (not sampled) has no rank correlation.
                If indata.Min() = indata.Max() Then Continue For
                x += 1
                Chart1.Series.Add(item.Key)
                Chart1.Series(item.Key).ChartType = SeriesChartType.Column
                Chart1.Series(item.Key).Points.AddXY(x, StatsFunctions.Spearmans(indata, outdata))
            Next
            If x = 0 Then
                MsgBox("No sampled input varies between the iterations.")
                Exit Sub
            End If

            xtitle = " Sensitivity"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = "Sampled input"
            Chart1.ChartAreas("ChartArea1").AxisX.Minimum = 0.5
            Chart1.ChartAreas("ChartArea1").AxisX.Maximum = x + 0.5
            Chart1.ChartAreas("ChartArea1").AxisY.Title = "Spearman rank correlation"
            Chart1.ChartAreas("ChartArea1").AxisY.Minimum = -1
            Chart1.ChartAreas("ChartArea1").AxisY.Maximum = 1
            Chart1.Titles("Title1").Text = "Sensitivity Analysis - correlation with the " & peak & ytitle & ", Room 1: " & n & " iterations"
            Chart1.Legends("Legend1").Enabled = True
            Chart1.Dock = DockStyle.Fill

            CloseGraphsToolStripMenuItem_Click(Me, EventArgs.Empty)
            ToolStrip1.Visible = False
            PageToolStripMenuItem.Visible = True
            PrintPreviewToolStripMenuItem.Visible = True
            PrintToolStripMenuItem.Visible = True
            Label4.Visible = False
            Label5.Visible = False
            Panel1.BringToFront()
            Chart1.Visible = True
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in sensitivity_plot")
        End Try
    End Sub

    ''' <summary>The chart on screen (Chart1, Chart2 or Chart3), or Nothing.</summary>
    Private Function visible_chart() As Chart
        If Chart1.Visible Then Return Chart1
        If Chart2.Visible Then Return Chart2
        If Chart3.Visible Then Return Chart3
        Return Nothing
    End Function

#End Region

#Region "Exports"

    ''' <summary>
    ''' Exports the sprinkler activation times, fastest first, of every completed iteration to an
    ''' Excel file: one row per sprinkler in order of activation, one column per iteration.
    ''' </summary>
    Private Sub ExportDataToExcel_SRT()
        export_response_times(mc_sat, NumSprinklers, "excel_SRT_", "sprinkler")
    End Sub

    ''' <summary>As ExportDataToExcel_SRT, for the smoke detector activation times.</summary>
    Private Sub ExportDataToExcel_SDRT()
        export_response_times(mc_sdat, NumSmokeDetectors, "excel_SDRT_", "smoke detector")
    End Sub

    Private Sub export_response_times(ByVal mc_data(,) As Double, ByVal count As Integer, ByVal tag As String, ByVal component As String)
        Dim objApp As Object = ""
        Dim objBook As Object = ""
        Dim objSheet As Object
        Dim paramName As String

        Chart3.Visible = False
        If mc_data Is Nothing OrElse count < 1 OrElse IterationsCompleted < 1 Then
            MsgBox("No data")
            Exit Sub
        End If

        Try
            paramName = RiskDataDirectory & tag & txtBaseName.Text
            objApp = CreateObject("Excel.Application")
            objBook = objApp.Workbooks.Add
            objSheet = objBook.ActiveSheet
            objSheet.Range("A1").Value = component & " (in order of activation)"
            objSheet.Range("B1").Value = "iterations --->"

            Dim output_results(count, IterationsCompleted) As Object
            For h_iter As Integer = 1 To IterationsCompleted
                output_results(0, h_iter) = h_iter
            Next
            For k As Integer = 1 To Math.Min(count, mc_data.GetLength(0))
                output_results(k, 0) = k
                For h_iter As Integer = 1 To IterationsCompleted
                    output_results(k, h_iter) = mc_data(k - 1, h_iter - 1)
                Next
            Next
            objSheet.Range("A2").Resize(count + 1, IterationsCompleted + 1).Value = output_results

            objBook.SaveAs(paramName)
            objBook.Close(SaveChanges:=False)
            objApp.Quit()
            objApp = Nothing
            objBook = Nothing
            objSheet = Nothing

            MsgBox("File " & paramName & " saved.", MsgBoxStyle.Information)

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical)
            If Not TypeOf objBook Is String Then objBook.Close(SaveChanges:=False)
            If Not TypeOf objApp Is String Then objApp.Quit()
        End Try
    End Sub

#End Region

#Region "Distributions"

    ''' <summary>
    ''' Opens the distribution form for the global variable vartitle: DistType holds its
    ''' distribution ("None" when it is not sampled) while the form is shown.
    ''' </summary>
    Public Sub ShowDistributionForm(ByVal vartitle As String)
        DistType = "None"
        For Each oDist As oDistribution In DistributionClass.GetDistributions()
            If oDist.varname = vartitle Then
                DistType = oDist.distribution
                Exit For
            End If
        Next
        frmDistParam.Text = vartitle
        frmDistParam.ShowDialog(Me)
    End Sub

#End Region

End Class
