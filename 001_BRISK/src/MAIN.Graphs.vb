Option Strict Off
Option Explicit On

Imports System.Math


Partial Module MAIN
	
	Public Sub Graph_Data_3D(ByVal id As Short, ByVal Title As String, ByVal datatobeplotted(,,) As Double, ByRef DataShift As Double, ByRef DataMultiplier As Double)
		
		'This subroutine plots the data from the 3D array to a graph (second form) using MSChart Plot control
		Dim k, roomnum As Integer
		
		Dim Dataa(NumberTimeSteps) As Double
		
		If NumberTimeSteps < 1 Then
			MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
			Exit Sub
		End If
		
		Try
			With frmPlot.Chart1
				
				' Series names must be unique within the chart, and frmPlot.Chart1 is shared by
				' every plot routine. Clearing first prevents a duplicate-name error on the next
				' plot.
				.Series.Clear()
				For roomnum = 1 To NumberRooms
					
					
					.Series.Add("Room " & CStr(roomnum))
					.Series("Room " & CStr(roomnum)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine
					
					' Time steps run from 1, so element 0 of Dataa is never used.
					For k = 1 To NumberTimeSteps
						' The array is indexed (room, id, time step). Graph_Data_NHL uses (id,
						' room, time step) and Graph_Data_3D_CJET uses (time step, id, sprinkler -
						' 1), so each caller must pass data laid out for its routine.
						Dataa(k) = (datatobeplotted(roomnum, id, k) * DataMultiplier) + DataShift
						.Series("Room " & CStr(roomnum)).Points.AddXY(tim(k, 1), Dataa(k))
					Next 
					
				Next 
				
				.BackColor = Color.AliceBlue
				.ChartAreas("ChartArea1").BorderWidth = 1
				.ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
				
				.ChartAreas("ChartArea1").AxisY.Title = Title
				Reset_Plot_Axes()
				
				.ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"
                .ChartAreas("ChartArea1").AxisX.IsMarginVisible = False

                .Legends("Legend1").BorderWidth = 1
				.Legends("Legend1").BackColor = Color.White
				.Legends("Legend1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
				.Legends("Legend1").Docking = DataVisualization.Charting.Docking.Right
				
				.Titles("Title1").Text = Title
				
				.Visible = True
				frmPlot.BringToFront()
				frmPlot.Show()
			End With
		Catch ex3 As Exception
			MsgBox(Err.Description,  , "Exception in Graph_Data_3D")
		End Try
	End Sub
	
	Public Sub Graph_Data_NHL(ByVal id As Short, ByVal Title As String, ByVal datatobeplotted(,,) As Double, ByRef DataShift As Double, ByRef DataMultiplier As Double)
		
		'This subroutine plots the data from the 3D array to a graph (second form) using MSChart Plot control
		Dim k, roomnum As Integer
		
		Dim Dataa(NumberTimeSteps) As Double
		
		If NumberTimeSteps < 1 Then
			MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
			Exit Sub
		End If
		
		Try
			With frmPlot.Chart1
				
				.Series.Clear()
				roomnum = fireroom
				For roomnum = 1 To NumberRooms
					
					
					.Series.Add("Room " & CStr(roomnum))
					.Series("Room " & CStr(roomnum)).ChartType = DataVisualization.Charting.SeriesChartType.FastLine
					
					'set the color a like in Main work space
					
					If Not roomcolor(roomnum - 1).IsEmpty Then
						.Series("Room " & CStr(roomnum)).Color = roomcolor(roomnum - 1)
					End If
					
					For k = 1 To NumberTimeSteps
						Dataa(k) = (datatobeplotted(id, roomnum, k) * DataMultiplier) + DataShift
                        .Series("Room " & CStr(roomnum)).Points.AddXY(tim(k, 1), Dataa(k))
                    Next k
					
				Next roomnum
				
				.BackColor = Color.AliceBlue
				.ChartAreas("ChartArea1").BorderWidth = 1
				.ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
				
				.ChartAreas("ChartArea1").AxisY.Title = Title
				Reset_Plot_Axes()
				
			.ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"
                .ChartAreas("ChartArea1").AxisX.IsMarginVisible = False

                .Legends("Legend1").BorderWidth = 1
				.Legends("Legend1").BackColor = Color.White
				.Legends("Legend1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
				.Legends("Legend1").Docking = DataVisualization.Charting.Docking.Right
				
				.Titles("Title1").Text = Title
				
				.Visible = True
				frmPlot.BringToFront()
				frmPlot.Show()
			End With
		Catch ex3 As Exception
			MsgBox(Err.Description,  , "Exception in Graph_Data_NHL")
		End Try
	End Sub

    Public Sub Graph_Data_NHLmulti(ByVal id As Short, ByVal Title As String, ByVal datatobeplotted(,,) As Double, ByRef DataShift As Double, ByRef DataMultiplier As Double, ByRef XMultiplier As Double)

        'This subroutine plots the data from the 3D array to a graph (second form) using MSChart Plot control
        Dim k, roomnum As Integer

        Dim Dataa(NumberTimeSteps) As Double
        Dim SurfaceNM As String = "series 1"
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            With frmPlot.Chart1

                .Series.Clear()
                roomnum = fireroom
                ' The id argument is overwritten by this loop, so all five surfaces of the fire
                ' room are always plotted. Because id is ByVal, the caller's value is unchanged.
                For id = 0 To 4
                    If id = 1 Then SurfaceNM = "ceiling"
                    If id = 2 Then SurfaceNM = "upper wall"
                    If id = 3 Then SurfaceNM = "lower wall"
                    If id = 4 Then SurfaceNM = "floor"
                    If id = 0 Then SurfaceNM = "average"
                    .Series.Add(SurfaceNM)
                    .Series(SurfaceNM).ChartType = DataVisualization.Charting.SeriesChartType.FastLine

                    'set the color like in Main work space

                    If id > 0 AndAlso Not roomcolor(roomnum - 1).IsEmpty Then
                        .Series(SurfaceNM).Color = roomcolor(id - 1)
                    End If

                    For k = 1 To NumberTimeSteps
                        ' The average is NHL(1), surface id NHL(id + 2), as the report prints them.
                        Dataa(k) = (datatobeplotted(If(id = 0, 1, id + 2), roomnum, k) * DataMultiplier) + DataShift
                        ' The axis is titled in minutes while tim is plotted as seconds elsewhere,
                        ' so XMultiplier has to carry that conversion.
                        .Series(SurfaceNM).Points.AddXY(tim(k, 1) * XMultiplier, Dataa(k))
                    Next k
                Next

                .BackColor = Color.AliceBlue
                .ChartAreas("ChartArea1").BorderWidth = 1
                .ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid

                .ChartAreas("ChartArea1").AxisY.Title = Title
                Reset_Plot_Axes()
                .ChartAreas("ChartArea1").AxisX.Title = "Time (minutes)"
                .ChartAreas("ChartArea1").AxisX.IsMarginVisible = False

                .Legends("Legend1").BorderWidth = 1
                .Legends("Legend1").BackColor = Color.White
                .Legends("Legend1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
                .Legends("Legend1").Docking = DataVisualization.Charting.Docking.Right

                .Titles("Title1").Text = Title

                .Visible = True
                frmPlot.BringToFront()
                frmPlot.Show()
            End With
        Catch ex3 As Exception
            MsgBox(Err.Description, , "Exception in Graph_Data_NHL")
        End Try
    End Sub

    Public Sub Graph_Data_3D_CJET(ByVal id As Short, ByVal Title As String, ByVal datatobeplotted(,,) As Double, ByRef DataShift As Double, ByRef DataMultiplier As Double)

        'This subroutine plots the data from the 3D array to a graph (second form) using MSChart Plot control
        Dim j, k As Integer
        j = 0
        k = 0

        Dim Dataa(NumberTimeSteps) As Double

        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            With frmPlot.Chart1

                .Series.Clear()
                For j = 1 To NumSprinklers
                    .Series.Add("Spr " & j.ToString)
                    .Series("Spr " & j.ToString).ChartType = DataVisualization.Charting.SeriesChartType.FastLine

                    For k = 1 To NumberTimeSteps
                        ' Sprinklers are numbered from 1 in the series names but stored from index
                        ' 0 in the third dimension.
                        Dataa(k) = (datatobeplotted(k, id, j - 1) * DataMultiplier) + DataShift
                        .Series("Spr " & CStr(j)).Points.AddXY(tim(k, 1), Dataa(k))
                    Next k

                Next j

                .BackColor = Color.AliceBlue
                .ChartAreas("ChartArea1").BorderWidth = 1
                .ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid

                .ChartAreas("ChartArea1").AxisY.Title = Title
                Reset_Plot_Axes()

                .ChartAreas("ChartArea1").AxisX.Title = "Time (sec)"
                .ChartAreas("ChartArea1").AxisX.IsMarginVisible = False

                .Legends("Legend1").BorderWidth = 1
                .Legends("Legend1").BackColor = Color.White
                .Legends("Legend1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
                .Legends("Legend1").Docking = DataVisualization.Charting.Docking.Right

                .Titles("Title1").Text = Title

                .Visible = True
                frmPlot.BringToFront()
                frmPlot.Show()
            End With
        Catch ex3 As Exception
            MsgBox(Err.Description, , "Exception in Graph_Data_3D")
        End Try
    End Sub

    Public Sub Interpolate_hrr(ByVal step_Renamed As Integer, ByRef X() As Double, ByVal surface As String, ByVal Xint As Single, ByRef yinterp As Double)

        Dim nn As Short
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim ht(CurveNumber_W(fireroom)) As Double
        Dim curveStep As Integer

        For nn = 1 To CurveNumber_W(fireroom)
            If surface = "wall" Then
                ' Each curve is read at step_Renamed, limited to that curve's own length.
                curveStep = step_Renamed
                If curveStep > ConeNumber_W(nn, fireroom) Then curveStep = ConeNumber_W(nn, fireroom)
                ht(nn) = ConeXW(fireroom, nn, curveStep)
            ElseIf surface = "ceiling" Then
                curveStep = step_Renamed
                If curveStep > ConeNumber_C(nn, fireroom) Then curveStep = ConeNumber_C(nn, fireroom)
                ht(nn) = ConeXC(fireroom, nn, curveStep)
            Else

            End If
            ' With a single curve there is nothing to interpolate between, so that curve's value
            ' is returned directly.
            If CurveNumber_W(fireroom) = 1 Then
                yinterp = ht(nn)
                Exit Sub
            End If
        Next nn
        yinterp = 0.0#

        ' X must hold one ascending value per curve, aligned with ht. The loop stops at the first
        ' pair whose test matches.
        For nn = 1 To CurveNumber_W(fireroom) - 1
            If X(nn) <= Xint And X(nn + 1) >= Xint Then
                'between two
                x1 = X(nn)
                x2 = X(nn + 1)
                y1 = ht(nn)
                y2 = ht(nn + 1)
                ' This is linear interpolation between neighbouring curves. For example, x1 = 10,
                ' x2 = 20, y1 = 100, y2 = 300 and Xint = 15 give 200.
                yinterp = (Xint - x1) * (y2 - y1) / (x2 - x1) + y1
                Exit For
            ElseIf Xint < X(nn) Then
                'too low - choose lowest
                yinterp = ht(nn)
                Exit For
            ElseIf Xint > X(nn + 1) And nn = CurveNumber_W(fireroom) - 1 Then
                'too high - choose highest
                yinterp = ht(nn + 1)
                Exit For
            End If
        Next nn

    End Sub

    Public Sub Graph_Data20(ByRef graph As System.Windows.Forms.Control, ByRef YAxisTitle As String, ByRef datatobeplotted() As Double, ByRef DataShift As Single, ByRef multiplier As Single, ByRef Style As Short, ByRef ymax As Single)
    End Sub

    Public Sub Graph_Data21(ByRef graph As System.Windows.Forms.Control, ByRef YAxisTitle As String, ByRef datatobeplotted() As Double, ByRef DataShift As Single, ByRef multiplier As Single, ByRef Style As Short, ByRef ymax As Single)
    End Sub
    Public Sub Graph_Data22(ByRef graph As System.Windows.Forms.Control, ByRef YAxisTitle As String, ByRef datatobeplotted() As Double, ByRef DataShift As Single, ByRef multiplier As Single, ByRef Style As Short, ByRef ymax As Single)
    End Sub

    Public Sub GRaph_Data23(ByRef graph As System.Windows.Forms.Control, ByRef YAxisTitle As String, ByRef datatobeplotted() As Double, ByRef DataShift As Single, ByRef multiplier As Single, ByRef Style As Short, ByRef ymax As Single)

    End Sub

    Public Function COSH(ByVal X As Double) As Double
        'This function calculates the cosh function of X
        COSH = 0.5 * (Exp(X) + Exp(-X))
    End Function

    Public Function ACOSH(ByVal X As Double) As Double

        ' Arguments with magnitude below 1 lie outside the real domain of acosh and return 0.
        ' ACOSH(1) is 0 and ACOSH(COSH(2)) is 2.
        If (Abs(X) < 1.0#) Then
            ACOSH = 0.0#
        Else
            ACOSH = Log(X + Sqrt(X * X - 1.0#))
        End If

    End Function
    Public Sub Graph_ArrayBL(ByRef graph As System.Windows.Forms.Control, ByRef comboGraphIndex As Short, ByRef Graphdata() As Double, ByRef Shift As Single, ByRef multiplier As Single)
    End Sub

    Public Function JET_CJmax(ByVal Q As Double, ByVal room As Integer, ByVal tim As Double, ByVal layerz As Double, ByVal UT As Double, ByVal LT As Double, ByVal LinkTemp As Double) As Double

        'This function determines the temperature of the jet of air emanating from the fire
        'in response to the suppressed plume.

        'The calculation for the flamelength is taken from Appendix A of Reference 1 (Tuovinen et al).
        'This replaces the previous solution of equation 1 of  Annex B of Reference 2 (SP Fire Note 15 - Beard & Drysdale)


        'The temperature increase of the gas resulting from the suppressed plume is calculated a
        'from Equations 6-15 of reference 3 (Cooper - DYNFERS).

        'This is not rigorous - as the flame can loose heat by radiation and entrainment - but
        'is better than assuming that the jet flame which has been suppressed does not lose
        'temperature as it returns toward the ceiling.

        'Gravity waves detach from the flame when it extends beyond the ceiling.
        'This form of heat transfer will be ignored.

        'The turbulent mining of the ceiling jet into the plume once it reaches the ceiling
        'will also be ignored (in most cases).

        'Dec 28,1995
        '(5) It has been corrected so that the heat source attributed to the suppressed part
        'of the plume is not added to the convective heat loss of the original fire, but
        'becomes the new heat source for the suppressed pulse plume, as is required by
        'Equation 6 of reference 3.

        'Feb 6, 1996
        '(6) Increased entrainment factor (EF) to account for the divergence angle between the
        'detached flames and the original plume.

        Dim LH As Double

        Dim B1 As Double
        Dim B2 As Double
        Dim ER As Double
        Dim F1 As Double
        Dim F2 As Double
        Dim R0 As Double
        Dim Cr As Double
        Dim Hbar As Double
        Dim zbar As Double
        Dim DT As Double

        ' Overflow (error 6) is cleared and execution resumes at the next statement, so the
        ' variable on the overflowing line keeps its earlier value. Any other error shows a
        ' message and the function returns 0, not UT.
        On Error GoTo EH

        'Valid coefficients
        R0 = 0.9555
        Cr = 9.115

        ' A FireLocation(1) of 0 uses Q as is, 1 doubles it, and any other value quadruples it.
        If (FireLocation(1) = 0) Then
            'eye
            LH = Q
        Else
            If (FireLocation(1) = 1) Then
                'wall
                LH = 2 * Q  ' accounts for fuel package (I) + detached flame (II)
            Else
                'corner
                LH = 4 * Q
            End If
        End If

        ' Rooms other than the fire room, a zero heat release, and a layer interface below the
        ' fire base (Zbar < 0) all return the upper layer temperature UT unchanged.
        If (room <> fireroom) Then GoTo Switch
        If (Q = 0) Then
            JET_CJmax = UT
            Exit Function
        End If

        'Calculate line A1370

        ER = UT / LT

        'Calculate line A1380
        Zbar = layerz - FireHeight(1)
        If (Zbar < 0) Then
            JET_CJmax = UT
            Exit Function
        End If

        'calculate line 1390
        Hbar = RoomHeight(room) - FireHeight(1)

        'Calculate line A1400
        B1 = (1 - NewRadiantLossFraction(1)) * LH / ((101.325 / (8.3145 / MW_air) * SpecificHeat_air * sqrt(9.807)) * (Zbar ^ (5 / 2)))

        'Calculate lines A1410 to A1430
        If ((1 + Cr * (B1 ^ (2 / 3))) / (ER * Cr) - (1 / Cr)) > 0 Then
            B2 = ((1 + Cr * (B1 ^ (2 / 3))) / (ER * Cr) - (1 / Cr)) ^ (3 / 2)
            F1 = ER * B1 * Cr / (B2 ^ (1 / 3) * ((ER - 1) * (R0 ^ 2 + 1) + ER * Cr * B2 ^ (2 / 3))) ^ (2 / 5) * Zbar

        Else
            B2 = 0
            F1 = 0
        End If

        'Calculate line A1440
        F2 = B2 * 101.325 / (8.3145 / MW_air) * SpecificHeat_air * (sqrt(9.807)) * (F1 ^ (5 / 2))

        'Calculate line A1450
        Zbar = Hbar - Zbar + F1

        'Calculate line A1460
        DT = 9.285163046634283 * UT * (F2 / (101.325 / (8.3145 / MW_air) * SpecificHeat_air * sqrt(9.807) * Zbar ^ (5 / 2))) ^ (2 / 3)

        JET_CJmax = UT + DT


        Exit Function
Switch:
        JET_CJmax = UT
        Exit Function
EH:
        If (Err.Number = 6) Then
            'if overflow clear error and continue
            Err.Clear()
            Resume Next
        End If
        'any other error is reported
        MsgBox(ErrorToString(Err.Number) & " in subroutine JET_CJmax")

    End Function
    ''' <summary>
    ''' Returns the axes of the shared frmPlot chart to automatic limits and default label formats
    ''' and shows its legend again, undoing what Graph_Ign_Data sets on it.
    ''' </summary>
    Private Sub Reset_Plot_Axes()
        With frmPlot.Chart1
            .ChartAreas("ChartArea1").AxisX.Maximum = System.Double.NaN
            .ChartAreas("ChartArea1").AxisY.Maximum = System.Double.NaN
            .ChartAreas("ChartArea1").AxisY.Minimum = System.Double.NaN
            .ChartAreas("ChartArea1").AxisX.LabelStyle.Format = ""
            .ChartAreas("ChartArea1").AxisY.LabelStyle.Format = ""
            .Legends("Legend1").Enabled = True
        End With
    End Sub

    Public Sub Graph_Ign_Data(ByRef label As String, ByRef [caption] As String, ByRef IgnPoints As Short, ByRef YAxisTitle As String, ByRef xdata() As Double, ByRef ydata() As Double, ByRef DataShift As Single, ByRef multiplier As Single, ByRef Style As Short)

        Dim i As Integer

        ' A fitted line needs at least two points.
        If IgnPoints < 2 Then
            MsgBox("There is insufficient data to plot.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Try
            With frmPlot.Chart1

                .Series.Clear()

                .Series.Add("1")

                .Series("1").ChartType = DataVisualization.Charting.SeriesChartType.Point
                For i = 1 To IgnPoints
                    .Series("1").Points.AddXY(xdata(i), ydata(i))
                Next

                .BackColor = Color.AliceBlue
                .ChartAreas("ChartArea1").BorderWidth = 1
                .ChartAreas("ChartArea1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid

                .ChartAreas("ChartArea1").AxisY.Title = YAxisTitle
                .ChartAreas("ChartArea1").AxisY.LabelStyle.Format = "0.000"
                ' Max scans the whole array, including element 0 and any entries past IgnPoints.
                ' Ceiling rounds the axis end up to a whole number, so 47.3 becomes 48.
                .ChartAreas("ChartArea1").AxisX.Maximum = Math.Ceiling(xdata.Max)
                .ChartAreas("ChartArea1").AxisX.Minimum = 0.0#
                .ChartAreas("ChartArea1").AxisY.Minimum = 0.0#
                .ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0"
                .ChartAreas("ChartArea1").AxisY.Maximum = ydata.Max
                .ChartAreas("ChartArea1").AxisX.Title = "External Flux (kW/m²)" & label
                .ChartAreas("ChartArea1").AxisX.IsMarginVisible = False

                .Legends("Legend1").Enabled = False

                .Legends("Legend1").BorderWidth = 1
                .Legends("Legend1").BackColor = Color.White
                .Legends("Legend1").BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
                .Legends("Legend1").Docking = DataVisualization.Charting.Docking.Right

                .Titles("Title1").Text = "Derived Material Properties"

                'Add a fitted Line
                .DataManipulator.FinancialFormula(DataVisualization.Charting.FinancialFormula.Forecasting, "linear,,true,true", "1:Y,Range", "2:Y,Range")
                .Series("2").ChartType = DataVisualization.Charting.SeriesChartType.Line

                .Visible = True
                frmPlot.BringToFront()
                frmPlot.Show()

            End With
        Catch ex3 As Exception
            MsgBox(Err.Description,  , "Exception in Graph_Ign_Data")
        End Try

    End Sub

End Module
