Imports System.Drawing.Printing
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

#Region "Charts, log and printing"

    ''' <summary>
    ''' Hides the two autosave checkboxes while Chart3 (the time-series chart) is on screen and
    ''' shows them again when it is hidden, so they always take the opposite of Chart3's visibility.
    ''' </summary>
    Private Sub Chart3_VisibleChanged(sender As Object, e As EventArgs) Handles Chart3.VisibleChanged
        If Chart3.Visible = True Then
            ChkAutosavePdf.Visible = False
            chkAutosaveXL.Visible = False
        End If

        If Chart3.Visible = False Then
            ChkAutosavePdf.Visible = True
            chkAutosaveXL.Visible = True
        End If
    End Sub

    Private Sub ClearLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearLogToolStripMenuItem.Click
        rtb_log.Clear()
    End Sub

    ''' <summary>
    ''' Unlike the chart copy below, this works on the log box whatever opened the menu, and it
    ''' skips an empty log.
    ''' </summary>
    Private Sub ToolStripMenuItem10_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem10.Click
        'Copy log to clipboard (the log box has its shortcuts turned off)
        If rtb_log.TextLength > 0 Then Clipboard.SetText(rtb_log.Text)
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        'Copy graph to clipboard
        Dim ch As Chart = TryCast(ContextMenuStrip1.SourceControl, Chart)
        ' When the menu was opened over something other than a chart, it falls back to whichever
        ' chart is on screen. If none is shown, nothing is copied.
        If ch Is Nothing Then ch = visible_chart()
        If ch Is Nothing Then Exit Sub
        Try
            Using ms As New IO.MemoryStream
                ' The chart renders itself as a bitmap into memory rather than to a file, so no
                ' temporary file is left behind.
                ch.SaveImage(ms, ChartImageFormat.Bmp)
                Using img As Image = Image.FromStream(ms)
                    ' Image.FromStream needs its stream to stay open for the image's lifetime.
                    ' Copying it into a new Bitmap lets both the stream and the decoded image be
                    ' disposed on leaving the Using blocks while the clipboard keeps the copy.
                    Clipboard.SetImage(New Bitmap(img))
                End Using
            End Using
        Catch ex As Exception
            ' In VB a Catch also fills the Err object, so Err.Description here is the message of
            ' the exception just caught.
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem1_Click")
        End Try
    End Sub

    Private Sub PageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PageToolStripMenuItem.Click
        Try
            Using dlg As New PageSetupDialog
                ' The page setup dialog edits PrintDocument1's own page settings, so the margins
                ' chosen here are the MarginBounds that PrintPage scales the chart into.
                dlg.Document = PrintDocument1
                dlg.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in PageToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub PrintPreviewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintPreviewToolStripMenuItem.Click
        Try
            ' Mono's preview prints through the document's print controller where that is one with a
            ' status dialog (as Print's dialog leaves it), and else puts its preview controller in
            ' its place and leaves it there, so that Print reaches no printer: it is given none, and
            ' the document gets its own back.
            Dim controller = PrintDocument1.PrintController
            PrintDocument1.PrintController = Nothing
            PrintPreviewDialog1.Document = PrintDocument1
            PrintPreviewDialog1.ShowDialog(Me)
            PrintDocument1.PrintController = controller
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in PrintPreviewToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub PrintToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintToolStripMenuItem.Click
        Try
            PrintDialog1.Document = PrintDocument1
            ' Printing starts only on OK. PrintDocument1 then raises PrintPage, which draws
            ' whichever chart is visible at that moment.
            If PrintDialog1.ShowDialog(Me) = DialogResult.OK Then PrintDocument1.Print()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in PrintToolStripMenuItem_Click")
        End Try
    End Sub

    ''' <summary>Prints the chart on screen within the page margins.</summary>
    Private Sub PrintDocument1_PrintPage(sender As Object, e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim ch As Chart = visible_chart()
        ' With no chart on screen, the page is still sent but stays blank. PrintPaint scales the
        ' chart to fit the margin rectangle.
        If ch IsNot Nothing Then ch.Printing.PrintPaint(e.Graphics, e.MarginBounds)
        ' Every print job is exactly one page: one chart.
        e.HasMorePages = False
    End Sub

#End Region

#Region "Histograms: inputs"

    Private Sub FanReliabilityToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles FanReliabilityToolStripMenuItem1.Click
        ' The fan selector is 1-based and capped at NumFans. WinForms pulls Value down when
        ' Maximum drops below it, so fanid stays in range. For example, fan 2 reads row 1 of
        ' mc_fanIDreliability.
        NumericUpDownCounter.Maximum = NumFans
        Dim fanid As Integer = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Fan ID"

        ' The selector is shown before this check, so it stays visible even when there are no
        ' samples to plot.
        If mc_fanIDreliability Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            ' xtitle is the form-wide name of the plot on screen, which later redraws rely on. The
            ' axis title adds the fan number to it.
            xtitle = " Fan Reliability (-)"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Fan " & fanid
            Chart1.Titles("Title1").Text = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' One point per completed iteration, taken from the fan's row. Binning is left to
            ' show_histogram_input.
            For i As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_fanIDreliability(fanid - 1, i))
            Next

            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception in FanReliabilityToolStripMenuItem1_Click")
        End Try
    End Sub

    Private Sub LengthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LengthToolStripMenuItem.Click
        ' Length and width share one helper. Only the axis title and the sample array differ.
        room_histogram(" Room length (m)", mc_room_length)
    End Sub

    Private Sub WidthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WidthToolStripMenuItem.Click
        room_histogram(" Room width (m)", mc_room_width)
    End Sub

    ''' <summary>Histogram in Chart1 of a room dimension's samples for the room in NumericUpDownCounter.</summary>
    Private Sub room_histogram(ByVal xtitle2 As String, ByVal mc_data(,) As Double)
        ' Room IDs are 1-based on the selector and 0-based in the array. Room 3, for example,
        ' reads row 2 of mc_data.
        NumericUpDownCounter.Maximum = NumberRooms
        Dim roomid As Integer = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Room ID"

        If mc_data Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            xtitle = xtitle2
            ' The room number goes only into the axis title. xtitle keeps the bare name so a
            ' redraw can rebuild the title for another room.
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Room " & CStr(roomid)
            Chart1.Titles("Title1").Text = "Input Data - Frequency Plot: " & CStr(IterationsCompleted) & " iterations "
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_data(roomid - 1, i))
            Next

            show_histogram_input()

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in room_histogram")
        End Try
    End Sub

