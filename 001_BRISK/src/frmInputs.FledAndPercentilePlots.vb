Imports System.Windows.Forms.DataVisualization.Charting
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Rectangle
Imports System.ComponentModel
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    Private Sub SprinklerCoolingCoefficientToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SprinklerCoolingCoefficientToolStripMenuItem.Click

        'New calling structure of histogram/CDF procedures
        Dim xtitle, ytitle As String

        xtitle = "Sprinkler Cooling Coefficient"
        ytitle = "Sprinkler Cooling Coefficient (-)"
        graph_histogram(xtitle, ytitle, mc_SprCooling)

    End Sub

    Private Sub SprinklerCoolingCoefficientToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SprinklerCoolingCoefficientToolStripMenuItem1.Click

        'New calling structure of histogram/CDF procedures
        Dim xtitle, ytitle As String

        xtitle = "Sprinkler Cooling Coefficient"
        ytitle = "Sprinkler Cooling Coefficient (-)"
        graph_CDF(xtitle, ytitle, mc_SprCooling)

    End Sub

    Private Sub FLEDactualToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FLEDactualToolStripMenuItem.Click
        Dim i, ndata As Integer

        ' If a run has not yet produced this array, the handler ends here with a message instead
        ' of an exception.
        If mc_FLED_actual Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            ndata = mc_FLED_actual.GetLength(0)
            ReDim tempdatain(ndata - 1)
            ' tempdatain gets its own copy of every entry of mc_FLED_actual.
            Array.Copy(mc_FLED_actual, tempdatain, ndata)

            xtitle = "Actual Fire Load Energy Density (MJ/m2)"
            Dim Identity As String = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "

            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            Chart1.Titles("Title1").Text = Identity

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            ' This loop plots IterationsCompleted values, so mc_FLED_actual must hold at least
            ' that many entries, even though ndata is taken from its length.
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_FLED_actual(i))
            Next i

            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FLEDactualToolStripMenuItem")
        End Try

    End Sub

    Private Sub ActualFLEDToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ActualFLEDToolStripMenuItem.Click
        Dim identity As String
        Dim i As Integer
        Dim x, avg As Double
        Dim temp As String
        identity = ""
        x = 0.01    'offset of text from marker on graph

        'customize GUI
        NumericUpDown1.Visible = False  'Run number not selectable here
        Label18.Visible = False
        NumericUpDownRoom.Visible = False    'room not selectable
        Label19.Visible = False
        IterationUpDown.Hide()
        Label40.Hide()

        'Check to see if numbertimesteps is greater than 0. If yes, proceed. If no, show MsgBox to run experiments first
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If

        'Else we can proceed with the plotting
        Try
            xtitle = " Actual FLED (MJ/m2)"     'manipulate xtitle to create new series
            ' counter and room are both 1, so the results go into slot (0, 0) of cdftempdata and
            ' into a single series.
            counter = 1                         'Counter for the series, set to 1 as we only need 1 series per graph.
            room = 1
            avg = 0.0
            cdf_include_input(xtitle, identity, avg, room)

            Chart2.Series.Add("theory")
            Chart2.Series("theory").Points.Clear()
            Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.0"

            'NOTE:  IMPORTANT: SORT DATA FIRST, THEN FIND THE PERCENTILE FOR A GIVEN VALUE IN THE DATASET
            'FIND THE PERCENTILE FOR A GIVEN DATA VALUES - need to sort the data from smallest to largest

            ReDim tempdatain(IterationsCompleted - 1)
            For i = 0 To (IterationsCompleted - 1)
                tempdatain(i) = mc_FLED_actual(i)
            Next i
            ' The y-axis fraction is a rank, so the values must be in ascending order before they
            ' are plotted against it.
            tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)

            For i = 0 To IterationsCompleted - 1
                ' The plotted fraction i / (IterationsCompleted - 1) runs from 0 to 1 across the
                ' sorted sample, and a single iteration plots at 0. With 5 iterations the points
                ' sit at 0, 0.25, 0.5, 0.75 and 1.
                cdftempdata(room - 1, counter - 1, i) = StatsFunctions.Percentile(tempdatain, i / Math.Max(IterationsCompleted - 1, 1)) 'x-axis
                ' This relies on a series named "Room 1" already being on Chart2. If it is not
                ' there, the lookup throws and the Catch below reports it.
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(i), i / Math.Max(IterationsCompleted - 1, 1))     'y-axis   
            Next

            'Add label for 90-th Percentile
            temp = String.Format("{0:f1}", StatsFunctions.Percentile(tempdatain, 0.9))
            ' The value is shown to one decimal place, so 412.37 becomes 412.4.
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & temp

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ActualFLEDToolStripMenuItem_Click")
        End Try

    End Sub

    Private Sub LatentHeatOfGasificationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LatentHeatOfGasificationToolStripMenuItem.Click

    End Sub

    Private Sub FuelHeatOfCombustionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FuelHeatOfCombustionToolStripMenuItem.Click

    End Sub

    'UPDATED
    Private Sub FLEDActualToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles FLEDActualToolStripMenuItem1.Click

        'Export data to excel file
        Chart1.Visible = False
        Chart2.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False
        ToolStrip1.Visible = False
        PageToolStripMenuItem.Visible = True
        PrintPreviewToolStripMenuItem.Visible = True
        PrintToolStripMenuItem.Visible = True
        Panel1.BringToFront()
        Chart3.Series.Clear()
        Chart3.ChartAreas("ChartArea1").AxisY.Title = "FLED (Actual) MJ/m2"

        ' PerformClick raises the export handler's Click at once, so Chart3 and its Y-axis title
        ' must be set up before this line.
        ExportDataToExcelToolStripMenuItem.PerformClick()

    End Sub

    '--REVISED updated all05_14_09-----------
    Private Sub DesignFireHRRToolStripMenuItem_Click(sender As Object, e As EventArgs)

        Try
            counter = 1
            ' This guard keeps a zero or negative interval out of the division below. And
            ' evaluates both sides.
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                ' The number of output steps is rounded up, and the loops below run 0 To counter,
                ' which gives counter + 1 points. SimTime 600 with OutputInterval 45 gives 13.33,
                ' so counter is 14 and the last point lies at 630 s. When OutputInterval is zero
                ' or negative, counter stays at 1.
                counter = Math.Ceiling(SimTime / OutputInterval)
            End If
            Dim room As Integer = 1
            Dim p As Integer                    'for each percentile count 0 to 100
            Dim i, j As Integer
            ' This table is Integer, so each percentile is rounded to a whole number when stored.
            ' The handlers below use Double.
            Dim Percentile(100, counter) As Integer         'arrays to use as indexers
            ReDim tempdatain(IterationsCompleted - 1)

            For j = 0 To counter                                   'for each time step
                For i = 0 To IterationsCompleted - 1                   'for each num iteration
                    tempdatain(i) = mc_HRR(room, j, i)
                Next i
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                For p = 0 To 100
                    Percentile(p, j) = StatsFunctions.Percentile(tempdatain, p / 100)
                Next p
            Next j

            Dim designfire As String = ""

            NumericUpDown_Bins.Hide()
            Label45.Hide()

            If NumberTimeSteps < 1 Then
                MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
                Exit Sub
            End If

            'Retrieve value for "Percentile" selected by user - with a NumericUpDown tool
            PercentileUpDown.Minimum = 0
            PercentileUpDown.Value = 50
            PercentileUpDown.Maximum = 100
            PercentileUpDown.Show()

            Chart1.Visible = False
            Chart2.Visible = False
            Chart3.Visible = True
            Label4.Visible = False
            Label5.Visible = False
            ToolStrip1.Visible = False
            PageToolStripMenuItem.Visible = True
            PrintPreviewToolStripMenuItem.Visible = True
            PrintToolStripMenuItem.Visible = True
            Panel1.BringToFront()

            xtitle = " Time (sec)"                  'xtitle used to indicate the series_name replace xtitle with the series name

            Dim HRRSeries As Integer = 1
            Dim HRRIterations As Double = 1
            Dim HRRTime As Double = 0
            Dim HRRCurveNum As Integer = 4
            ' The title shows the percentile at the moment of drawing, which is 50 after the reset
            ' above.
            designfire = "Time-series Plot: Upper " & PercentileUpDown.Value & "th Percentile"
            Chart3.Titles("Title1").Text = designfire
            Chart3.Legends("Legend1").Enabled = False
            Chart3.Dock = DockStyle.Fill
            Chart3.ChartAreas("ChartArea1").BorderWidth = 1
            Chart3.ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
            Chart3.ChartAreas("ChartArea1").AxisY.Title = "Heat Release Rate (kW)"
            Chart3.ChartAreas("ChartArea1").AxisY.LabelStyle.Format = "0.0"
            Chart3.ChartAreas("ChartArea1").AxisX.Maximum = Double.NaN
            Chart3.ChartAreas("ChartArea1").AxisY.Maximum = Double.NaN
            Chart3.ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"          'define x axis label
            Chart3.ChartAreas("ChartArea1").AxisX.IsMarginVisible = False       'hide margin around data

            IterationUpDown.Visible = False
            NumericUpDown1.Visible = False
            PercentileUpDown.Visible = True
            Label2.Visible = True
            Label4.Visible = False
            Label5.Visible = False
            Label18.Visible = False
            Label19.Visible = True

            NumericUpDownRoom.Minimum = 1
            NumericUpDownRoom.Maximum = NumberRooms
            NumericUpDownRoom.Increment = 1
            NumericUpDownRoom.Value = 1
            NumericUpDownRoom.Show()

            Dim temp_hrrdata(0 To counter + 1) As Double                  'not clear why +1 here

            Chart3.Series.Clear()
            HRRSeries = 1 'legend.

            Dim HRR_order As Integer = 1
            ' This loop runs once and gives one series named "1".
            For HRR_order = 1 To 1
                Chart3.Series.Add(CStr(HRR_order))
                Chart3.Series(CStr(HRR_order)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine 'Series draw with line
                'grab data from the appropriate room for timestep i and iteration k
                For i = 0 To counter
                    temp_hrrdata(i) = Percentile(PercentileUpDown.Value, i)
                    Chart3.Series(CStr(HRR_order)).Points.AddXY(i * OutputInterval, temp_hrrdata(i))
                Next i
            Next

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in HeatReleaseRateToolStripMenuItem1_Click")
        End Try

    End Sub

    'Update the graph based on a change in the PercentileUpDown box
    Private Sub PercentileUpDown_ValueChanged(sender As Object, e As EventArgs) Handles PercentileUpDown.ValueChanged

        If Chart3.Visible Then
            ' Only the time-series view reacts here. While a histogram or CDF chart is shown,
            ' changing the percentile does nothing.
            Update_timeseries_percentile(1, 0)
        End If


    End Sub

    'PROCEDURE
    'Pass in the yaxis title and the percentiles - generalized procedure for all time-series percentile plot needs
    Private Sub include_percentiletimeseries(ytitle As String, percentile(,) As Double)
        Dim i As Integer

        NumericUpDown_Bins.Hide()                                    'used for histogram plots
        Label45.Hide()                                               'used for histogram plots

        Chart1.Visible = False
        Chart2.Visible = False
        Chart3.Visible = True
        ToolStrip1.Visible = False
        PageToolStripMenuItem.Visible = True
        PrintPreviewToolStripMenuItem.Visible = True
        PrintToolStripMenuItem.Visible = True
        Panel1.BringToFront()

        IterationUpDown.Visible = False
        NumericUpDown1.Visible = False
        PercentileUpDown.Visible = True
        Label2.Visible = True
        Label4.Visible = False
        Label5.Visible = False
        Label18.Visible = False
        Label19.Visible = True
        NumericUpDownRoom.Minimum = 1
        ' The room selector's upper limit follows the number of rooms in the model.
        NumericUpDownRoom.Maximum = NumberRooms
        NumericUpDownRoom.Increment = 1
        NumericUpDownRoom.Value = 1
        NumericUpDownRoom.Show()

        'Check to see if numbertimesteps is greater than 0. If yes, proceed. If no, show MsgBox to run experiments first
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
            Exit Sub
        End If

        xtitle = " Time (sec)"                 'xtitle used to indicate the series_name replace xtitle with the series name

        'Else - get user input for the "Percentile" they wish to graph
        PercentileUpDown.Minimum = 0
        ' NumericUpDown rejects a Value outside its current Minimum and Maximum, so 50 must fit
        ' the range already in place when this line runs. Chart3 is visible by now, so a change of
        ' value also raises PercentileUpDown_ValueChanged.
        PercentileUpDown.Value = 50
        PercentileUpDown.Maximum = 100
        PercentileUpDown.Show()

        'Else - update the title based on the user selected "Percentile"
        Dim designfire As String = "Time-series Plot: Upper " & PercentileUpDown.Value & "th Percentile"
        Chart3.Titles("Title1").Text = designfire
        Chart3.Legends("Legend1").Enabled = False
        Chart3.Dock = DockStyle.Fill
        Chart3.ChartAreas("ChartArea1").BorderWidth = 1
        Chart3.ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
        Chart3.ChartAreas("ChartArea1").AxisY.Title = ytitle
        ' The export writes the percentile table only for the quantity plotted here.
        Chart3.Tag = ytitle
        Chart3.ChartAreas("ChartArea1").AxisY.LabelStyle.Format = "0.0"
        Chart3.ChartAreas("ChartArea1").AxisX.Maximum = Double.NaN
        Chart3.ChartAreas("ChartArea1").AxisY.Maximum = Double.NaN
        Chart3.ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"          'define x axis label
        Chart3.ChartAreas("ChartArea1").AxisY.Title = ytitle                'generic y axis label
        Chart3.ChartAreas("ChartArea1").AxisX.IsMarginVisible = False       'hide margin around data

        Dim temp_hrrdata(0 To counter + 1) As Double
        Chart3.Series.Clear()
        ' Plots here always come from room 1, and the room selector is reset to 1 to match.
        room = 1 'reset room to 1
        Dim HRR_order As Integer = 1
        For HRR_order = 1 To 1
            Chart3.Series.Add(CStr(HRR_order))
            Chart3.Series(CStr(HRR_order)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine 'Series draw with line
            'grab data from the appropriate room for timestep i and iteration k
            For i = 0 To counter
                ' The selected percentile picks one row of the table. A fractional value is
                ' rounded to the nearest row when it is used as an index.
                temp_hrrdata(i) = percentile(PercentileUpDown.Value, i)
                ' X is elapsed time, so step 3 with OutputInterval 30 plots at 90 s.
                Chart3.Series(CStr(HRR_order)).Points.AddXY(i * OutputInterval, temp_hrrdata(i))
            Next i
        Next
    End Sub

    'Updated procedure - to use new structure
    Private Sub RateOfHeatReleaseToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles RateOfHeatReleaseToolStripMenuItem1.Click

        Dim xlabel = "Heat Release Rate (kW)"
        Try
            'Check to see if numbertimesteps is greater than 0. If yes, proceed. If no, show MsgBox to run experiments first
            If NumberTimeSteps < 1 Then
                MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
                Exit Sub
            End If

            'Else calculate the percentiles
            Dim j, i As Integer
            Dim HRRSeries As Integer = 1
            Dim HRRIterations As Double = 1
            Dim HRRTime As Double = 0
            Dim HRRCurveNum As Integer = 4
            counter = 1
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                counter = Math.Ceiling(SimTime / OutputInterval)
            End If
            ' There is one row per whole percentile from 0 to 100 and one column per output step
            ' from 0 to counter. Row n, column i holds the n-th percentile across all iterations
            ' at time i * OutputInterval.
            Dim Percentile(100, counter) As Double         'arrays to use as indexers
            ReDim tempdatain(IterationsCompleted - 1)
            For i = 0 To counter                                   'for each time step
                For j = 0 To IterationsCompleted - 1               'for each num iteration
                    ' Only index HRRSeries (1) of the first dimension is read, so only that room's
                    ' results go into the table.
                    tempdatain(j) = mc_HRR(HRRSeries, i, j)
                Next j
                ' tempdatain is replaced by the sorted result at each step and refilled at the
                ' next one; the sort keeps its length of IterationsCompleted.
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                For n = 0 To 100
                    ' In VB, / always divides in floating point, so n / 100 steps through 0.00,
                    ' 0.01 ... 1.00 rather than truncating to 0.
                    Percentile(n, i) = StatsFunctions.Percentile(tempdatain, n / 100)
                Next n
            Next i

            ' The full 101-row table is passed on, and the row to display is chosen later from
            ' PercentileUpDown.
            include_percentiletimeseries(xlabel, Percentile)

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in RateofHeatReleaseToolStripMenuItem1_Click")
        End Try

    End Sub

    'Updated to call sub
    Private Sub UpperLayerTemperatureToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles UpperLayerTemperatureToolStripMenuItem1.Click

        Dim xlabel = "Upper Layer Temperature (C)"
        Try
            'Check to see if numbertimesteps is greater than 0. If yes, proceed. If no, show MsgBox to run experiments first
            If NumberTimeSteps < 1 Then
                MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
                Exit Sub
            End If

            'Else calculate the percentiles
            Dim j, i As Integer
            Dim HRRSeries As Integer = 1
            Dim HRRIterations As Double = 1
            Dim HRRTime As Double = 0
            Dim HRRCurveNum As Integer = 4
            counter = 1
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                counter = Math.Ceiling(SimTime / OutputInterval)
            End If
            Dim Percentile(100, counter) As Double         'arrays to use as indexers
            ReDim tempdatain(IterationsCompleted - 1)

            For i = 0 To counter                                   'for each time step
                For j = 0 To IterationsCompleted - 1               'for each num iteration
                    tempdatain(j) = mc_ULTemp(HRRSeries, i, j)
                Next j
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                For n = 0 To 100
                    Percentile(n, i) = StatsFunctions.Percentile(tempdatain, n / 100)
                Next n
            Next i

            include_percentiletimeseries(xlabel, Percentile)

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in UpperLayerTemperatureToolStripMenuItem1_Click")
        End Try

    End Sub

    'Updated - for new procedure for each time step
    Private Sub LowerLayerTemperatureToolStripMenuItem1_Click_1(sender As Object, e As EventArgs) Handles LowerLayerTemperatureToolStripMenuItem1.Click

        Dim xlabel = "Lower Layer Temperature (C)"
        Try
            'Check to see if numbertimesteps is greater than 0. If yes, proceed. If no, show MsgBox to run experiments first
            If NumberTimeSteps < 1 Then
                MsgBox("There is no data to plot, please run the simulation first.", vbExclamation)
                Exit Sub
            End If

            'Else calculate the percentiles
            Dim j, i As Integer
            Dim HRRSeries As Integer = 1
            Dim HRRIterations As Double = 1
            Dim HRRTime As Double = 0
            Dim HRRCurveNum As Integer = 4
            counter = 1
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                counter = Math.Ceiling(SimTime / OutputInterval)
            End If
            Dim Percentile(100, counter) As Double         'arrays to use as indexers
            ReDim tempdatain(IterationsCompleted - 1)

            For i = 0 To counter                                   'for each time step
                For j = 0 To IterationsCompleted - 1               'for each num iteration
                    tempdatain(j) = mc_LLTemp(HRRSeries, i, j)
                Next j
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                For n = 0 To 100
                    Percentile(n, i) = StatsFunctions.Percentile(tempdatain, n / 100)
                Next n
            Next i

            include_percentiletimeseries(xlabel, Percentile)

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in LowerLayerTemperatureToolStripMenuItem1_Click_1")
        End Try

    End Sub

    'Updated for new procedure for each time step
    Private Sub FEDGasesToolStripMenuItem1_Click_1(sender As Object, e As EventArgs) Handles FEDGasesToolStripMenuItem1.Click

        Dim xlabel = "FED gases (-)"
        Try
            'Else calculate the percentiles
            Dim j, i As Integer
            Dim HRRSeries As Integer = 1
            Dim HRRIterations As Double = 1
            Dim HRRTime As Double = 0
            Dim HRRCurveNum As Integer = 4
            counter = 1
            If IsNumeric(OutputInterval) And OutputInterval > 0 Then
                counter = Math.Ceiling(SimTime / OutputInterval)
            End If
            Dim Percentile(100, counter) As Double         'arrays to use as indexers
            ReDim tempdatain(IterationsCompleted - 1)

            For i = 0 To counter                                   'for each time step
                For j = 0 To IterationsCompleted - 1               'for each num iteration
                    tempdatain(j) = mc_FEDgas(HRRSeries, i, j)
                Next j
                tempdatain = StatsFunctions.Sort(tempdatain, SortingType.Ascending)
                For n = 0 To 100
                    Percentile(n, i) = StatsFunctions.Percentile(tempdatain, n / 100)
                Next n
            Next i

            include_percentiletimeseries(xlabel, Percentile)

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FEDGasesToolStripMenuItem1_Click_1")
        End Try

    End Sub

    Private Sub PowerLawDesignFireAlphaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PowerLawDesignFireAlphaToolStripMenuItem.Click

        'New calling structure of histogram/CDF procedures
        Dim xtitle, ytitle As String

        xtitle = "Fire Growth Alpha Coefficient"
        ytitle = "Fire Growth Alpha Coefficient (kW/s2)"
        graph_histogram(xtitle, ytitle, mc_AlphaT)

    End Sub

    Private Sub PowerLawDesignFirePeakHRRToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PowerLawDesignFirePeakHRRToolStripMenuItem.Click

        'New calling structure of histogram/CDF procedures
        Dim xtitle, ytitle As String

        xtitle = "Power Law Design Fire - Peak HRR"
        ytitle = "Power Law Design Fire - Peak HRR (kW)"
        graph_histogram(xtitle, ytitle, mc_PeakHRR)

    End Sub

    Private Sub PowerLawToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PowerLawToolStripMenuItem.Click

        'New calling structure of histogram/CDF procedures
        Dim xtitle, ytitle As String

        xtitle = "Alpha T"
        ytitle = "Power Law Design Fire - Alpha Coefficient (kW/s2)"
        graph_CDF(xtitle, ytitle, mc_AlphaT)

    End Sub

    Private Sub PowerLawDesignFirePeakHRRToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles PowerLawDesignFirePeakHRRToolStripMenuItem1.Click

        'New calling structure of histogram/CDF procedures
        Dim xtitle, ytitle As String

        xtitle = "Peak HRR"
        ytitle = "Power Law Design Fire - Peak HRR (kW)"
        graph_CDF(xtitle, ytitle, mc_PeakHRR)

    End Sub

    Private Sub FireGrowthCoefficientfittedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FireGrowthCoefficientfittedToolStripMenuItem.Click

        'Export data to excel file
        Chart1.Visible = False
        Chart2.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False
        ToolStrip1.Visible = False
        PageToolStripMenuItem.Visible = True
        PrintPreviewToolStripMenuItem.Visible = True
        PrintToolStripMenuItem.Visible = True
        Panel1.BringToFront()
        Chart3.Series.Clear()
        Chart3.ChartAreas("ChartArea1").AxisY.Title = "Fire Growth Alpha Coefficient Fitted (kW/s2)"

        ExportDataToExcelToolStripMenuItem.PerformClick()
        ' The graph is closed as soon as the export returns, so this chart is never left on
        ' screen.
        CloseGraphToolStripMenuItem.PerformClick()

    End Sub

    Private Sub txtSimTime_LostFocus(sender As Object, e As EventArgs) Handles txtSimTime.LostFocus

        If IsNumeric(txtSimTime.Text) AndAlso CInt(txtSimTime.Text) > 0 Then
            ' This takes only numeric text that passes the same greater-than-zero rule as
            ' Validating.
            SimTime = txtSimTime.Text
        End If

    End Sub

    Private Sub txtSimTime_Validated(sender As Object, e As EventArgs) Handles txtSimTime.Validated

        ErrorProvider1.Clear()
        ' Validated runs only after Validating passes, so the text here is numeric and rounds to a
        ' positive integer.
        SimTime = txtSimTime.Text

    End Sub

    Private Sub txtSimTime_Validating(sender As Object, e As CancelEventArgs) Handles txtSimTime.Validating

        If IsNumeric(txtSimTime.Text) Then
            ' CInt rounds to the nearest even integer at .5, so "0.4" and "0.5" become 0 and are
            ' rejected, while "0.6" becomes 1 and passes. Numeric text beyond the Integer range
            ' makes CInt throw in this handler.
            If (CInt(txtSimTime.Text) > 0) Then
                Exit Sub
            End If
        End If

        ' Cancelling keeps focus in the box and skips Validated, so rejected text never reaches
        ' SimTime through that path.
        e.Cancel = True
        txtSimTime.Select(0, txtSimTime.Text.Length)
        ErrorProvider1.SetError(txtSimTime, "Invalid Entry. Simulation time must be greater than 0 sec.")

    End Sub

    Private Sub txtNumberIterations_Validated(sender As Object, e As EventArgs) Handles txtNumberIterations.Validated

        ErrorProvider1.Clear()
        NumberIterations = txtNumberIterations.Text

    End Sub

    Private Sub txtNumberIterations_Validating(sender As Object, e As CancelEventArgs) Handles txtNumberIterations.Validating

        If IsNumeric(txtNumberIterations.Text) Then
            ' The same rounding applies as for the simulation time, so "0.5" iterations is
            ' rejected and "1.4" is accepted.
            If (CInt(txtNumberIterations.Text) > 0) Then
                Exit Sub
            End If
        End If

        e.Cancel = True
        txtNumberIterations.Select(0, txtNumberIterations.Text.Length)
        ErrorProvider1.SetError(txtNumberIterations, "Invalid Entry. Number of iterations must be greater than 0.")

    End Sub

    Private Sub txtExcelInterval_LostFocus(sender As Object, e As EventArgs) Handles txtExcelInterval.LostFocus

        If IsNumeric(txtExcelInterval.Text) AndAlso CInt(txtExcelInterval.Text) > 0 Then
            ' As with the simulation time, only text that passes Validating's greater-than-zero
            ' rule is taken.
            ExcelInterval = txtExcelInterval.Text
        End If

    End Sub

    Private Sub txtExcelInterval_Validated(sender As Object, e As EventArgs) Handles txtExcelInterval.Validated

        ErrorProvider1.Clear()
        ExcelInterval = txtExcelInterval.Text

    End Sub

    Private Sub txtExcelInterval_Validating(sender As Object, e As CancelEventArgs) Handles txtExcelInterval.Validating

        If IsNumeric(txtExcelInterval.Text) Then
            If (CInt(txtExcelInterval.Text) > 0) Then
                Exit Sub
            End If
        End If

        e.Cancel = True
        txtExcelInterval.Select(0, txtExcelInterval.Text.Length)
        ErrorProvider1.SetError(txtExcelInterval, "Invalid Entry. Time interval for output must be greater than 0 sec.")

    End Sub

    Private Sub txtDisplayInterval_LostFocus(sender As Object, e As EventArgs) Handles txtDisplayInterval.LostFocus

        If IsNumeric(txtDisplayInterval.Text) AndAlso CInt(txtDisplayInterval.Text) >= Timestep Then
            DisplayInterval = txtDisplayInterval.Text
        End If

    End Sub

    Private Sub txtDisplayInterval_Validated(sender As Object, e As EventArgs) Handles txtDisplayInterval.Validated

        ErrorProvider1.Clear()
        DisplayInterval = txtDisplayInterval.Text

    End Sub

    Private Sub txtDisplayInterval_Validating(sender As Object, e As CancelEventArgs) Handles txtDisplayInterval.Validating

        If IsNumeric(txtDisplayInterval.Text) Then
            ' The display interval may not be shorter than the simulation time step. The message
            ' quotes Timestep so that the stated limit matches this check.
            If (CInt(txtDisplayInterval.Text) >= Timestep) Then
                Exit Sub
            End If
        End If

        e.Cancel = True
        txtDisplayInterval.Select(0, txtDisplayInterval.Text.Length)
        ErrorProvider1.SetError(txtDisplayInterval, "Invalid Entry. Time interval for displaying results must be greater than or equal to " & Timestep.ToString & " sec.")

    End Sub

    Private Sub txtSimTime_TextChanged(sender As Object, e As EventArgs) Handles txtSimTime.TextChanged

    End Sub
End Class
