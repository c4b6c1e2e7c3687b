' Two menu handlers each draw a cumulative distribution chart on Chart2 for one Monte Carlo input,
' exterior temperature or relative humidity, and set it against the distribution configured for
' that input. Each handler reads the input's record from DistributionClass.GetDistributions. It
' sorts the completed iteration samples into the shared tempdatain array, stores their percentiles
' in cdftempdata and plots them as an empirical curve. It then adds a "theory" curve from the
' matching NMath distribution's inverse CDF and writes a Kolmogorov-Smirnov statistic into a chart
' title. Both handlers use form-level state (IterationsCompleted, NumberRooms, the mc_ sample
' arrays, room, counter, xtitle) and need a simulation run to have produced data.
Imports CenterSpace.NMath.Stats
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    Private Sub ToolStripMenuItem35_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem35.Click
        'Cumulative Distribution plot of exterior temperature
        Dim j, k, m, n As Integer
        Dim x, ftempmin, ftempmax, h As Double
        Dim title As String = ""
        Dim MyKolmogorovSmirnov1 As OneSampleKSTest
        Dim alpha As Double = 0.01
        ' The record index is taken as id - 1, so ids are treated as 1-based positions in the
        ' returned list; if no record has this varname, j stays 0 and the first record is read.
        oDistributions = DistributionClass.GetDistributions()
        For Each oDistribution In oDistributions
            If oDistribution.varname = "Exterior Temperature" Then
                j = oDistribution.id - 1
                If oDistribution.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next
        Dim distribution As String = oDistributions(j).distribution
        Dim variance As Double = oDistributions(j).variance
        Dim mean = oDistributions(j).mean
        Dim ubound = oDistributions(j).ubound
        Dim lbound = oDistributions(j).lbound
        Dim mode = oDistributions(j).mode
        Dim alphadist = oDistributions(j).alpha
        Dim beta = oDistributions(j).beta

        ' A non-positive variance is replaced by 1 so that the normal and log-normal objects built
        ' below get a positive spread.
        If variance <= 0 Then variance = 1
        ' The "None" check is repeated for the record actually read, which matters when the loop
        ' found no match and j fell back to 0.
        If distribution = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        ' NumberTimeSteps below 1 means no run has produced samples, so there is nothing to sort
        ' or plot.
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If
        Try

            ' The room, step and iteration selectors are hidden because this chart covers one
            ' input across all iterations rather than a single room or step.
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Hide()
            Label40.Hide()

            xtitle = " External Temperature (K)"
            counter = 1
            ' Room 1 makes the sample series "Room 1" and, together with counter = 1, lets exactly
            ' one pass of the nested loop below draw the theory curve.
            room = 1 'all rooms plot
            x = 0.0
            ftempmax = 1.0
            ftempmin = 0.0
            cdf_include_input(xtitle, title, ftempmin, room)

            Chart2.Series.Add("theory")
            Chart2.Series("theory").Points.Clear()
            Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            ' Whole-number axis labels are used for kelvin temperatures; the humidity handler uses
            ' two decimals instead.
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0"


            ' All four candidate distributions are built from the same record, whichever one is
            ' selected; the normal receives the variance directly, while the log-normal receives
            ' its square root as the second parameter.
            Dim normalDist As New NormalDistribution(mean, variance)
            Dim unifDist As New UniformDistribution(lbound, ubound)
            Dim triangularDist As New TriangularDistribution(lbound, ubound, mode)
            Dim lognormalDist As New LognormalDistribution(mean, Math.Sqrt(variance))
            ' tempdatain is sized to the completed iterations, so only those entries of
            ' mc_ExteriorTemp are copied and sorted.
            ReDim tempdatain(IterationsCompleted - 1)

            For j = 0 To IterationsCompleted - 1 'sort the data and place into cdftempdata
                tempdatain(j) = mc_ExteriorTemp(j)
            Next
            ' Ascending order lets each sample be paired with its rank fraction below, which draws
            ' the empirical CDF as a rising curve.
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
            For j = 0 To IterationsCompleted - 1
                ' Sorted samples are spread evenly from 0 to 1: with 5 iterations the fractions
                ' are 0, 0.25, 0.5, 0.75 and 1. A single iteration plots at 0.
                cdftempdata(0, 0, j) = StatsFunctions.Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & (room)).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' The 90th percentile of the sorted sample is shown with one decimal in the chart
            ' title.
            title = "90-percentile for sample = " & String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = title

            ' Only n = room - 1 = 0 and m = counter - 1 = 0 pass the test inside, so the 101
            ' values of k are drawn once; if NumberRooms is 0, no theory curve is drawn.
            For n = 0 To NumberRooms - 1
                For m = 0 To counter - 1
                    For k = 0 To 100
                        If room - 1 = n And m = counter - 1 Then
                            Select Case distribution
                                ' With mean 290 and variance 4, the standard deviation is 2, so k
                                ' = 50 maps to 290 and k = 84 to about 292.
                                Case "Normal"
                                    h = normalDist.InverseCDF((k / 100)) ' temperature is mapped to the percentile inversed
                                    ' The inverse normal CDF is infinite at 0 and 1, so only k = 1
                                    ' to 99 is plotted; the inverse log-normal CDF is infinite at 1,
                                    ' so k = 100 is skipped; the other distributions are bounded and
                                    ' plot all 101 points.
                                    If k > 0 And k < 100 Then Chart2.Series("theory").Points.AddXY(h, k / 100)
                                Case "Uniform"
                                    ' The uniform inverse CDF is linear: with lbound 280 and
                                    ' ubound 300, k = 25 gives 280 + 0.25 × 20 = 285, and k = 0
                                    ' and k = 100 give the two bounds.
                                    h = unifDist.InverseCDF((k / 100))
                                    Chart2.Series("theory").Points.AddXY(h, k / 100)
                                Case "Triangular"
                                    ' The triangular inverse CDF stays between lbound and ubound
                                    ' and reaches the mode at the fraction (mode - lbound) /
                                    ' (ubound - lbound).
                                    h = triangularDist.InverseCDF((k / 100))
                                    Chart2.Series("theory").Points.AddXY(h, k / 100)
                                Case "Log Normal"
                                    h = lognormalDist.InverseCDF(k / 100)
                                    If k < 100 Then Chart2.Series("theory").Points.AddXY(h, k / 100)
                            End Select
                        End If
                    Next
                Next
            Next

            ' The sample is tested against the selected distribution only; Alpha sets a 0.01
            ' significance level, but only the statistic, the largest gap between the empirical
            ' and theoretical CDFs, is written to the title.
            Select Case distribution
                Case "Normal"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_ExteriorTemp, normalDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
                Case "Uniform"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_ExteriorTemp, unifDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
                Case "Triangular"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_ExteriorTemp, triangularDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
                Case "Log Normal"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_ExteriorTemp, lognormalDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
            End Select

            ' The legend names the fitted distribution so that the theory curve can be told apart
            ' from the "Room 1" samples.
            Chart2.Series("theory").LegendText = distribution
        Catch ex As Exception
            ' Any exception raised while building distributions, plotting or testing ends the
            ' handler with a message showing its description.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, "Exception in ExteriorTempToolStripMenuItem1_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the temperature handler, applied to the "Relative Humidity" record and
    ''' mc_RelativeHumidity.
    ''' </summary>
    Private Sub ToolStripMenuItem36_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem36.Click
        'Cumulative Distribution plot of relative humidity
        Dim j, k, m, n As Integer
        Dim x, ftempmin, ftempmax, h As Double
        Dim title As String = ""
        Dim MyKolmogorovSmirnov1 As OneSampleKSTest
        Dim alpha As Double = 0.01
        oDistributions = DistributionClass.GetDistributions()
        For Each oDistribution In oDistributions
            If oDistribution.varname = "Relative Humidity" Then
                ' Same 1-based id lookup as for temperature; an unmatched name leaves j at 0.
                j = oDistribution.id - 1
                If oDistribution.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next
        Dim distribution As String = oDistributions(j).distribution
        Dim variance As Double = oDistributions(j).variance
        Dim mean = oDistributions(j).mean
        Dim ubound = oDistributions(j).ubound
        Dim lbound = oDistributions(j).lbound
        Dim mode = oDistributions(j).mode
        Dim alphadist = oDistributions(j).alpha
        Dim beta = oDistributions(j).beta

        ' Keeps the normal and log-normal spreads positive.
        If variance <= 0 Then variance = 1
        If distribution = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        ' No completed time steps means no humidity samples to plot.
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If
        Try

            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Hide()
            Label40.Hide()

            xtitle = " Relative Humidity (-)"
            counter = 1
            room = 1 'all rooms plot
            x = 0.0
            ftempmax = 1.0
            ftempmin = 0.0
            cdf_include_input(xtitle, title, ftempmin, room)

            Chart2.Series.Add("theory")
            Chart2.Series("theory").Points.Clear()
            Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            ' Two-decimal labels are used here because relative humidity is dimensionless.
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.00"


            Dim normalDist As New NormalDistribution(mean, variance)
            Dim unifDist As New UniformDistribution(lbound, ubound)
            Dim triangularDist As New TriangularDistribution(lbound, ubound, mode)
            Dim lognormalDist As New LognormalDistribution(mean, Math.Sqrt(variance))
            ' Only completed iterations are copied, so unfilled slots stay out of the sorted
            ' sample.
            ReDim tempdatain(IterationsCompleted - 1)

            For j = 0 To IterationsCompleted - 1 'sort the data and place into cdftempdata
                tempdatain(j) = mc_RelativeHumidity(j)
            Next
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
            For j = 0 To IterationsCompleted - 1
                ' Same rank fractions as for temperature: with 3 iterations, the samples plot at
                ' 0, 0.5 and 1.
                cdftempdata(0, 0, j) = StatsFunctions.Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & (room)).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' Two decimals match the axis label format set above.
            title = "90-percentile for sample = " & String.Format("{0:f2}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = title
            ' As in the temperature handler, only n = 0 and m = 0 draw, giving one theory curve.
            For n = 0 To NumberRooms - 1
                For m = 0 To counter - 1
                    For k = 0 To 100
                        If room - 1 = n And m = counter - 1 Then
                            Select Case distribution
                                Case "Normal"
                                    h = normalDist.InverseCDF((k / 100)) ' humidity is mapped to the percentile inversed
                                    ' The end points k = 0 and k = 100 are skipped because the
                                    ' inverse normal CDF is infinite there.
                                    If k > 0 And k < 100 Then Chart2.Series("theory").Points.AddXY(h, k / 100)
                                Case "Uniform"
                                    ' With lbound 0.3 and ubound 0.9, k = 50 gives 0.6.
                                    h = unifDist.InverseCDF((k / 100))
                                    Chart2.Series("theory").Points.AddXY(h, k / 100)
                                Case "Triangular"
                                    h = triangularDist.InverseCDF((k / 100))
                                    Chart2.Series("theory").Points.AddXY(h, k / 100)
                                Case "Log Normal"
                                    h = lognormalDist.InverseCDF(k / 100)
                                    ' k = 100 is skipped because the log-normal inverse CDF is
                                    ' infinite at 1.
                                    If k < 100 Then Chart2.Series("theory").Points.AddXY(h, k / 100)
                            End Select
                        End If
                    Next
                Next
            Next
            ' The same Kolmogorov-Smirnov comparison is made at alpha 0.01, and only the statistic
            ' is displayed.
            Select Case distribution
                Case "Normal"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_RelativeHumidity, normalDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
                Case "Uniform"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_RelativeHumidity, unifDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
                Case "Triangular"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_RelativeHumidity, triangularDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
                Case "Log Normal"
                    MyKolmogorovSmirnov1 = New OneSampleKSTest(mc_RelativeHumidity, lognormalDist)
                    MyKolmogorovSmirnov1.Alpha = alpha
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & MyKolmogorovSmirnov1.Statistic
            End Select
            Chart2.Series("theory").LegendText = distribution
        Catch ex As Exception
            ' Failures inside the Try block are reported by description in a message box instead
            ' of propagating.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, "Exception in RelativeHumidityToolStripMenuItem1_Click")
        End Try
    End Sub
End Class
