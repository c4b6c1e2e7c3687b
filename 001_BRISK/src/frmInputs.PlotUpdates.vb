' Draws charts of per-iteration simulation results on the form: frequency plots in Chart1 of one
' output quantity at one time step, or of a sampled input, and a curve in Chart3 of one percentile
' of an output over time. Each output menu handler copies its whole results array into the shared
' tempdata array and sets xtitle, room and the chart titles. After that, the room and time up-down
' handlers redraw from tempdata, using the shared counter as the time-step index, which is the
' selected time divided by OutputInterval. The percentile time series instead picks its source
' array from Chart3's Y-axis title, so that title must exactly match one of the strings it tests.
' Input plots copy a one-dimensional array into tempdatain and read their values straight from the
' source array.
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' For each output time step, gathers the chosen quantity for the selected room across all
    ''' completed iterations as value*DataMultiplier+DataShift. It sorts those values and plots the
    ''' one at the chosen percentile against time. The callers here pass 1 and 0, which leaves the
    ''' values unscaled.
    ''' </summary>
    Private Sub Update_timeseries_percentile(ByVal DataMultiplier As Double, ByVal DataShift As Double)
        Dim room_index As Integer
        Dim i As Integer
        Dim percentile As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim tempdata2(,) As Double

        Try
            room_index = CInt(NumericUpDownRoom.Value)

            ' Room 0 is raised to 1. Setting the control raises NumericUpDownRoom_ValueChanged,
            ' which redraws the visible charts for room 1 before this call goes on.
            If room_index = 0 Then
                room_index = 1
                Me.NumericUpDownRoom.Value = 1
            End If

            ' counter becomes the index of the last time step. With SimTime 600 and OutputInterval
            ' 10 it is 60, so steps 0 to 60 give 61 points. SimTime 605 gives ceiling(60.5) = 61,
            ' so the last point falls at 610 s. A zero or negative interval leaves the method
            ' before any division by it.
            If (OutputInterval > 0) Then
                If (IsNumeric(OutputInterval) And OutputInterval > 0) Then
                    counter = CInt(Math.Ceiling(SimTime / OutputInterval))
                End If
            Else
                Exit Sub
            End If

            Chart3.Series.Clear()
            Panel1.BringToFront()
            percentile = CInt(PercentileUpDown.Value) 'this chooses the desired percentile from which the time series will be plotted

            'Next step is to identify the series and the chart type for the plot

            Chart3.Series.Add(percentile)

            ' The series is named by the percentile's text, so every later lookup of it uses
            ' CStr(percentile).
            Chart3.Series(CStr(percentile)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine

            'Next part is to put the proper title on the graph
            Dim Title As String

            Title = "Time-series Plot: " & "Upper " & percentile.ToString & "th Percentile"
            Me.Chart3.Titles("Title1").Text = Title

            j = room_index

            'Next, begin to transform the output data into a data set that sorts the data for each iteration by percentile.
            ReDim tempdata2(100, counter)
            ' tempdata2 has 101 rows, one for each percentile from 0 to 100, and counter+1 time
            ' columns. Only the row of the chosen percentile reaches the chart.
            Dim percentile_value(counter) As Double
            ' One entry per completed iteration, so no value left by another plot is sorted in.
            ReDim tempdatain(IterationsCompleted - 1)

            ' The source array is chosen by the exact text of the Y-axis title. A title that
            ' matches no case leaves tempdatain unfilled by this step.
            For k = 0 To counter
                'extract the data needed for the sorting into percentiles for the particular room and defined time increment (k)

                Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title

                    Case "Upper Layer Temperature (C)"

                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_ULTemp(j, k, i) * DataMultiplier + DataShift
                        Next

                    Case "Heat Release Rate (kW)"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_HRR(j, k, i) * DataMultiplier + DataShift
                        Next

                    Case "Lower Layer Temperature (C)"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_LLTemp(j, k, i) * DataMultiplier + DataShift
                        Next
                    Case "Layer Height (m)"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_LayerHeight(j, k, i) * DataMultiplier + DataShift
                        Next
                    Case "FED gases (-)"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_FEDgas(j, k, i) * DataMultiplier + DataShift
                        Next
                    Case "FED thermal (-)"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_FEDheat(j, k, i) * DataMultiplier + DataShift
                        Next
                    Case "Visibility (m)"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_visi(j, k, i) * DataMultiplier + DataShift
                        Next
                    Case "No. Sprinklers Activated"
                        For i = 0 To (IterationsCompleted - 1)
                            tempdatain(i) = mc_sprnum(j, k, i) * DataMultiplier + DataShift
                        Next
                End Select


                ' Percentile takes fractions l/100 of the ascending data. A chosen percentile of
                ' 90 reads row 90, the value at fraction 0.9 of the sorted iterations.
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                For l = 0 To 100
                    tempdata2(l, k) = StatsFunctions.Percentile(tempdatain, l / 100)
                Next
                percentile_value(k) = tempdata2(percentile, k)
                ' The x value is time in seconds. With OutputInterval 10, step k = 12 is plotted
                ' at 120 s.
                Chart3.Series(CStr(percentile)).Points.AddXY(k * OutputInterval, percentile_value(k))
            Next
        Catch ex As Exception
            ' Any error, such as a room or time-step index beyond an array's bounds, ends the loop
            ' and is reported in a message box. The points added before the error stay on the
            ' chart.
            MsgBox(Err.Description, , "Exception in Update_timeseries_percentile")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds Chart1 as a histogram of tempdata for the room in NumericUpDownRoom and the time in
    ''' NumericUpDown1. It relies on an output menu handler having already filled tempdata and set
    ''' xtitle.
    ''' </summary>
    Private Sub Update_Histogram()
        Dim i As Integer
        Dim room_index As Integer

        Try
            Dim counter_value As Integer = CInt(NumericUpDownCounter.Value)
            room_index = CInt(NumericUpDownRoom.Value)

            If (OutputInterval > 0) Then
                ' The time in seconds divided by the interval gives the time-step index; 120 s at
                ' a 10 s interval gives step 12.
                counter = NumericUpDown1.Value / OutputInterval
            Else
                Exit Sub
            End If

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' The axis title rebuilds the time from counter and OutputInterval, so it shows the
            ' time of the step that is actually plotted.
            Chart1.ChartAreas("ChartArea1").AxisX.Title = "Room " & CStr(room_index) & xtitle & " at " & counter * OutputInterval & " sec"
            For i = 0 To (IterationsCompleted - 1)
                Chart1.Series("Series1").Points.AddY(tempdata(room_index, counter, i))
            Next


            Dim hch As New Branzfire.System.Windows.Forms.DataVisualization.Charting.Utilities.HistogramChartHelper()
            hch.ShowPercentOnSecondaryYAxis = False

            ' Sprinkler counts are whole numbers. Bins one unit wide and NumSprinklers+1 of them
            ' give each count from 0 up to NumSprinklers its own bin. Other quantities take their
            ' bin count from NumericUpDown_Bins.
            If xtitle = " No. Sprinklers Operated" Then
                hch.SegmentIntervalWidth = 1
                hch.SegmentIntervalNumber = NumSprinklers + 1
            Else
                hch.SegmentIntervalWidth = Double.NaN 'keeps the interval width as nan, since you won't be using it.
                hch.SegmentIntervalNumber = CInt(NumericUpDown_Bins.Value) 'use the value set in the numeric up down box.
            End If

            ' The histogram series is given the name "Histogram", and Update_Histogram2 looks for
            ' that name to decide whether to redraw.
            hch.CreateHistogram(Chart1, "Series1", "Histogram")
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in Update_Histogram")
        End Try
    End Sub

    ''' <summary>
    ''' Redraws Chart1 for a new time selection, but only when a series named "Histogram" is already
    ''' on it. The room comes from NumericUpDownRoom.
    ''' </summary>
    Private Sub Update_Histogram2()
        Dim i As Integer
        Dim room_index As Integer

        Try
            room_index = CInt(NumericUpDownRoom.Value)

            If (OutputInterval > 0) Then
                counter = NumericUpDown1.Value / OutputInterval
            Else
                Exit Sub
            End If

            ' For sprinkler counts, tempdata is refilled from mc_sprnum. Array.Copy copies the 3-D
            ' array element by element in storage order, so tempdata must have the same rank and
            ' at least as many elements. Other quantities use whatever an output menu handler left
            ' in tempdata.
            If xtitle = " No. Sprinklers Operated" Then
                Dim numelements_sprnum As Integer = mc_sprnum.GetLength(0) * mc_sprnum.GetLength(1) * mc_sprnum.GetLength(2)
                Array.Copy(mc_sprnum, tempdata, numelements_sprnum)
            Else
            End If

            'Check to see if the Historgram is on (e.g. is the last series named Histogram) and if it is remove it

            Chart1.Series(0).Enabled = True  'there has to be at least one series to access the series(0) function

            ' Finding "Histogram" ends the scan. Reaching the last series without a match means no
            ' histogram is shown, so nothing is redrawn.
            For Each s In Chart1.Series
                If s.Name = "Histogram" Then
                    Exit For
                ElseIf Chart1.Series.Last.Equals(s) Then
                    Exit Sub
                End If
            Next

            ' The old histogram series is removed before the series are cleared and Series1 is
            ' refilled for the new time step.
            Chart1.Series.Remove(Chart1.Series("Histogram"))


            Dim FrequencyTitle As String
            FrequencyTitle = "Output Data - Frequency Plot: " + CStr(IterationsCompleted) + " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = FrequencyTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(tempdata(room_index, counter, i))
            Next i

            'Make sure the labeling on the x-axis is in integer format and the number of iterations gets included
            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
            NumericUpDown1.Visible = True
            Label18.Visible = True

            Dim str1, unicodeString As String
            Dim chrpos As Integer
            str1 = Chart1.ChartAreas("ChartArea1").AxisX.Title
            unicodeString = " No. Sprinklers Operated"
            chrpos = str1.IndexOf(unicodeString)
            ' For sprinkler counts the x axis is fixed at 0 to NumSprinklers+1, so every possible
            ' count stays in view whatever the data holds.
            If chrpos <> -1 Then
                Chart1.ChartAreas("ChartArea1").AxisX.Minimum = 0
                Chart1.ChartAreas("ChartArea1").AxisX.Maximum = NumSprinklers + 1
            End If

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in Update_Histogram2")
        End Try
    End Sub

    ''' <summary>
    ''' A new time in NumericUpDown1 redraws whichever of the frequency chart (Chart1) or the cdf
    ''' chart (Chart2) is visible.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        If Chart1.Visible = True Then
            Update_Histogram2()
        End If
        If Chart2.Visible = True Then
            Update_cdf()
        End If
    End Sub

    ''' <summary>
    ''' Serves both close menu items. It hides all three charts and their selector controls and
    ''' labels, hides the print entries, and shows ToolStrip1 again.
    ''' </summary>
    Private Sub CloseGraphsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseGraphsToolStripMenuItem.Click, CloseGraphToolStripMenuItem.Click
        Chart1.Hide()
        Chart2.Hide()
        Chart3.Hide()
        NumericUpDown1.Hide()
        NumericUpDownRoom.Hide()
        NumericUpDown_Bins.Hide()
        Label3.Hide()
        NumericUpDownCounter.Hide()
        Label45.Hide()
        IterationUpDown.Hide()
        Label40.Visible = False
        Label18.Visible = False
        Label19.Visible = False
        PageToolStripMenuItem.Visible = False
        PrintPreviewToolStripMenuItem.Visible = False
        PrintToolStripMenuItem.Visible = False
        ToolStrip1.Visible = True
    End Sub

    Private Sub NumericUpDownRoom_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDownRoom.ValueChanged
        If Chart1.Visible = True Then Update_Histogram()
        If Chart2.Visible = True Then Update_cdf()

        ' Chart3's title shows which kind of time series is on screen. A title containing
        ' "Percentile" redraws the percentile curve; any other redraws the plain series. Both pass
        ' multiplier 1 and shift 0.
        If InStr(Chart3.Titles("Title1").Text, "Percentile") <> 0 Then
            If Chart3.Visible = True Then Update_timeseries_percentile(1, 0)
        Else
            If Chart3.Visible = True Then Update_timeseries(1, 0)
        End If
    End Sub

    ''' <summary>
    ''' Plots the sampled exterior temperature of each iteration. The distribution name comes from
    ''' the list entry whose varname matches. A distribution of "None" stops with a message, and no
    ''' matching entry leaves distrib empty in the title. An empty list returns without a message.
    ''' </summary>
    Private Sub ExteriorTempToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim varSearch, distrib As String
        Dim distriblist As List(Of oDistribution) = DistributionClass.GetDistributions
        If distriblist.Count = 0 Then Exit Sub

        varSearch = "Exterior Temperature"
        distrib = ""
        For Each d In distriblist
            If (d.varname = varSearch) Then
                distrib = d.distribution
                If (distrib = "None") Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        Try
            Dim numelements As Integer = mc_ExteriorTemp.GetLength(0)
            ' tempdatain is resized to the length of the source array before the copy, since input
            ' plots work on one-dimensional data.
            ReDim tempdatain(0 To numelements - 1)
            Array.Copy(mc_ExteriorTemp, tempdatain, numelements)

            xtitle = " Exterior Ambient Temperature (K)"

            Dim ExtTempTitle As String
            ExtTempTitle = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & distrib & " distribution"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = ExtTempTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                ' Points are read straight from mc_ExteriorTemp, so IterationsCompleted must not
                ' exceed its length.
                Chart1.Series("Series1").Points.AddY(mc_ExteriorTemp(i))
            Next i

            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ExteriorTempToolStripMenuItem")
        End Try
    End Sub

    Private Sub OutputsToolStripMenuItem_Click(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Sets the shared room to 1, so this plot and the other output menu plots show room 1 at the
    ''' current counter, whatever NumericUpDownRoom shows, until a room or time change redraws the
    ''' chart.
    ''' </summary>
    Private Sub FEDGasesToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If mc_FEDgas Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Try
            Dim numelements As Integer = mc_FEDgas.GetLength(0) * mc_FEDgas.GetLength(1) * mc_FEDgas.GetLength(2)
            ' The whole 3-D array is copied into tempdata so that Update_Histogram and
            ' Update_Histogram2 can later redraw FED gases for other rooms and times.
            Array.Copy(mc_FEDgas, tempdata, numelements)

            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            NumericUpDown1.Visible = True
            Label18.Visible = True

            xtitle = " FED gases"

            Dim FrequencyTitle As String
            FrequencyTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = FrequencyTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(mc_FEDgas(room, counter, i))
            Next i

            'Make sure the labeling on the x-axis is in integer format and the number of iterations gets included
            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FEDGasesToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the FED gases plot for lower layer temperature. It sets
    ''' NumericUpDown1's minimum to 0 rather than OutputInterval, so time 0 can be chosen.
    ''' </summary>
    Private Sub LowerLayerTemperatureToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If mc_LLTemp Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Try
            Dim numelements As Integer
            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            NumericUpDown1.Visible = True
            Label18.Visible = True
            numelements = mc_LLTemp.GetLength(0) * mc_LLTemp.GetLength(1) * mc_LLTemp.GetLength(2)
            Array.Copy(mc_LLTemp, tempdata, numelements)

            xtitle = " Lower Layer Temperature (C)"

            Dim FrequencyTitle As String
            FrequencyTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = FrequencyTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(mc_LLTemp(room, counter, i))
            Next i

            'Make sure the labeling on the x-axis is in integer format and the number of iterations gets included
            NumericUpDown1.Minimum = 0
            show_histogram_output()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in LowerLayerTemperatureToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the FED gases plot for layer height, including making Chart1
    ''' visible and hiding Chart2 and Chart3.
    ''' </summary>
    Private Sub LayerHeightToolStripMenuItem_Click_1(sender As Object, e As EventArgs)
        If mc_LayerHeight Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Try
            Chart1.Visible = True
            Chart2.Visible = False
            Chart3.Visible = False
            Label4.Visible = False
            Label5.Visible = False
            NumericUpDown1.Visible = True
            Label18.Visible = True

            Dim numelements As Integer = mc_LayerHeight.GetLength(0) * mc_LayerHeight.GetLength(1) * mc_LayerHeight.GetLength(2)
            Array.Copy(mc_LayerHeight, tempdata, numelements)

            xtitle = " Layer Height (m)"

            Dim FrequencyTitle As String
            FrequencyTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = FrequencyTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(mc_LayerHeight(room, counter, i))
            Next i

            'Make sure the labeling on the x-axis is in integer format and the number of iterations gets included
            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in LayerheightToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' The value is committed only on leaving the box and only if it is numeric and, as Validating
    ''' requires, above 0. CInt rounds to even, so 12.5 becomes 12. Other text leaves
    ''' NumberIterations unchanged.
    ''' </summary>
    Private Sub txtNumberIterations_LostFocus(sender As Object, e As EventArgs) Handles txtNumberIterations.LostFocus
        ' With AndAlso, CInt runs only on numeric text; on other text CInt would raise
        ' InvalidCastException.
        If IsNumeric(txtNumberIterations.Text) AndAlso CInt(txtNumberIterations.Text) > 0 Then
            NumberIterations = CInt(txtNumberIterations.Text)
        End If
    End Sub

    Private Sub txtNumberIterations_TextChanged(sender As Object, e As EventArgs) Handles txtNumberIterations.TextChanged
    End Sub

    ''' <summary>
    ''' Copies and plots FED thermal like the FED gases plot, but leaves chart and label visibility
    ''' as it is, so Chart1 shows the plot only if it is already visible.
    ''' </summary>
    Private Sub FEDHeatToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If mc_FEDheat Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Try
            Dim numelements As Integer = mc_FEDheat.GetLength(0) * mc_FEDheat.GetLength(1) * mc_FEDheat.GetLength(2)
            Array.Copy(mc_FEDheat, tempdata, numelements)

            xtitle = " FED thermal"

            Dim FrequencyTitle As String
            FrequencyTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = FrequencyTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(mc_FEDheat(room, counter, i))
            Next i

            'Make sure the labeling on the x-axis is in integer format and the number of iterations gets included
            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FEDHeatToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' Copies and plots visibility in the same way as FED thermal, also leaving chart and label
    ''' visibility unchanged.
    ''' </summary>
    Private Sub VisibilityToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If mc_visi Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        room = 1

        Try
            Dim numelements As Integer = mc_visi.GetLength(0) * mc_visi.GetLength(1) * mc_visi.GetLength(2)
            Array.Copy(mc_visi, tempdata, numelements)

            xtitle = " Visibility (m)"

            Dim FrequencyTitle As String
            FrequencyTitle = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = FrequencyTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(mc_visi(room, counter, i))
            Next i
            'Make sure the labeling on the x-axis is in integer format and the number of iterations gets included
            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in VisibilityToolStripMenuItem2")
        End Try
    End Sub

    ''' <summary>
    ''' Plots sampled relative humidity in the same way as the exterior temperature plot, except
    ''' that it also sets room to 1. Its axis title has no leading space.
    ''' </summary>
    Private Sub RelativeHumidityToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim varSearch, distrib As String
        Dim distriblist As List(Of oDistribution) = DistributionClass.GetDistributions
        If distriblist.Count = 0 Then Exit Sub

        varSearch = "Relative Humidity"
        distrib = ""
        For Each d In distriblist
            If (d.varname = varSearch) Then
                distrib = d.distribution
                If (distrib = "None") Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        room = 1

        Try

            Dim numelements As Integer = mc_RelativeHumidity.GetLength(0)
            ReDim tempdatain(0 To numelements - 1)
            Array.Copy(mc_RelativeHumidity, tempdatain, numelements)

            xtitle = "Ambient Relative Humidity"

            Dim RHTitle As String
            RHTitle = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & distrib & " distribution"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = RHTitle
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            Dim i As Integer
            For i = 0 To (IterationsCompleted - 1) Step 1
                Chart1.Series("Series1").Points.AddY(mc_RelativeHumidity(i))
            Next i
            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in RelativeHumidityToolStripMenuItem")
        End Try
    End Sub

End Class
