' Event handlers on the input form that turn per-iteration result arrays held in shared fields
' into charts: sprinkler activation times, heat release rates, radial distances, response time
' indices and soot yields. Frequency plots copy an array into a shared buffer, fill a single
' series on Chart1, and then hand off to show_histogram_input or show_histogram_output. Cumulative
' plots switch to Chart2, sort one sample per case, and plot each value against its rank fraction.
' The time-series plot switches to Chart3 and draws one line per completed iteration. The handlers
' pass state through form-level fields such as xtitle, counter, room, tempdatain and
' IterationsCompleted, so each call depends on what earlier ones left there; the bin-count control
' relies on xtitle to find and re-click the menu item that drew the current plot.
Imports System.Windows.Forms.DataVisualization.Charting
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Matrix
Imports System.ComponentModel
Imports BRISK.inputs.clsEventData
Imports BRISK.GLOBAL_Renamed
Imports CenterSpace.NMath.Stats
Imports System.Math
Imports BRISK.clsCConsistancyCheck

Partial Public Class frmInputs
    Inherits Form


    ''' <summary>
    ''' While the pointer rests on the stop button, whatever cursor the form was showing is replaced
    ''' by the standard arrow.
    ''' </summary>
    Private Sub ToolStripButton1_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopToolStripButton1.MouseHover
        Me.Cursor = System.Windows.Forms.Cursors.Arrow 'reset cursor
    End Sub
    ''' <summary>
    ''' Frequency plot of the sampled radial distances. A flat copy goes into tempdatain for the
    ''' histogram routine, while the chart series takes row 0 of mc_RadialDist, one point per
    ''' completed iteration.
    ''' </summary>
    Private Sub RadialDistanceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chartTitle As String = ""
        Dim alen, i As Integer
        Try
            ' The buffer length comes from the first dimension alone, e.g. a 2×50 array gives a
            ' two-element buffer.
            alen = mc_RadialDist.GetLength(0)
            ReDim tempdatain(alen - 1)
            ' The 2-D source is read in row-major order, so this takes its first alen
            ' elements as a flat run.
            For i = 0 To alen - 1
                tempdatain(i) = mc_RadialDist(i \ mc_RadialDist.GetLength(1), i Mod mc_RadialDist.GetLength(1))
            Next i

            xtitle = " Radial Distance (m)"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            ' chartTitle is never assigned, so this frequency plot is shown without a title.
            Chart1.Titles("Title1").Text = chartTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' Points come from row 0 only, indexed by iteration, so mc_RadialDist needs at least
            ' IterationsCompleted columns; otherwise the index throws and the catch below shows a
            ' message.
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_RadialDist(0, i))
            Next i

            show_histogram_input()

        Catch ex As Exception
            ' Err.Description reports the same exception that ex holds; the chart is left in
            ' whatever state it reached before the throw.
            MsgBox(Err.Description, , "Exception in RadialDistanceToolStripMenuItem")
        End Try

    End Sub

    ''' <summary>
    ''' Frequency plot of sprinkler activation times for the first site; it does nothing when mc_sat
    ''' has not been allocated.
    ''' </summary>
    Private Sub SprinklerActivationTimeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If mc_sat Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Dim chartTitle As String
        ' site is 1-based, so row site - 1 of mc_sat is the one read below.
        Dim site As Integer = 1
        Dim asize, i As Integer

        Try
            ' Total element count across both dimensions. Array.Copy reads a multidimensional
            ' array as one flat row-major run, so tempdata_SPR must hold at least this many
            ' elements.
            asize = mc_sat.GetLength(0) * mc_sat.GetLength(1)
            Array.Copy(mc_sat, tempdata_SPR, asize)
            xtitle = " Sprinkler Activation Time (sec)"

            chartTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"

            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = chartTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_sat(site - 1, i))
            Next i

            ' The interval selector is bounded below by OutputInterval before the histogram is
            ' drawn, and is then hidden along with its label.
            NumericUpDown1.Minimum = OutputInterval

            show_histogram_output()


            NumericUpDown1.Visible = False
            Label18.Visible = False
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in SprinklerActivationTimeToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' Cumulative distribution of first-site sprinkler activation times on Chart2. Values from
    ''' every completed iteration are sorted and each is plotted against its rank fraction, giving
    ''' an empirical CDF; the same fractions are passed to Percentile to fill cdftempdata.
    ''' </summary>
    Private Sub SprinklerActivationTimToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem60.Click
        Dim i, j As Integer
        Dim chartTitle As String = "", asize, xsize As Double
        Dim Istart, Iend As Double, hack As Integer
        Dim site As Integer = 1

        ' NumberTimeSteps below 1 is taken to mean that no simulation results exist yet.
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Try
            Chart1.Visible = False
            Chart2.Visible = True
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            xtitle = " Sprinkler Activation Time (sec)"
            ' counter and room are shared form fields; they are set here so that
            ' cdf_include_output prepares Chart2 with them.
            counter = 0 'time
            room = 1 'room
            Istart = 0
            Iend = 1
            xsize = 0
            cdf_include_output(xtitle, chartTitle, Istart, Iend, xsize, counter, room)
            xsize = asize
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0"
            hack = fireroom
            j = 0
            ReDim tempdatain(IterationsCompleted - 1)
            For i = 0 To IterationsCompleted - 1
                tempdatain(i) = mc_sat(site - 1, i)
            Next
            ' Sorting must come before both the Percentile calls and the plotted pairs, since the
            ' x values are read by rank.
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending) 'ascending order
            Chart2.Series("Room " & room).Points.Clear()
            For i = 0 To IterationsCompleted - 1
                ' i / Math.Max(n - 1, 1) maps ranks onto 0..1. With 5 iterations the fractions are
                ' 0, 0.25, 0.5, 0.75 and 1; with a single iteration the Max keeps the divisor at
                ' 1, so the lone point sits at 0 instead of causing a division by zero.
                cdftempdata(0, 0, i) = StatsFunctions.Percentile(tempdatain, i / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(i), i / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' The 90th percentile of the sorted sample is formatted to one decimal place, e.g.
            ' 123.456 shows as 123.5.
            Dim z As String = " " & String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample =" & z
            Chart2.Titles("Title3").Text = String.Empty
            NumericUpDown1.Visible = False
            Label18.Visible = False
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in VisibilityToolStripMenuItem1_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The time series is redrawn only while Chart3 is shown, so moving the iteration selector on
    ''' other plots has no effect.
    ''' </summary>
    Private Sub IterationUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IterationUpDown.ValueChanged
        'necessary -- sub with Handles or AddHandle keyword -- cannot be shared
        If Chart3.Visible Then Update_timeseries(1, 0)
    End Sub
    ''' <summary>
    ''' Time-series plot of heat release rate on Chart3. Each completed iteration gets one FastLine
    ''' series, with a point for every output interval from time zero to the end of the simulation,
    ''' read from room 1 of mc_HRR. It also sets up the room and iteration selectors that
    ''' Update_timeseries reads.
    ''' </summary>
    Private Sub HeatReleaseRateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem68.Click
        Dim chartTitle As String = ""
        Dim j As Integer
        Dim i, steps As Integer 'indexes
        Dim xsize, Istart As Double
        Dim y() As Double = Nothing

        NumericUpDown_Bins.Hide()
        Label45.Hide()

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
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

            xtitle = " Time (sec)"
            counter = 1
            j = 1 'xvariable counter -- sim time
            ' xsize and Istart act as a scale and an offset on each value; with 1.0 and 0.0 the
            ' stored rates are plotted unchanged.
            xsize = 1.0
            Istart = 0.0
            steps = 4
            chartTitle = "Output Data - Time-series Plot: " & IterationsCompleted & " iterations"

            Chart3.Legends("Legend1").Enabled = False
            Chart3.Dock = DockStyle.Fill 'report
            Chart3.ChartAreas("ChartArea1").BorderWidth = 1
            Chart3.ChartAreas("ChartArea1").BorderDashStyle = ChartDashStyle.Solid 'report
            Chart3.ChartAreas("ChartArea1").AxisY.Title = "Heat Release Rate (kW)"
            Chart3.ChartAreas("ChartArea1").AxisY.LabelStyle.Format = "0.0"
            ' NaN maxima return both axes to automatic scaling, so limits left over from an
            ' earlier plot do not clip this one.
            Chart3.ChartAreas("ChartArea1").AxisX.Maximum = Double.NaN
            Chart3.ChartAreas("ChartArea1").AxisY.Maximum = Double.NaN
            Chart3.ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"
            Chart3.ChartAreas("ChartArea1").AxisX.IsMarginVisible = False
            Chart3.Titles("Title1").Text = chartTitle

            ' counter becomes the number of output intervals covering SimTime, rounded up. For
            ' example, SimTime 605 with OutputInterval 10 gives 61, so the loop below draws points
            ' 0 through 61 at times 0 to 610. Without a positive interval, counter stays at 1.
            If IsNumeric(OutputInterval) And (OutputInterval > 0) Then
                counter = Ceiling(SimTime / OutputInterval)
            End If
            NumericUpDown1.Visible = False
            Label18.Visible = False

            Label19.Visible = True 'to control number of rooms
            NumericUpDownRoom.Minimum = 1
            NumericUpDownRoom.Maximum = NumberRooms
            NumericUpDownRoom.Increment = 1
            NumericUpDownRoom.Value = 1
            NumericUpDownRoom.Show()

            ' Setting Value to 0 raises ValueChanged if the value was not already 0, and because
            ' Chart3 is already visible, that calls Update_timeseries.
            IterationUpDown.Show()
            IterationUpDown.Value = 0
            IterationUpDown.Maximum = NumberIterations
            Label40.Show()

            ' y needs counter + 1 entries to cover indexes 0..counter; one extra entry is
            ' allocated.
            ReDim y(counter + 1)
            Chart3.Series.Clear()

            j = 1
            For S = 1 To IterationsCompleted 'for all iterations

                ' Series are named by the 1-based iteration number, which is why the point loop
                ' reads iteration S - 1.
                Chart3.Series.Add(S)
                Chart3.Series(CStr(S)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine 'FastLine
                For i = 0 To counter
                    ' The first index is the room (1 here), the second is the output step, and the
                    ' third is the zero-based iteration.
                    y(i) = mc_HRR(1, i, S - 1) * xsize + Istart '1-indexed


                    ' x is the elapsed time of output step i, e.g. step 3 at a 10-second interval
                    ' plots at 30 s.
                    Chart3.Series(CStr(S)).Points.AddXY((i * OutputInterval), y(i))
                Next

            Next
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in HeatReleaseRateToolStripMenuItem1_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Frequency plot of heat release rate at a single room and time step across all completed
    ''' iterations. room is forced to 1, but counter is not set here, so the time step is whatever
    ''' an earlier handler left in the shared field.
    ''' </summary>
    Private Sub RateOfHeatReleaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chartTitle As String, asize As Integer
        Dim i As Integer

        If mc_HRR Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        room = 1

        Try
            ' asize is the full element count of the 3-D array. Array.Copy reads the array flat in
            ' row-major order, so tempdata must hold at least that many elements.
            asize = mc_HRR.GetLength(0) * mc_HRR.GetLength(1) * mc_HRR.GetLength(2)
            Array.Copy(mc_HRR, tempdata, asize)
            xtitle = " Heat Release Rate (kw)"
            chartTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = chartTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_HRR(room, counter, i))
            Next i
            NumericUpDown1.Minimum = OutputInterval


            show_histogram_output()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in RateOfHeatReleaseToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' Cumulative distribution of heat release rate on Chart2. It passes over every room and every
    ''' time step from 1 to counter, building a sorted sample and an empirical CDF for each, and
    ''' finally calls Update_cdf to draw the case chosen by the selectors.
    ''' </summary>
    Private Sub HeatReleaseRateToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem59.Click
        Dim chartTitle As String = ""
        Dim i, j, hack As Integer
        Dim xsize, Istart, Iend As Double

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            Chart1.Visible = False
            Chart2.Visible = True
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            ' Unlike the sprinkler CDF, this plot keeps the interval selector and its label
            ' visible so that a time step can be picked.
            NumericUpDown1.Visible = True
            Label18.Visible = True
            xtitle = " Heat Release Rate (kW)"
            counter = 1
            room = 1
            Istart = 0
            Iend = 1
            xsize = 0 'heat release rate values
            cdf_include_output(xtitle, chartTitle, Istart, Iend, xsize, counter, room)
            xsize = 1
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0"
            ' Each pass clears and refills the same "Room 1" series; Update_cdf below then draws
            ' the room and time that the selectors name.
            ReDim tempdatain(IterationsCompleted - 1)
            For hack = 1 To NumberRooms
                For j = 1 To counter
                    For i = 0 To IterationsCompleted - 1
                        tempdatain(i) = mc_HRR(hack, j, i)
                    Next
                    tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending) 'ascending order
                    Chart2.Series("Room " & room).Points.Clear()
                    For i = 0 To IterationsCompleted - 1
                        cdftempdata(0, 0, i) = StatsFunctions.Percentile(tempdatain, i / Math.Max(IterationsCompleted - 1, 1))
                        Chart2.Series("Room " & room).Points.AddXY(tempdatain(i), i / Math.Max(IterationsCompleted - 1, 1))
                    Next
                Next
            Next
            ' After the loops, tempdatain holds the last room and time step processed, so this
            ' 90-percentile title describes that case.
            Dim z As String = " " & String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample =" & z
            Chart2.Titles("Title3").Text = String.Empty
            Update_cdf()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in HeatReleaseRateToolStripMenuItem1_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Frequency plot of sampled response time indices, built the same way as the radial distance
    ''' plot: a flat copy sized by the first dimension feeds the histogram routine, and row 0 feeds
    ''' the chart series.
    ''' </summary>
    Private Sub ResponseTimeIndexToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chartTitle As String = ""
        Dim alen, i As Integer
        Try
            alen = mc_RTI.GetLength(0)
            ReDim tempdatain(alen - 1)
            For i = 0 To alen - 1
                tempdatain(i) = mc_RTI(i \ mc_RTI.GetLength(1), i Mod mc_RTI.GetLength(1))
            Next i

            xtitle = " Response Time Index"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = chartTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_RTI(0, i))
            Next i

            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ResponseTimeIndexToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Changing the bin count redraws the current plot. xtitle still holds the axis title set by
    ''' the last plotting handler, and the matching menu item is clicked again so that its handler
    ''' rebuilds the chart with the new setting. Titles must match these strings exactly, including
    ''' any leading space; a title with no match leaves the chart as it is.
    ''' </summary>
    Private Sub NumericUpDown_Bins_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown_Bins.ValueChanged
        Select Case xtitle
            Case " Interior Ambient Temperature (K)"
                ToolStripMenuItem5.PerformClick()
            Case " Exterior Ambient Temperature (K)"
                ToolStripMenuItem6.PerformClick()
            Case "Ambient Relative Humidity"
                ToolStripMenuItem7.PerformClick()
            Case " Fire Load Energy Density (MJ/m2)"
                ToolStripMenuItem9.PerformClick()
            Case " Fuel Heat of Combustion (MJ/kg)"
                ToolStripMenuItem11.PerformClick()
            Case " Radial Distance (m)"
                RadialDistanceToolStripMenuItem.PerformClick()
            Case " Response Time Index"
                ToolStripMenuItem14.PerformClick()
            Case " C-Factor"
                ToolStripMenuItem15.PerformClick()
            Case " Activation Temperature (C)"
                ToolStripMenuItem16.PerformClick()
            Case " Distance Below Ceiling (m)"
                ToolStripMenuItem17.PerformClick()
            Case " Water Spray Density (mm/min)"
                ToolStripMenuItem18.PerformClick()
            ' This title has no action, so its plot is not redrawn when the bin count changes.
            Case " Heat of Combustion (kJ/g)"
            Case " Upper Layer Temperature (C)"
                ToolStripMenuItem24.PerformClick()
            Case " Lower Layer Temperature (C)"
                ToolStripMenuItem25.PerformClick()
            Case " Layer Height (m)"
                ToolStripMenuItem26.PerformClick()
            Case " FED gases"
                ToolStripMenuItem27.PerformClick()
            Case " FED thermal"
                ToolStripMenuItem28.PerformClick()
            Case " Visibility (m)"
                ToolStripMenuItem29.PerformClick()
            Case " Heat Release Rate (kw)"
                ToolStripMenuItem30.PerformClick()
            Case " Sprinkler Activation Time (sec) for first operating sprinkler"
                ToolStripMenuItem31.PerformClick()
            Case " Preflashover Soot Yield (g/g)"
                ToolStripMenuItem21.PerformClick()
            Case " Preflashover CO Yield (g/g)"
                ToolStripMenuItem22.PerformClick()
            Case " Fan Flow Rate (m3/s)"
                FlowRateToolStripMenuItem.PerformClick()
            Case " Fan Start Time (s)"
                StartTimeToolStripMenuItem.PerformClick()
            Case " Fan Max Pressure Diff (Pa)"
                PressureLimitToolStripMenuItem.PerformClick()
            Case "Mechanical Ventilation System Reliability (-)"
                SystemReliabilityToolStripMenuItem.PerformClick()
            Case " Fan Reliability (-)"
                FanReliabilityToolStripMenuItem1.PerformClick()
            Case " Room length (m)"
                LengthToolStripMenuItem.PerformClick()
            Case " Room width (m)"
                WidthToolStripMenuItem.PerformClick()
            Case " Time Equivalence (VM2) (min)"
                TimeEquivVM2ToolStripMenuItem.PerformClick()
            Case " Time Equivalence (NHL ceiling) (min)"
                TimeEquivNHLCeilingToolStripMenuItem.PerformClick()
            Case " Time Equivalence (NHL wall) (min)"
                TimeEquivNHLWallToolStripMenuItem1.PerformClick()
            Case " Time Equivalence (NHL floor) (min)"
                TimeEquivNHLFloorToolStripMenuItem1.PerformClick()
            ' Some entries differ only in wording or spacing from earlier ones and click the same
            ' item, so either form of the title triggers that redraw.
            Case "Soot Preflashover Yield (g/g)"
                ToolStripMenuItem21.PerformClick()
            Case "CO Preflashover Yield (g/g)"
                ToolStripMenuItem22.PerformClick()
            Case "Sprinkler Reliability (-)"
                ReliabilityToolStripMenuItem.PerformClick()
            Case "Sprinkler Suppression Probability (g/g)"
                SuppressionProbabilityToolStripMenuItem1.PerformClick()
            Case "Sprinkler Cooling Coefficient (-)"
                SprinklerCoolingCoefficientToolStripMenuItem.PerformClick()
            Case "Fire Growth Alpha Coefficient (kW/s2)"
                PowerLawDesignFireAlphaToolStripMenuItem.PerformClick()
            Case "Power Law Design Fire - Peak HRR (kW)"
                PowerLawDesignFirePeakHRRToolStripMenuItem.PerformClick()
            Case "Smoke Detector Reliability (-)"
                ReliabilityToolStripMenuItem2.PerformClick()
            Case " Radial Distance (m) - Smoke Detector 1"
                RadialDistanceToolStripMenuItem1.PerformClick()
            Case " Distance Below Ceiling (m) - Smoke Detector 1"
                DistanceBelowCeilingToolStripMenuItem.PerformClick()
            Case " Optical Density Required for Alarm (1/m)"
                OpticakDensityForAlarmToolStripMenuItem.PerformClick()
            Case " Characteristic Length (m)"
                CharacteristicLengthToolStripMenuItem.PerformClick()
            Case "Actual Fire Load Energy Density (MJ/m2)"
                FLEDactualToolStripMenuItem.PerformClick()
            Case " Vent open time (sec)"
                OpeningTimeToolStripMenuItem.PerformClick()
            Case " Vent open duration (sec)"
                OpeningDurationToolStripMenuItem.PerformClick()
        End Select

    End Sub

    ''' <summary>
    ''' Frequency plot of sampled preflashover soot yields. It first looks up the matching
    ''' distribution record so that its distribution name can go in the title, and it stops early
    ''' when that distribution is "None".
    ''' </summary>
    Private Sub PreflashoverSootYieldToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chartTitle As String
        Dim i, site, hack As Integer
        Dim id2print As Integer = Nothing
        Dim dist2print As String = ""

        oDistributions = DistributionClass.GetDistributions
        ' Only the first record whose varname matches is used; if none matches, dist2print stays
        ' empty and the plot is still drawn.
        For Each Distribution In oDistributions
            If Distribution.varname = "Soot Preflashover Yield" Then
                id2print = Distribution.id
                dist2print = Distribution.distribution

                If Distribution.distribution = "None" Then
                    MsgBox("No data distribution", , Nothing)
                    Exit Sub
                End If
                Exit For
            End If
        Next

        Try
            ' mc_presoot is one-dimensional, so its first dimension is its whole length and the
            ' copy takes every sample.
            hack = mc_presoot.GetLength(0)
            ReDim tempdatain(hack - 1)
            Array.Copy(mc_presoot, tempdatain, hack)
            xtitle = " Preflashover Soot Yield (g/g)"
            chartTitle = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & dist2print & " distribution"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = chartTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            Chart1.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.00"
            For i = 0 To IterationsCompleted - 1
                ' Visual Basic names are case-insensitive, so mc_Presoot is the same array as
                ' mc_presoot above.
                Chart1.Series("Series1").Points.AddY(mc_Presoot(i))
            Next

            show_histogram_input()

            Chart1.Show()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in PreflashoverSootYieldToolStripMenuItem")
        End Try
    End Sub

End Class
