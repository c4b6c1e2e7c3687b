' Four menu handlers plot the empirical cumulative distribution of one Monte Carlo input sample on
' Chart2: fire load energy density, heat of combustion, sprinkler radial distance or sprinkler
' RTI. Each handler first checks that a simulation has produced time steps and that the input has
' a configured distribution other than "None". It then hides the room and iteration selectors,
' sets the shared xtitle, counter and room fields, and calls cdf_include_input to prepare the
' chart. Next it copies the completed iterations into tempdatain, sorts them, plots each value
' against its plotting position and shows the sample's 90th percentile. The two fuel handlers also
' overlay the configured theoretical CDF as a "theory" series and report a Kolmogorov-Smirnov
' statistic; the sprinkler handlers plot only the sample.
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats
Imports System.Math

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Plots the sampled fire load energy density against the distribution configured for it in the
    ''' input sheet.
    ''' </summary>
    Private Sub ToolStripMenuItem38_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem38.Click

        Dim smoothed_ts As String = ""
        ' Assigned to the KS test's Alpha below, but only the test statistic is displayed.
        Dim alpha As Double = 0.01


        Dim distname As String
        Dim pvariance, pmean, pubound, plbound, pmode, palpha, pbeta As Double
        Dim index As Integer
        ' Reloads the distribution list on every click, so the plot reflects the current input
        ' sheet.
        oDistributions = DistributionClass.GetDistributions()

        '.Mean, .LowerBound, .UpperBound, .Mode, .alpha, .beta
        For Each oDist In oDistributions ' to locate where FLED starts in the input sheet
            ' Matching is by exact variable name; if no entry matches, index stays 0 and the first
            ' entry's parameters are used.
            If oDist.varname = "Fire Load Energy Density" Then
                ' Assumes the ids are 1-based and in the same order as the list, so id - 1 is the
                ' list position.
                index = oDist.id - 1
                If oDist.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                Else
                    Exit For
                End If
            End If
        Next


        ' Copies the parameters of the matched entry into locals; only the ones each distribution
        ' type needs are used further down.
        distname = oDistributions(index).distribution
        pvariance = oDistributions(index).variance
        pmean = oDistributions(index).mean
        pubound = oDistributions(index).ubound
        plbound = oDistributions(index).lbound
        pmode = oDistributions(index).mode
        palpha = oDistributions(index).alpha
        pbeta = oDistributions(index).beta

        ' A non-positive variance would be rejected by the distribution constructors and by Sqrt,
        ' so it is replaced by 1.
        If pvariance <= 0 Then pvariance = 1

        ' Repeats the "None" check for the entry actually selected, which covers the case where no
        ' name matched and index fell back to 0.
        If distname = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If


        ' NumberTimeSteps stays below 1 until a simulation has run, so there are no samples to
        ' plot.
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try

            ' The plot shows a single input sample, so the room and iteration selectors do not
            ' apply and are hidden.
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Hide()
            Label40.Hide()
            xtitle = " FLED (MJ/m2)"
            ' cdf_include_input and the nested loops below read counter and room; with both set to
            ' 1, only the "Room 1" series and one theory pass are used.
            counter = 1
            room = 1
            Dim result As Double = 0.0
            ' Prepares Chart2; the sample loop below writes to the series named "Room " & room,
            ' which must exist after this call.
            cdf_include_input(xtitle, smoothed_ts, result, room)


            Dim t_dist As Double
            Dim irow, icol, ip As Integer
            ' The theoretical curve gets its own series, drawn as a line so it can be compared
            ' with the sample points.
            Chart2.Series.Add("theory")
            Chart2.Series("theory").Points.Clear()
            Chart2.Series("theory").ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
            ' Formats x-axis labels to one decimal place.
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"


            '.Mean, .LowerBound, .UpperBound, .Mode, .alpha, .beta
            Dim normaldist As CenterSpace.NMath.Stats.NormalDistribution = New CenterSpace.NMath.Stats.NormalDistribution(pmean, pvariance)
            ' All four distributions are built whatever distname is, but only the one chosen in
            ' the Select Case blocks is used.
            Dim udist As CenterSpace.NMath.Stats.UniformDistribution = New CenterSpace.NMath.Stats.UniformDistribution(plbound, pubound)
            Dim tridist As CenterSpace.NMath.Stats.TriangularDistribution = New CenterSpace.NMath.Stats.TriangularDistribution(plbound, pubound, pmode)
            ' The normal distribution above receives the variance directly, while the lognormal
            ' receives its square root, the standard deviation.
            Dim logndist As CenterSpace.NMath.Stats.LognormalDistribution = New CenterSpace.NMath.Stats.LognormalDistribution(pmean, Sqrt(pvariance))

            ' Sized to the completed iterations only, so a run stopped early plots just the
            ' samples it produced.
            ReDim tempdatain(IterationsCompleted - 1)


            For index1 As Integer = 0 To IterationsCompleted - 1
                tempdatain(index1) = mc_FLED(index1)
            Next

            ' Ascending order makes the array index the rank, which the plotting position below
            ' relies on.
            tempdatain = CenterSpace.NMath.Stats.StatsFunctions.Sort(tempdatain, CenterSpace.NMath.Stats.SortingType.Ascending)


            ' The plotting position is index2 / (n - 1), so the sorted samples run from 0 to 1
            ' inclusive; with n = 5 the y values are 0, 0.25, 0.5, 0.75 and 1. With a single
            ' completed iteration the sample sits at 0.
            For index2 As Integer = 0 To IterationsCompleted - 1
                ' Also stores the sample percentile at each plotting position in cdftempdata, slot
                ' (0, 0), for later use beyond this chart.
                cdftempdata(0, 0, index2) = CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, index2 / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & CStr(room)).Points.AddXY(tempdatain(index2), index2 / Math.Max(IterationsCompleted - 1, 1))
            Next

            ' Formatted with one decimal, matching the axis label format.
            Dim perc90 As String = String.Format("{0:f1}", CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & perc90

            ' With room and counter both 1, only irow = 0 and icol = 0 pass the test, so the 101
            ' probabilities 0, 0.01, …, 1 are evaluated once.
            For irow = 0 To NumberRooms - 1
                For icol = 0 To counter - 1
                    For ip = 0 To 100
                        If room - 1 = irow And icol = counter - 1 Then
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may cause loss of significance.
                            Select Case distname
                                Case "Normal"
                                    ' For the normal, the inverse CDF at 0 and 1 is infinite, so
                                    ' only ip from 1 to 99 is plotted; ip = 50 gives pmean.
                                    t_dist = normaldist.InverseCDF(ip / 100)
                                    If ip > 0 And ip < 100 Then Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                                Case "Uniform"
                                    t_dist = udist.InverseCDF(ip / 100)
                                    ' For the uniform, both ends are finite: ip = 0 gives plbound
                                    ' and ip = 100 gives pubound.
                                    Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                                Case "Triangular"
                                    t_dist = tridist.InverseCDF(ip / 100)
                                    ' The triangular curve also has finite ends and runs from
                                    ' plbound to pubound, with its bend at pmode.
                                    Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                                Case "Log Normal"
                                    t_dist = logndist.InverseCDF(ip / 100)
                                    ' For the lognormal, the inverse CDF at 0 is finite but at 1
                                    ' it is infinite, so only ip = 100 is skipped.
                                    If ip < 100 Then Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                            End Select
#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may cause loss of significance.
                        End If
                    Next
                Next
            Next

            ' The test uses the whole mc_FLED array rather than the sorted copy; the statistic is
            ' the largest gap between the sample's empirical CDF and the theoretical CDF.
            Select Case distname
                Case "Normal"
                    Dim ks As New OneSampleKSTest(mc_FLED, normaldist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                Case "Uniform"
                    Dim ks As New OneSampleKSTest(mc_FLED, udist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                Case "Triangular"
                    Dim ks As New OneSampleKSTest(mc_FLED, tridist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                Case "Log Normal"
                    Dim ks As New OneSampleKSTest(mc_FLED, logndist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
            End Select

            ' Labels the theoretical curve in the legend with the distribution type.
            Chart2.Series("theory").LegendText = distname
        Catch ex As Exception
            ' Any exception during charting or statistics is shown as a message, and the chart is
            ' left as far as it got.
            MsgBox(Err.Description, , "Exception in FireLoadEnergyDensityToolStripMenuItem1_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Same procedure as the fire load handler, applied to the sampled heat of combustion of the
    ''' fuel and its configured distribution.
    ''' </summary>
    Private Sub ToolStripMenuItem40_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem40.Click
        Dim smoothed_ts As String = ""
        Dim alpha As Double = 0.01

        Dim distname As String
        Dim pvariance, pmean, pubound, plbound, pmode, palpha, pbeta As Double
        Dim index As Integer
        oDistributions = DistributionClass.GetDistributions()

        '.Mean, .LowerBound, .UpperBound, .Mode, .alpha, .beta
        For Each oDist In oDistributions
            ' Falls back to index 0 in the same way when no entry has this name.
            If oDist.varname = "Heat of Combustion PFO" Then
                index = oDist.id - 1
                If oDist.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                Else
                    Exit For
                End If
            End If
        Next

        distname = oDistributions(index).distribution
        pvariance = oDistributions(index).variance
        pmean = oDistributions(index).mean
        pubound = oDistributions(index).ubound
        plbound = oDistributions(index).lbound
        pmode = oDistributions(index).mode
        palpha = oDistributions(index).alpha
        pbeta = oDistributions(index).beta

        ' Floors the variance at 1 for the same reason as in the fire load handler.
        If pvariance <= 0 Then pvariance = 1

        If distname = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If Convert.ToDouble(pvariance) <= 0 Then
            MsgBox("Check distributions have variances > 0. ", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try

            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Hide()
            Label40.Hide()
            xtitle = " Heat of Combustion (kJ/g)"
            counter = 1
            room = 1
            Dim result As Double = 0.0
            ' Prepares Chart2 and its "Room 1" series for the sorted samples, using the heat of
            ' combustion axis title.
            cdf_include_input(xtitle, smoothed_ts, result, room)


            Dim t_dist As Double
            Dim irow, icol, ip As Integer
            Chart2.Series.Add("theory")
            Chart2.Series("theory").Points.Clear()
            Chart2.Series("theory").ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"


            '.Mean, .LowerBound, .UpperBound, .Mode, .alpha, .beta
            Dim normaldist As CenterSpace.NMath.Stats.NormalDistribution = New CenterSpace.NMath.Stats.NormalDistribution(pmean, pvariance)
            Dim udist As CenterSpace.NMath.Stats.UniformDistribution = New CenterSpace.NMath.Stats.UniformDistribution(plbound, pubound)
            Dim tridist As CenterSpace.NMath.Stats.TriangularDistribution = New CenterSpace.NMath.Stats.TriangularDistribution(plbound, pubound, pmode)
            Dim logndist As CenterSpace.NMath.Stats.LognormalDistribution = New CenterSpace.NMath.Stats.LognormalDistribution(pmean, Sqrt(pvariance))

            ReDim tempdatain(IterationsCompleted - 1)


            For index1 As Integer = 0 To IterationsCompleted - 1
                ' Takes the heat of combustion sample of each completed iteration.
                tempdatain(index1) = mc_HoC_fuel(index1)
            Next

            tempdatain = CenterSpace.NMath.Stats.StatsFunctions.Sort(tempdatain, CenterSpace.NMath.Stats.SortingType.Ascending)


            For index2 As Integer = 0 To IterationsCompleted - 1
                cdftempdata(0, 0, index2) = CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, index2 / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & CStr(room)).Points.AddXY(tempdatain(index2), index2 / Math.Max(IterationsCompleted - 1, 1))
            Next

            Dim perc90 As String = String.Format("{0:f1}", CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & perc90

            For irow = 0 To NumberRooms - 1
                For icol = 0 To counter - 1
                    For ip = 0 To 100
                        If room - 1 = irow And icol = counter - 1 Then
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may cause loss of significance.
                            Select Case distname
                                Case "Normal"
                                    t_dist = normaldist.InverseCDF(ip / 100)
                                    ' Skips the infinite endpoints of the normal inverse CDF, as
                                    ' in the fire load handler.
                                    If ip > 0 And ip < 100 Then Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                                Case "Uniform"
                                    t_dist = udist.InverseCDF(ip / 100)
                                    Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                                Case "Triangular"
                                    t_dist = tridist.InverseCDF(ip / 100)
                                    Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                                Case "Log Normal"
                                    t_dist = logndist.InverseCDF(ip / 100)
                                    If ip < 100 Then Chart2.Series("theory").Points.AddXY(t_dist, ip / 100)
                            End Select
#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may cause loss of significance.
                        End If
                    Next
                Next
            Next

            Select Case distname
                Case "Normal"
                    ' The KS statistic compares the full mc_HoC_fuel array with the configured
                    ' distribution.
                    Dim ks As New OneSampleKSTest(mc_HoC_fuel, normaldist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                Case "Uniform"
                    Dim ks As New OneSampleKSTest(mc_HoC_fuel, udist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                Case "Triangular"
                    Dim ks As New OneSampleKSTest(mc_HoC_fuel, tridist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                Case "Log Normal"
                    Dim ks As New OneSampleKSTest(mc_HoC_fuel, logndist)
                    ks.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
            End Select

            Chart2.Series("theory").LegendText = distname

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in HeatofCombustionToolStripMenuItem1_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Plots the empirical CDF of the sampled radial distance for the first sprinkler only (j = 0);
    ''' no theoretical curve or KS test is drawn.
    ''' </summary>
    Private Sub ToolStripMenuItem42_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem42.Click
        Dim smoothed_ts As String = ""
        Dim alpha As Double = 0.01
        Dim j As Integer = 0

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Sprinkler inputs come from their own distribution list rather than the input sheet
        ' distributions.
        oDistributions = SprinklerDB.GetSprDistributions()

        ' An empty list means no sprinkler distributions are defined, so there is nothing to
        ' compare or label.
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If


        ' Only stops the handler when the "sprr" entry exists and is "None"; if no entry has that
        ' name, the sample is still plotted.
        For Each oDist In oDistributions
            If oDist.varname = "sprr" Then
                If oDist.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                Else
                    Exit For
                End If
            End If
        Next

        Try

            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False
            ' j + 1 turns the 0-based sprinkler index into the 1-based number shown, so the title
            ' reads "Sprinkler 1".
            xtitle = " Radial Distance (m) - Sprinkler " & CStr(j + 1)
            counter = 1
            room = 1
            Dim result As Double = 0.0
            cdf_include_input(xtitle, smoothed_ts, result, room)


            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"

            ReDim tempdatain(IterationsCompleted - 1)


            For index1 As Integer = 0 To IterationsCompleted - 1
                ' Reads row j of the sample array, one row per sprinkler, for each completed
                ' iteration.
                tempdatain(index1) = mc_RadialDist(j, index1)
            Next

            tempdatain = CenterSpace.NMath.Stats.StatsFunctions.Sort(tempdatain, CenterSpace.NMath.Stats.SortingType.Ascending)


            For index2 As Integer = 0 To IterationsCompleted - 1
                cdftempdata(0, 0, index2) = CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, index2 / Math.Max(IterationsCompleted - 1, 1))
                ' Each point pairs a sorted sample with its plotting position, from 0 for the
                ' smallest to 1 for the largest.
                Chart2.Series("Room " & CStr(room)).Points.AddXY(tempdatain(index2), index2 / Math.Max(IterationsCompleted - 1, 1))
            Next

            Dim perc90 As String = String.Format("{0:f1}", CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & perc90

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem42_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Same plot as the radial distance handler, applied to the sampled RTI of the first sprinkler.
    ''' </summary>
    Private Sub ToolStripMenuItem43_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem43.Click
        Dim smoothed_ts As String = ""
        Dim alpha As Double = 0.01
        Dim j As Integer = 0

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        oDistributions = SprinklerDB.GetSprDistributions()

        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If


        For Each oDist In oDistributions
            ' Uses the "rti" entry of the sprinkler distributions; a missing entry does not stop
            ' the plot.
            If oDist.varname = "rti" Then
                If oDist.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                Else
                    Exit For
                End If
            End If
        Next

        Try

            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False
            xtitle = " RTI - Sprinkler " & CStr(j + 1)
            counter = 1
            room = 1
            Dim result As Double = 0.0
            cdf_include_input(xtitle, smoothed_ts, result, room)


            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"

            ReDim tempdatain(IterationsCompleted - 1)


            For index1 As Integer = 0 To IterationsCompleted - 1
                ' Reads the RTI samples of sprinkler j for each completed iteration.
                tempdatain(index1) = mc_RTI(j, index1)
            Next

            tempdatain = CenterSpace.NMath.Stats.StatsFunctions.Sort(tempdatain, CenterSpace.NMath.Stats.SortingType.Ascending)


            For index2 As Integer = 0 To IterationsCompleted - 1
                cdftempdata(0, 0, index2) = CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, index2 / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & CStr(room)).Points.AddXY(tempdatain(index2), index2 / Math.Max(IterationsCompleted - 1, 1))
            Next

            Dim perc90 As String = String.Format("{0:f1}", CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, 0.9))
            ' Only the sample's 90th percentile is reported; the sprinkler handlers add no theory
            ' series or KS title.
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & perc90


        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem43_Click")
        End Try

    End Sub

End Class
