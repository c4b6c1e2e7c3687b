' Draws input-data plots for the sampled Monte Carlo inputs on the form's two charts. Two handlers
' build a cumulative plot on Chart2, one for relative humidity and one for fire load energy
' density. Each reads that variable's distribution from DistributionClass.GetDistributions, sorts
' the samples into an empirical CDF, overlays 101 points of the theoretical inverse CDF, and
' writes a 90th percentile and a Kolmogorov-Smirnov statistic into chart titles. Two other
' handlers fill Chart1 with raw samples of fire load energy density or fuel heat of combustion and
' then call show_histogram_input. All four reuse the form-level tempdatain buffer and xtitle, and
' the CDF handlers set counter and room before calling cdf_include_input.
Option Explicit On

Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Plots the empirical CDF of the sampled relative humidity against the CDF of its chosen
    ''' distribution on Chart2. The distribution parameters come from the entry whose varname
    ''' matches; the samples come from mc_RelativeHumidity, limited to IterationsCompleted values.
    ''' </summary>
    Private Sub RelativeHumidityToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mean As Single, std As Single, max As Single, min As Single, mode As Single
        Dim dist As String = ""
        Dim var As Double = 0
        Dim varname As String = "Relative Humidity"
        ' An empty list leaves nothing to compare against, so the handler returns without a
        ' message.
        Dim colDist As List(Of oDistribution) = DistributionClass.GetDistributions()

        If colDist.Count = 0 Then Exit Sub

        ' The loop does not stop at the first match, so if several entries share the name, the
        ' last one's parameters are used. A matching entry marked "None" ends the handler at once.
        For Each item As oDistribution In colDist
            If item.varname = varname Then
                dist = item.distribution
                var = item.variance
                mode = item.mode
                mean = item.mean
                max = item.ubound
                min = item.lbound
                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        Dim units As String = ""
        ' A non-positive variance is replaced by 1 before it reaches the normal and log-normal
        ' constructors. With variance 0, for example, both curves are still drawn, with a spread
        ' of 1.
        If var <= 0 Then var = 1

        Dim significance As Double = 0.01

        If dist = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        ' NumberTimeSteps below 1 is taken to mean no simulation has run yet, so there are no
        ' samples to plot.
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try

            ' The up-down controls and their labels select time step, room and iteration for other
            ' plots. This input plot has one fixed room and no time axis, so they are hidden.
            Me.NumericUpDown1.Visible = False
            Me.Label18.Visible = False
            Me.NumericUpDownRoom.Visible = False
            Me.Label19.Visible = False
            Me.IterationUpDown.Hide()
            Me.Label40.Hide()

            xtitle = " Relative Humidity (-)"
            ' counter = 1 and room = 1 make the nested theory loop below act exactly once, and
            ' they pick the "Room 1" series for the sample points.
            counter = 1
            room = 1
            Dim time As Double = 0
            Dim counterbox As Double = 1
            Dim Temp_MinMax As Double = 0
            ' This runs before any points are added. The sample points below go to the series
            ' "Room 1", which this handler never adds itself, so that series must already be in
            ' Chart2 by this point.
            cdf_include_input(xtitle, units, Temp_MinMax, room)
            Me.Chart2.Series.Add("theory")                       'Add Series for Theory
            Me.Chart2.Series("theory").Points.Clear()
            Me.Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine

            Me.Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.00"

            Dim theory_x As Double
            Dim p As Integer

            ' All four distributions are built whatever dist names, and only the matching one is
            ' used. Normal and log-normal take mean and var, uniform takes lbound and ubound, and
            ' triangular also takes the mode.
            Dim Normal_dist = New CenterSpace.NMath.Stats.NormalDistribution(mean, var)
            Dim Uniform_dist = New CenterSpace.NMath.Stats.UniformDistribution(min, max)
            Dim Triangular_dist = New CenterSpace.NMath.Stats.TriangularDistribution(min, max, mode)
            Dim LogNormal_dist = New CenterSpace.NMath.Stats.LogNormalDistribution(mean, var)


            ' Only the first IterationsCompleted samples are copied, so a partly finished run
            ' plots just its completed iterations.
            ReDim tempdatain(IterationsCompleted - 1)
            For p = 0 To IterationsCompleted - 1
                tempdatain(p) = mc_RelativeHumidity(p)
            Next

            tempdatain = StatsFunctions.Sort(tempdatain)
            For p = 0 To IterationsCompleted - 1
                ' p / (N - 1) spreads the sorted samples from probability 0 to 1. For N = 5 this
                ' gives 0, 0.25, 0.5, 0.75, 1. With N = 1 the single sample sits at 0.
                cdftempdata(0, 0, p) = StatsFunctions.Percentile(tempdatain, p / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(p), p / Math.Max(IterationsCompleted - 1, 1))

            Next

            ' The title shows the sample's 90th percentile to two decimals, matching the "0.00"
            ' axis label format.
            Dim Prob_Percentile As String = String.Format("{0:f2}", StatsFunctions.Percentile(tempdatain, 0.9))
            Me.Chart2.Titles("Title2").Text = "90-percentile for sample = " & Prob_Percentile

            Dim n As Integer
            For n = 0 To NumberRooms - 1
                For m = 0 To counter - 1
                    ' The outer two loops only repeat the check. Just the pass with n = room - 1
                    ' and m = counter - 1 adds points, giving 101 probabilities j/100 from 0 to 1.
                    ' VB's / is floating-point division, so j = 1 gives 0.01. For a uniform
                    ' distribution from 0.2 to 0.8, j = 50 gives InverseCDF(0.5) = 0.5.
                    For j = 0 To 100
                        If room - 1 = n And m = counter - 1 Then
                            If dist <> "Normal" Then
                                If dist = "Uniform" Then
                                    theory_x = Uniform_dist.InverseCDF((j) / 100)
                                    Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                ElseIf dist = "Triangular" Then
                                    theory_x = Triangular_dist.InverseCDF((j) / 100)
                                    Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                ElseIf dist = "Log Normal" Then
                                    theory_x = LogNormal_dist.InverseCDF((j) / 100)
                                    ' The log-normal inverse CDF has no finite value at
                                    ' probability 1, so j = 100 is skipped.
                                    If j < 100 Then Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                End If
                            Else
                                theory_x = Normal_dist.InverseCDF((j) / 100)
                                ' The normal inverse CDF is unbounded at both ends, so only j = 1
                                ' to 99 are plotted.
                                If j > 0 And j < 100 Then
                                    Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The KS statistic does not depend on sample order, so the source array is tested
            ' directly. If dist matches none of the four names, no test runs and Title3 stays as
            ' it was. Alpha is set to 0.01, but only the statistic is shown.
            Dim KSTest As OneSampleKSTest
            If dist <> "Normal" Then
                If dist = "Uniform" Then
                    KSTest = New OneSampleKSTest(mc_RelativeHumidity, Uniform_dist)
                    KSTest.Alpha = significance
                    Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
                ElseIf dist = "Triangular" Then
                    KSTest = New OneSampleKSTest(mc_RelativeHumidity, Triangular_dist)
                    KSTest.Alpha = significance
                    Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
                ElseIf dist = "Log Normal" Then
                    KSTest = New OneSampleKSTest(mc_RelativeHumidity, LogNormal_dist)
                    KSTest.Alpha = significance
                    Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
                End If
            Else
                KSTest = New OneSampleKSTest(mc_RelativeHumidity, Normal_dist)
                KSTest.Alpha = significance
                Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
            End If
            ' The legend names the theoretical curve after the distribution string, for example
            ' "Triangular".
            Me.Chart2.Series("theory").LegendText = dist

        Catch ex As Exception
            ' Err.Description gives the text of the exception that was caught.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in RelativeHumidityToolStripMenuItem1_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the fire load energy density samples as a frequency plot on Chart1. Unlike the CDF
    ''' handlers, it does not check NumberTimeSteps before plotting.
    ''' </summary>
    Private Sub FLEDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dist As String = ""
        Dim varname As String = "Fire Load Energy Density"
        Dim colDist As List(Of oDistribution) = DistributionClass.GetDistributions()

        If colDist.Count = 0 Then Exit Sub

        For Each item As oDistribution In colDist
            If item.varname = varname Then
                ' If no entry matches, dist stays empty and the title reads "... iterations
                ' distribution".
                dist = item.distribution

                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        Try
            Dim tempLength As Integer
            ' UBound + 1 is the full length of mc_FLED, so tempdatain gets every element, not just
            ' the completed iterations.
            tempLength = UBound(mc_FLED) + 1
            ReDim tempdatain(tempLength - 1)
            Array.Copy(mc_FLED, tempdatain, tempLength)

            xtitle = " Fire Load Energy Density (MJ/m2)"
            Dim titletext As String = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & dist & " distribution"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Me.Chart1.Titles("Title1").Text = titletext

            ' Clearing and re-adding "Series1" drops points left by any earlier plot, so repeated
            ' clicks do not pile up data.
            Me.Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            Dim p As Integer
            ' Only the first IterationsCompleted samples become chart points, one Y value per
            ' iteration with the X position left to the chart.
            For p = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_FLED(p))
            Next

            ' This runs after Chart1's series and titles are set, so the histogram step sees the
            ' current variable's data and labels.
            Call show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in FLEDToolStripMenuItem")
        End Try
    End Sub
    ''' <summary>
    ''' Shows the fuel heat of combustion samples, from mc_HoC_fuel and the "Heat of Combustion PFO"
    ''' entry, as a frequency plot on Chart1, the same way the fire load handler does.
    ''' </summary>
    Private Sub HeatOfCombustionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dist As String = ""
        Dim varname As String = "Heat of Combustion PFO"
        Dim colDist As List(Of oDistribution) = DistributionClass.GetDistributions()

        If colDist.Count = 0 Then Exit Sub

        For Each item As oDistribution In colDist
            If item.varname = varname Then
                dist = item.distribution

                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        If dist = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        Try
            Dim tempLength As Integer
            ' As with the fire load plot, the whole array is copied, while the chart below gets
            ' only IterationsCompleted points.
            tempLength = UBound(mc_HoC_fuel) + 1
            ReDim tempdatain(tempLength - 1)
            Array.Copy(mc_HoC_fuel, tempdatain, tempLength)

            xtitle = " Fuel Heat of Combustion (MJ/kg)"
            Dim titletext As String = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & dist & " distribution"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Me.Chart1.Titles("Title1").Text = titletext

            Me.Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            Dim p As Integer
            For p = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_HoC_fuel(p))
            Next

            Call show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in HeatofCombustionToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Plots the empirical CDF of the sampled fire load energy density against its distribution on
    ''' Chart2. The steps match the relative humidity handler, with one decimal place in labels and
    ''' the percentile because the values are larger.
    ''' </summary>
    Private Sub FireLoadEnergyDensityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mean As Single, std As Single, max As Single, min As Single, mode As Single
        Dim dist As String = ""
        Dim var As Double = 0
        Dim varname As String = "Fire Load Energy Density"
        Dim colDist As List(Of oDistribution) = DistributionClass.GetDistributions()

        If colDist.Count = 0 Then Exit Sub

        For Each item As oDistribution In colDist
            If item.varname = varname Then
                dist = item.distribution
                var = item.variance
                mode = item.mode
                mean = item.mean
                max = item.ubound
                min = item.lbound
                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        Dim units As String = ""
        ' A non-positive variance becomes 1 so that the normal and log-normal curves can still be
        ' built.
        If var <= 0 Then var = 1

        Dim significance As Double = 0.01

        If dist = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try

            Me.NumericUpDown1.Visible = False
            Me.Label18.Visible = False
            Me.NumericUpDownRoom.Visible = False
            Me.Label19.Visible = False
            Me.IterationUpDown.Hide()
            Me.Label40.Hide()

            xtitle = " FLED (MJ/m2)"
            counter = 1
            room = 1
            Dim time As Double = 0
            ' time is 0 here because this input has no time dimension. The humidity handler passes
            ' an equivalent zero variable.
            Call cdf_include_input(xtitle, units, time, room)

            Me.Chart2.Series.Add("theory")                       'Add Series for Theory
            Me.Chart2.Series("theory").Points.Clear()
            Me.Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine

            Me.Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"

            Dim theory_x As Double
            Dim p As Integer

            Dim Normal_dist = New CenterSpace.NMath.Stats.NormalDistribution(mean, var)
            Dim Uniform_dist = New CenterSpace.NMath.Stats.UniformDistribution(min, max)
            Dim Triangular_dist = New CenterSpace.NMath.Stats.TriangularDistribution(min, max, mode)
            Dim LogNormal_dist = New CenterSpace.NMath.Stats.LogNormalDistribution(mean, var)

            ' Only completed iterations are copied, and then sorted, so that index p is the p-th
            ' smallest fire load.
            ReDim tempdatain(IterationsCompleted - 1)
            For p = 0 To IterationsCompleted - 1
                tempdatain(p) = mc_FLED(p)
            Next

            tempdatain = StatsFunctions.Sort(tempdatain)
            For p = 0 To IterationsCompleted - 1
                ' Same spacing as the humidity plot. The smallest sample sits at 0 and the largest
                ' at 1, and one iteration sits at 0.
                cdftempdata(0, 0, p) = StatsFunctions.Percentile(tempdatain, p / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(p), p / Math.Max(IterationsCompleted - 1, 1))
            Next

            ' The 90th percentile is formatted with one decimal place to match the "0.0" axis
            ' format.
            Dim Prob_Percentile As String = String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            Me.Chart2.Titles("Title2").Text = "90-percentile for sample = " & Prob_Percentile

            Dim n As Integer
            For n = 0 To NumberRooms - 1
                For m = 0 To counter - 1
                    ' As in the humidity plot, this adds one pass of 101 points at probabilities
                    ' j/100. The unbounded ends are dropped: j = 100 for log-normal, and both j =
                    ' 0 and j = 100 for normal.
                    For j = 0 To 100
                        If room - 1 = n And m = counter - 1 Then
                            If dist <> "Normal" Then
                                If dist = "Uniform" Then
                                    theory_x = Uniform_dist.InverseCDF((j) / 100)
                                    Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                ElseIf dist = "Triangular" Then
                                    theory_x = Triangular_dist.InverseCDF((j) / 100)
                                    Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                ElseIf dist = "Log Normal" Then
                                    theory_x = LogNormal_dist.InverseCDF((j) / 100)
                                    If j < 100 Then Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                End If
                            Else
                                theory_x = Normal_dist.InverseCDF((j) / 100)
                                If j > 0 And j < 100 Then
                                    Me.Chart2.Series("theory").Points.AddXY(theory_x, (j) / 100)
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The statistic compares all of mc_FLED with the chosen distribution. A dist string
            ' outside the four names skips the test.
            Dim KSTest As OneSampleKSTest
            If dist <> "Normal" Then
                If dist = "Uniform" Then
                    KSTest = New OneSampleKSTest(mc_FLED, Uniform_dist)
                    KSTest.Alpha = significance
                    Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
                ElseIf dist = "Triangular" Then
                    KSTest = New OneSampleKSTest(mc_FLED, Triangular_dist)
                    KSTest.Alpha = significance
                    Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
                ElseIf dist = "Log Normal" Then
                    KSTest = New OneSampleKSTest(mc_FLED, LogNormal_dist)
                    KSTest.Alpha = significance
                    Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
                End If
            Else
                KSTest = New OneSampleKSTest(mc_FLED, Normal_dist)
                KSTest.Alpha = significance
                Me.Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & KSTest.Statistic
            End If
            Me.Chart2.Series("theory").LegendText = dist

        Catch ex As Exception
            ' The caption names the menu item so the message shows which plot failed.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in FireLoadEnergyDensityToolStripMenuItem1_Click")
        End Try
    End Sub

End Class
