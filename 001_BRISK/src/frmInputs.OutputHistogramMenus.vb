' Offers one menu handler for each stored Monte Carlo output (layer height, FED gases, FED heat,
' visibility, heat release rate, sprinkler activation time) and a handler for the
' interior-temperature input. Each output handler copies its result array into a shared buffer,
' fills Chart1 with one value per completed iteration and passes control to show_histogram_output,
' or to show_histogram_input for sprinklers. The temperature handler draws the sorted sample's
' empirical CDF on Chart2 and overlays the CDF of its configured distribution. Next to the chart
' it shows the Kolmogorov-Smirnov statistic. The handlers share the form fields room, counter,
' xtitle, tempdata, IterationsCompleted and OutputInterval.
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.io
Imports System.Data.Common
Imports VB = Microsoft.VisualBasic
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Matrix
Imports CenterSpace.NMath.Stats
Imports System.Data.SqlClient
Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Chart1 with the layer height of every completed iteration for one room/time slice. It
    ''' returns early when no results are stored.
    ''' </summary>
    Private Sub ToolStripMenuItem26_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem26.Click
        'Output Data - Chart1 for layer height
        'Output upper layer heights at some end time 

        If mc_LayerHeight Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        ' The first index is pinned to 1 here, so the points added below always come from that
        ' room and not from the room selector.
        room = 1

        Dim title As String
        Dim totval As Integer

        Try
            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            NumericUpDown1.Visible = True
            Label18.Visible = True

            ' Length is the total element count over all dimensions, so the whole 3-D array is
            ' copied flat into tempdata. A tempdata of different rank or smaller size throws, and
            ' the Catch below reports it.
            totval = mc_LayerHeight.Length
            System.Array.Copy(mc_LayerHeight, tempdata, totval)
            xtitle = " Layer Height (m)"
            title = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle

            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' With IterationsCompleted = 0 the loop body never runs and Series1 stays empty.
            For timestep As Integer = 0 To IterationsCompleted - 1
                ' The loop variable counts iterations, not timesteps. room and counter pick the
                ' slice, which show_histogram_output redraws at the selectors' room and time.
                Chart1.Series("Series1").Points.AddY(mc_LayerHeight(room, counter, timestep))
            Next

            ' The selector's lower limit is set to OutputInterval before the histogram routine is
            ' called, so the range is in place when that routine runs.
            NumericUpDown1.Minimum = OutputInterval

            show_histogram_output()
        Catch ex As Exception
            ' Err.Description is read inside the Catch, where Visual Basic has filled Err from ex.
            MsgBox(Err.Description, , "Exception in LayerheightToolStripMenuItem2")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the layer-height handler, but for FED gases. Here the array is copied before
    ''' the controls are shown.
    ''' </summary>
    Private Sub ToolStripMenuItem27_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem27.Click
        'Output Data - Chart1 for FED gases


        If mc_FEDgas Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Dim title As String
        Dim totval As Integer

        Try
            totval = mc_FEDgas.Length
            ' A copy failure is raised before any control changes visibility, so the chart layout
            ' stays as it was.
            System.Array.Copy(mc_FEDgas, tempdata, totval)
            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            NumericUpDown1.Visible = True
            Label18.Visible = True

            xtitle = " FED gases"
            title = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For timestep As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_FEDgas(room, counter, timestep))
            Next

            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FEDGasesToolStripMenuItem2")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow for FED heat. This handler does not change the visibility of the charts, labels or
    ''' selector; they keep whatever state the last handler left.
    ''' </summary>
    Private Sub ToolStripMenuItem28_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem28.Click
        'Output Data - Chart1 for FED heat

        If mc_FEDheat Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Dim title As String
        Dim totval As Integer

        Try
            totval = mc_FEDheat.Length
            System.Array.Copy(mc_FEDheat, tempdata, totval)
            xtitle = " FED thermal"
            title = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' Each point is the value at index (1, counter, iteration), one point per completed
            ' iteration.
            For timestep As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_FEDheat(room, counter, timestep))
            Next

            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FEDHeatToolStripMenuItem2")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow for visibility, with the same room/counter slice and no visibility changes.
    ''' </summary>
    Private Sub ToolStripMenuItem29_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem29.Click
        'Output Data - Chart1 for visibility

        If mc_visi Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1
        Dim title As String
        Dim totval As Integer

        Try
            totval = mc_visi.Length
            System.Array.Copy(mc_visi, tempdata, totval)
            xtitle = " Visibility (m)"
            title = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For timestep As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_visi(room, counter, timestep))
            Next

            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in VisibilityToolStripMenuItem2")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow for heat release rate.
    ''' </summary>
    Private Sub ToolStripMenuItem30_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem30.Click
        'Output Data - Chart1 for heat release rate

        If mc_HRR Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Dim title As String
        Dim totval As Integer

        Try
            totval = mc_HRR.Length
            System.Array.Copy(mc_HRR, tempdata, totval)
            xtitle = " Heat Release Rate (kw)"
            title = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For timestep As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_HRR(room, counter, timestep))
            Next

            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in RateOfHeatReleaseToolStripMenuItem2")
        End Try
    End Sub
    ''' <summary>
    ''' Plots the activation time of one sprinkler across iterations. mc_sat is two-dimensional
    ''' (sprinkler, iteration), so no room or time index is used.
    ''' </summary>
    Private Sub ToolStripMenuItem31_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem31.Click
        'Output Data - Chart1 for sprinkler activation time

        If mc_sat Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        Dim title As String
        Dim totval As Integer
        Dim spnum As Integer
        Dim i As Integer

        ' spnum is fixed at 1, so only the first-sprinkler title branch and the mc_sat(0, i)
        ' column are reached.
        spnum = 1

        Try
            totval = mc_sat.Length
            ' The sprinkler data goes to its own buffer, tempdata_SPR, not to tempdata.
            System.Array.Copy(mc_sat, tempdata_SPR, totval)
            If spnum = 1 Then
                xtitle = " Sprinkler Activation Time (sec) for first operating sprinkler"
            ElseIf spnum = 2 Then
                xtitle = " Sprinkler Activation Time (sec) for second operating sprinkler"
            ElseIf spnum = 3 Then
                xtitle = " Sprinkler Activation Time (sec) for third operating sprinkler"
            ElseIf spnum > 3 Then
                ' For example, spnum = 5 would give "5th operating sprinkler".
                xtitle = " Sprinkler Activation Time (sec) for " & spnum & "th operating sprinkler"
            End If


            title = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_sat(spnum - 1, i))
            Next

            NumericUpDown1.Minimum = OutputInterval
            ' Unlike the output handlers, this calls the input histogram routine. Afterwards it
            ' hides the time selector and its label, because there is no time axis here.
            show_histogram_input()
            NumericUpDown1.Visible = False
            Label18.Visible = False
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in SprinklerActivationTimeToolStripMenuItem2")
        End Try
    End Sub