#End Region

#Region "Histograms: outputs"

    Private Sub NoOfSprinklersOperatedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NoOfSprinklersOperatedToolStripMenuItem.Click
        If mc_sprnum Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If

        ' room and counter are form-level fields. They pick the first two indices of mc_sprnum
        ' (room, then output step), and the third index is the iteration.
        room = 1
        Try
            ' Update_Histogram redraws from tempdata when the room or time changes.
            Array.Copy(mc_sprnum, tempdata, mc_sprnum.Length)
            xtitle = " No. Sprinklers Operated"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
            ' Only the current step of room 1 is plotted at first. Later room or time changes
            ' redraw from tempdata.
            Chart1.Titles("Title1").Text = "Output Data - Frequency Plot: " & IterationsCompleted & " iterations"
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i As Integer = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_sprnum(room, counter, i))
            Next

            ' The time selector starts at one output interval, so step zero is never offered for
            ' this plot.
            NumericUpDown1.Minimum = OutputInterval
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in NoOfSprinklersOperatedToolStripMenuItem_Click")
        End Try
    End Sub

    Private Sub TimeEquivNHLCeilingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeEquivNHLCeilingToolStripMenuItem.Click
        ' Rows of timeequiv: 0 VM2, 1 ceiling, 2 wall, 4 floor. No menu item here asks for row 3,
        ' and timeequiv_name maps row 4 through its Case Else to the floor title.
        timeequiv_histogram(1)
    End Sub

    Private Sub TimeEquivNHLWallToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles TimeEquivNHLWallToolStripMenuItem1.Click
        timeequiv_histogram(2)
    End Sub

    Private Sub TimeEquivNHLFloorToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles TimeEquivNHLFloorToolStripMenuItem1.Click
        timeequiv_histogram(4)
    End Sub

    Private Sub TimeEquivVM2ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeEquivVM2ToolStripMenuItem.Click
        timeequiv_histogram(0)
    End Sub

