' Writes the results of one Monte Carlo run to an XML output file, and handles several events of
' the inputs window: loading, saving, and histogram plots of sampled inputs and of upper layer
' temperature. save_mc_output_xml counts activated devices, works out the run number from the data
' file name, uses that number to index per-run result arrays, and streams nested elements for
' devices, items and per-room time series. Each histogram handler first looks up the variable's
' input distribution and stops if it is "None". It then fills a chart series from a per-iteration
' array and hands it to a histogram routine. Option Strict Off allows late-bound member access on
' the Object items and implicit conversion of textbox text to numbers.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each item in oSprinklers must expose responsetime and sprid, and each in oSmokeDets
    ''' responsetime and sdid. Each fan must expose fanid. These are resolved at run time, so a
    ''' missing member fails only when reached.
    ''' </summary>
    Sub save_mc_output_xml(ByVal oSprinklers As Object, ByVal oSmokeDets As Object, ByVal oFans As Object)
        'save output values
        Dim item As Object
        Dim itemsmdt As Object
        Dim itemfan As Object
        Dim i As Integer
        Dim j As Integer
        ' A device counts as activated only when its response time is strictly between 0 and
        ' SimTime. A value of 0 or less, or one equal to SimTime, is not counted.
        Dim sprinkleractivated As Integer = 0
        Dim smokedetectoractivated As Integer = 0
        For Each item In oSprinklers
            If item.responsetime > 0 And item.responsetime < SimTime Then sprinkleractivated = sprinkleractivated + 1
        Next item
        For Each itemsmdt In oSmokeDets
            If itemsmdt.responsetime > 0 And itemsmdt.responsetime < SimTime Then smokedetectoractivated = smokedetectoractivated + 1
        Next itemsmdt
        Dim outputstring As String
        Dim outputsettings As New XmlWriterSettings()
        Dim filename As String
        ' The run number comes from the data file name. For example, "input12.xml" becomes
        ' "12.xml", then "12", so run = 12 and the per-run arrays below are read at index 11. Any
        ' other leftover text makes CInt throw.
        filename = DataFile.Replace("input", "")
        filename = filename.Replace(".xml", "")
        Dim run As Integer = CInt(filename)
        ' The output goes beside the input under the same pattern, so "input12.xml" is written as
        ' "output12.xml" in RiskDataDirectory.
        outputstring = DataFile.Replace("input", "output")

        outputsettings.Indent = True
        outputsettings.NewLineOnAttributes = True
        ' The Using block disposes the writer, which flushes and closes the file even if a later
        ' write throws.
        Using xmlWriter As System.Xml.XmlWriter = Xml.XmlWriter.Create(RiskDataDirectory & outputstring, outputsettings)
            xmlWriter.WriteComment("Created by B-RISK Version 2024.2")

            xmlWriter.WriteStartElement("output")
            xmlWriter.WriteStartElement("run")
            xmlWriter.WriteAttributeString("id", DataFile)
            xmlWriter.WriteAttributeString("runtime", String.Format("{0:f1}", runtime))
            xmlWriter.WriteAttributeString("sampled_FLED", String.Format("{0:f1}", FLED))
            xmlWriter.WriteAttributeString("actual_FLED", String.Format("{0:f1}", mc_FLED_actual(run - 1)))
            ' Rows 0, 1, 2 and 4 of timeequiv are written for this run. Row 3 is not written.
            xmlWriter.WriteAttributeString("time_equiv_vm", String.Format("{0:f3}", timeequiv(0, run - 1)))
            xmlWriter.WriteAttributeString("time_equiv_c", String.Format("{0:f3}", timeequiv(1, run - 1)))
            xmlWriter.WriteAttributeString("time_equiv_uw", String.Format("{0:f3}", timeequiv(2, run - 1)))
            xmlWriter.WriteAttributeString("time_equiv_f", String.Format("{0:f3}", timeequiv(4, run - 1)))
            xmlWriter.WriteAttributeString("fitted_alpha", String.Format("{0:f3}", alphaTfitted(0, run - 1)))
            xmlWriter.WriteAttributeString("HRR_at_FO", String.Format("{0:f3}", alphaTfitted(1, run - 1)))
            xmlWriter.WriteAttributeString("time_at_FO", String.Format("{0:f3}", alphaTfitted(2, run - 1)))
            xmlWriter.WriteAttributeString("HRR_at_VL", String.Format("{0:f3}", alphaTfitted(3, run - 1)))
            xmlWriter.WriteAttributeString("time_at_VL", String.Format("{0:f3}", alphaTfitted(4, run - 1)))
            ' When the flag is not 1, "NR" is written in place of a time.
            If HDFlag = 1 Then xmlWriter.WriteAttributeString("heat_detector_activation_time", CStr(HDTime)) Else xmlWriter.WriteAttributeString("heat_detector_activation_time", "NR") 'heat detector activation time
            If SprinklerFlag = 1 Then xmlWriter.WriteAttributeString("sprinkler_activation_time", CStr(SprinklerTime)) Else xmlWriter.WriteAttributeString("sprinkler_activation_time", "NR")
            xmlWriter.WriteAttributeString("num_smokedet_activated", CStr(smokedetectoractivated))
            xmlWriter.WriteAttributeString("num_sprinklers_activated", CStr(sprinkleractivated))
            xmlWriter.WriteStartElement("responsetime")
            xmlWriter.WriteAttributeString("number", CStr(NumSprinklers))
            For Each item In oSprinklers
                xmlWriter.WriteStartElement("sprinkler")
                xmlWriter.WriteAttributeString("id", CStr(item.sprid))
                xmlWriter.WriteAttributeString("value", String.Format("{0:f1}", item.responsetime))
                xmlWriter.WriteAttributeString("units", "sec")
                xmlWriter.WriteEndElement()
            Next item
            xmlWriter.WriteEndElement()
            xmlWriter.WriteStartElement("smoke_detectors")
            For Each itemsmdt In oSmokeDets
                xmlWriter.WriteStartElement("smoke_detector")
                xmlWriter.WriteAttributeString("id", CStr(itemsmdt.sdid))
                xmlWriter.WriteAttributeString("responsetime", String.Format("{0:f1}", itemsmdt.responsetime))
                xmlWriter.WriteAttributeString("units", "sec")
                xmlWriter.WriteEndElement()
            Next itemsmdt
            xmlWriter.WriteEndElement()
            xmlWriter.WriteStartElement("fans")
            For Each itemfan In oFans
                xmlWriter.WriteStartElement("fan")
                xmlWriter.WriteAttributeString("id", CStr(itemfan.fanid))
                ' The fan value is read from column 3 of fandata at the fan's id, not from the fan
                ' item itself.
                xmlWriter.WriteAttributeString("responsetime", String.Format("{0:f1}", fandata(CInt(itemfan.fanid), 3)))
                xmlWriter.WriteAttributeString("units", "sec")
                xmlWriter.WriteEndElement()
            Next itemfan
            xmlWriter.WriteEndElement()
            xmlWriter.WriteStartElement("items")
            xmlWriter.WriteAttributeString("value", CStr(NumberObjects))
            ' The loop starts at object 2, so object 1 never gets a secondary ignition entry. With
            ' one object or fewer, the element holds only its count attribute.
            For i = 2 To NumberObjects
                xmlWriter.WriteStartElement("secondary_item_ignition_time")
                xmlWriter.WriteAttributeString("id", CStr(ObjectItemID(i)))
                xmlWriter.WriteAttributeString("description", ObjectDescription(i))
                xmlWriter.WriteAttributeString("value", CStr(ObjectIgnTime(i)))
                xmlWriter.WriteAttributeString("units", "sec")
                xmlWriter.WriteAttributeString("ignmode", ObjectIgnMode(i))
                xmlWriter.WriteEndElement()
            Next i
            xmlWriter.WriteEndElement()
            ' Room time series are written only when at least one time step was recorded.
            If NumberTimeSteps > 0 Then
                For j = 1 To NumberRooms
                    xmlWriter.WriteStartElement("room")
                    xmlWriter.WriteAttributeString("id", CStr(j))
                    ' The loop runs to NumberTimeSteps + 1, so the tim array and the per-room
                    ' arrays must have that many columns.
                    For i = 1 To NumberTimeSteps + 1
                        ' A step is written only when its time is an exact multiple of the output
                        ' interval. With an interval of 10, times 0, 10 and 20 are written and 5
                        ' is skipped. Text that is not numeric throws on conversion.
                        If System.Math.IEEERemainder(tim(i, 1), txtOutputInterval.Text) = 0 Then
                            xmlWriter.WriteStartElement("time")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f1}", tim(i, 1)))
                            xmlWriter.WriteAttributeString("units", "sec")
                            xmlWriter.WriteStartElement("HeatRelease")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f1}", HeatRelease(j, i, 2)))
                            xmlWriter.WriteAttributeString("units", "kW")
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteStartElement("layerheight")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f3}", layerheight(j, i)))
                            xmlWriter.WriteAttributeString("units", "m")
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteStartElement("uppertemp")
                            ' Layer temperatures are stored in kelvin and converted to °C by
                            ' subtracting 273.
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f2}", uppertemp(j, i) - 273))
                            xmlWriter.WriteAttributeString("units", "C")
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteStartElement("lowertemp")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f2}", lowertemp(j, i) - 273))
                            xmlWriter.WriteAttributeString("units", "C")
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteStartElement("FEDSum")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f3}", FEDSum(j, i)))
                            xmlWriter.WriteAttributeString("units", "-")
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteStartElement("Visibility")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f3}", Visibility(j, i)))
                            xmlWriter.WriteAttributeString("units", "m")
                            xmlWriter.WriteEndElement()
                            xmlWriter.WriteStartElement("FEDRadSum")
                            xmlWriter.WriteAttributeString("value", String.Format("{0:f3}", FEDRadSum(j, i)))
                            xmlWriter.WriteAttributeString("units", "-")
                            xmlWriter.WriteEndElement()
                            ' This closes the time element. The room element closes after the step
                            ' loop.
                            xmlWriter.WriteEndElement()
                        End If
                    Next i
                    xmlWriter.WriteEndElement()
                Next j
            End If
            ' These two closes end the run element and then the root output element.
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndElement()
        End Using
    End Sub

    ''' <summary>
    ''' Cancel is read and then written back unchanged, so every close request proceeds.
    ''' </summary>
    Private Sub frmInputs_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' The two owned forms are tied to this form, so they minimise and close with it.
    ''' </summary>
    Private Sub frmInputs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.AddOwnedForm(frmPopulate)
        Me.AddOwnedForm(frmDistParam)
        ' Setting Minimum and Maximum both to 1 pins the counter at 1.
        NumericUpDownCounter.Minimum = 1
        NumericUpDownCounter.Maximum = 1
        Label4.Text = "Default riskdata folder is: " & DefaultRiskDataDirectory
        Label5.Text = "Current project folder is: " & RiskDataDirectory
    End Sub

    ''' <summary>
    ''' The menu item and the toolbar button both trigger the main window's save menu item. That way
    ''' one save routine serves every entry point.
    ''' </summary>
    Private Sub SaveBaseModelToolStripMenuItem1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBaseModelToolStripMenuItem1.Click, SaveToolStripButton.Click
        'Save button
        Try
            MDIFrmMain.SaveBaseToolStripMenuItem.PerformClick()
        Catch ex As Exception
            ' Err.Description reports the exception caught here through the VB Err object.
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in frminputs.vb SaveBaseModelToolStripMenuItem1")
        End Try

    End Sub


    Private Sub InteriorTempToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'make histogram of interior temp
        Dim varname As String = "Interior Temperature"
        Dim dist As String = ""
        Dim titlestr As String

        'get input distribution type
        Dim distlist = DistributionClass.GetDistributions
        ' If the variable has no entry in the list, dist stays empty and plotting goes on with a
        ' blank distribution name. If there are several entries, the last match decides.
        If distlist.Count = 0 Then Exit Sub
        For Each item In distlist
            If item.varname = varname Then
                dist = item.distribution
                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        Try
            'set up parallel arrays to hold values for each stage in storing initial fire sizes
            Dim m As Integer
            m = mc_InteriorTemp.GetLength(0)
            ' ReDim drops any previous contents and sizes tempdatain to exactly the m sampled
            ' values, so the copy fills it completely.
            ReDim tempdatain(m - 1)
            Array.Copy(mc_InteriorTemp, tempdatain, m)

            xtitle = " Interior Ambient Temperature (K)"
            titlestr = "Input Data - Frequency Plot: " & CStr(IterationsCompleted) & " iterations " & dist & " distribution"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle

            Chart1.Titles("Title1").Text = titlestr
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            ' Only IterationsCompleted points are plotted, so a partly finished simulation plots
            ' just the iterations that have run.
            For i As Integer = 0 To IterationsCompleted - 1
                Chart1.Series.Item("Series1").Points.AddY(mc_InteriorTemp(i))
            Next i
            ' show_histogram_input receives the filled Series1 together with the axis title and
            ' chart title set above.
            show_histogram_input()
            Chart1.Show()

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in InteriorTempToolStripMenuItem")
        End Try
    End Sub

    Private Sub ShowPlotToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmPlot.Show()
    End Sub

    Private Sub HistogramToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim varname As String = "Exterior Temperature"
        Dim dist As String = ""
        Dim titlestr As String

        'get input distribution type
        Dim distlist = DistributionClass.GetDistributions
        If distlist.Count = 0 Then Exit Sub
        For Each item In distlist
            If item.varname = varname Then
                dist = item.distribution
                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        ' This check stops the indexing below from running when no exterior temperatures were
        ' sampled.
        If mc_ExteriorTemp Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            titlestr = "Input Data - Frequency Plot: " & txtNumberIterations.Text & " iterations " & dist & " distribution"
            frmPlot.Chart1.Series.Clear()
            frmPlot.Chart1.Series.Add("Series1")
            ' The bound is the requested iteration count from the textbox, not the completed
            ' count. If the array holds fewer values, the index error is caught below and shown as
            ' a message.
            For i As Integer = 0 To txtNumberIterations.Text - 1
                frmPlot.Chart1.Series.Item("Series1").Points.AddY(mc_ExteriorTemp(i))
            Next i
            Dim hist As New Branzfire.System.Windows.Forms.DataVisualization.Charting.Utilities.HistogramChartHelper 'add zenroren dll to helper app.config to fix bug
            hist.ShowPercentOnSecondaryYAxis = False
            ' The helper builds a series named "Histogram" from the raw points in Series1.
            hist.CreateHistogram(frmPlot.Chart1, "Series1", "Histogram")
            frmPlot.Chart1.ChartAreas("ChartArea1").AxisX.Title = "Exterior Temperature (K)"
            frmPlot.Chart1.Legends("Legend1").Enabled = False
            frmPlot.Chart1.Titles("Title1").Text = titlestr
            frmPlot.Chart1.Visible = True
            ' The folder labels are hidden while a plot is on show.
            Label4.Visible = False
            Label5.Visible = False
            frmPlot.Show()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in HistogramToolStripMenuItem1")
        End Try

    End Sub

    Private Sub HistogramToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim varname As String = "Relative Humidity"
        Dim dist As String = "" 'name of input distribution
        Dim titlestr As String
        Dim i As Integer

        'get input distribution type
        Dim distlist = DistributionClass.GetDistributions
        If distlist.Count = 0 Then Exit Sub
        For Each item In distlist
            If item.varname = varname Then
                dist = item.distribution
                If dist = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                End If
            End If
        Next

        If mc_RelativeHumidity Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        Try
            titlestr = "Input Data - Frequency Plot: " & txtNumberIterations.Text & " iterations " & dist & " distribution"
            frmPlot.Chart1.Series.Clear()
            frmPlot.Chart1.Series.Add("Series1")
            For i = 0 To txtNumberIterations.Text - 1
                frmPlot.Chart1.Series.Item("Series1").Points.AddY(mc_RelativeHumidity(i))
            Next i
            'Create the histogram chart
            Dim hist As New Branzfire.System.Windows.Forms.DataVisualization.Charting.Utilities.HistogramChartHelper
            hist.ShowPercentOnSecondaryYAxis = False
            ' Relative humidity values are grouped into bins 5 units wide.
            hist.SegmentIntervalWidth = 5.0#
            hist.CreateHistogram(frmPlot.Chart1, "Series1", "Histogram")
            frmPlot.Chart1.ChartAreas("ChartArea1").AxisX.Title = "Relative Humidity (-)"
            frmPlot.Chart1.Legends("Legend1").Enabled = False
            frmPlot.Chart1.Titles("Title1").Text = titlestr
            frmPlot.Chart1.Visible = True
            Label4.Visible = False
            Label5.Visible = False
            frmPlot.Show()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in HistogramToolStripMenuItem2")
        End Try

    End Sub

    Private Sub UpperLayerTemperatureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'make histogram of upper layer temp
        If mc_ULTemp Is Nothing Then
            MsgBox("No data")
            Exit Sub
        End If
        ' Room is set to 1, so only the first room's upper layer temperatures are plotted.
        room = 1
        Try
            'set up parallel arrays to hold values for each stage in storing initial fire sizes
            Dim m As Integer
            Dim title As String
            ' m is the total element count of the three-dimensional array. Array.Copy copies the
            ' array in flattened row-major order, so tempdata must already hold at least m
            ' elements.
            m = mc_ULTemp.GetLength(0) * mc_ULTemp.GetLength(1) * mc_ULTemp.GetLength(2)
            Array.Copy(mc_ULTemp, tempdata, m)

            xtitle = " Upper Layer Temperature (C)"
            title = "Output Data - Frequency Plot: " & CStr(IterationsCompleted) & " iterations"
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle

            Chart1.Titles("Title1").Text = title
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")

            For i As Integer = 0 To IterationsCompleted - 1
                ' The middle index comes from counter, and one point is added per completed
                ' iteration.
                Chart1.Series.Item("Series1").Points.AddY(mc_ULTemp(room, counter, i))
            Next i
            ' NumericUpDown1 is given a lower bound of 0 before show_histogram_output draws the
            ' filled series.
            NumericUpDown1.Minimum = 0
            show_histogram_output()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in UpperLayerTemperatureToolStripMenuItem2")
        End Try

    End Sub

End Class
