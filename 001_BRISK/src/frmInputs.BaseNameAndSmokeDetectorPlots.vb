' Handlers on the input form that store the output interval, record the base file name when its
' text box is validated, and plot sampled Monte Carlo inputs for the first smoke detector and for
' a chosen fan. Histogram handlers fill the single "Series1" of Chart1 with one value per
' completed iteration and hand off to show_histogram_input. CDF handlers first require a finished
' run and an assigned distribution, let cdf_include_input prepare Chart2, then sort the samples
' and plot them against rank fraction. All of them share form-level state: tempdatain, xtitle,
' counter, room, cdftempdata and oDistributions. Reliability plots are delegated to
' graph_histogram and graph_CDF.
Imports System.ComponentModel
Imports System.Math
Imports BRISKInputConstraints
Imports BrisClasses.Distributions
Imports BRISKUtilities
Imports CenterSpace.NMath.Stats


Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    Private Sub txtOutputInterval_LostFocus(sender As Object, e As EventArgs) Handles txtOutputInterval.LostFocus
        ' Text that IsNumeric rejects leaves the previous OutputInterval in place. CInt rounds
        ' half to even, so "2.5" stores 2 and "3.5" stores 4.
        If IsNumeric(txtOutputInterval.Text) Then GLOBAL_Renamed.OutputInterval = CInt(txtOutputInterval.Text)
    End Sub

    Private Sub txtBaseName_Leave(sender As Object, e As EventArgs) Handles txtBaseName.Leave
        ' Validate raises Validating and then Validated for the control losing focus, so leaving
        ' the box always reaches the Validated handler below.
        Me.Validate()
    End Sub
    ''' <summary>
    ''' The Validating handler never sets e.Cancel, so this runs on every Leave and clears any error
    ''' icon the form is showing.
    ''' </summary>
    Private Sub txtBaseName_Validated(sender As Object, e As EventArgs) Handles txtBaseName.Validated
        ErrorProvider1.Clear()

        ' Keeps a copy of the current base file name as the previous one before any new name
        ' replaces it.
        GLOBAL_Renamed.oldbasefile = GLOBAL_Renamed.basefile
    End Sub
    Private Sub txtBaseName_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtBaseName.Validating
    End Sub


    ''' <summary>
    ''' Histogram of radial distance for smoke detector row isec = 0, which the axis label shows as
    ''' detector 1.
    ''' </summary>
    Private Sub RadialDistanceToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles RadialDistanceToolStripMenuItem1.Click

        Dim graphtitle As String
        Dim isec As Integer = 0
        Try
            ' Dimension 1 of the sample array is the iteration index, so its length sets the size
            ' of the temporary buffer.
            Dim numIterations As Integer = GLOBAL_Renamed.mc_SDRadialDist.GetLength(1)
            ReDim tempdatain(numIterations - 1)

            ' The loop variable is named room but counts iterations; sample room - 1 of detector
            ' isec is copied into the shared tempdatain buffer.
            For room As Integer = 1 To GLOBAL_Renamed.NumberIterations 'do the number of room

                tempdatain(room - 1) = GLOBAL_Renamed.mc_SDRadialDist(isec, room - 1)      'put values in tempdata
            Next


            ' xtitle is a form-level field, so the label stays set for later charting code that
            ' reads it.
            xtitle = " Radial Distance (m) - Smoke Detector " & (isec + 1)
            graphtitle = "Input Data - Frequency Plot: " & GLOBAL_Renamed.IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = graphtitle

            ' Clearing every series drops the previous plot, so each click shows only this
            ' variable.
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1") 'then add one series to the chart for each histogram
            ' Only the first IterationsCompleted samples are charted, so a partly finished run
            ' plots just the iterations it completed.
            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(GLOBAL_Renamed.mc_SDRadialDist(isec, iteration)) 'put values in chart for each room
            Next
            ' Receives Chart1 already filled with the raw values and the titles set above.
            show_histogram_input()
        Catch ex As Exception
            ' Inside Catch, Err.Description holds the message of the caught exception.
            MsgBox(Err.Description, vbOKOnly, "Exception in RadialDistanceToolStripMenuItem1")
        End Try

    End Sub
    ''' <summary>
    ''' Same histogram steps as the radial distance handler, reading the distance below ceiling
    ''' samples of detector 1 from mc_SDZ.
    ''' </summary>
    Private Sub DistanceBelowCeilingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DistanceBelowCeilingToolStripMenuItem.Click
        Dim graphtitle As String
        Dim isec As Integer = 0
        Try
            Dim numIterations As Integer = GLOBAL_Renamed.mc_SDZ.GetLength(1)
            ReDim tempdatain(numIterations - 1)

            For room As Integer = 1 To GLOBAL_Renamed.NumberIterations 'do the number of room

                tempdatain(room - 1) = GLOBAL_Renamed.mc_SDZ(isec, room - 1)      'put values in tempdata
            Next

            xtitle = " Distance Below Ceiling (m) - Smoke Detector " & (isec + 1)
            graphtitle = "Input Data - Frequency Plot: " & GLOBAL_Renamed.IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = graphtitle

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1") 'then add one series to the chart for each histogram
            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(GLOBAL_Renamed.mc_SDZ(isec, iteration)) 'put values in chart for each room
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in DistanceBelowCeilingToolStripMenuItem_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other detector variables, reliability is passed whole to the shared
    ''' graph_histogram routine, which chooses its own rows.
    ''' </summary>
    Private Sub ReliabilityToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ReliabilityToolStripMenuItem2.Click
        Dim graphtitle As String = "Smoke Detector Reliability"
        Dim xtitle As String = "Smoke Detector Reliability (-)"

        graph_histogram(graphtitle, xtitle, mc_SDReliability)
    End Sub

    ''' <summary>
    ''' Histogram of the optical density alarm threshold for detector 1; the detector suffix is
    ''' added to the axis title rather than to xtitle.
    ''' </summary>
    Private Sub OpticakDensityForAlarmToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpticakDensityForAlarmToolStripMenuItem.Click
        Dim graphtitle As String
        Dim isec As Integer = 0
        Try
            Dim numIterations As Integer = GLOBAL_Renamed.mc_SDOD.GetLength(1)
            ReDim tempdatain(numIterations - 1)

            For room As Integer = 1 To GLOBAL_Renamed.NumberIterations 'do the number of room

                tempdatain(room - 1) = GLOBAL_Renamed.mc_SDOD(isec, room - 1)      'put values in tempdata
            Next

            xtitle = " Optical Density Required for Alarm (1/m)"
            graphtitle = "Input Data - Frequency Plot: " & GLOBAL_Renamed.IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Smoke Detector " & (isec + 1)
            Chart1.Titles("Title1").Text = graphtitle

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1") 'then add one series to the chart for each histogram
            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(GLOBAL_Renamed.mc_SDOD(isec, iteration)) 'put values in chart for each room
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in OpticakDensityFor AlarmToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Cumulative distribution of radial distance for detector 1, plotted on Chart2 from the sorted
    ''' samples.
    ''' </summary>
    Private Sub RadialDistanceToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles RadialDistanceToolStripMenuItem2.Click
        Dim chartTitle As String = ""
        Dim isec As Integer = 0
        ' No time steps means the simulation has not been run, so there are no samples to read.
        If GLOBAL_Renamed.NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If
        ' Distributions are read fresh on each click so a change made in the database is seen
        ' straight away.
        oDistributions = SmokeDetDB.GetSDDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If
        'check if distribution is assigned
        For Each distribution In oDistributions
            ' Only the first entry named "sdr" is checked; when no entry has that name, plotting
            ' goes ahead anyway.
            If (distribution.varname = "sdr") Then
                If (distribution.distribution = "None") Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next
        Try
            'only relevant for a room layout where the table of results is not displayed
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False

            xtitle = " Radial Distance (m)" & " - Smoke Detector " & (isec + 1)
            ' counter and room are form fields; both are reset to 1 so cdf_include_input and the
            ' series name below refer to room 1.
            counter = 1
            room = 1
            Dim treftemp1 As Double = 0
            ' treftemp1 is passed as 0 along with room 1 and the titles; Chart2 is set up before
            ' any points are added.
            Call cdf_include_input(xtitle, chartTitle, treftemp1, room)

            ' One decimal on the axis suits distances in metres.
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"

            ' The buffer is resized to exactly IterationsCompleted, so sorting and percentiles use
            ' only finished samples.
            ReDim tempdatain(GLOBAL_Renamed.IterationsCompleted - 1)
            For i = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                tempdatain(i) = GLOBAL_Renamed.mc_SDRadialDist(isec, i)
            Next
            ' Sort returns the ordered array, which replaces the buffer so that index order
            ' matches rank.
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)

            ' Each pass stores, in slot (0, 0, iteration) of cdftempdata, the percentile at the
            ' same rank fraction that is plotted, then adds the sorted value as X to series "Room
            ' 1".
            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                ' The Y value is the rank fraction i / (n - 1), so the first sorted sample sits at
                ' 0 and the last at 1. With 5 completed iterations the steps are 0, 0.25, 0.5,
                ' 0.75 and 1. With one completed iteration the single sample sits at 0.
                cdftempdata(0, 0, iteration) = StatsFunctions.Percentile(tempdatain, iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(iteration), iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
            Next

            ' The 90th percentile is formatted to one decimal, so 2.345 is shown as "2.3".
            Dim param As String = String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & param

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in RadialDistanceToolStripMenuItem2_Click")
        End Try
    End Sub

    ''' <summary>
    ''' CDF of distance below ceiling for detector 1; the steps match the radial distance CDF, but
    ''' with varname "sdz" and three decimals.
    ''' </summary>
    Private Sub DistanceBelowCeilingToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles DistanceBelowCeilingToolStripMenuItem1.Click
        Dim chartTitle As String = ""
        Dim isec As Integer = 0
        If GLOBAL_Renamed.NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If
        oDistributions = SmokeDetDB.GetSDDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If
        'check if distribution is assigned
        For Each distribution In oDistributions
            ' The first distribution entry named "sdz" decides whether a distribution is assigned;
            ' with no such entry the plot still runs.
            If (distribution.varname = "sdz") Then
                If (distribution.distribution = "None") Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next
        Try
            'only relevant for a room layout where the table of results is not displayed
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False

            xtitle = " Distance below ceiling (m)" & " - Smoke Detector " & (isec + 1)
            counter = 1
            room = 1
            Dim treftemp1 As Double = 0
            Call cdf_include_input(xtitle, chartTitle, treftemp1, room)

            ' Three decimals suit the small ceiling offsets plotted here.
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"

            ReDim tempdatain(GLOBAL_Renamed.IterationsCompleted - 1)
            For i = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                tempdatain(i) = GLOBAL_Renamed.mc_SDZ(isec, i)
            Next
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)

            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                cdftempdata(0, 0, iteration) = StatsFunctions.Percentile(tempdatain, iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(iteration), iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
            Next

            ' Three decimals, so 0.12345 is shown as "0.123".
            Dim param As String = String.Format("{0:f3}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & param

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in DistanceBelowCeilingToolStripMenuItem1_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Reliability CDF is delegated whole to graph_CDF, the counterpart of graph_histogram.
    ''' </summary>
    Private Sub ReliabilityToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ReliabilityToolStripMenuItem3.Click
        Dim chartTitle As String = "Smoke Detector Reliability"
        Dim xTitle As String = "Smoke Detector Reliability (-)"

        graph_CDF(chartTitle, xTitle, mc_SDReliability)
    End Sub

    ''' <summary>
    ''' CDF of the optical density alarm threshold for detector 1; it looks for the distribution
    ''' entry named "OD".
    ''' </summary>
    Private Sub OpticalDensityAtAlarmToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpticalDensityAtAlarmToolStripMenuItem.Click
        Dim chartTitle As String = ""
        Dim isec As Integer = 0
        If GLOBAL_Renamed.NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If
        oDistributions = SmokeDetDB.GetSDDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If
        'check if distribution is assigned
        For Each distribution In oDistributions
            If (distribution.varname = "OD") Then
                If (distribution.distribution = "None") Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next
        Try
            'only relevant for a room layout where the table of results is not displayed
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False

            xtitle = " Optical Density for Alarm (m)" & " - Smoke Detector " & (isec + 1)
            counter = 1
            room = 1
            Dim treftemp1 As Double = 0
            Call cdf_include_input(xtitle, chartTitle, treftemp1, room)

            ' Three decimals on the axis, matching the three decimals of the percentile in the
            ' title.
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"

            ReDim tempdatain(GLOBAL_Renamed.IterationsCompleted - 1)
            For i = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                tempdatain(i) = GLOBAL_Renamed.mc_SDOD(isec, i)
            Next
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)

            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                cdftempdata(0, 0, iteration) = StatsFunctions.Percentile(tempdatain, iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(iteration), iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
            Next

            ' The percentile title uses the same three-decimal format as the axis labels.
            Dim param As String = String.Format("{0:f3}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & param

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in OpticalDensityAtAlarmToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Histogram of characteristic length for detector 1, filled and shown in the same way as the
    ''' other detector histograms.
    ''' </summary>
    Private Sub CharacteristicLengthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CharacteristicLengthToolStripMenuItem.Click

        Dim graphtitle As String
        Dim isec As Integer = 0
        Try
            Dim numIterations As Integer = GLOBAL_Renamed.mc_SDcharlength.GetLength(1)
            ReDim tempdatain(numIterations - 1)

            For room As Integer = 1 To GLOBAL_Renamed.NumberIterations 'do the number of room

                tempdatain(room - 1) = GLOBAL_Renamed.mc_SDcharlength(isec, room - 1)      'put values in tempdata
            Next

            xtitle = " Characteristic Length (m)"
            graphtitle = "Input Data - Frequency Plot: " & GLOBAL_Renamed.IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Smoke Detector " & (isec + 1)
            Chart1.Titles("Title1").Text = graphtitle

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1") 'then add one series to the chart for each histogram
            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(GLOBAL_Renamed.mc_SDcharlength(isec, iteration)) 'put values in chart for each room
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in CharacteristicLengthToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>
    ''' CDF of characteristic length for detector 1, gated on the distribution entry named
    ''' "charlength"; axis and title use one decimal.
    ''' </summary>
    Private Sub CharacteristicLengthToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles CharacteristicLengthToolStripMenuItem1.Click
        Dim chartTitle As String = ""
        Dim isec As Integer = 0
        If GLOBAL_Renamed.NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If
        oDistributions = SmokeDetDB.GetSDDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If
        'check if distribution is assigned
        For Each distribution In oDistributions
            If (distribution.varname = "charlength") Then
                If (distribution.distribution = "None") Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next
        Try
            'only relevant for a room layout where the table of results is not displayed
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False

            xtitle = " Characteristic Length (m)" & " - Smoke Detector " & (isec + 1)
            counter = 1
            room = 1
            Dim treftemp1 As Double = 0
            Call cdf_include_input(xtitle, chartTitle, treftemp1, room)

            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"

            ReDim tempdatain(GLOBAL_Renamed.IterationsCompleted - 1)
            For i = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                tempdatain(i) = GLOBAL_Renamed.mc_SDcharlength(isec, i)
            Next
            ' Sorted ascending so each plotted point moves right as the rank fraction rises.
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)

            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                cdftempdata(0, 0, iteration) = StatsFunctions.Percentile(tempdatain, iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(iteration), iteration / Math.Max(GLOBAL_Renamed.IterationsCompleted - 1, 1))
            Next

            ' One decimal, so 1.26 is shown as "1.3".
            Dim param As String = String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & param

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in CharacteristicLengthToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub txtBaseName_TextChanged(sender As Object, e As EventArgs) Handles txtBaseName.TextChanged
    End Sub

    ''' <summary>
    ''' Histogram of sampled flow rate for the fan chosen in NumericUpDownCounter.
    ''' </summary>
    Private Sub FlowRateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FlowRateToolStripMenuItem.Click

        Dim graphtitle As String
        ' Capping the spinner at NumFans keeps the chosen Fan ID within the fans of the loaded
        ' model.
        NumericUpDownCounter.Maximum = GLOBAL_Renamed.NumFans
        ' The Fan ID is one-based and becomes row isec - 1 below. It is read once Maximum is
        ' updated, so it is a fan of this model. An ID of 0 gives row -1, which fails and is
        ' reported by the Catch.
        Dim isec As Integer = Convert.ToInt32(NumericUpDownCounter.Value)
        ' Showing the spinner and relabelling Label3 lets the user pick another fan and click the
        ' menu item again to plot it.
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Fan ID"
        Try
            Dim numIterations As Integer = GLOBAL_Renamed.mc_fanflowrate.GetLength(1)
            ReDim tempdatain(numIterations - 1)
            For room As Integer = 1 To GLOBAL_Renamed.NumberIterations 'do the number of room
                ' The one-based Fan ID becomes row isec - 1, so fan 1 reads row 0.
                tempdatain(room - 1) = GLOBAL_Renamed.mc_fanflowrate(isec - 1, room - 1)      'put values in tempdata
            Next

            xtitle = " Fan Flow Rate (m3/s)"
            graphtitle = "Input Data - Frequency Plot: " & GLOBAL_Renamed.IterationsCompleted & " iterations "
            ' Fans are labelled with the one-based ID itself, while detectors add 1 to a
            ' zero-based row.
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Fan " & isec
            Chart1.Titles("Title1").Text = graphtitle

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1") 'then add one series to the chart for each histogram
            For iteration = 0 To GLOBAL_Renamed.IterationsCompleted - 1
                ' The chart reads the same fan row as the buffer, limited to completed iterations.
                Chart1.Series("Series1").Points.AddY(GLOBAL_Renamed.mc_fanflowrate(isec - 1, iteration)) 'put values in chart for each room
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in FlowRateToolStripMenuItem_Click")
        End Try
    End Sub

End Class