#End Region

#Region "Cumulative distributions: inputs"

    Private Sub ToolStripMenuItem44_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem44.Click
        xtitle = " C-Factor - Sprinkler 1"
        ' Looks up the sprinkler distribution named "cfactor" with id 1 and plots row 0 of
        ' mc_cfactor. The format string sets both the axis labels and the 90th percentile shown in
        ' the title.
        graph_component_CDF(SprinklerDB.GetSprDistributions(), "cfactor", xtitle, mc_cfactor, 1, "0.00")
    End Sub

    Private Sub ToolStripMenuItem45_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem45.Click
        xtitle = " Activation Temperature (C) - Sprinkler 1"
        graph_component_CDF(SprinklerDB.GetSprDistributions(), "acttemp", xtitle, mc_acttemp, 1, "0.0")
    End Sub

    Private Sub ToolStripMenuItem46_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem46.Click
        xtitle = " Distance Below Ceiling (m) - Sprinkler 1"
        graph_component_CDF(SprinklerDB.GetSprDistributions(), "sprz", xtitle, mc_dist, 1, "0.000")
    End Sub

    Private Sub ToolStripMenuItem47_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem47.Click
        xtitle = " Water Spray Density (mm/min) - Sprinkler 1"
        graph_component_CDF(SprinklerDB.GetSprDistributions(), "sprdensity", xtitle, mc_waterdensity, 1, "0.00")
    End Sub

    Private Sub ToolStripMenuItem50_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem50.Click
        ' graph_CDF takes the variable's distribution name, the axis title and the samples,
        ' without a component id.
        graph_CDF("Soot Preflashover Yield", "Preflashover Soot Yield (g/g)", mc_presoot)
    End Sub

    Private Sub ToolStripMenuItem51_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem51.Click
        graph_CDF("CO Preflashover Yield", "Preflashover CO Yield (g/g)", mc_preCO)
    End Sub

    Private Sub LengthToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles LengthToolStripMenuItem1.Click
        ' The varname is matched together with the room ID against the room distributions, so each
        ' room's own distribution is checked.
        room_CDF(" Room length (m)", "length", mc_room_length)
    End Sub

    Private Sub WidthToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles WidthToolStripMenuItem1.Click
        room_CDF(" Room width (m)", "width", mc_room_width)
    End Sub

    ''' <summary>CDF in Chart2 of a room dimension's samples for the room in NumericUpDownCounter.</summary>
    Private Sub room_CDF(ByVal xtitle2 As String, ByVal varname As String, ByVal mc_data(,) As Double)
        ' Minimum is set before Maximum, and Maximum is at least 1. With NumberRooms = 0 the
        ' selector range becomes 1 to 1, and CInt of its Value never yields room 0.
        NumericUpDownCounter.Minimum = 1
        NumericUpDownCounter.Maximum = Math.Max(1, NumberRooms)
        Dim roomid As Integer = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Room ID"

        xtitle = xtitle2
        ' roomid is passed as the component id: it selects both the distribution entry and the
        ' sample row roomid - 1. The axis title carries the room number.
        graph_component_CDF(DistributionClass.GetRoomDistributions(), varname, xtitle & " - Room " & CStr(roomid), mc_data, roomid, "0.00")
    End Sub

#End Region

#Region "Cumulative distributions: outputs"

    Private Sub ToolStripMenuItem53_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem53.Click
        ' Output CDFs open at room 1 and output step 1, and Update_cdf draws them. The leading
        ' space in each title matches the titles Update_cdf reads.
        show_output_cdf(" Upper Layer Temperature (C)", mc_ULTemp)
    End Sub

    Private Sub ToolStripMenuItem54_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem54.Click
        show_output_cdf(" Lower Layer Temperature (C)", mc_LLTemp)
    End Sub

    Private Sub ToolStripMenuItem55_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem55.Click
        show_output_cdf(" Layer Height (m)", mc_LayerHeight)
    End Sub

    Private Sub ToolStripMenuItem56_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem56.Click
        show_output_cdf(" FED Gases", mc_FEDgas)
    End Sub

    Private Sub ToolStripMenuItem57_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem57.Click
        show_output_cdf(" FED Heat", mc_FEDheat)
    End Sub

    Private Sub ToolStripMenuItem58_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem58.Click
        show_output_cdf(" Visibility (m)", mc_visi)
    End Sub

    Private Sub NoSprinklersActivatedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NoSprinklersActivatedToolStripMenuItem.Click
        ' The same sprinkler counts also feed the frequency plot above, which starts from room 1
        ' as well.
        show_output_cdf(" No. Sprinklers Activated", mc_sprnum)
    End Sub

    Private Sub TimeEquivNHLCeilingToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles TimeEquivNHLCeilingToolStripMenuItem1.Click
        ' Same row numbering as the histogram items: 1 ceiling, 2 wall, 4 floor, 0 VM2.
        timeequiv_cdf(1)
    End Sub

    Private Sub TimeEquivNHLWallToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeEquivNHLWallToolStripMenuItem.Click
        timeequiv_cdf(2)
    End Sub

    Private Sub TimeEquivNHLFloorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeEquivNHLFloorToolStripMenuItem.Click
        timeequiv_cdf(4)
    End Sub

    Private Sub TimeEquivVMToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeEquivVMToolStripMenuItem.Click
        timeequiv_cdf(0)
    End Sub

#End Region

#Region "Time series"

    Private Sub ToolStripMenuItem62_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem62.Click
        ' These Y-axis titles have no leading space. Chart3 keeps the title after plotting, and
        ' the CSV export and the sensitivity plot pick their array by matching it exactly, so a
        ' changed string here breaks both.
        show_timeseries("Upper Layer Temperature (C)", mc_ULTemp)
    End Sub

    Private Sub ToolStripMenuItem63_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem63.Click
        show_timeseries("Lower Layer Temperature (C)", mc_LLTemp)
    End Sub

    Private Sub ToolStripMenuItem64_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem64.Click
        show_timeseries("Layer Height (m)", mc_LayerHeight)
    End Sub

    Private Sub ToolStripMenuItem65_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem65.Click
        show_timeseries("FED gases (-)", mc_FEDgas)
    End Sub

    Private Sub ToolStripMenuItem66_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem66.Click
        show_timeseries("FED thermal (-)", mc_FEDheat)
    End Sub

    Private Sub ToolStripMenuItem67_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem67.Click
        show_timeseries("Visibility (m)", mc_visi)
    End Sub

    Private Sub NoOfSprinklersActivatedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NoOfSprinklersActivatedToolStripMenuItem.Click
        ' The sensitivity plot has no case for this title, so after this series it falls back to
        ' upper layer temperature. The CSV export handles it under the SPR tag.
        show_timeseries("No. Sprinklers Activated", mc_sprnum)
    End Sub

#End Region

#Region "Sensitivity"

    Private Sub SensitivityNewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SensitivityNewToolStripMenuItem.Click
        ' The output is the one last shown as a time series or exported (upper layer temperature
        ' when none was).
        sensitivity_plot(Chart3.ChartAreas("ChartArea1").AxisY.Title)
    End Sub

    Private Sub UpperLayerTempToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpperLayerTempToolStripMenuItem.Click
        sensitivity_plot("Upper Layer Temperature (C)")
    End Sub

#End Region

#Region "Export output to Excel"

    Private Sub VisibilityToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles VisibilityToolStripMenuItem.Click
        ' Visibility and sprinkler count go through the shared helper, which sets the quantity
        ' before the export runs.
        export_quantity_to_excel("Visibility (m)")
    End Sub

    Private Sub NumberSprinklersActivatedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NumberSprinklersActivatedToolStripMenuItem.Click
        export_quantity_to_excel("No. Sprinklers Activated")
    End Sub

    ' Shows Chart3 for the quantity, as the sibling export items do, and exports it to Excel.
    Private Sub export_quantity_to_excel(ByVal quantity As String)
        ' Setting Chart3.Visible raises Chart3_VisibleChanged only when the value changes, so the
        ' autosave checkboxes are also hidden directly.
        Chart1.Visible = False
        Chart2.Visible = False
        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        ' The title must be set before the click below, because the export works from the quantity
        ' that Chart3's title names.
        Chart3.ChartAreas("ChartArea1").AxisY.Title = quantity
        ' PerformClick raises the export item's Click handlers just as a user click would, running
        ' synchronously before this method returns.
        ExportDataToExcelToolStripMenuItem.PerformClick()
    End Sub


    ' Writes the time series shown on Chart3 as CSV, with no Excel: a file a room, the time down the
    ' first column and an iteration a column, named as the Excel export names its workbooks.
    Private Sub ExportOutputToCSVToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportOutputToCSVToolStripMenuItem.Click
        Dim data As Array, tag As String
        ' The Case labels must match, character for character, the titles that show_timeseries and
        ' export_quantity_to_excel put on the axis. Any other title, including an empty one, stops
        ' the export.
        Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
            Case "Upper Layer Temperature (C)" : data = mc_ULTemp : tag = "UT"
            Case "Heat Release Rate (kW)" : data = mc_HRR : tag = "HRR"
            Case "Lower Layer Temperature (C)" : data = mc_LLTemp : tag = "LT"
            Case "Layer Height (m)" : data = mc_LayerHeight : tag = "LH"
            Case "FED gases (-)" : data = mc_FEDgas : tag = "FEDGases"
            Case "FED thermal (-)" : data = mc_FEDheat : tag = "FEDThermal"
            Case "Visibility (m)" : data = mc_visi : tag = "Visi"
            Case "No. Sprinklers Activated" : data = mc_sprnum : tag = "SPR"
            Case Else
                MsgBox("Show a time-series plot first.", MsgBoxStyle.Exclamation)
                Exit Sub
        End Select
        ' A zero OutputInterval is rejected here, before the division below.
        If IterationsCompleted < 1 Or OutputInterval = 0 Or IsNothing(data) Then
            MsgBox("There is no data to export, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Try
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            ' This counts output steps, capped at the array's time bound. With SimTime 600 and
            ' OutputInterval 30 it gives 20, so j runs from 0 to 20: 21 rows, from time 0 to time
            ' 600.
            Dim steps As Integer = Math.Min(Math.Ceiling(SimTime / OutputInterval), data.GetUpperBound(1))
            ' Rooms index the array's first dimension directly from 1, as in mc_sprnum(room,
            ' counter, i) above.
            For room As Integer = 1 To NumberRooms
                ' RiskDataDirectory is joined without a separator, so it has to end with one. The
                ' StreamWriter creates or overwrites a file such as csv_UT_base_Room 2.csv for
                ' each room.
                Using w As New IO.StreamWriter(RiskDataDirectory & "csv_" & tag & "_" & txtBaseName.Text & "_Room " & room & ".csv")
                    ' Header row: for 3 iterations it reads "time (sec),1,2,3", so each
                    ' iteration's column is labelled with its 1-based number.
                    w.WriteLine("time (sec)," & String.Join(",", Enumerable.Range(1, IterationsCompleted)))
                    For j As Integer = 0 To steps
                        ' The time is OutputInterval * j, so with 30 s steps row 3 reads 90. The
                        ' invariant culture keeps a point as the decimal mark, so a comma never
                        ' splits a number into two columns.
                        w.Write(Convert.ToString(OutputInterval * j, inv))
                        For h As Integer = 0 To IterationsCompleted - 1
                            ' GetValue works on the untyped Array, whichever output array was
                            ' selected. Each value goes out in invariant culture, like the time
                            ' column.
                            w.Write("," & Convert.ToString(data.GetValue(room, j, h), inv))
                        Next h
                        w.WriteLine()
                    Next j
                End Using
            Next room
            ' One message covers all rooms. The wildcard stands for the room numbers in the file
            ' names.
            MsgBox("Files " & RiskDataDirectory & "csv_" & tag & "_" & txtBaseName.Text & "_Room *.csv saved.", MsgBoxStyle.Information)
        Catch ex As Exception
            ' An exception stops the loop at the failing room. Files already written for earlier
            ' rooms stay on disk.
            MsgBox(Err.Description, , "Exception in ExportOutputToCSVToolStripMenuItem_Click")
        End Try
    End Sub

#End Region

End Class
