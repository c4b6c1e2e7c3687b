' Draws result charts for the sampled iterations: histograms of inputs or outputs, a box plot of
' interior temperature in frmPlot, a cumulative distribution of one output, and time-series lines.
' The output views share form fields with the mc_ result arrays, which are indexed by room, output
' step and iteration. Those shared fields are counter, OutputInterval, SimTime,
' IterationsCompleted and xtitle. show_histogram_output sets the ranges of the room and time
' selectors, and Update_cdf and Update_timeseries read the room selector to choose what to plot.
' Each update clears its chart's series before refilling it.
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Switches the panel to a single histogram of an output variable and sizes the room and time
    ''' selectors from the run settings. counter falls back to 1 when OutputInterval is not
    ''' positive. Otherwise it is the number of output steps: SimTime 610 and OutputInterval 30 give
    ''' Ceiling(20.33) = 21, so the time selector tops out at 630 s in 30 s steps.
    ''' </summary>
    Private Sub show_histogram_output()
        Try
            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            NumericUpDown1.Visible = False
            ' Label18 and Label19 are hidden here but shown again further down, so they end up
            ' visible beside the time and room selectors.
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            Label3.Visible = True
            NumericUpDownCounter.Visible = True

            NumericUpDown_Bins.Show()
            Label45.Show()

            IterationUpDown.Hide()
            Label40.Hide()
            Panel1.BringToFront()
            counter = 1

            ToolStrip1.Visible = False
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                counter = Math.Ceiling(SimTime / OutputInterval)
            End If
            NumericUpDown1.Maximum = counter * OutputInterval
            NumericUpDown1.Increment = OutputInterval
            NumericUpDown1.Show()
            Label18.Visible = True
            Label19.Visible = True
            ' Rooms count from 1; Update_cdf and Update_timeseries also force a zero room
            ' selection up to 1.
            NumericUpDownRoom.Minimum = 1
            NumericUpDownRoom.Maximum = NumberRooms
            NumericUpDownRoom.Increment = 1
            NumericUpDownRoom.Value = 1
            NumericUpDownRoom.Show()

            IterationUpDown.Hide()
            Label40.Visible = False
            ' Label3 and NumericUpDownCounter were shown near the top of this method; these lines
            ' leave them hidden for the output histogram.
            Label3.Visible = False
            NumericUpDownCounter.Visible = False

            Chart1.Legends("Legend1").Enabled = False
            Chart1.Dock = DockStyle.Fill
            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False

            PageToolStripMenuItem.Visible = True
            PrintPreviewToolStripMenuItem.Visible = True
            PrintToolStripMenuItem.Visible = True
            Chart1.Top = 20

            ' The helper bins the points of Series1 into the Histogram series of Chart1. The width
            ' stays NaN unless overridden below, and the bin count then comes from the bins
            ' selector.
            Dim hch As New Branzfire.System.Windows.Forms.DataVisualization.Charting.Utilities.HistogramChartHelper
            hch.ShowPercentOnSecondaryYAxis = False
            hch.SegmentIntervalWidth = Double.NaN
            hch.SegmentIntervalNumber = Convert.ToInt32(NumericUpDown_Bins.Value)

            ' Sprinkler counts are whole numbers, so width 1 with NumSprinklers + 1 intervals
            ' gives one bin per possible count from 0 to NumSprinklers; 4 sprinklers give 5 bins.
            ' The match is on the exact title string, leading space included.
            If xtitle = " No. Sprinklers Operated" Then
                hch.SegmentIntervalWidth = 1.0
                hch.SegmentIntervalNumber = NumSprinklers + 1
            Else
                hch.SegmentIntervalWidth = Double.NaN
                hch.SegmentIntervalNumber = Convert.ToInt32(NumericUpDown_Bins.Value)

            End If
            ' Series1 must already hold the values to bin; CreateHistogram reads it and fills the
            ' Histogram series.
            hch.CreateHistogram(Chart1, "Series1", "Histogram")
            Chart1.Show()
            ' Redrawn at the room and time the selectors show.
            Update_Histogram()

        Catch ex As Exception
            ' Any error is only reported in a message box, and the chart is left as far as the
            ' steps got.
            MsgBox(Err.Description, , "Exception in HistogramToolStripMenuItem1")
        End Try

    End Sub


    ''' <summary>
    ''' Shows a histogram of the sampled input values already in Series1 of Chart1, hiding the room
    ''' and time selectors, which this view does not use.
    ''' </summary>
    Private Sub show_histogram_input()
        'Show histogram of randomly sampled input variable data based on distribution functions,
        'including fixed input variables

        Chart1.Visible = True
        Chart2.Visible = False
        Chart3.Visible = False
        Label4.Visible = False
        Label5.Visible = False
        NumericUpDown1.Visible = False
        NumericUpDownRoom.Visible = False
        Label19.Visible = False
        Label18.Visible = False

        NumericUpDown_Bins.Show()
        Label45.Show()

        IterationUpDown.Hide()
        Label40.Hide()
        Panel1.BringToFront()
        Chart1.Legends("Legend1").Enabled = False
        Chart1.Dock = DockStyle.Fill
        Label4.Visible = False
        Label5.Visible = False
        Chart1.Visible = True
        ToolStrip1.Visible = False
        PageToolStripMenuItem.Visible = True
        PrintPreviewToolStripMenuItem.Visible = True
        PrintToolStripMenuItem.Visible = True

        Dim hch As New Branzfire.System.Windows.Forms.DataVisualization.Charting.Utilities.HistogramChartHelper
        hch.ShowPercentOnSecondaryYAxis = False
        hch.SegmentIntervalWidth = Double.NaN
        ' The Decimal bin count is converted implicitly here. Unlike the output histogram there is
        ' no whole-number case and no redraw afterwards, and exceptions are not caught in this
        ' method.
        hch.SegmentIntervalNumber = NumericUpDown_Bins.Value
        hch.CreateHistogram(Chart1, "Series1", "Histogram")
        Chart1.Show()

    End Sub


    ''' <summary>
    ''' Shows the interior temperature samples as a box plot in frmPlot. The distribution list only
    ''' names the distribution in the title: an empty list exits silently, a distribution of None
    ''' stops with a message, and a missing entry leaves mc_data empty so the title just ends in
    ''' "distribution".
    ''' </summary>
    Private Sub InteriorTemperatureToolStripMenuItem_Click(sender As Object, e As EventArgs)
        'Box plot of interior building temperature with 5th, 25th, 50th, 75th and 95th percentiles
        Dim mc_name As String = "Interior Temperature"
        Dim mc_data As String = ""

        Dim DistributionList As List(Of oDistribution)
        'Check that distribution is defined
        DistributionList = DistributionClass.GetDistributions
        If DistributionList.Count = 0 Then
            Exit Sub
        End If

        'Find distribution for this variable
        For Each oD As oDistribution In DistributionList
            If oD.varname = mc_name Then
                mc_data = oD.distribution
                If mc_data = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next
        Try
            ' The samples in mc_InteriorTemp must already exist; without them only a message is
            ' shown.
            If mc_InteriorTemp Is Nothing Then
                MsgBox("No data")
                Exit Sub
            End If
            Dim graphtitle As String
            graphtitle = "Input Data - Box Plot: " & txtNumberIterations.Text & " iterations " & mc_data & " distribution"

            frmPlot.Chart1.Series.Clear()
            frmPlot.Chart1.Series.Add("Series1")
            frmPlot.Chart1.Series.Add("BoxPlotSeries")
            ' Series1 carries the raw samples but is hidden; the box plot series draws statistics
            ' computed from it.
            frmPlot.Chart1.Series("Series1").Points.DataBindY(mc_InteriorTemp)
            frmPlot.Chart1.Series("Series1").Enabled = False
            frmPlot.Chart1.Series("BoxPlotSeries").ChartType = DataVisualization.Charting.SeriesChartType.BoxPlot
            ' The custom property named BoxPlotSeries links the box plot to the data series by
            ' name, so Series1 must keep that name.
            frmPlot.Chart1.Series("BoxPlotSeries")("BoxPlotSeries") = "Series1"
            ' Whiskers at the 5th percentile reach from the 5th to the 95th.
            frmPlot.Chart1.Series("BoxPlotSeries")("BoxPlotWhiskerPercentile") = "5"
            ' The box spans the 25th to 75th percentiles.
            frmPlot.Chart1.Series("BoxPlotSeries")("BoxPlotPercentile") = "25"
            frmPlot.Chart1.Series("BoxPlotSeries")("BoxPlotShowAverage") = "false"
            frmPlot.Chart1.Series("BoxPlotSeries")("BoxPlotShowMedian") = "true"
            frmPlot.Chart1.Series("BoxPlotSeries")("BoxPlotShowUnusualValues") = "true"

            ' With the minimum fixed at 270 K, samples below 270 fall outside the plotted range.
            frmPlot.Chart1.ChartAreas("ChartArea1").AxisY.Minimum = 270
            frmPlot.Chart1.ChartAreas("ChartArea1").AxisY.Title = "Interior Temperature (K)"
            frmPlot.Chart1.Legends("Legend1").Enabled = False
            frmPlot.Chart1.Titles("Title1").Text = graphtitle

            frmPlot.Chart1.Visible = True
            Label4.Visible = False
            Label5.Visible = False
            frmPlot.Show()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in InteriorTemperatureToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Fills Chart2 with the cumulative distribution of one output across all completed iterations
    ''' and titles it with the 90th percentile. xtitle picks the variable, and each case also fixes
    ''' the decimal places shown.
    ''' </summary>
    Private Sub Update_cdf()
        'The population CDF is built from the simulation data for the room defined by NumericUpDownRoom and time defined by NumericUpDown1
        Dim roomnum As Integer
        Dim strFormat As String
        Dim average As String
        strFormat = ""
        Try
            roomnum = Convert.ToInt32(NumericUpDownRoom.Value)
            ' A zero room selection is corrected to 1, both locally and in the selector.
            If roomnum = 0 Then
                roomnum = 1
                NumericUpDownRoom.Value = 1
            End If
            If OutputInterval > 0 Then
                ' The time selector holds seconds, so dividing by the interval gives the output
                ' step, rounded to a whole step; 90 s at 30 s intervals is step 3. A non-positive
                ' interval exits without touching the chart.
                counter = Convert.ToInt32(NumericUpDown1.Value / OutputInterval)
            Else
                Exit Sub
            End If
            Chart2.Series.Clear()
            Chart2.Series.Add("Room " & roomnum)
            ' Sprinkler activation time is one value per iteration, so its axis title omits room
            ' and time.
            If xtitle = " Sprinkler Activation Time (sec)" Then
                Chart2.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Else
                Chart2.ChartAreas("ChartArea1").AxisX.Title = "Room " & roomnum & xtitle & " at " & counter * OutputInterval & " sec"
            End If

            ' copy the appropriate variable into the data series
            Chart2.Series("Room " & roomnum).ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            Chart2.Legends("Legend1").Enabled = False
            Chart2.Dock = DockStyle.Fill
            Chart2.Series("Room " & roomnum).Points.Clear()
            ' tempdatain holds one value per completed iteration; with zero iterations it is empty
            ' and no points are added.
            ReDim tempdatain(IterationsCompleted - 1)
            For i As Integer = 0 To IterationsCompleted - 1
                Select Case xtitle
                    Case " Upper Layer Temperature (C)"
                        tempdatain(i) = mc_ULTemp(roomnum, counter, i)
                        If i = 0 Then
                            ' The format is fixed from the first sample only. If xtitle matches no
                            ' case it stays empty, and the percentile title then shows no number.
                            strFormat = "{0:f1}"
                        End If

                    Case " Heat Release Rate (kW)"
                        tempdatain(i) = mc_HRR(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f0}"
                        End If

                    Case " Lower Layer Temperature (C)"
                        tempdatain(i) = mc_LLTemp(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f1}"
                        End If
                    Case " Layer Height (m)"
                        tempdatain(i) = mc_LayerHeight(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f2}"
                        End If
                    Case " FED Gases"
                        tempdatain(i) = mc_FEDgas(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f3}"
                        End If
                    Case " FED Heat"
                        tempdatain(i) = mc_FEDheat(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f3}"
                        End If
                    Case " Visibility (m)"
                        tempdatain(i) = mc_visi(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f1}"
                        End If
                    Case " Sprinkler Activation Time (sec)"
                        ' mc_sat is read with first index 0 whatever room and time are selected,
                        ' so this case ignores both selectors.
                        tempdatain(i) = mc_sat(0, i)
                        If i = 0 Then
                            strFormat = "{0:f0}"
                        End If
                    Case " No. Sprinklers Activated"
                        tempdatain(i) = mc_sprnum(roomnum, counter, i)
                        If i = 0 Then
                            strFormat = "{0:f0}"
                        End If
                End Select
            Next i

            ' Sorting ascending lets sample i be plotted at cumulative fraction i / (n - 1). With
            ' 5 iterations the fractions are 0, 0.25, 0.5, 0.75 and 1. A single iteration plots
            ' at 0.
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
            For i As Integer = 0 To IterationsCompleted - 1
                ' cdftempdata(0, 0, i) gets the percentile at the same cumulative fraction as the
                ' plotted point.
                cdftempdata(0, 0, i) = StatsFunctions.Percentile(tempdatain, i / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & roomnum).Points.AddXY(tempdatain(i), i / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' Despite its name, average holds the 90th percentile, formatted with the decimal
            ' places chosen above.
            average = String.Format(strFormat, StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile = " & average
            Chart2.Titles("Title3").Text = String.Empty
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in Update_cdf")
        End Try
    End Sub

    ''' <summary>
    ''' Draws Chart3 time-series lines of one output for the selected room, one line per completed
    ''' iteration or just the chosen one. Each value is plotted as value * DataMultiplier +
    ''' DataShift, so 20 with multiplier 2 and shift 5 plots 45. The Y-axis title of Chart3 picks
    ''' the variable and must be set before the call.
    ''' </summary>
    Private Sub Update_timeseries(ByVal DataMultiplier As Double, ByVal DataShift As Double)
        Dim roomnum As Integer
        Dim iterationnum As Integer
        Dim titletext As String
        ' Sized below once counter is recomputed, since the loops index up to it.
        Dim tempdataout() As Double

        Try
            roomnum = Convert.ToInt32(NumericUpDownRoom.Value)
            If roomnum = 0 Then
                roomnum = 1
                NumericUpDownRoom.Value = 1
            End If
            If OutputInterval > 0 Then
                If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                    ' counter comes from SimTime, not the time selector, so each line spans the
                    ' whole run; SimTime 600 and interval 30 give counter 20 and 21 points from 0
                    ' to 600 s.
                    counter = Math.Ceiling(SimTime / OutputInterval)
                End If
            Else
                Exit Sub
            End If
            ' Indices 0 to counter + 1 are allocated; the loops below use 0 to counter.
            ReDim tempdataout(counter + 1)
            Chart3.Series.Clear()
            Panel1.BringToFront() 'Needed for Time-series plots

            titletext = "Output Data - Time-series Plot: " & "Room " & NumericUpDownRoom.Value & ". " & IterationsCompleted & " iterations"

            Chart3.Titles("Title1").Text = titletext
            ' An iteration selector of 0 means all iterations, each drawn as its own FastLine
            ' series.
            If IterationUpDown.Value = 0 Then
                For iterationnum = 0 To IterationsCompleted - 1
                    ' The Integer index becomes the series name, so later lookups use CStr of the
                    ' same index.
                    Chart3.Series.Add(iterationnum)
                    Chart3.Series(CStr(iterationnum)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine
                    ' copy the appropriate variable into the data series
                    For j As Integer = 0 To counter
                        ' The Y-axis title must exactly match one of these strings. Otherwise
                        ' tempdataout keeps its initial zeros and a flat line at zero is drawn.
                        Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
                            Case "Upper Layer Temperature (C)"
                                tempdataout(j) = mc_ULTemp(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "Heat Release Rate (kW)"
                                tempdataout(j) = mc_HRR(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "Lower Layer Temperature (C)"
                                tempdataout(j) = mc_LLTemp(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "Layer Height (m)"
                                tempdataout(j) = mc_LayerHeight(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "FED gases (-)"
                                tempdataout(j) = mc_FEDgas(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "FED thermal (-)"
                                tempdataout(j) = mc_FEDheat(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "Visibility (m)"
                                tempdataout(j) = mc_visi(roomnum, j, iterationnum) * DataMultiplier + DataShift
                            Case "No. Sprinklers Activated"
                                tempdataout(j) = mc_sprnum(roomnum, j, iterationnum) * DataMultiplier + DataShift
                        End Select
                        ' X is elapsed time in seconds, the step number times the output interval.
                        Chart3.Series(CStr(iterationnum)).Points.AddXY(j * OutputInterval, tempdataout(j))
                    Next j
                Next iterationnum
            Else
                ' The selector counts iterations from 1 while the arrays count from 0. A choice
                ' beyond IterationsCompleted draws nothing, and the chart stays empty because its
                ' series were already cleared.
                iterationnum = IterationUpDown.Value - 1
                If iterationnum < IterationsCompleted Then
                    Chart3.Series.Add(iterationnum)
                    Chart3.Series(CStr(iterationnum)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine
                    ' copy the appropriate variable into the data series
                    For i As Integer = 0 To counter
                        Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
                            Case "Upper Layer Temperature (C)"
                                tempdataout(i) = mc_ULTemp(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "Heat Release Rate (kW)"
                                tempdataout(i) = mc_HRR(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "Lower Layer Temperature (C)"
                                tempdataout(i) = mc_LLTemp(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "Layer Height (m)"
                                tempdataout(i) = mc_LayerHeight(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "FED gases (-)"
                                tempdataout(i) = mc_FEDgas(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "FED thermal (-)"
                                tempdataout(i) = mc_FEDheat(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "Visibility (m)"
                                tempdataout(i) = mc_visi(roomnum, i, iterationnum) * DataMultiplier + DataShift
                            Case "No. Sprinklers Activated"
                                tempdataout(i) = mc_sprnum(roomnum, i, iterationnum) * DataMultiplier + DataShift
                        End Select
                        Chart3.Series(CStr(iterationnum)).Points.AddXY(i * OutputInterval, tempdataout(i))
                    Next i
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in Update_timeseries")
        End Try

    End Sub

End Class
