' Menu handlers on the inputs form either open companion forms preloaded with stored values or
' draw a frequency plot of Monte Carlo samples on Chart1. Most plotting handlers follow the same
' path. They check or read a shared sample array, copy it into the shared tempdatain buffer
' (inputs) or tempdata buffer (outputs), set the axis and chart titles, rebuild Series1 with one
' point per completed iteration, and then call show_histogram_input or show_histogram_output. The
' single-variable input handlers first find the matching distribution by its variable name. They
' use its type in the title and stop early when that type is "None". The handlers share form-level
' state such as xtitle, room, counter, IterationsCompleted and NumberIterations, so whatever one
' handler leaves behind is what later calls see.
Imports System.Windows.Forms.DataVisualization.Charting
Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the values of three sprinkler distributions into the sprinkler list form and brings
    ''' that form forward. Every entry is checked with no Exit For, so if a name occurs twice the
    ''' later entry's value wins. A name with no entry leaves its text box as it was.
    ''' </summary>
    Private Sub SprinklersToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SprinklersToolStripMenuItem2.Click
        ' ProjectDirectory is pointed at the risk data folder before the distributions are
        ' reloaded, and it keeps that value after the handler returns.
        ProjectDirectory = RiskDataDirectory
        oDistributions = DistributionClass.GetDistributions()
        For Each dist As oDistribution In oDistributions
            If dist.varname = "Sprinkler Reliability" Then
                frmSprinklerList.txtSprReliability.Text = dist.varvalue
            End If
            If dist.varname = "Sprinkler Suppression Probability" Then
                frmSprinklerList.txtSprSuppressProb.Text = dist.varvalue
            End If
            If dist.varname = "Sprinkler Cooling Coefficient" Then
                frmSprinklerList.txtSprCoolingCoeff.Text = dist.varvalue
            End If
        Next
        frmSprinklerList.Show()
        frmSprinklerList.BringToFront()
    End Sub

    ''' <summary>
    ''' Preselects the populate mode on frmPopulate from the shared autopopulate flag before the
    ''' form is shown: RadioButton1 for True, RadioButton2 for False.
    ''' </summary>
    Private Sub PopulateRoomObjectsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PopulateRoomObjectsToolStripMenuItem.Click
        If autopopulate = True Then
            frmPopulate.RadioButton1.Checked = True
        Else
            frmPopulate.RadioButton2.Checked = True
        End If
        frmPopulate.Show()
    End Sub

    ''' <summary>
    ''' Prepares frmPopulate and runs its populate command at once, as though the user had pressed
    ''' the button.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        ' Counts only input*.xml files directly in RiskDataDirectory; subfolders are not searched.
        ' With 40 matching files the iteration selector can go up to 40. With none, its Maximum
        ' becomes 0, and NumericUpDown then lowers Minimum and Value to match.
        Dim fileCount As Integer = My.Computer.FileSystem.GetFiles(RiskDataDirectory, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "input*.xml").Count
        frmPopulate.updown_itcounter.Maximum = fileCount
        ' These fields are filled from DFG before the programmatic click below, so whatever the
        ' populate command reads from them already holds these values.
        frmPopulate.txtGridSize.Text = DFG.gridsize.ToString
        frmPopulate.txtVentClearance.Text = DFG.ventclearance.ToString

        frmPopulate.Show()
        frmPopulate.BringToFront()
        ' The form is shown first because PerformClick raises Click only on a button that can be
        ' selected, which requires it to be visible and enabled.
        frmPopulate.cmdPopulate.PerformClick()

    End Sub

    ''' <summary>
    ''' Plots the sampled interior temperatures. The distribution lookup runs before the null check,
    ''' so a "None" distribution is reported even when no samples exist. Unlike the later input
    ''' handlers, this one puts the null check inside the Try and shows the chart explicitly
    ''' afterward.
    ''' </summary>
    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click
        Dim dis As Integer
        Dim title As String
        Dim x, z As Integer

        oDistributions = DistributionClass.GetDistributions()
        For Each dist As oDistribution In oDistributions
            If dist.varname = "Interior Temperature" Then
                ' The title below uses dis - 1 as a list position, so ids are expected to run from
                ' 1 in list order. If no entry matches, dis stays 0, the index becomes -1, and the
                ' resulting exception goes to the Catch.
                dis = dist.id
                If dist.distribution = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
                ' Stopping at the first match means a later entry with the same name cannot
                ' replace dis.
                Exit For
            End If
        Next

        Try
            If mc_InteriorTemp Is Nothing Then
                MsgBox("No data")
            Else
                ' x is the full length of the sample array, not the completed count. With 1000
                ' slots and 250 iterations completed, tempdatain gets all 1000 values, while the
                ' series below gets only the first 250.
                x = mc_InteriorTemp.GetLength(0)
                ' ReDim without Preserve gives tempdatain a fresh array of exactly x elements, so
                ' Array.Copy fills it from end to end.
                ReDim tempdatain(0 To x - 1)
                Array.Copy(mc_InteriorTemp, tempdatain, x)
                xtitle = " Interior Ambient Temperature (K)"
                title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & oDistributions(dis - 1).distribution & " distribution"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                ' Clearing and re-adding Series1 drops the points from the previous plot, so
                ' repeated clicks do not pile samples into one series.
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                ' Only completed iterations are plotted. If IterationsCompleted exceeded the array
                ' length, the index would run past the end and the Catch would show the message.
                For z = 0 To IterationsCompleted - 1
                    Chart1.Series("Series1").Points.AddY(mc_InteriorTemp(z))
                Next
                show_histogram_input()
                Chart1.Show()
            End If
        Catch ex As Exception
            ' Err.Description holds the message of the caught exception, and the caption names the
            ' menu item where it came from.
            MsgBox(Err.Description, , "Exception in InteriorTempToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Plots the sampled exterior temperatures. The null check comes first here, so with no samples
    ''' nothing is loaded from the distributions, and the chart is not shown explicitly as it is for
    ''' interior temperature.
    ''' </summary>
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        Dim dis As Integer
        Dim title As String
        Dim x, z As Integer
        If mc_ExteriorTemp Is Nothing Then
            MsgBox("No data")
        Else
            oDistributions = DistributionClass.GetDistributions()
            For Each dist As oDistribution In oDistributions
                If dist.varname = "Exterior Temperature" Then
                    ' As with interior temperature, the id minus one is later used as the list
                    ' index in the title. That indexing sits inside the Try, so an unmatched name
                    ' is reported by the Catch.
                    dis = dist.id
                    If dist.distribution = "None" Then
                        MsgBox("No data distribution")
                        Exit Sub
                    End If
                    Exit For
                End If
            Next
            Try
                x = mc_ExteriorTemp.GetLength(0)
                ReDim tempdatain(0 To x - 1)
                Array.Copy(mc_ExteriorTemp, tempdatain, x)

                xtitle = " Exterior Ambient Temperature (K)"
                title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & oDistributions(dis - 1).distribution & " distribution"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                For z = 0 To IterationsCompleted - 1
                    Chart1.Series("Series1").Points.AddY(mc_ExteriorTemp(z))

                Next
                show_histogram_input()

            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in ExteriorTempToolStripMenuItem")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Plots the sampled relative humidity. The distribution type is captured into distname during
    ''' the search, so the title does not depend on ids matching list positions. An unmatched name
    ''' gives an empty type rather than an exception.
    ''' </summary>
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click

        Dim dis As Integer
        Dim title, distname As String
        Dim x, z As Integer
        If mc_RelativeHumidity Is Nothing Then
            MsgBox("No data")
        Else
            distname = ""
            oDistributions = DistributionClass.GetDistributions()
            For Each dist As oDistribution In oDistributions
                If dist.varname = "Relative Humidity" Then
                    dis = dist.id
                    distname = dist.distribution
                    If dist.distribution = "None" Then
                        MsgBox("No data distribution")
                        Exit Sub
                    End If

                    Exit For
                End If
            Next
            ' Sets the shared room index to 1, the same slice the output temperature handlers
            ' plot, and the value persists after this handler.
            room = 1
            Try
                x = mc_RelativeHumidity.GetLength(0)
                ReDim tempdatain(0 To x - 1)
                Array.Copy(mc_RelativeHumidity, tempdatain, x)

                xtitle = "Ambient Relative Humidity"
                title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & distname & " distribution"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                For z = 0 To IterationsCompleted - 1
                    Chart1.Series("Series1").Points.AddY(mc_RelativeHumidity(z))
                Next
                show_histogram_input()
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in RelativeHumidityToolStripMenuItem")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Plots the sampled fire load energy density with the same steps as relative humidity. The
    ''' null check comes first, the type is captured into distname, the samples are copied to
    ''' tempdatain, and one point is added per completed iteration.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        Dim dis As Integer
        Dim title, distname As String
        Dim x, z As Integer
        If mc_FLED Is Nothing Then
            MsgBox("No data")
        Else
            distname = ""
            oDistributions = DistributionClass.GetDistributions()
            For Each dist As oDistribution In oDistributions
                If dist.varname = "Fire Load Energy Density" Then
                    dis = dist.id
                    distname = dist.distribution
                    If dist.distribution = "None" Then
                        MsgBox("No data distribution")
                        Exit Sub
                    End If
                    Exit For
                End If
            Next

            Try
                x = mc_FLED.GetLength(0)
                ReDim tempdatain(0 To x - 1)
                Array.Copy(mc_FLED, tempdatain, x)

                xtitle = " Fire Load Energy Density (MJ/m2)"
                title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & distname & " distribution"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                For z = 0 To IterationsCompleted - 1
                    Chart1.Series("Series1").Points.AddY(mc_FLED(z))
                Next
                show_histogram_input()
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in FLEDToolStripMenuItem")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Plots the sampled fuel heat of combustion, found under the variable name "Heat of Combustion
    ''' PFO", with the same steps as the fire load handler.
    ''' </summary>
    Private Sub ToolStripMenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem11.Click
        Dim dis As Integer
        Dim title, distname As String
        Dim x, z As Integer
        If mc_HoC_fuel Is Nothing Then
            MsgBox("No data")
        Else
            distname = ""
            oDistributions = DistributionClass.GetDistributions()
            For Each dist As oDistribution In oDistributions
                If dist.varname = "Heat of Combustion PFO" Then
                    dis = dist.id
                    distname = dist.distribution
                    If dist.distribution = "None" Then
                        MsgBox("No data distribution")
                        Exit Sub
                    End If
                    Exit For
                End If
            Next

            Try
                x = mc_HoC_fuel.GetLength(0)

                ReDim tempdatain(0 To x - 1)
                Array.Copy(mc_HoC_fuel, tempdatain, x)

                xtitle = " Fuel Heat of Combustion (MJ/kg)"
                title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations " & distname & " distribution"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                For z = 0 To IterationsCompleted - 1
                    Chart1.Series("Series1").Points.AddY(mc_HoC_fuel(z))

                Next
                show_histogram_input()
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in HeatofCombustionToolStripMenuItem")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Wired to the radial distance menu item whatever its method name. mc_RadialDist is indexed
    ''' (sprinkler, iteration), and only sprinkler index 0 is plotted, labelled Sprinkler 1 on the
    ''' axis. No distribution is looked up, so the title carries no distribution type and "None" is
    ''' not checked.
    ''' </summary>
    Private Sub ToolStripMenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialDistanceToolStripMenuItem.Click
        Dim title As String
        Dim sprid As Integer = 0
        Dim x, z As Integer
        Try
            ' GetLength(1) sizes the buffer by the iteration dimension. There is no separate null
            ' check: a Nothing array raises an exception here, which the Catch shows as a message.
            x = mc_RadialDist.GetLength(1)
            ReDim tempdatain(0 To x - 1)
            ' The copy runs to NumberIterations rather than x. With NumberIterations and x both
            ' 500, tempdatain(0..499) receives mc_RadialDist(0, 0..499). A NumberIterations larger
            ' than x would index past the end and land in the Catch.
            For i As Integer = 1 To NumberIterations
                tempdatain(i - 1) = mc_RadialDist(sprid, i - 1)
            Next

            xtitle = " Radial Distance (m)"
            title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Sprinkler " & sprid + 1
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For z = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_RadialDist(sprid, z))
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in RadialDistanceToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Plots the response time index samples for sprinkler index 0, using the same (sprinkler,
    ''' iteration) layout and steps as the radial distance handler.
    ''' </summary>
    Private Sub ToolStripMenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem14.Click
        Dim title As String
        Dim sprid As Integer = 0
        Dim x, z As Integer
        Try
            x = mc_RTI.GetLength(1)
            ReDim tempdatain(0 To x - 1)
            For i As Integer = 1 To NumberIterations
                tempdatain(i - 1) = mc_RTI(sprid, i - 1)
            Next
            xtitle = " Response Time Index"
            title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Sprinkler " & sprid + 1
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For z = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_RTI(sprid, z))
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem14_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the C-factor samples of sprinkler index 0.
    ''' </summary>
    Private Sub ToolStripMenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem15.Click
        Dim title As String
        Dim sprid As Integer = 0
        Dim x, z As Integer
        Try
            x = mc_cfactor.GetLength(1)
            ReDim tempdatain(0 To x - 1)
            For i As Integer = 1 To NumberIterations
                tempdatain(i - 1) = mc_cfactor(sprid, i - 1)
            Next
            xtitle = " C-Factor"
            title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Sprinkler " & sprid + 1
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For z = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_cfactor(sprid, z))
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem15_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the sprinkler activation temperatures. The axis is labelled in degrees
    ''' Celsius, whereas the ambient temperature plots use Kelvin.
    ''' </summary>
    Private Sub ToolStripMenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem16.Click
        Dim title As String
        Dim sprid As Integer = 0
        Dim x, z As Integer
        Try
            x = mc_acttemp.GetLength(1)
            ReDim tempdatain(0 To x - 1)
            For i As Integer = 1 To NumberIterations
                tempdatain(i - 1) = mc_acttemp(sprid, i - 1)
            Next

            xtitle = " Activation Temperature (C)"
            title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Sprinkler " & sprid + 1
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For z = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_acttemp(sprid, z))
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem16_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the sprinkler's distance below the ceiling, for sprinkler index 0 only.
    ''' </summary>
    Private Sub ToolStripMenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem17.Click
        Dim title As String
        Dim sprid As Integer = 0
        Dim x, z As Integer
        Try
            x = mc_dist.GetLength(1)
            ReDim tempdatain(0 To x - 1)
            For i As Integer = 1 To NumberIterations
                tempdatain(i - 1) = mc_dist(sprid, i - 1)
            Next

            xtitle = " Distance Below Ceiling (m)"
            title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Sprinkler " & sprid + 1
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For z = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_dist(sprid, z))
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem17_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for water spray density. The chart, the buffer and the histogram call are
    ''' shared with the other sprinkler plots, so each click replaces the previous plot.
    ''' </summary>
    Private Sub ToolStripMenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem18.Click
        Dim title As String
        Dim sprid As Integer = 0
        Dim x, z As Integer
        Try
            x = mc_waterdensity.GetLength(1)
            ReDim tempdatain(0 To x - 1)
            For i As Integer = 1 To NumberIterations
                tempdatain(i - 1) = mc_waterdensity(sprid, i - 1)
            Next

            xtitle = " Water Spray Density (mm/min)"
            title = "Input Data - Frequency Plot: " & IterationsCompleted & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Sprinkler " & sprid + 1
            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For z = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_waterdensity(sprid, z))
            Next
            show_histogram_input()
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in ToolStripMenuItem18_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Soot yield goes through the shared graph_histogram helper instead of the inline steps the
    ''' other handlers repeat. It passes the variable name, the axis label and the sample array.
    ''' </summary>
    Private Sub ToolStripMenuItem21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem21.Click
        Dim varname = "Soot Preflashover Yield"
        ' This local xtitle hides the form-level xtitle inside the method. The label reaches the
        ' chart only through the argument, and the shared field keeps its earlier text.
        Dim xtitle = "Soot Preflashover Yield (g/g)"

        graph_histogram(varname, xtitle, mc_presoot)
    End Sub


    ''' <summary>
    ''' Plots the upper layer temperature output. The samples go to tempdata rather than tempdatain,
    ''' and the redraw goes through show_histogram_output rather than the input version.
    ''' </summary>
    Private Sub ToolStripMenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem24.Click

        If mc_ULTemp Is Nothing Then
            MsgBox("No data")
        Else
            ' Index 1 of the first dimension is the slice used for the initial plot.
            room = 1
            Try
                Dim y = mc_ULTemp.GetLength(0)
                Dim z = mc_ULTemp.GetLength(1)
                Dim x = mc_ULTemp.GetLength(2)
                ' total is the element count of the whole three-dimensional array. For example, 3
                ' by 200 by 1000 gives 600,000 values to copy.
                Dim total = y * z * x
                Dim title As String
                ' Array.Copy copies a multidimensional array as one flat run but needs equal
                ' ranks. tempdata is not resized here, so it must already be three-dimensional
                ' with at least total elements; otherwise the Catch shows the exception.
                Array.Copy(mc_ULTemp, tempdata, total)

                xtitle = " Upper Layer Temperature (C)"
                title = "Output Data - Frequency Plot" & ": " & IterationsCompleted & " iterations"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                For it As Integer = 0 To IterationsCompleted - 1
                    ' The indices are (room, counter, iteration): one room at one time across all
                    ' completed iterations. show_histogram_output redraws it at the room and time
                    ' that the selectors show.
                    Chart1.Series("Series1").Points.AddY(mc_ULTemp(room, counter, it))
                Next
                NumericUpDown1.Minimum = 0
                show_histogram_output()
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in UpperLayerTemperatureToolStripMenuItem2")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Plots the lower layer temperature output in the same way as the upper layer handler. It
    ''' first switches the panel to Chart1 alone by hiding Chart2, Chart3, Label4 and Label5 and
    ''' making NumericUpDown1 and Label18 visible.
    ''' </summary>
    Private Sub ToolStripMenuItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem25.Click
        If mc_LLTemp Is Nothing Then
            MsgBox("No data")
        Else
            room = 1
            Try
                Chart1.Visible = True
                Chart2.Visible = False
                Chart3.Visible = False
                Label4.Visible = False
                Label5.Visible = False
                NumericUpDown1.Visible = True
                Label18.Visible = True
                ' Unlike the input plots, nothing here is compared with IterationsCompleted. The
                ' loop below still relies on the third dimension holding at least that many
                ' iterations.
                Dim y = mc_LLTemp.GetLength(0)
                Dim z = mc_LLTemp.GetLength(1)
                Dim x = mc_LLTemp.GetLength(2)
                Dim total = y * z * x
                Dim title As String
                Array.Copy(mc_LLTemp, tempdata, total)

                xtitle = " Lower Layer Temperature (C)"
                title = "Output Data - Frequency Plot" & ": " & IterationsCompleted & " iterations"
                Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle
                Chart1.Titles("Title1").Text = title
                Chart1.Series.Clear()
                Chart1.Series.Add("Series1")
                For it As Integer = 0 To IterationsCompleted - 1
                    Chart1.Series("Series1").Points.AddY(mc_LLTemp(room, counter, it))
                Next
                NumericUpDown1.Minimum = 0
                show_histogram_output()
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in LowerLayerTemperatureToolStripMenuItem2")
            End Try
        End If
    End Sub

End Class
