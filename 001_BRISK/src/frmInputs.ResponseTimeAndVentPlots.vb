' Plots per-vent sample values on the input form, where each sample array is indexed by vent and
' then by iteration. The frequency handlers copy one vent's samples into the shared tempdatain,
' load them as raw points on Chart1 and then call show_histogram_input. The cumulative handlers
' check that a distribution exists, call cdf_include_input, sort the samples, draw value against
' cumulative fraction on Chart2 and store the percentiles in cdftempdata. NumericUpDownCounter
' selects the vent for both kinds, and a vent change is read only when a menu item is clicked.
' Showing Chart1 or Chart2 hides the autosave checkboxes.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Matrix
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Backed by Byte, so each member takes its position from zero, with Byte = 0 and Boolean = 9.
    ''' </summary>
    Enum DataType As Byte
        [Byte]
        Int16
        Int32
        Int64
        [Single]
        [Double]
        [Decimal]
        [String]
        [Char]
        [Boolean]
    End Enum


    ''' <summary>
    ''' Hides the autosave checkboxes while the cumulative chart is shown and shows them again when
    ''' it is hidden.
    ''' </summary>
    Private Sub Chart2_VisibleChanged(sender As Object, e As EventArgs) Handles Chart2.VisibleChanged
        If Chart2.Visible = True Then
            ChkAutosavePdf.Visible = False
            chkAutosaveXL.Visible = False
        End If

        If Chart2.Visible = False Then
            ChkAutosavePdf.Visible = True
            chkAutosaveXL.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Fires only when visibility really changes, and hiding either chart shows the checkboxes even
    ''' if the other chart is still visible.
    ''' </summary>
    Private Sub Chart1_VisibleChanged(sender As Object, e As EventArgs) Handles Chart1.VisibleChanged
        If Chart1.Visible = True Then
            ChkAutosavePdf.Visible = False
            chkAutosaveXL.Visible = False
        End If

        If Chart1.Visible = False Then
            ChkAutosavePdf.Visible = True
            chkAutosaveXL.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Hiding Chart1 and Chart2 fires their VisibleChanged handlers, which brings the autosave
    ''' checkboxes back before Chart3 is shown and the sprinkler export routine runs.
    ''' </summary>
    Private Sub SprinklerResponseTimeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SprinklerResponseTimeToolStripMenuItem.Click
        Chart1.Visible = False
        Chart2.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False
        ExportDataToExcel_SRT()
    End Sub

    ''' <summary>
    ''' Same chart switch as the sprinkler item, then calls the smoke detector export routine.
    ''' </summary>
    Private Sub SmokeDetectorResponseTimeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SmokeDetectorResponseTimeToolStripMenuItem.Click
        Chart1.Visible = False
        Chart2.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False
        ExportDataToExcel_SDRT()
    End Sub
    ''' <summary>
    ''' Frequency plot of one vent's sampled open time on Chart1.
    ''' </summary>
    Private Sub OpeningTimeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpeningTimeToolStripMenuItem.Click
        Dim i As Integer
        Dim n As Integer
        Dim itemp As Integer

        ' Vent ID is 1-based, so row itemp - 1 of the sample array is plotted. The value is read
        ' once Maximum is reset.
        NumericUpDownCounter.Maximum = number_vents
        itemp = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Vent ID"


        Try
            ' n is the length of the iteration dimension. The loop copies NumberIterations values,
            ' so any larger count indexes past the array and ends in the Catch.
            n = mc_vent_opentime.GetLength(1)

            ReDim tempdatain(n - 1)
            For j = 1 To NumberIterations

                tempdatain(j - 1) = mc_vent_opentime(itemp - 1, j - 1)

            Next j

            xtitle = " Vent open time (sec)"
            Dim mytitle As String = "Input Data - Frequency Plot: " & CStr(IterationsCompleted) & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Vent " & CStr(itemp)
            Chart1.Titles("Title1").Text = mytitle


            ' Clearing and re-adding the series stops repeated clicks from stacking points. Only
            ' IterationsCompleted points are plotted, which can differ from the NumberIterations
            ' values copied into tempdatain.
            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_vent_opentime(itemp - 1, i))
            Next i

            ' tempdatain and xtitle are already set when this runs.
            show_histogram_input()

        Catch ex As Exception

            ' Err.Description carries the message of the exception just caught.
            MsgBox(Err.Description, , "Exception in OpeningTimeToolStripMenuItem_Click")


        End Try
    End Sub

    ''' <summary>
    ''' Frequency plot of one vent's sampled open duration, built the same way as the open time
    ''' plot.
    ''' </summary>
    Private Sub OpeningDurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpeningDurationToolStripMenuItem.Click
        Dim i As Integer
        Dim n As Integer
        Dim itemp As Integer


        NumericUpDownCounter.Maximum = number_vents
        itemp = CInt(NumericUpDownCounter.Value)
        NumericUpDownCounter.Visible = True
        Label3.Visible = True
        Label3.Text = "Vent ID"

        Try
            ' tempdatain takes its length from mc_vent_opentime but is filled from
            ' mc_vent_duration, so the copy needs at least NumberIterations columns in
            ' mc_vent_duration.
            n = mc_vent_opentime.GetLength(1)
            ReDim tempdatain(n - 1)
            For j = 1 To NumberIterations

                tempdatain(j - 1) = mc_vent_duration(itemp - 1, j - 1)

            Next j

            xtitle = " Vent open duration (sec)"
            Dim mytitle As String = "Input Data - Frequency Plot: " & CStr(IterationsCompleted) & " iterations "
            Chart1.ChartAreas("ChartArea1").AxisX.Title = xtitle & " - Vent " & CStr(itemp)
            Chart1.Titles("Title1").Text = mytitle

            Chart1.Series.Clear()
            Chart1.Series.Add("Series1")
            For i = 0 To IterationsCompleted - 1
                Chart1.Series("Series1").Points.AddY(mc_vent_duration(itemp - 1, i))
            Next i

            show_histogram_input()

        Catch ex As Exception

            MsgBox(Err.Description, , "Exception in OpeningDurationToolStripMenuItem_Click")


        End Try
    End Sub

    ''' <summary>
    ''' Cumulative plot of one vent's open time on Chart2, with its 90th percentile shown in the
    ''' chart title.
    ''' </summary>
    Private Sub OpeningTimeToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles OpeningTimeToolStripMenuItem1.Click
        Dim chartTitle As String
        Dim iroom As Integer
        chartTitle = ""
        Dim itemp As Integer

        Label3.Visible = True
        Label3.Text = "Vent ID"

        ' NumberTimeSteps below 1 is taken to mean no simulation has run, so nothing is plotted.
        If NumberTimeSteps < 1 Then

            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Return

        End If

        oDistributions = GetVentDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Return
        End If

        ' Only the first entry named opentime is checked. If no entry has that name, plotting goes
        ' ahead.
        For Each item In oDistributions
            If item.varname = "opentime" Then
                If item.distribution = "None" Then
                    MsgBox("No data distribution")
                    Return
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
            ' The range is set before Value is read, and NumericUpDown clamps Value into the new
            ' range, so itemp lies in 1 to number_vents.
            NumericUpDownCounter.Minimum = 1
            NumericUpDownCounter.Maximum = number_vents
            itemp = CInt(NumericUpDownCounter.Value)
            NumericUpDownCounter.Visible = True
            Label3.Visible = True
            Label3.Text = "Vent ID"

            xtitle = " Vent open time (sec)"
            ' counter and room are both 1, so the values go to slice (0, 0, j) of cdftempdata and
            ' the points to series "Room 1". room takes iroom's value only after cdf_include_input
            ' returns.
            counter = 1
            iroom = 1 'room
            Dim fout As Double = 0.0
            cdf_include_input(xtitle & " - Vent " & CStr(itemp), chartTitle, fout, iroom)
            room = iroom

            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"
            Dim j As Integer
            ' Sized to the completed iterations rather than the planned count, so the sort and the
            ' percentiles see only filled samples.
            ReDim tempdatain(IterationsCompleted - 1)
            For j = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_vent_opentime(itemp - 1, j)

            Next

            ' sort data
            tempdatain = StatsFunctions.Sort(tempdatain)
            ' sort in ascending order

            For j = 0 To IterationsCompleted - 1
                ' The fraction j / (N - 1) runs from 0 to 1 inclusive. For example, N = 5 gives 0,
                ' 0.25, 0.5, 0.75, 1. With N = 1 the single sample sits at 0.
                cdftempdata(counter - 1, room - 1, j) = StatsFunctions.Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                ' X is the sorted sample and Y its fraction. For sorted values 2, 3, 5, 7 and 11
                ' the points are (2, 0), (3, 0.25), (5, 0.5), (7, 0.75) and (11, 1).
                Chart2.Series("Room " & CStr(room)).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))

            Next

            ' The value is formatted to three decimals, so 12.34567 is shown as 12.346.
            Dim vent90 As Double = StatsFunctions.Percentile(tempdatain, 0.9)
            Dim smtemp = String.Format("{0:f3}", vent90)

            Chart2.Titles("Title2").Text = "90-percentile for sample = " & smtemp

        Catch ex As Exception

            MsgBox(Err.Description, , "Exception in OpeningTimeToolStripMenuItem1_Click")


        End Try
    End Sub

    ''' <summary>
    ''' Cumulative plot of one vent's open duration. It writes the same cdftempdata slice and "Room
    ''' 1" series as the open time plot, so whichever runs later overwrites the stored percentiles.
    ''' </summary>
    Private Sub OpeningDurationToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles OpeningDurationToolStripMenuItem1.Click
        Dim chartTitle As String
        Dim iroom As Integer
        chartTitle = ""
        Dim itemp As Integer

        Label3.Visible = True
        Label3.Text = "Vent ID"

        If NumberTimeSteps < 1 Then

            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Return

        End If

        oDistributions = GetVentDistributions()
        If oDistributions.Count = 0 Then
            MsgBox("No data distribution")
            Return
        End If

        For Each item In oDistributions
            ' Only the first entry named duration decides whether plotting stops.
            If item.varname = "duration" Then
                If item.distribution = "None" Then
                    MsgBox("No data distribution")
                    Return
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
            NumericUpDownCounter.Maximum = number_vents
            itemp = CInt(NumericUpDownCounter.Value)
            NumericUpDownCounter.Visible = True
            Label3.Visible = True
            Label3.Text = "Vent ID"

            xtitle = " Vent open duration (sec)"
            counter = 1
            iroom = 1 'room
            Dim fout As Double = 0.0
            cdf_include_input(xtitle & " - Vent " & CStr(itemp), chartTitle, fout, iroom)
            room = iroom

            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.000"
            Dim j As Integer
            ReDim tempdatain(IterationsCompleted - 1)
            For j = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_vent_duration(itemp - 1, j)

            Next

            ' sort data
            tempdatain = StatsFunctions.Sort(tempdatain)
            ' sort in ascending order

            For j = 0 To IterationsCompleted - 1
                ' Same 0-to-1 fraction as for open time. For example, 11 iterations step by 0.1,
                ' and one iteration sits at 0.
                cdftempdata(counter - 1, room - 1, j) = StatsFunctions.Percentile(tempdatain, j / Math.Max(IterationsCompleted - 1, 1))
                Chart2.Series("Room " & CStr(room)).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))

            Next

            Dim vent90 As Double = StatsFunctions.Percentile(tempdatain, 0.9)
            Dim smtemp = String.Format("{0:f3}", vent90)

            Chart2.Titles("Title2").Text = "90-percentile for sample = " & smtemp

        Catch ex As Exception

            MsgBox(Err.Description, , "Exception in OpeningDurationToolStripMenuItem1_Click")


        End Try
    End Sub

    Private Sub NumericUpDownCounter_Scroll(sender As Object, e As ScrollEventArgs) Handles NumericUpDownCounter.Scroll

    End Sub
End Class
