' Writes per-iteration simulation results for one quantity to a new Excel workbook through
' late-bound COM automation, and saves it in RiskDataDirectory under a name built from the
' quantity and txtBaseName. The Y-axis title of Chart3 is the selector that all the handlers
' share. Each quantity menu handler sets that title and then fires the export item's Click, and
' the export routine reads the title to choose the data array and the file prefix. When Chart3's
' title contains "Time-series Plot: Upper" and its Tag matches the axis title, one room's values
' are reduced to a table of 0–100 percentiles per time step. Otherwise each room gets its own
' sheet with one column per iteration, or a few summary rows for the quantities that have one
' value per iteration.
Option Explicit On

Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Printing
Imports System.Math
Imports System.Threading.Timer
Imports System.ComponentModel
Imports System.IO.File
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats
Imports CenterSpace.NMath.Analysis

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the sheet contents in an Object array and assigns it to a resized range in one call
    ''' instead of writing cell by cell. Any exception is shown in a message box, and the Excel
    ''' instance is shut down.
    ''' </summary>
    Public Sub ExportDataToExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportDataToExcelToolStripMenuItem.Click
        ' Exports the current parameter to an EXCEL file in the RiskDataDirectory folder

        Dim spr_r As Integer
        Dim spr_rr As Integer

        ' A zero interval would divide by zero in the time-point count below, so nothing is
        ' exported.
        If OutputInterval = 0 Then Exit Sub

        ' Excel-related variables
        Dim n As Integer, j_rows As Integer, h_iter As Integer, hpct As Integer
        Dim objApp As Object
        Dim objBook As Object
        Dim objSheet As Object
        Dim paramName As String, strFilename As String
        ' Index of the last output time step. For example, SimTime 600 and OutputInterval 10 give
        ' 60, so the time rows run from 0 to 600 s.
        Dim numberTimeDataPoints As Integer = Math.Ceiling(SimTime / OutputInterval)

        ' the object applications represent EXCEL

        objApp = ""
        objBook = ""
        ' The empty strings mean "not yet created". The Catch block tests TypeOf ... Is String so
        ' it skips Close or Quit on objects that CreateObject or Workbooks.Add never produced.
        objSheet = ""

        Chart3.Visible = False
        paramName = ""

        Try

            '***************************************************
            '  determine which parameter is being printed
            '***************************************************

            Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
                Case "Upper Layer Temperature (C)" : paramName = RiskDataDirectory & "excel_UT_" & txtBaseName.Text
                Case "Heat Release Rate (kW)" : paramName = RiskDataDirectory & "excel_HRR_" & txtBaseName.Text
                Case "Lower Layer Temperature (C)" : paramName = RiskDataDirectory & "excel_LT_" & txtBaseName.Text
                Case "Layer Height (m)" : paramName = RiskDataDirectory & "excel_LH_" & txtBaseName.Text
                Case "FED gases (-)" : paramName = RiskDataDirectory & "excel_FEDGases_" & txtBaseName.Text
                Case "FED thermal (-)" : paramName = RiskDataDirectory & "excel_FEDThermal_" & txtBaseName.Text
                Case "Visibility (m)" : paramName = RiskDataDirectory & "excel_Visi_" & txtBaseName.Text
                Case "No. Sprinklers Activated" : paramName = RiskDataDirectory & "excel_SPR_" & txtBaseName.Text
                Case "Sprinkler Response Time" : paramName = RiskDataDirectory & "excel_SRT_" & txtBaseName.Text
                Case "FLED (Actual) MJ/m2" : paramName = RiskDataDirectory & "excel_FLEDactual_" & txtBaseName.Text
                ' A title that matches none of these cases leaves paramName empty. The room-sheet
                ' branch then skips SaveAs, while the percentile branch still saves because it
                ' appends a suffix.
                Case "Fire Growth Alpha Coefficient Fitted (kW/s2)" : paramName = RiskDataDirectory & "excel_misc_" & txtBaseName.Text

            End Select

            ' Open EXCEL file
            objApp = CreateObject("Excel.Application")
            objBook = objApp.Workbooks.Add

            ' check if plotting time history percentiles, and of this quantity (Chart3.Tag)
            If InStr(Chart3.Titles("Title1").Text, "Time-series Plot: Upper") AndAlso Equals(Chart3.Tag, Chart3.ChartAreas("ChartArea1").AxisY.Title) Then

                Dim output_results(,) As Object
                ' Row 0 holds the percentile levels and column 0 holds the times, so the table is
                ' one row and one column larger than the data: (time steps + 1) by 101
                ' percentiles.
                ReDim output_results(numberTimeDataPoints + 1, 100 + 1)

                ' put in the header
                spr_r = NumericUpDownRoom.Value
                ' Only the room selected in NumericUpDownRoom is exported in this layout.
                objSheet = objBook.Worksheets(1) ' set up appropriate worksheet
                objSheet.Range("A1").Value = "time (sec)"
                ' These headers sit in sheet row 1. The array written from A2 puts the percentile
                ' levels in row 2 and leaves A2 empty.
                objSheet.Range("B1").Value = "percentiles --->"

                ' put in the percentiles
                For n = 0 To 100
                    output_results(0, n + 1) = n
                Next

                ' output the data time-history percentile data
                ReDim tempdatain(IterationsCompleted - 1)
                ' For each time step, the values from all completed iterations are gathered into
                ' tempdatain, sorted, and read off at 101 levels.
                For j_rows = 0 To numberTimeDataPoints

                    For h_iter = 0 To IterationsCompleted - 1
                        ' Only these four quantities have a percentile source here.
                        Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
                            Case "Upper Layer Temperature (C)" : tempdatain(h_iter) = mc_ULTemp(spr_r, j_rows, h_iter)
                            Case "Heat Release Rate (kW)" : tempdatain(h_iter) = Me.mc_HRR(spr_r, j_rows, h_iter)
                            Case "Lower Layer Temperature (C)" : tempdatain(h_iter) = Me.mc_LLTemp(spr_r, j_rows, h_iter)
                            Case "FED gases (-)" : tempdatain(h_iter) = mc_FEDgas(spr_r, j_rows, h_iter)
                        End Select


                    Next

                    ' sort the data
                    tempdatain = StatsFunctions.Sort(tempdatain)

                    ' calculate the percentiles
                    For hpct = 0 To 100
                        ' The level is passed as a fraction. For example, hpct 50 gives 0.5, the
                        ' median, which goes to column 51.
                        output_results(j_rows + 1, hpct + 1) = StatsFunctions.Percentile(tempdatain, ((hpct / 100.0)))
                    Next
                    ' Column 0 carries the time: step 3 with a 10 s interval gives 30 s.
                    output_results(j_rows + 1, 0) = OutputInterval * j_rows

                Next
                ' The size matches the array exactly: 62 rows by 102 columns for 60 steps.
                objSheet.Range("A2").Resize(numberTimeDataPoints + 2, 101 + 1).Value = output_results


                ' save the EXCEL file
                strFilename = paramName & "_percentile"

                ' strFilename always ends in "_percentile" here, so this test never skips the
                ' save.
                If Not String.IsNullOrEmpty(strFilename) Then
                    objBook.SaveAs(strFilename)
                End If

                ' close up the object
                objBook.Close(SaveChanges:=False)

                ' The workbook was closed without re-saving because SaveAs already wrote it.
                ' Quitting and clearing the references lets the Excel process end.
                objApp.Quit()
                objApp = Nothing
                objBook = Nothing
                objSheet = Nothing

                MsgBox("File " & strFilename & " saved.", MsgBoxStyle.Information)

                ' Leaving here keeps the room-sheet branch from running after a percentile export.
                Exit Sub
            Else
                ' percentile plot not selected
                ' assume multiple room plot
                objSheet = objBook.ActiveSheet ' set up appropriate worksheet

                Dim output_results(,) As Object
                ' Sized for every time step plus extra rows, and for NumberIterations + 2 columns.
                ' The same array is reused for every room, and each room overwrites only the cells
                ' it fills.
                ReDim output_results(numberTimeDataPoints + 4, NumberIterations + 1 + 1)

                ' cycle each room
                For spr_rr = 1 To NumberRooms

                    ' FED exports name the fire room's sheet "Egress Path" instead of by room number.
                    If Chart3.ChartAreas("ChartArea1").AxisY.Title = "FED gases (-)" And spr_rr = fireroom _
                        Then objSheet.name = "Egress Path" _
                    Else If Chart3.ChartAreas("ChartArea1").AxisY.Title = "FED thermal (-)" And spr_rr = fireroom _
            Then objSheet.name = "Egress Path" _
            Else objSheet.name = "Room " & spr_rr.ToString


                    objSheet.Range("A1").Value = "time (sec)"
                    ' B1 also carries the sheet name, so each sheet labels its own room.
                    objSheet.Range("B1").Value = "iterations --->" & objSheet.name

                    ' Rows run one step past numberTimeDataPoints. The Case Else write below uses
                    ' only the header row plus steps 0 to numberTimeDataPoints.
                    For j_rows = 0 To numberTimeDataPoints + 1
                        For h_iter = 1 To IterationsCompleted


                            ' put in the header

                            output_results(j_rows + 1, 0) = OutputInterval * j_rows
                            ' Row 0 gets the iteration numbers 1..IterationsCompleted. Array
                            ' column h_iter maps to data index h_iter - 1.
                            output_results(0, h_iter) = h_iter

                            ' Time-series quantities fill one cell per time step and iteration.
                            ' The last three cases have one value per iteration and write only
                            ' fixed rows.
                            Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
                                Case "Upper Layer Temperature (C)" : output_results(j_rows + 1, h_iter) = mc_ULTemp(spr_rr, j_rows, h_iter - 1)
                                Case "Heat Release Rate (kW)" : output_results(j_rows + 1, h_iter) = Me.mc_HRR(spr_rr, j_rows, h_iter - 1)
                                Case "Lower Layer Temperature (C)" : output_results(j_rows + 1, h_iter) = Me.mc_LLTemp(spr_rr, j_rows, h_iter - 1)
                                Case "Layer Height (m)" : output_results(j_rows + 1, h_iter) = mc_LayerHeight(spr_rr, j_rows, h_iter - 1)
                                Case "FED gases (-)" : output_results(j_rows + 1, h_iter) = mc_FEDgas(spr_rr, j_rows, h_iter - 1)
                                Case "FED thermal (-)" : output_results(j_rows + 1, h_iter) = mc_FEDheat(spr_rr, j_rows, h_iter - 1)
                                Case "Visibility (m)" : output_results(j_rows + 1, h_iter) = mc_visi(spr_rr, j_rows, h_iter - 1)
                                Case "No. Sprinklers Activated" : output_results(j_rows + 1, h_iter) = mc_sprnum(spr_rr, j_rows, h_iter - 1)
                                Case "Sprinkler Response Time" ' determine the fastest sprinkler activation time
                                    Dim minActivationTime As Double
                                    Dim i_spr As Integer
                                    minActivationTime = mc_sat(0, h_iter - 1)
                                    ' Compares sprinklers 1 to NumSprinklers - 1 against sprinkler
                                    ' 0's time, so at least one sprinkler is expected. For
                                    ' example, times 45, 30 and 60 give 30.
                                    For i_spr = 1 To NumSprinklers - 1
                                        If mc_sat(i_spr, h_iter - 1) < minActivationTime Then minActivationTime = mc_sat(i_spr, h_iter - 1)
                                    Next

                                    ' Always written to row 1, whatever j_rows is. The time loop
                                    ' is left after the first pass by the check below.
                                    output_results(1, h_iter) = minActivationTime ' value of fastest activated sprinkler


                                Case "FLED (Actual) MJ/m2"
                                    ' Rewritten with the same value on every time-step pass,
                                    ' because this case does not leave the loop early.
                                    output_results(1, h_iter) = Me.mc_FLED_actual(h_iter - 1)


                                Case "Fire Growth Alpha Coefficient Fitted (kW/s2)"
                                    output_results(1, h_iter) = alphaTfitted(0, h_iter - 1)
                                    output_results(2, h_iter) = alphaTfitted(1, h_iter - 1)
                                    output_results(3, h_iter) = alphaTfitted(2, h_iter - 1)
                                    output_results(4, h_iter) = alphaTfitted(3, h_iter - 1)
                                    output_results(5, h_iter) = alphaTfitted(4, h_iter - 1)

                                    ' These labels overwrite the time just put in column 0 of rows
                                    ' 1 to 5, because the Select runs after the time assignment.
                                    output_results(1, 0) = "Fire Growth Alpha Coefficient Fitted (kW/s2)"
                                    output_results(2, 0) = "HRR at Flashover (kW)"
                                    output_results(3, 0) = "Time at Flashover (sec)"
                                    output_results(4, 0) = "Ventilation Limit (kW)"
                                    output_results(5, 0) = "Time at Ventilation Limit (sec)"
                                    ' Clears the "time (sec)" header, since column 0 now holds row
                                    ' labels instead of times.
                                    objSheet.Range("A1").Value = ""
                            End Select

                        Next

                        ' One pass over the iterations fills the single response-time row.
                        If Chart3.ChartAreas("ChartArea1").AxisY.Title = "Sprinkler Response Time" Then Exit For

                        ' Also entered on the first pass only. After the peak rows are added, the
                        ' time loop is exited.
                        If Chart3.ChartAreas("ChartArea1").AxisY.Title = "Fire Growth Alpha Coefficient Fitted (kW/s2)" Then
                            ' fill in the times of the peak heat release rate as well

                            Dim h_peakHRR As Integer
                            Dim h_peakHRRtime As Integer
                            Dim ia As Integer
                            Dim ja As Integer
                            Dim peakHRR As Double
                            ' find the peak MC HRR
                            For ia = 0 To Me.mc_HRR.GetUpperBound(2)
                                ' Starting at -1 lets any non-negative HRR, including zero, become
                                ' the first peak. Because the test is strict, ties keep the
                                ' earliest step.
                                peakHRR = -1
                                For ja = 0 To Me.mc_HRR.GetUpperBound(1)
                                    If mc_HRR(spr_rr, ja, ia) > peakHRR Then
                                        peakHRR = mc_HRR(spr_rr, ja, ia)
                                        h_peakHRRtime = ja
                                        h_peakHRR = ia
                                    End If

                                Next
                                ' Column ia + 1 lines up with the iteration columns filled above.
                                output_results(6, ia + 1) = peakHRR
                                output_results(6, 0) = "Peak HRR (kW)"
                                output_results(7, ia + 1) = h_peakHRRtime * OutputInterval
                                output_results(7, 0) = "Time at Peak HRR (sec)"
                            Next
                            Exit For
                        End If
                    Next

                    ' Row counts match what each quantity filled: the header plus one value row
                    ' for FLED, the header plus seven summary rows for the alpha case, and the
                    ' header plus every time step otherwise. NumberIterations + 1 columns cover
                    ' the time or label column and iterations 1 to NumberIterations.
                    Select Case Chart3.ChartAreas("ChartArea1").AxisY.Title
                        Case "FLED (Actual) MJ/m2"
                            objSheet.Range("A2").Resize(2, NumberIterations + 1).Value = output_results
                        Case "Fire Growth Alpha Coefficient Fitted (kW/s2)"
                            objSheet.Range("A2").Resize(8, NumberIterations + 1).Value = output_results
                        Case Else
                            objSheet.Range("A2").Resize(numberTimeDataPoints + 2, NumberIterations + 1).Value = output_results
                    End Select

                    ' For FED exports, the fire room's sheet, named "Egress Path", is the last one
                    ' written. Rooms numbered above fireroom get no sheet.
                    If spr_rr = fireroom And Chart3.ChartAreas("ChartArea1").AxisY.Title = "FED gases (-)" Then Exit For
                    If spr_rr = fireroom And Chart3.ChartAreas("ChartArea1").AxisY.Title = "FED thermal (-)" Then Exit For

                    ' Worksheets.Add makes the new sheet active, and ActiveSheet then picks it up.
                    ' Skipping this after the last room avoids adding an unused sheet.
                    If spr_rr < NumberRooms Then
                        objBook.worksheets.add()
                        objSheet = objBook.ActiveSheet
                    End If
                Next

                ' close spr_rr loop
                ' save the EXCEL file
                If Not String.IsNullOrEmpty(paramName) Then
                    ' Reached only when the axis title matched a known quantity. Otherwise the
                    ' Close below discards the workbook unsaved.
                    objBook.SaveAs(paramName)
                End If

                ' close up the object
                objBook.Close(SaveChanges:=False)

                objApp.Quit()
                objApp = Nothing
                objBook = Nothing
                objSheet = Nothing

                MsgBox("File " & paramName & " saved.", MsgBoxStyle.Information)

            End If

        Catch ex As Exception
            ' Inside this Catch, Err.Description carries the same message as ex.
            MsgBox(Err.Description, MsgBoxStyle.Critical)

            ' Objects still holding their initial empty string were never created, so Close and
            ' Quit are skipped for them. For example, if Workbooks.Add failed, only Quit runs.
            If Not TypeOf objBook Is String Then objBook.Close(SaveChanges:=False)

            If Not TypeOf objApp Is String Then objApp.Quit()
            objApp = Nothing
            objBook = Nothing
            objSheet = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Sets Chart3's axis title to the HRR label, then fires the export item's Click so the export
    ''' uses mc_HRR and the "excel_HRR_" prefix. The title must be set before PerformClick because
    ''' the export reads it. A percentile export happens only if Chart3's title and Tag already
    ''' select it.
    ''' </summary>
    Private Sub RateOfHeatReleaseToolStripMenuItem_Click_2(sender As Object, e As EventArgs) Handles RateOfHeatReleaseToolStripMenuItem.Click


        Chart1.Visible = False
        Chart2.Visible = False

        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        Chart3.ChartAreas("ChartArea1").AxisY.Title = "Heat Release Rate (kW)"
        ExportDataToExcelToolStripMenuItem.PerformClick()

    End Sub

    ''' <summary>
    ''' Same sequence as the HRR handler, with the upper layer temperature label, so the export
    ''' reads mc_ULTemp.
    ''' </summary>
    Private Sub UpperLayerTemperatureToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles UpperLayerTemperatureToolStripMenuItem.Click
        Chart1.Visible = False
        Chart2.Visible = False

        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        Chart3.ChartAreas("ChartArea1").AxisY.Title = "Upper Layer Temperature (C)"
        ExportDataToExcelToolStripMenuItem.PerformClick()


    End Sub

    ''' <summary>
    ''' Same sequence with the lower layer temperature label, so the export reads mc_LLTemp.
    ''' </summary>
    Private Sub LowerLayerTemperatureToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles LowerLayerTemperatureToolStripMenuItem.Click
        Chart1.Visible = False
        Chart2.Visible = False

        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        Chart3.ChartAreas("ChartArea1").AxisY.Title = "Lower Layer Temperature (C)"
        ExportDataToExcelToolStripMenuItem.PerformClick()


    End Sub

    ''' <summary>
    ''' Same sequence with the layer height label. This quantity has no source in the percentile
    ''' branch, only in the room-sheet layout.
    ''' </summary>
    Private Sub LayerHeightToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LayerHeightToolStripMenuItem.Click
        Chart1.Visible = False
        Chart2.Visible = False

        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        Chart3.ChartAreas("ChartArea1").AxisY.Title = "Layer Height (m)"
        ExportDataToExcelToolStripMenuItem.PerformClick()


    End Sub

    ''' <summary>
    ''' Same sequence with the FED gases label. In the room-sheet layout, sheets stop at the fire
    ''' room, which is named "Egress Path".
    ''' </summary>
    Private Sub FEDGasesToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles FEDGasesToolStripMenuItem.Click


        Chart1.Visible = False
        Chart2.Visible = False
        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        Chart3.ChartAreas("ChartArea1").AxisY.Title = "FED gases (-)"
        ExportDataToExcelToolStripMenuItem.PerformClick()


    End Sub

    ''' <summary>
    ''' Same sequence with the FED thermal label. Like FED gases, the export stops after the fire
    ''' room's "Egress Path" sheet.
    ''' </summary>
    Private Sub FEDThermalToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles FEDThermalToolStripMenuItem.Click


        Chart1.Visible = False
        Chart2.Visible = False
        ChkAutosavePdf.Visible = False
        chkAutosaveXL.Visible = False
        Chart3.Visible = True
        Label4.Visible = False
        Label5.Visible = False

        Chart3.ChartAreas("ChartArea1").AxisY.Title = "FED thermal (-)"
        ExportDataToExcelToolStripMenuItem.PerformClick()


    End Sub

End Class
