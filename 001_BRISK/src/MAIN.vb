Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module MAIN

    Private result1 As Double
    Private result2 As Double

    ''' <summary>
    ''' Calculate or define some of the variables needed for simulations.
    ''' </summary>
    Public Sub Derived_Variables()
        Dim vv(20) As Double
        Dim wh(20) As Double
        Dim cl(20) As Double
        Dim i As Integer, fl(20) As Double
        Dim m As Integer
        Dim msg As String
        Dim j As Short, k As Short
        ' This is sized before Flame_Spread_Props fills it. ReDim without Preserve clears values
        ' from an earlier run.
        ReDim GLOBAL_Renamed.AreaUnderCeilingCurve(NumberRooms)

        On Error GoTo line

        ' Floor areas must exist before the fuel mass below uses RoomFloorArea(fireroom).
        Room_Volume()
        Room_FloorArea()
        Soffit_Height()
        Max_Vent()

        ' NZBC VM2 prescribes the t-squared design fire of the fire's AlphaT and PeakHRR.
        usepowerlawdesignfire = VM2 : useT2fire = VM2
        If usepowerlawdesignfire = True Then
            ' For example, FLED 800 over a 20 floor area with EnergyYield 16 gives 1000.
            InitialFuelMass = FLED * RoomFloorArea(fireroom) / EnergyYield(1)
        End If

        ' This runs after the power-law branch, so the post-flashover fuel mass replaces it when
        ' both apply.
        If frmOptions1.optPostFlashover.Checked = True Then InitialFuelMass = FLED * RoomFloorArea(fireroom) / HoC_fuel

        ' This uses atomic masses C 12, H 1, O 16 and N 14. For CH4 it gives 12 + 4 = 16. It is
        ' set before Chemistry is called.
        MolecularWeightFuel = nC * 12 + nH * 1 + nO * 16 + nN * 14

        Call Chemistry()

        For i = 1 To NumberRooms
            'Set Thermal Inertia for each ceiling, wall, and floor if Cone Data Files not used.
            ThermalInertiaCeiling(i) = 0.000001 * CeilingConductivity(i) * CeilingDensity(i) * CeilingSpecificHeat(i)
            ' The 1e-6 scales the k rho c product. For example, 0.2 × 800 × 1000 = 160000 becomes
            ' 0.16.
            ThermalInertiaWall(i) = 0.000001 * WallConductivity(i) * WallDensity(i) * WallSpecificHeat(i)
            ThermalInertiaFloor(i) = 0.000001 * FloorConductivity(i) * FloorDensity(i) * FloorSpecificHeat(i)
        Next i

        If frmOptions1.optRCNone.Checked = False Then
            'Check to see if Fire Spread Properties should be computed using Cone Data. If a valid CONE data file is specified
            'for the burn room, compute thermal inertia, critical heat flux, Temp ignition, EHOC, Heat of Gasification, and Area under HRR per
            'Unit Area HRR curve for each ceiling and wall.

            For i = 1 To NumberRooms
                ' "null.txt" marks a surface with no cone data. The fallback loop below depends on
                ' this marker.
                If WallConeDataFile(i) = "" Then WallConeDataFile(i) = "null.txt"
                If WallConeDataFile(i) <> "null.txt" Then
                    Call Flame_Spread_Props(i, 1, wallhigh, WallConeDataFile(i), Surface_Emissivity(2, i), ThermalInertiaWall(i), IgTempW(i), WallEffectiveHeatofCombustion(i), WallHeatofGasification(i), AreaUnderWallCurve(i), WallFTP(i), WallQCrit(i), Walln(i))
                End If
                If CeilingConeDataFile(i) = "" Then CeilingConeDataFile(i) = "null.txt"
                If CeilingConeDataFile(i) <> "null.txt" Then
                    Call Flame_Spread_Props(i, 2, ceilinghigh, CeilingConeDataFile(i), Surface_Emissivity(1, i), ThermalInertiaCeiling(i), IgTempC(i), CeilingEffectiveHeatofCombustion(i), CeilingHeatofGasification(i), AreaUnderCeilingCurve(i), CeilingFTP(i), CeilingQCrit(i), Ceilingn(i))
                End If
                If FloorConeDataFile(i) = "" Then FloorConeDataFile(i) = "null.txt"
                If FloorConeDataFile(i) <> "null.txt" Then
                    Call Flame_Spread_Props(i, 3, floorhigh, FloorConeDataFile(i), Surface_Emissivity(4, i), ThermalInertiaFloor(i), IgTempF(i), FloorEffectiveHeatofCombustion(i), FloorHeatofGasification(i), AreaUnderFloorCurve(i), FloorFTP(i), FloorQCrit(i), Floorn(i))
                End If
            Next i

            'Define Wall Area Involved in the Fire for the wall behind the fire (area for the two side walls)
            WallAreaBurner = 2 * BurnerWidth * (RoomHeight(fireroom) - FireHeight(1))

            'Define Equivalent Diameter for the fire
            BurnerDiameter = Sqrt(4 * BurnerWidth ^ 2 / 3.14159265)

            For i = 1 To NumberRooms
                ' This falls back to the conductivity, density and specific heat product when no
                ' cone file is used or the thermal inertia is still zero.
                If CeilingConeDataFile(i) = "null.txt" Or ThermalInertiaCeiling(i) = 0 Then
                    ThermalInertiaCeiling(i) = 10 ^ -6 * CeilingConductivity(i) * CeilingDensity(i) * CeilingSpecificHeat(i)
                End If
                If WallConeDataFile(i) = "null.txt" Or ThermalInertiaWall(i) = 0 Then
                    ThermalInertiaWall(i) = 10 ^ -6 * WallConductivity(i) * WallDensity(i) * WallSpecificHeat(i)
                End If
                If FloorConeDataFile(i) = "null.txt" Or ThermalInertiaFloor(i) = 0 Then
                    ThermalInertiaFloor(i) = 10 ^ -6 * FloorConductivity(i) * FloorDensity(i) * FloorSpecificHeat(i)
                End If
            Next i
        End If
        TEeurocode = Time_Equivalence()

        ' The 13 by 13 bounds require NumberRooms + 1 to be at most 13. ReDim without Preserve
        ' clears any earlier values.
        ReDim oldCVentOpenTime(13, 13, MaxNumberCVents)
        ReDim oldVentOpenTime(13, 13, MaxNumberVents)
        ReDim WAfloor_flag(13, 13, MaxNumberVents)

        For i = 1 To NumberRooms
            For j = 1 To NumberRooms + 1
                ' Only pairs with j greater than i are copied, so vent data is read from entries
                ' whose first room index is the lower one; j runs one past the last room.
                If j > i Then
                    For k = 1 To NumberVents(i, j)
                        oldVentOpenTime(i, j, k) = VentOpenTime(i, j, k)
                    Next k
                End If
            Next j
        Next i

        For i = 1 To NumberRooms
            For m = 1 To 4
                ' The valid range is above 0 and up to 1. Index 1 is ceiling, 2 and 3 are both
                ' reported as wall, and 4 is floor.
                If Surface_Emissivity(m, i) <= 1 And Surface_Emissivity(m, i) > 0 Then
                Else
                    If m = 1 Then
                        msg = "The emissivity of the ceiling material in room " & VB6.Format(i) & " is not a valid value. Please check your input."
                        MsgBox(msg)
                    ElseIf m = 2 Or m = 3 Then
                        msg = "The emissivity of the wall material in room " & VB6.Format(i) & " is not a valid value. Please check your input."
                        MsgBox(msg)
                    Else
                        msg = "The emissivity of the floor material in room " & VB6.Format(i) & " is not a valid value. Please check your input."
                        MsgBox(msg)
                    End If
                    'stop the execution
                    flagstop = 1
                    ' Leaving here skips Implicit_thermal_props and the CLT reset. flagstop = 1
                    ' signals the run to stop.
                    Exit Sub
                End If
            Next m
        Next i


        Call Implicit_thermal_props()

        ' This resets both lamella counters and the delamination times so a CLT run starts fresh.
        If useCLTmodel = True Then
            Lamella1 = Lamella
            Lamella2 = Lamella
            CLTwalldelamT = 0
            CLTceildelamT = 0
            result1 = 0
            result2 = 0
        End If

        Exit Sub
line:
        ' Error 75 is a path or file access error; any other error shows its description. Either
        ' stops the run, as the derived variables are incomplete.
        If Err.Number = 75 Then
            MsgBox("Either the wall or ceiling lining material does not have a heat release rate input file. You need to select another material or supply the required data.")
        Else
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in Derived_Variables")
        End If
        flagstop = 1
        Exit Sub
    End Sub

    ''' <summary>
    ''' Check to see if any tenability end conditions have been met. If so, display the tenability failure time
    ''' on the endpoint form and turn a flag so this information is only displayed once to the user.
    ''' </summary>
    ''' <param name="tim">Current simulation time</param>
    ''' <param name="Target">Current thermal targers received</param>
    ''' <param name="UT">Current upper layer temperature</param>
    ''' <param name="Visibility1">Current obscuration levels</param>
    ''' <param name="sprink">Heat release from sprinklers</param>
    ''' <param name="layer">Current interface height</param>
    ''' <param name="LT">Lower layer temperature</param>
    ''' <param name="hrr">Fire heat release rate</param>
    Public Sub EndPoint_Flags(ByRef tim As Double, ByRef Target As Double, ByRef UT As Double, ByRef Visibility1 As Double, ByRef sprink As Double, ByRef layer As Double, ByRef LT As Double, ByRef hrr As Double)
        ' These Static flags keep their values between calls and are reset only when tim is 0, so
        ' each run must start with a call at time 0 or flags from the previous run stay set.
        Static ConvectFlag As Short
        Static UpperTempFlag As Short
        Static VisibilityLevel As Short
        Static TargetFlag As Short
        Static VM2UpperTemp As Short

        If tim = 0 Then
            TargetFlag = 0
            UpperTempFlag = 0
            VisibilityLevel = 0
            ConvectFlag = 0
            SprinklerFlag = 0
            HDFlag = 0
            VM2UpperTemp = 0
        End If

        'Turn on Radiating End Point Flag if end point has not already been reached and this time step's target level exceeds end point level
        If Target >= TargetEndPoint And TargetFlag = 0 Then
            frmEndPoints.lblTarget.Text = "FED Thermal (incap) Exceeds " & Format(TargetEndPoint, "") & " at " & Format(tim, "0.0") & " Seconds."
            TargetFlag = 1
        End If

        'Turn on Upper Temp End Point Flag if end point has not already been reached and this time step's target level exceeds end point level
        If UT >= TempEndPoint + 273 And UpperTempFlag = 0 Then
            ' TempEndPoint is in deg C, as Read_File_xml stores it; UT is in kelvin.
            frmEndPoints.lblTemp.Text = "Upper Layer Temperature Exceeds " & Format(TempEndPoint, "") & " deg C at " & Format(tim, "0.0") & " Seconds."
            UpperTempFlag = 1
        End If

        For cc As Integer = 1 To NumberRooms
            If VM2 And VM2UpperTemp = 0 Then
                If uppertemp(cc, stepcount) > TempEndPoint + 273 Then
                    Dim msg As String = tim & " sec.  Upper layer temperature exceeds " & Format(TempEndPoint, "") & " C in room " & cc.ToString
                    ' The log is only written when the project directory is the risk data
                    ' directory. New lines are prepended, so the newest comes first.
                    If ProjectDirectory = RiskDataDirectory Then frmInputs.rtb_log.Text = msg & vbCr & frmInputs.rtb_log.Text
                    VM2UpperTemp = 1
                End If
            End If

            'Turn on Visibility End Point Flag if end point has not already been reached and this time step's target level exceeds end point level
            If Visibility(cc, stepcount) <= VisibilityEndPoint And VisibilityLevel = 0 Then
                frmEndPoints.lblVisibility.Text = "Visibility at " & MonitorHeight & "m above floor reduced to " & VB6.Format(VisibilityEndPoint, "") & " m at " & VB6.Format(tim, "0.0") & " sec in room " & cc.ToString
                VisibilityLevel = 1
                ' When the monitor height is above the ceiling, the log names the room height
                ' instead. The label above still shows MonitorHeight.
                If MonitorHeight > RoomHeight(cc) Then
                    Dim msg As String = tim & " sec. Visibility at " & RoomHeight(cc) & "m above floor reduced to " & VB6.Format(VisibilityEndPoint, "") & " m in room " & cc.ToString
                    If ProjectDirectory = RiskDataDirectory Then frmInputs.rtb_log.Text = msg & vbCr & frmInputs.rtb_log.Text
                Else
                    Dim msg As String = tim & " sec. Visibility at " & MonitorHeight & "m above floor reduced to " & VB6.Format(VisibilityEndPoint, "") & " m in room " & cc.ToString
                    If ProjectDirectory = RiskDataDirectory Then  ' if the call is made from 'risk'...
                        frmInputs.rtb_log.Text = msg & vbCr & frmInputs.rtb_log.Text    ' then write to log file.
                    End If
                End If
            End If
        Next cc

        ' With the interface at or below the monitor height, the monitor point lies in the upper
        ' layer, so UT is tested. Otherwise LT is tested.
        If layer <= MonitorHeight Then
            'Turn on Convect End Point Flag if end point has not already been reached and this time step's target level exceeds end point level
            If UT >= ConvectEndPoint And ConvectFlag = 0 Then
                frmEndPoints.lblConvect.Text = "Temperature at " & MonitorHeight & "m above floor has reached " & VB6.Format(ConvectEndPoint - 273, "") & " deg C at " & VB6.Format(tim, "0.0") & " Seconds."
                ConvectFlag = 1
            End If
        Else
            'Turn on Convect End Point Flag if end point has not already been reached and this time step's target level exceeds end point level
            If LT >= ConvectEndPoint And ConvectFlag = 0 Then
                frmEndPoints.lblConvect.Text = "Temperature at " & MonitorHeight & "m above floor has reached " & VB6.Format(ConvectEndPoint - 273, "") & " deg C at " & VB6.Format(tim, "0.0") & " Seconds."
                ConvectFlag = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calculate fractional effective dose for carbon monoxide.
    ''' </summary>
    ''' <param name="room">the room number for which the calculation is needed</param>
    Public Sub FED_CO_13571(room As Integer)
        Dim i As Short, exp2 As Double, j As Short, finished As Short
        Dim RMV As Single, expo1 As Single, expo2 As Single, avg_CO2_expon As Single
        Dim FEDSum_O2 As Single, FEDSum_CO As Double
        FEDSum_O2 = 0
        FEDSum_CO = 0
        ' CO FED contribution, including the effect of O2 and CO2 on ventilation.
        For i = 1 To NumberTimeSteps
            If tim(i, 1) >= StartOccupied And tim(i, 1) <= EndOccupied Then
                ' Index 1 is the upper layer and 2 the lower. The occupant is in the upper layer
                ' when the interface is at or below the monitor height.
                If layerheight(room, i) <= MonitorHeight Then
                    'Upper Layer...
                    If O2VolumeFraction(room, i, 1) < 0.13 Then
                        ' This is the oxygen term, applied only below 13% O2. It averages the
                        ' current and next step, and Timestep/60 gives minutes. At 12% O2,
                        ' exp(8.13 − 0.54 × 8.9) ≈ 27.8, so a 60 s step adds about 0.036.
                        FEDSum_O2 = FEDSum_O2 + Timestep / 60 / Exp(8.13 - 0.54 * (20.9 - (O2VolumeFraction(room, i, 1) * 100 + O2VolumeFraction(room, i + 1, 1) * 100) / 2))
                    End If

                    ' exp(0.2 * HCO2) effect of CO2 on ventilation
                    If CO2VolumeFraction(room, i, 1) > 0 Then
                        ' The CO2 factor is exp(0.2 × %CO2). At 5% CO2 it is e ≈ 2.72.
                        expo1 = Exp(0.2 * CO2VolumeFraction(room, i, 1) * 100)    ' upper layer, current time step
                        expo2 = Exp(0.2 * CO2VolumeFraction(room, i + 1, 1) * 100)           ' upper layer, next time step
                    Else
                        expo1 = 1
                        expo2 = 1
                    End If
                    avg_CO2_expon = (expo1 + expo2) / 2

                    ' CO counts only while above the step-1 concentration.
                    If COVolumeFraction(room, i, 1) > COVolumeFraction(room, 1, 1) Then
                        ' 2100000 = 35000 × 60, so ppm·seconds are divided as ppm·minutes over
                        ' 35000. At 1000 ppm, a 60 s step with factor 1 adds about 0.029.
                        FEDSum_CO = FEDSum_CO + Timestep / 2100000 * avg_CO2_expon * ((COVolumeFraction(room, i, 1) + COVolumeFraction(room, i + 1, 1)) / 2 * 1000000)
                    End If
                Else
                    If O2VolumeFraction(room, i, 2) < 0.13 Then
                        FEDSum_O2 = FEDSum_O2 + Timestep / 60 / Exp(8.13 - 0.54 * (20.9 - (O2VolumeFraction(room, i, 2) * 100 + O2VolumeFraction(room, i + 1, 2) * 100) / 2))          ' below layer interface
                    End If
                    If CO2VolumeFraction(room, i, 2) > 0 Then
                        expo1 = Exp(0.2 * CO2VolumeFraction(room, i, 2) * 100)    ' lower layer, current time step
                        expo2 = Exp(0.2 * CO2VolumeFraction(room, i + 1, 2) * 100)           ' lower layer, next time step
                    Else
                        expo1 = 1
                        expo2 = 1
                    End If
                    avg_CO2_expon = (expo1 + expo2) / 2
                    If COVolumeFraction(room, i, 2) > COVolumeFraction(room, 1, 2) Then
                        FEDSum_CO = FEDSum_CO + Timestep / 2100000 * avg_CO2_expon * ((COVolumeFraction(room, i, 2) + COVolumeFraction(room, i + 1, 2)) / 2 * 1000000)  ' lower layer
                    End If
                End If
            End If

            ' FED limit = 1, corresponding to a coma shortly before death.
            If FEDSum_O2 + FEDSum_CO < 1.0 Then
                ' Only the stored value is capped at 1. The running sums keep growing.
                FEDSum(room, i) = FEDSum_O2 + FEDSum_CO
            Else
                FEDSum(room, i) = 1.0
            End If

            If i = 1 Then finished = 0
            If (FEDEndPoint <= FEDSum(fireroom, i)) And (finished = 0) Then
                frmEndPoints.lblFED.Text = "FED(CO) (incap) Exceeded " & VB6.Format(FEDEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                finished = 1
            End If
        Next i
        ' With no steps there is no final entry to compute.
        If NumberTimeSteps < 1 Then Exit Sub
        If tim(NumberTimeSteps + 1, 1) >= StartOccupied And tim(NumberTimeSteps + 1, 1) <= EndOccupied Then
            If layerheight(room, NumberTimeSteps + 1) <= MonitorHeight Then
                'Upper Layer...
                ' FED accumulation rate from low oxygen concentrations.
                If O2VolumeFraction(room, i, 1) < 0.13 Then
                    ' This final-step term uses different constants and the drop from the initial
                    ' O2, not from 20.9.
                    FEDSum_O2 = FEDSum_O2 + Timestep / 60 / Exp(7.98 - 0.528 * (O2VolumeFraction(room, 1, 1) * 100 - O2VolumeFraction(room, NumberTimeSteps + 1, 1) * 100))
                End If

                ' exp(0.2 * HCO2) effect of CO2 on ventilation
                If CO2VolumeFraction(room, i, 1) > 0 Then
                    ' With no following step, no average is taken.
                    expo2 = Exp(0.2 * CO2VolumeFraction(room, NumberTimeSteps + 1, 1) * 100)   ' next time step >> no average
                Else
                    expo2 = 1
                End If
                avg_CO2_expon = expo2

                If COVolumeFraction(room, i, 1) > COVolumeFraction(room, 1, 1) Then
                    FEDSum_CO = FEDSum_CO + Timestep / 2100000 * avg_CO2_expon * (COVolumeFraction(room, NumberTimeSteps + 1, 1) * 1000000) * expo2
                End If
            Else
                'Lower Layer...
                If O2VolumeFraction(room, i, 2) < 0.13 Then
                    FEDSum_O2 = FEDSum_O2 + Timestep / 60 / Exp(7.98 - 0.528 * (O2VolumeFraction(room, 1, 2) * 100 - O2VolumeFraction(room, NumberTimeSteps + 1, 2) * 100))  ' below interface
                End If
                If CO2VolumeFraction(room, i, 2) > 0 Then
                    expo2 = Exp(0.2 * CO2VolumeFraction(room, NumberTimeSteps + 1, 2) * 100)   ' next time step >> no average
                Else
                    expo2 = 1
                End If
                avg_CO2_expon = expo2

                If COVolumeFraction(room, i, 2) > COVolumeFraction(room, 1, 2) Then
                    FEDSum_CO = FEDSum_CO + Timestep / 2100000 * avg_CO2_expon * (COVolumeFraction(room, NumberTimeSteps + 1, 2) * 1000000) * expo2  ' lower layer
                End If
            End If

            ' The final entry is capped at 4.0 rather than 1.0.
            If FEDSum_O2 + FEDSum_CO < 4.0 Then
                FEDSum(room, NumberTimeSteps + 1) = FEDSum_O2 + FEDSum_CO
            Else
                FEDSum(room, NumberTimeSteps + 1) = 4.0
            End If
            ' The end-point label is updated here only for the fire room.
            If room = fireroom Then
                If (FEDEndPoint <= FEDSum(fireroom, NumberTimeSteps + 1)) And (finished = 0) Then
                    frmEndPoints.lblFED.Text = "FED(CO) exceeded " & VB6.Format(FEDEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                    finished = 1
                End If
            End If
        End If
    End Sub

End Module