#Region "Fire Safety Toolbox"
    ''' <summary>
    ''' Compares the sampled interior temperatures with their configured distribution on Chart2,
    ''' using an empirical CDF, a theoretical CDF and a KS statistic.
    ''' </summary>
    Private Sub ToolStripMenuItem34_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem34.Click
        'temperature
        Dim last_heading As String = ""
        Dim location As Double
        Dim i, j, m As Integer
        Dim xvalue As Double
        Dim ks As CenterSpace.NMath.Stats.OneSampleKSTest
        Dim alpha As Double
        ' This significance level is given to the KS test, but only the test statistic is
        ' displayed.
        alpha = 0.01
        oDistributions = DistributionClass.GetDistributions()
        Dim dat_varname As String
        Dim variance, mean, ubound, lbound, mode, alp, bet As Double
        Dim idi As Integer

        ' Finds the first distribution entry named "Interior Temperature". A "None" entry stops
        ' the handler.
        For Each od As oDistribution In oDistributions
            If od.varname = "Interior Temperature" Then
                ' od.id is treated as 1-based, so id - 1 indexes oDistributions below.
                idi = od.id - 1
                If od.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                Else
                    Exit For 'Exit loop after first occurance is found
                End If
            End If
        Next

        ' If no entry matched, idi keeps its default of 0 and the first entry's settings are read.
        dat_varname = oDistributions(idi).distribution
        variance = oDistributions(idi).variance
        mean = oDistributions(idi).mean
        ubound = oDistributions(idi).ubound
        lbound = oDistributions(idi).lbound
        mode = oDistributions(idi).mode
        alp = oDistributions(idi).alpha
        bet = oDistributions(idi).beta


        ' A non-positive variance is replaced by 1, so the normal and lognormal constructors below
        ' always get a positive spread.
        If variance <= 0 Then
            variance = 1
        End If

        ' This catches a "None" on the entry reached through the default index when no name
        ' matched.
        If dat_varname = "None" Then
            MsgBox("No data distribution") : Exit Sub
        End If

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation) : Exit Sub
        Else
            Try
                NumericUpDown1.Visible = False
                Label18.Visible = False
                NumericUpDownRoom.Visible = False
                Label19.Visible = False
                IterationUpDown.Hide()
                Label40.Hide()
                xtitle = " Interior Temperature (K)"
                ' counter and room are both forced to 1, so the theory loop below plots only one
                ' room and one time.
                counter = 1 : room = 1
                location = 0
                cdf_include_input(xtitle, last_heading, location, room)
                Chart2.Series.Add("theory")
                Chart2.Series("theory").Points.Clear()
                Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine
                Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0"
                ' tempdatain is resized to exactly one slot per completed iteration before the
                ' samples are copied in.
                ReDim tempdatain(IterationsCompleted - 1)
                For i = 0 To IterationsCompleted - 1
                    tempdatain(i) = mc_InteriorTemp(i)
                Next
                ' Sorting ascending makes entry i the (i+1)-th smallest sample, which the CDF
                ' points below rely on.
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                'all this setup does is gives the cumative distribution
                For i = 0 To IterationsCompleted - 1
                    'cum probability stored at (0,0,timestep)
                    cdftempdata(0, 0, i) = StatsFunctions.Percentile(tempdatain, i / Math.Max(IterationsCompleted - 1, 1))
                    ' Each sorted sample is plotted against its rank probability, which draws the
                    ' empirical CDF as a rising curve.
                    Chart2.Series("Room " & room).Points.AddXY(tempdatain(i), i / Math.Max(IterationsCompleted - 1, 1))

                Next
                ' The format f1 rounds the 90th percentile to one decimal place for the title.
                Dim value As String = String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
                Chart2.Titles("Title2").Text = "90-percentile for sample = " & value
                ' All four distributions are built whatever type is configured. Normal takes the
                ' variance, and lognormal takes its square root as the spread.
                Dim ndist As New NormalDistribution(mean, variance)
                Dim udist As New UniformDistribution(lbound, ubound)
                Dim tdist As New TriangularDistribution(lbound, ubound, mode)
                Dim ldist As New LognormalDistribution(mean, Math.Sqrt(variance))
                ' The nested loops only act when j = room - 1 and i = counter - 1. With room =
                ' counter = 1, that is the single pass j = 0, i = 0, giving 101 quantile steps m =
                ' 0..100.
                For j = 0 To NumberRooms - 1
                    For i = 0 To counter - 1
                        For m = 0 To 100
                            If room - 1 = j And i = counter - 1 Then
                                Select Case dat_varname
                                    Case "Normal"
                                        xvalue = ndist.InverseCDF(m / 100)
                                        ' Probabilities 0 and 1 are skipped for normal and
                                        ' lognormal, because their inverse CDFs are unbounded or
                                        ' degenerate there, so 99 points remain.
                                        If m > 0 And m < 100 Then
                                            Chart2.Series("theory").Points.AddXY(xvalue, m / 100)
                                        End If
                                    Case "Log Normal"
                                        xvalue = ldist.InverseCDF(m / 100)
                                        If m > 0 And m < 100 Then
                                            Chart2.Series("theory").Points.AddXY(xvalue, m / 100)
                                        End If
                                    ' Uniform and triangular have finite bounds, so all 101 points
                                    ' are plotted, running from lbound at m = 0 to ubound at m =
                                    ' 100.
                                    Case "Uniform"
                                        xvalue = udist.InverseCDF(m / 100)
                                        Chart2.Series("theory").Points.AddXY(xvalue, m / 100)
                                    Case "Triangular"
                                        xvalue = tdist.InverseCDF(m / 100)
                                        Chart2.Series("theory").Points.AddXY(xvalue, m / 100)
                                End Select
                            End If
                        Next
                    Next
                Next
                ' The KS test compares the sorted sample with the same distribution object used
                ' for the theory curve. For a type outside these four cases, no curve or statistic
                ' is produced.
                Select Case dat_varname
                    Case "Normal"
                        ks = New CenterSpace.NMath.Stats.OneSampleKSTest(tempdatain, ndist)
                        ks.Alpha = alpha
                        Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                    Case "Log Normal"
                        ks = New CenterSpace.NMath.Stats.OneSampleKSTest(tempdatain, ldist)
                        ks.Alpha = alpha
                        Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                    Case "Uniform"
                        ks = New CenterSpace.NMath.Stats.OneSampleKSTest(tempdatain, udist)
                        ks.Alpha = alpha
                        Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                    Case "Triangular"
                        ks = New CenterSpace.NMath.Stats.OneSampleKSTest(tempdatain, tdist)
                        ks.Alpha = alpha
                        Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " & CStr(ks.Statistic)
                End Select
                ' The legend shows the configured distribution name, such as "Normal", for the
                ' theoretical curve.
                Chart2.Series("theory").LegendText = dat_varname
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in InteriorTempToolStripMenuItem1_Click")
            End Try
        End If
    End Sub


#End Region

End Class
