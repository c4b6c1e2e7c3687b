' Plots the Monte Carlo samples of the fan inputs for the fan picked in NumericUpDownCounter: the
' plain menu items draw frequency histograms on Chart1, and the items ending in 1 (plus
' FanReliabilityToolStripMenuItem and SystemReliabiityToolStripMenuItem) draw cumulative plots on
' Chart2. Each handler takes row fanid - 1 of a per-fan sample array (mc_fanstarttime,
' mc_fanpressurelimit, mc_fanflowrate, mc_fanIDreliability) and copies it into the shared buffer
' tempdatain. It then records the quantity in the shared field xtitle. When the fan number
' changes, NumericUpDownCounter_ValueChanged reads xtitle and the visibility of Chart1 and Chart2
' to work out which handler to click again. The cumulative handlers need a finished simulation,
' meaning NumberTimeSteps is at least 1, and a fan distribution entry that is not "None".
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.Compatibility
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Matrix
Imports CenterSpace.NMath.Stats
Imports CenterSpace.NMath.Stats.StatsFunctions

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Draws a frequency histogram of the sampled fan start times for one fan on Chart1. It fills
    ''' tempdatain and the chart series, then hands both to show_histogram_input.
    ''' </summary>
    Private Sub StartTimeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartTimeToolStripMenuItem.Click
        Dim j As Integer, fanid As Integer, histname As String
        Dim Title As String

        ' fanid is read after the Maximum is set. If NumFans is
        ' below the current Value, the control lowers Value and raises ValueChanged, which redraws
        ' this plot again.
        NumericUpDownCounter.Maximum = NumFans
        fanid = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Fan ID"

        Try
            ' The buffer is sized from the iteration dimension of the sample array, which is its
            ' second index, but it is filled for NumberIterations entries. It therefore expects
            ' that array to hold at least NumberIterations columns.
            j = mc_fanstarttime.GetLength(1)
            ReDim tempdatain(j - 1)
            For i = 1 To NumberIterations
                ' The counter is 1-based, so fan 1 is row 0 of the sample array.
                tempdatain(i - 1) = mc_fanstarttime(fanid - 1, i - 1)
            Next i

            'graph input distribution data
            xtitle = " Fan Start Time (s)"
            ' The title reports IterationsCompleted rather than NumberIterations, because only
            ' completed iterations are put on the chart below.
            histname = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Fan " & fanid
            Chart1.Titles("Title1").Text = histname
            ' The series is cleared and re-added, so switching fan or quantity replaces the old
            ' points instead of stacking them onto the previous plot.
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' Only the first IterationsCompleted samples are plotted. With zero completed
            ' iterations the loop adds nothing and the series stays empty.
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_fanstarttime(fanid - 1, i))
            Next

            ' This is called last, after both Chart1's series and tempdatain hold the chosen fan's
            ' data.
            show_histogram_input()

        Catch ex As Exception
            ' Any failure in the block, for example an index past the array bounds, ends up here.
            ' The message box title names the handler so the source of the error can be told
            ' apart.
            MsgBox(Err.Description, vbOKOnly, "Exception in StartTimeToolStripMenuItem_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as the start-time histogram, applied to the fan maximum pressure difference
    ''' samples in mc_fanpressurelimit.
    ''' </summary>
    Private Sub PressureLimitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PressureLimitToolStripMenuItem.Click


        Dim j As Integer, fanid As Integer, histname As String
        Dim Title As String


        NumericUpDownCounter.Maximum = NumFans
        fanid = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Fan ID"

        Try

            ' The iteration count is again taken from the second dimension. The fan row is chosen
            ' by fanid - 1.
            j = mc_fanpressurelimit.GetLength(1)
            ReDim tempdatain(j - 1)
            For i = 1 To NumberIterations
                tempdatain(i - 1) = mc_fanpressurelimit(fanid - 1, i - 1)
            Next i

            'graph input distribution data
            xtitle = " Fan Max Pressure Diff (Pa)"
            histname = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Fan " & fanid
            Chart1.Titles("Title1").Text = histname
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_fanpressurelimit(fanid - 1, i))
            Next

            show_histogram_input()

        Catch ex As Exception
            ' The error text is taken from Err.Description, which VB fills in for the exception
            ' caught here.
            MsgBox(Err.Description, vbOKOnly, "Exception in PressureLimitToolStripMenuItem_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The system reliability has no per-fan row, so the fan counter and its label are hidden and
    ''' the whole mc_FanReliability array is passed to graph_histogram.
    ''' </summary>
    Private Sub SystemReliabilityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SystemReliabilityToolStripMenuItem.Click
        Dim Title As String
        Title = "Mechanical Ventilation Reliability"
        xtitle = "Mechanical Ventilation System Reliability (-)"
        NumericUpDownCounter.Visible = False
        Label3.Visible = False
        graph_histogram(Title, xtitle, mc_FanReliability)
    End Sub
    ''' <summary>
    ''' Draws the empirical cumulative distribution of one fan's sampled flow rate on Chart2, and
    ''' puts the sample's 90th percentile in the chart title.
    ''' </summary>
    Private Sub FlowRateToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlowRateToolStripMenuItem1.Click
        Dim ph As Double
        Dim Cname As New String("")
        Dim tmin As Double
        Dim j As Integer
        Dim iters As Integer
        Dim H, k As Integer
        Dim cumprop As Double
        Dim cumvar As Double
        Dim temparray(,,) As Double
        Dim pstr As String
        Dim idims0data As Integer
        Dim idims1data As Integer
        Dim idims2data As Integer


        Dim fanid As Integer
        tmin = 0.01
        Label3.Visible = True
        Label3.Text = "Fan ID"

        ' NumberTimeSteps below 1 means no simulation results exist, so the handler stops before
        ' touching any sample array.
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Only the first distribution whose varname is "fanflowrate" is checked. If no entry has
        ' that name the loop ends without exiting, and the plot goes ahead.
        oDistributions = FanDB.GetFanDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        For Each oDistributionitem In oDistributions
            If oDistributionitem.varname = "fanflowrate" Then
                If oDistributionitem.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                Exit For
            End If
        Next

        Try
            ' The room, iteration and other selectors belong to other plots, so they are hidden
            ' and only the fan counter is shown.
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Visible = False
            Label40.Visible = False
            ' Setting Minimum to 1 keeps fanid - 1 at 0 or above, which is a valid row index.
            NumericUpDownCounter.Minimum = 1
            NumericUpDownCounter.Maximum = NumFans
            fanid = CInt(NumericUpDownCounter.Value)
            NumericUpDownCounter.Visible = True
            Label3.Visible = True
            Label3.Text = "Fan ID"

            xtitle = " Fan Flow Rate (m3/s)"
            ' counter and room are shared fields. room = 1 picks the chart series named "Room 1",
            ' which the points loop below writes into.
            counter = 1
            room = 1
            ph = 0.0#
            ' cdf_include_input is given the axis title with the fan number and a zero ph. After
            ' this call the series "Room " & room must exist, or the AddXY lookup below throws
            ' into the catch.
            cdf_include_input(xtitle & " - Fan " & fanid, Cname, ph, room)
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"
            'Changes the label format of 0.000
            ReDim tempdatain(IterationsCompleted - 1)
            ' The buffer holds exactly IterationsCompleted samples. With zero completed iterations
            ' it is an empty array and neither loop runs.
            For j = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_fanflowrate(fanid - 1, j)
            Next j
            ' Sorting ascending is what turns the loop below into a CDF: the j-th smallest value
            ' is paired with the fraction j/(n-1) of samples at or below it.
            tempdatain = Sort(tempdatain, SortingType.Ascending)
            ' Here is a worked example with 11 completed iterations: j = 5 is plotted at y = 5/10
            ' = 0.5. With only one completed iteration the single sample is plotted at y = 0.
            For j = 0 To IterationsCompleted - 1
                ' cdftempdata keeps the percentile of the sorted sample at the same fraction as
                ' the plotted point, in slot (0, 0, j). The Math.Max guard stops a divide by zero
                ' when only one iteration is done.
                cdftempdata(0, 0, j) = Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' The 90th percentile is formatted with three decimals, so a value of 0.12345 shows as
            ' "0.123".
            pstr = String.Format("{0:f3}", Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & pstr

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in FlowRateToolStripMenuItem1_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Redraws the current plot for the newly chosen fan by clicking the menu item that first drew
    ''' it. That item is identified by the text stored in xtitle.
    ''' </summary>
    Private Sub NumericUpDownCounter_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownCounter.ValueChanged
        ' Histogram handlers are on Chart1. Each case string must match, leading space included,
        ' the xtitle that its handler assigns, or nothing is redrawn.
        If Chart1.Visible Then
            Select Case xtitle
                Case " Fan Flow Rate (m3/s)"
                    FlowRateToolStripMenuItem.PerformClick()
                Case " Fan Start Time (s)"
                    StartTimeToolStripMenuItem.PerformClick()
                Case " Fan Max Pressure Diff (Pa)"
                    PressureLimitToolStripMenuItem.PerformClick()
                Case " Mechanical Ventilation System Reliability (-)"
                    SystemReliabilityToolStripMenuItem.PerformClick()
                Case " Fan Reliability (-)"
                    FanReliabilityToolStripMenuItem1.PerformClick()
                Case " Vent open time (sec)"
                    OpeningTimeToolStripMenuItem.PerformClick()
                Case " Vent open duration (sec)"
                    OpeningDurationToolStripMenuItem.PerformClick()
                Case " Room length (m)"
                    LengthToolStripMenuItem.PerformClick()
                Case " Room width (m)"
                    WidthToolStripMenuItem.PerformClick()
            End Select
        End If

        ' Cumulative handlers are on Chart2. If both charts are visible, both blocks run and two
        ' plots are redrawn.
        If Chart2.Visible Then
            Select Case xtitle
                Case " Fan Flow Rate (m3/s)"
                    ' Chart2 redraws use the menu items that draw on Chart2, such as
                    ' FlowRateToolStripMenuItem1, not the Chart1 histogram items.
                    FlowRateToolStripMenuItem1.PerformClick()
                Case " Fan Start Time (s)"
                    StartTimeToolStripMenuItem1.PerformClick()
                Case " Fan Max Pressure Diff (Pa)"
                    PressureLimitToolStripMenuItem1.PerformClick()
                Case " Fan Reliability (-)"
                    FanReliabilityToolStripMenuItem.PerformClick()
                Case " Mechanical Ventilation System Reliability (-)"
                    SystemReliabiityToolStripMenuItem.PerformClick()
                Case " Vent open time (sec)"
                    OpeningTimeToolStripMenuItem1.PerformClick()
                Case " Vent open duration (sec)"
                    OpeningDurationToolStripMenuItem1.PerformClick()
                Case " Room length (m)"
                    LengthToolStripMenuItem1.PerformClick()
                Case " Room width (m)"
                    WidthToolStripMenuItem1.PerformClick()

            End Select
        End If

    End Sub
    ''' <summary>
    ''' Cumulative-distribution plot of one fan's maximum pressure difference samples. It uses the
    ''' same checks, sort and percentile steps as the flow-rate plot, but reads mc_fanpressurelimit
    ''' and the "fanpressurelimit" distribution entry.
    ''' </summary>
    Private Sub PressureLimitToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PressureLimitToolStripMenuItem1.Click
        Dim ph As Double
        Dim Cname As New String("")
        Dim tmin As Double
        Dim j As Integer
        Dim iters As Integer
        Dim H, k As Integer
        Dim cumprop As Double
        Dim cumvar As Double
        Dim temparray(,,) As Double
        Dim pstr As String
        Dim idims0data As Integer
        Dim idims1data As Integer
        Dim idims2data As Integer

        Dim fanid As Integer
        tmin = 0.01
        Label3.Visible = True
        Label3.Text = "Fan ID"

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        'check if there is data (distributions defined for pressure limit

        oDistributions = FanDB.GetFanDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        ' Only the first entry named "fanpressurelimit" is tested. A missing entry lets the plot
        ' continue.
        For Each oDistributionitem In oDistributions
            If oDistributionitem.varname = "fanpressurelimit" Then
                If oDistributionitem.distribution = "None" Then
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
            IterationUpDown.Visible = False
            Label40.Visible = False
            NumericUpDownCounter.Minimum = 1
            NumericUpDownCounter.Maximum = NumFans
            fanid = CInt(NumericUpDownCounter.Value)
            NumericUpDownCounter.Visible = True
            Label3.Visible = True
            Label3.Text = "Fan ID"

            xtitle = " Fan Max Pressure Diff (Pa)"
            counter = 1
            room = 1
            ph = 0.0#
            ' The axis title carries the fan number, so a redraw from the counter shows the newly
            ' chosen fan.
            cdf_include_input(xtitle & " - Fan " & fanid, Cname, ph, room)
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"
            'Changes the label format of 0.000
            ReDim tempdatain(IterationsCompleted - 1)
            For j = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_fanpressurelimit(fanid - 1, j)
            Next j
            ' The sort must come before the loop, because point j is plotted at fraction j/(n-1).
            ' For example, with 5 samples the third smallest is plotted at 2/4 = 0.5.
            tempdatain = Sort(tempdatain, SortingType.Ascending)
            For j = 0 To IterationsCompleted - 1
                cdftempdata(0, 0, j) = Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' The percentile is computed on the sorted buffer, which holds only this fan's
            ' completed iterations.
            pstr = String.Format("{0:f3}", Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & pstr

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in PressureLimitToolStripMenuItem1_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Cumulative-distribution plot of one fan's start times from mc_fanstarttime. Its guards and
    ''' steps match the flow-rate plot, keyed on the "fanstarttime" distribution entry.
    ''' </summary>
    Private Sub StartTimeToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartTimeToolStripMenuItem1.Click
        Dim ph As Double
        Dim Cname As New String("")
        Dim tmin As Double
        Dim i, j As Integer
        Dim iters As Integer
        Dim H, k As Integer
        Dim cumprop As Double
        Dim cumvar As Double
        Dim temparray(,,) As Double
        Dim pstr As String
        Dim idims0data As Integer
        Dim idims1data As Integer
        Dim idims2data As Integer

        Dim fanid As Integer
        tmin = 0.01
        Label3.Visible = True
        Label3.Text = "Fan ID"

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        oDistributions = FanDB.GetFanDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        For Each oDistributionitem In oDistributions
            ' Matching is by exact string, so an entry whose varname differs in spelling or case
            ' counts as absent and does not block the plot.
            If oDistributionitem.varname = "fanstarttime" Then
                If oDistributionitem.distribution = "None" Then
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
            IterationUpDown.Visible = False
            Label40.Visible = False
            NumericUpDownCounter.Minimum = 1
            NumericUpDownCounter.Maximum = NumFans
            fanid = CInt(NumericUpDownCounter.Value)
            NumericUpDownCounter.Visible = True
            Label3.Visible = True
            Label3.Text = "Fan ID"

            xtitle = " Fan Start Time (s)"
            counter = 1
            room = 1
            ph = 0.0#
            ' xtitle is set before this call and before any point is added. A later counter change
            ' can then find this handler even if plotting fails partway.
            cdf_include_input(xtitle & " - Fan " & fanid, Cname, ph, room)
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"
            'Changes the label format of 0.000
            ReDim tempdatain(IterationsCompleted - 1)
            For j = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_fanstarttime(fanid - 1, j)
            Next j
            tempdatain = Sort(tempdatain, SortingType.Ascending)
            For j = 0 To IterationsCompleted - 1
                ' With 3 completed iterations the fractions are 0, 0.5 and 1, so the smallest,
                ' middle and largest start times are plotted at those heights.
                cdftempdata(0, 0, j) = Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))

                Chart2.Series("Room " & room).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' The title shows the 90th percentile of the sorted start-time sample to three
            ' decimals.
            pstr = String.Format("{0:f3}", Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & pstr

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in StartTimeToolStripMenuItem1_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Cumulative plot of the system reliability array, drawn by graph_CDF. Unlike the per-fan
    ''' plots it selects no fan row, and it hides only the room selector and its label.
    ''' </summary>
    Private Sub SystemReliabiityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SystemReliabiityToolStripMenuItem.Click
        Dim Title As String
        Title = "Mechanical Ventilation Reliability"
        Dim name As String
        name = "Mechanical Ventilation System Reliability (-)"
        graph_CDF(Title, name, mc_FanReliability)
        NumericUpDownRoom.Visible = False
        Label19.Visible = False
    End Sub
    ''' <summary>
    ''' Cumulative-distribution plot of one fan's reliability samples from mc_fanIDreliability,
    ''' gated on the "fanreliability" distribution entry. Apart from that it follows the same steps
    ''' as the flow-rate plot.
    ''' </summary>
    Private Sub FanReliabilityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FanReliabilityToolStripMenuItem.Click
        Dim ph As Double
        Dim Cname As New String("")
        Dim tmin As Double
        Dim j As Integer
        Dim iters As Integer
        Dim H, k As Integer
        Dim cumprop As Double
        Dim cumvar As Double
        Dim temparray(,,) As Double
        Dim pstr As String
        Dim idims0data As Integer
        Dim idims1data As Integer
        Dim idims2data As Integer

        Dim fanid As Integer
        tmin = 0.01
        Label3.Visible = True
        Label3.Text = "Fan ID"

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        oDistributions = FanDB.GetFanDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Exit Sub
        End If

        For Each oDistributionitem In oDistributions
            If oDistributionitem.varname = "fanreliability" Then
                If oDistributionitem.distribution = "None" Then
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
            IterationUpDown.Visible = False
            Label40.Visible = False
            NumericUpDownCounter.Minimum = 1
            NumericUpDownCounter.Maximum = NumFans
            fanid = CInt(NumericUpDownCounter.Value)
            NumericUpDownCounter.Visible = True
            Label3.Visible = True
            Label3.Text = "Fan ID"

            ' This xtitle text is what the counter handler matches to click this item again when
            ' Chart2 is visible.
            xtitle = " Fan Reliability (-)"
            counter = 1
            room = 1
            ph = 0.0#
            cdf_include_input(xtitle & " - Fan " & fanid, Cname, ph, room)
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"
            'Changes the label format of 0.000
            ReDim tempdatain(IterationsCompleted - 1)
            For j = 0 To IterationsCompleted - 1
                ' The samples are read from mc_fanIDreliability, not mc_FanReliability. The latter
                ' has no fan row and is plotted by the system reliability items.
                tempdatain(j) = mc_fanIDreliability(fanid - 1, j)
            Next j
            tempdatain = Sort(tempdatain, SortingType.Ascending)
            For j = 0 To IterationsCompleted - 1
                ' Each stored percentile and plotted height uses the same fraction, so
                ' cdftempdata(0, 0, j) matches point j on the chart.
                cdftempdata(0, 0, j) = Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & room).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            pstr = String.Format("{0:f3}", Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " & pstr

        Catch ex As Exception
            ' Errors anywhere in the plotting block, including a missing "Room 1" series, are
            ' shown here instead of being raised to the caller.
            MsgBox(Err.Description, vbOKOnly, "Exception in FanReliabilityToolStripMenuItem_Click")
        End Try

    End Sub


End Class
