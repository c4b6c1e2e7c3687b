Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module MAIN

    'subroutine for tenability of room occupants
    Sub FED_Toxicity(ByVal room As Integer)

        'declaring variables
        Dim k, icount As Short
        Dim MinInhalationRate, MassToxicProduct As Single
        Dim O2FED, COppm, CO2Effect, CO2Effect1, CO2Effect2 As Single
        Dim COFED, HCNFED As Double
        Dim FlagMessageFED As Short

        ' Any runtime error jumps to the handler, which ends the routine without a message and
        ' leaves FEDSum filled only up to the failing step.
        On Error GoTo Error_Renamed
        'if there is not enough time data then exit
        If IsNothing(tim) Then
            Exit Sub
        End If
        If NumberTimeSteps < 1 Then Exit Sub

        'determines inhalation rate
        If frmOptions1.optAtRest.Checked = True Then Activity = "Rest"
        If frmOptions1.optLightWork.Checked = True Then Activity = "Light"
        If frmOptions1.optHeavyWork.Checked = True Then Activity = "Heavy"

        ' If no activity option is checked, Activity keeps its earlier value. Heavier work has a
        ' higher breathing rate and a lower divisor, so the same CO gives a larger dose: the ratio
        ' is 0.2125 at rest, 0.83 light and 2.5 heavy.
        Select Case Activity
            Case "Rest"
                MassToxicProduct = 40
                MinInhalationRate = 8.5
            Case "Light"
                MassToxicProduct = 30
                MinInhalationRate = 25
            Case "Heavy"
                MassToxicProduct = 20
                MinInhalationRate = 50
        End Select

        ' Below 13 percent O2 each minute adds 1 / Exp(8.13 - 0.54 * (20.9 - O2 percent)).
        ' Example: 12 percent gives Exp(3.324) ≈ 27.8, so about 0.036 per minute.
        O2FED = 0
        COFED = 0 'doses for CO2 and CO are initially zero
        ' HCN adds dose only when its averaged level is above both its first-step level and 80
        ' ppm.
        HCNFED = 0
        ' Each pass averages step k and step k + 1, so the time and concentration arrays must hold
        ' NumberTimeSteps + 1 entries.
        For k = 1 To NumberTimeSteps
            ' Outside the occupied window the doses stop growing but FEDSum is still written,
            ' carrying the last total forward. Gases come from layer index 1 when the interface is
            ' at or below MonitorHeight, otherwise from index 2.
            If tim(k, 1) >= StartOccupied And tim(k, 1) <= EndOccupied Then 'within occupied time frame
                'step through each time values
                If layerheight(room, k) <= MonitorHeight Then
                    'if layer is above the absolute target height
                    If O2VolumeFraction(room, k, 1) < 0.13 Then
                        'incapacitation at O2 below 13 percent
                        O2FED = O2FED + Timestep / 60 / Exp(8.13 - 0.54 * (20.9 - ((O2VolumeFraction(room, k, 1) * 100 + O2VolumeFraction(room, k + 1, 1) * 100) / 2)))
                    End If
                    'calculates the effect of CO2 on breathing rate
                    'used to determine CO and HCN FED
                    'accelerating asphyxiant effects due to CO2
                    'section calculates effects of CO when all gases are 2 layer
                    CO2Effect1 = Exp(CO2VolumeFraction(room, k, 1) * 100 / 5)
                    CO2Effect2 = Exp(CO2VolumeFraction(room, k + 1, 1) * 100 / 5)
                    ' CO2 multiplies the CO and HCN increments by Exp(CO2 percent / 5), which is 1
                    ' with no CO2 and about 2.7 at 5 percent. It does not change the O2 dose.
                    CO2Effect = (CO2Effect1 + CO2Effect2) / 2

                    ' CO counts only above its level at the first time step, so a level equal to
                    ' the starting level adds nothing. Example at rest (8.5 / 40 = 0.2125) with no
                    ' CO2: 1000 ppm gives 3.317E-05 * 1000^1.036 * 0.2125 ≈ 0.009 per minute,
                    ' about 110 minutes to reach 1.
                    If COVolumeFraction(room, k, 1) > COVolumeFraction(room, 1, 1) Then
                        'voume fraction of CO in ppmv
                        COppm = ((COVolumeFraction(room, k, 1) + COVolumeFraction(room, k + 1, 1)) / 2) * 1000000#
                        'multiplies by the average of ppmv at timestep n and timestep n +1 by time step divided by the effect of CO2 on breathing rate
                        COFED = COFED + Timestep / 60 * CO2Effect * 0.00003317 * MinInhalationRate / MassToxicProduct * COppm ^ 1.036
                    End If

                    'if HCN is greater than 2 gases everytime step
                    If HCNVolumeFraction(room, k, 1) > HCNVolumeFraction(room, 1, 1) Then
                        'calculates effects of HCN when 2 gases are present
                        If ((HCNVolumeFraction(room, k, 1) + HCNVolumeFraction(room, k + 1, 1)) / 2) * 1000000# > 80 Then
                            ' from Purser - Handbook of Chemistry and Physics pp F-207
                            'hcnfedsum due to inhaleation of toxicants
                            HCNFED = HCNFED + Timestep / 60 * CO2Effect / Exp(5.396 - 0.023 * ((HCNVolumeFraction(room, k, 1) + HCNVolumeFraction(room, k + 1, 1)) / 2 * 1000000))
                        End If
                    End If
                Else

                    'if layer is below the absolute target
                    If O2VolumeFraction(room, k, 2) < 0.13 Then
                        'incapacitation at O2 below 13 percent
                        O2FED = O2FED + Timestep / 60 / Exp(8.13 - 0.54 * (20.9 - ((O2VolumeFraction(room, k, 2) * 100 + O2VolumeFraction(room, k + 1, 2) * 100) / 2)))
                    End If
                    'calculates the effect of CO2 on breathing rate
                    'used to determine CO and HCN FED
                    'accelerating asphyxiant effects due to CO2
                    'section calculates effects of CO when all gases are two layer
                    CO2Effect1 = Exp(CO2VolumeFraction(room, k, 2) * 100 / 5)
                    CO2Effect2 = Exp(CO2VolumeFraction(room, k + 1, 2) * 100 / 5)
                    CO2Effect = (CO2Effect1 + CO2Effect2) / 2

                    If COVolumeFraction(room, k, 2) > COVolumeFraction(room, 1, 2) Then
                        'voume fraction of CO in ppmv
                        COppm = ((COVolumeFraction(room, k, 2) + COVolumeFraction(room, k + 1, 2)) / 2) * 1000000#
                        'multiplies by the average of ppmv at timestep n and timestep n +1 by time step divided by the effect of CO2 on breathing rate
                        'coFED sum due to inhaleation of toxicants from equation reported in Purser - Handbook of Chemistry and Physics pp F-207
                        COFED = COFED + Timestep / 60 * CO2Effect * 0.00003317 * MinInhalationRate / MassToxicProduct * COppm ^ 1.036
                    End If

                    'if HCN is greater than 2 gases everytime step
                    If HCNVolumeFraction(room, k, 2) > HCNVolumeFraction(room, 1, 2) Then
                        ' calculates effects of HCN when two gases are present
                        If ((HCNVolumeFraction(room, k, 2) + HCNVolumeFraction(room, k + 1, 2)) / 2) * 1000000 > 80 Then
                            'hcnfedsum due to inhaleation of toxicants
                            ' from Purser - Handbook of Chemistry and Physics pp F-207
                            HCNFED = HCNFED + Timestep / 60 * CO2Effect / Exp(5.396 - 0.023 * ((HCNVolumeFraction(room, k, 2) + HCNVolumeFraction(room, k + 1, 2)) / 2 * 1000000))
                        End If
                    End If
                End If
            End If

            'sum of the minimum effective dose of gases at each timestep
            If O2FED + COFED + HCNFED < 1.0# Then
                ' Inside the loop the stored sum never exceeds 1; the final point below is capped
                ' at 4.
                FEDSum(room, k) = O2FED + COFED + HCNFED
            Else
                FEDSum(room, k) = 1.0#
            End If
            ' The flag limits the end-point message to the first step at which the limit is
            ' reached.
            If k = 1 Then FlagMessageFED = 0
            If FEDEndPoint <= FEDSum(fireroom, k) And FlagMessageFED = 0 Then
                'if the FEDEndpoint was exceeded then display the lblfed message
                frmEndPoints.lblFED.Text = "FED asphyxiant gases (incap) Exceeded " & VB6.Format(FEDEndPoint) & " at " & VB6.Format(tim(k, 1), "0.0") & " Seconds."
                FlagMessageFED = 1
            End If
        Next k
        ' The last point has no following step, so its dose uses that point's own value instead of
        ' an average.
        k = NumberTimeSteps + 1

        If tim(k, 1) >= StartOccupied And tim(k, 1) <= EndOccupied Then 'within occupied time

            'step through each time values
            If layerheight(room, k) <= MonitorHeight Then

                'if layer is above the absolute target
                If O2VolumeFraction(room, k, 1) < 0.13 Then
                    'incapacitation at O2 below 13 percent
                    O2FED = O2FED + Timestep / 60 / Exp(8.13 - 0.54 * (20.9 - (O2VolumeFraction(room, k, 1) * 100)))
                End If
                'calculates the effect of CO2 on breathing rate
                'used to determine CO and HCN FED
                'accelerating asphyxiant effects due to CO2
                'section calculates effects of CO when all gases are 2 layer
                CO2Effect = Exp(CO2VolumeFraction(room, k, 1) * 100 / 5)

                If COVolumeFraction(room, k, 1) > COVolumeFraction(room, 1, 1) Then
                    'voume fraction of CO in ppmv
                    'coFED sum due to inhalation of toxicants from equation reported in Purser - Handbook of Chemistry and Physics pp F-207
                    COFED = COFED + Timestep / 60 * CO2Effect * 0.00003317 * MinInhalationRate / MassToxicProduct * (COVolumeFraction(room, k, 1) * 1000000) ^ 1.036
                End If

                'calculates effects of HCN when 2 gases are present
                'if HCN is greater than 2 gases everytime step
                If HCNVolumeFraction(room, k, 1) > HCNVolumeFraction(room, 1, 1) Then
                    If HCNVolumeFraction(room, k, 1) * 1000000 > 80 Then
                        ' from Purser - Handbook of Chemistry and Physics pp F-207
                        'hcnfedsum due to inhalation of toxicants
                        HCNFED = HCNFED + Timestep / 60 * CO2Effect / Exp(5.396 - 0.023 * (HCNVolumeFraction(room, k, 1) * 1000000))
                    End If
                End If
            Else

                'if layer is below the absolute target
                If O2VolumeFraction(room, k, 2) < 0.13 Then
                    'incapacitation at O2 below 13 percent
                    O2FED = O2FED + Timestep / 60 / Exp(8.13 - 0.54 * (20.9 - (O2VolumeFraction(room, k, 2) * 100)))
                End If
                'calculates the effect of CO2 on breathing rate
                'used to determine CO and HCN FED
                'accelerating asphyxiant effects due to CO2
                'section calculates effects of CO when all gases are two layer
                CO2Effect = Exp(CO2VolumeFraction(room, k, 2) * 100 / 5)
                If COVolumeFraction(room, k, 2) > COVolumeFraction(room, 1, 2) Then
                    'Volume fraction of CO in ppmv
                    'coFED sum due to inhalation of toxicants from equation reported in Purser - Handbook of Chemistry and Physics pp F-207
                    COFED = COFED + Timestep / 60 * CO2Effect * 0.00003317 * MinInhalationRate / MassToxicProduct * (COVolumeFraction(room, k, 2) * 1000000) ^ 1.036
                End If
                'if HCN is greater than 2 gases everytime step
                If HCNVolumeFraction(room, k, 2) > HCNVolumeFraction(room, 1, 2) Then
                    ' calculates effects of HCN when two gases are present
                    If HCNVolumeFraction(room, k, 2) * 1000000 > 80 Then
                        'hcnfedsum due to inhaleation of toxicants
                        ' from Purser - Handbook of Chemistry and Physics pp F-207
                        HCNFED = HCNFED + Timestep / 60 * CO2Effect / Exp(5.396 - 0.023 * (HCNVolumeFraction(room, k, 2) * 1000000))
                    End If
                End If
            End If
        End If

        'sum of the minimum effective dose of gases at each timestep
        If O2FED + COFED + HCNFED < 4 Then
            FEDSum(room, k) = O2FED + COFED + HCNFED
        Else
            FEDSum(room, k) = 4
        End If

        If room = fireroom Then
            ' The final-point message is set only for the fire room, and only if the loop has not
            ' already set it.
            If FEDEndPoint <= FEDSum(fireroom, k) And FlagMessageFED = 0 Then
                'if the FEDEndpoint was exceeded then display the lblFED message
                frmEndPoints.lblFED.Text = "FED Asphyxiant Gases (incap) Exceeded " & VB6.Format(FEDEndPoint) & " at " & VB6.Format(tim(k, 1), "0.0") & " Seconds."
                FlagMessageFED = 1
            End If
        End If
        Exit Sub
Error_Renamed:

    End Sub

    'subroutine that returns error descriptions for common visual basic errors related to reading file input
    Function File_Errors(ByRef errval As Short) As Short

        'declaring variables
        Dim button As Short

        Dim message As String
        'initialize message box style
        button = 48
        Select Case errval
            Case 68 '"That device appears unavailable."
                message = "That device appears unavailable."
                button = 52
            Case 71 'disk not ready
                message = "Insert a disk in the drive and close the door."
            Case 57 'device I/O error
                message = "internal disk error."
                button = 52
            Case 61 'disk full
                message = "Disk is full. Continue?"
                button = 35
            Case 52, 64 'bad name
                message = "That filename is illegal."
            Case 76 'path not found
                message = "That path doesn't exist."
            Case 54 'permission denied
                message = "Can't open your file for that type of access."
            Case 55 'file is already open
                message = "This file is already open."
            Case 62 'input past the end of file, meaning there was an extra line in the input file
                message = "This file has a non standard end of file marker,"
                message = message & " or an attempt was made to read beyond"
                message = message & " the end of file marker."
                ' File number 1 is closed only for end-of-file and unrecognised errors; the other
                ' cases leave it open.
                FileClose(1)
                button = 50
            Case 6
                message = "Overflow. Simulation will be Stopped."
                ' Overflow leaves before any message is shown, so the result is the default 0.
                Exit Function

            Case Else
                File_Errors = 3 '"An error has occurred reading the input data file."
                message = "An error has occurred reading the input data file."
                FileClose(1)

        End Select
        Select Case MsgBox(message, button, "B-RISK DESIGN FIRE TOOL")

            Case MsgBoxResult.Ok, MsgBoxResult.Retry
                File_Errors = 0
            Case MsgBoxResult.Ignore
                File_Errors = 1
            Case MsgBoxResult.Cancel, MsgBoxResult.Abort
                File_Errors = 2
            ' Yes and No land here, so styles 52 and 35 return 3 for either answer; only Cancel in
            ' style 35 gives 2.
            Case Else 'exiting the program
                File_Errors = 3
        End Select
    End Function

    'subroutine that calculates the diameter of the fire
    Function Fire_Diameter(ByVal massloss As Double, ByVal MLUA As Double) As Double
        'calculates the diameter of the fire or burning surface
        If massloss < 0 Then massloss = 0.0#
        ' The burning area massloss / MLUA is treated as a circle, D = Sqrt(4A / pi). Example: 0.1
        ' and 0.025 give an area of 4 and D ≈ 2.26. MLUA must be positive.
        Fire_Diameter = System.Math.Sqrt(4 * massloss / (3.14159265 * MLUA))
    End Function

    'subroutine used to calculate flame height
    Function Flame_Height(ByVal diameter As Double, ByVal Q As Single) As Single
        'calculated using Heskestad's correlation
        Flame_Height = -1.02 * diameter + 0.23 * Q ^ (2.0# / 5.0#)
    End Function

    Function Get_HRR_powerlaw(ByVal tim As Double, ByRef Q As Double) As Double
        'uses power law for flames in open (vertical) and horizontal directions

        'declaring variables
        Dim powerlawHRR As Double
        Dim HRR_Power, HRR_decay As Double
        Static postFlashoverOption As Boolean

        ' The post-flashover option is read only when tim = 0 and kept in a Static, so changing it
        ' mid-run has no effect until a run starts again at zero.
        If tim = 0 Then postFlashoverOption = frmOptions1.optPostFlashover.Checked

        'if postflashover is checked
        If Flashover And postFlashoverOption = True Then
            'calculates massloss_total and the limits the maximum heat release rate, Q, to the flashover condition, based on ventilation
            'if setting pre-flashover fls to true
            'Q is limited to what is produced by flashover.
            powerlawHRR = MassLoss_Total(tim) * NewHoC_fuel * 1000
            ' After flashover with that option the rate comes from MassLoss_Total times
            ' NewHoC_fuel, bypassing the growth curve, the sprinkler and PeakHRR.
            Get_HRR_powerlaw = powerlawHRR
            Q = powerlawHRR
            Exit Function
        End If
        'calculates Q based on the if statements below
        If postFlashoverOption = False And stepcount > 1 Then
            ' Without the post-flashover option, once the fuel burned by the previous step exceeds
            ' InitialFuelMass the rate is zero.
            If TotalFuel(stepcount - 1) > InitialFuelMass Then
                'postflashover is not checked
                'if time is not the first time set
                'Q depends upon total amounts of fuel mass
                'if the total_fuel is greater than the initial fuel mass then set powerlawHRR and hrr to 0.0
                Get_HRR_powerlaw = 0.0#
                Q = 0.0#
                Exit Function
            End If
        End If

        ' Mode 2 decays from SprinklerHRR with time constant 3 * (density / 60)^-1.85. Example:
        ' density 3.6 gives 0.06^-1.85 ≈ 182, a constant of about 547 s, so the rate falls to 1/e
        ' of SprinklerHRR 547 s after activation.
        If sprink_mode = 2 Then
            'if sprinkler_mode =2
            'Q is determined based on values for the sprinkler HRR, water spray density for the activated sprinkler size, and the sprinkler activation time
            If SprinklerFlag = 1 Then
                'if sprinkler is active
                'exponenial falloff in heat release rate due to water application
                If WaterSprayDensity(fireroom) > 0 Then
                    '4 constants:
                    'SprinklerHRR = HRRQ
                    'SprinklerTime = time of sprinkler activation
                    'WaterSprayDensity(fireroom) = CV
                    'water flow rate WaterSprayDensity
                    'time_constant - expression calculates equation 5 from McGrattan, K. B., Forney, G. P. 2004 Fire Dynamics Simulator Technical Reference Guide: Mathematical Model. n.d.
                    HRR_Power = SprinklerHRR * Exp(-(tim - SprinklerTime) / (3 * (WaterSprayDensity(fireroom) / 60) ^ (-1.85)))
                End If

            End If

        ElseIf sprink_mode = 1 Then
            'if the mode=1
            'Q is dependend on the Q set by the user through the sprinkler HRR.
            If SprinklerFlag = 1 Then
                'if sprinkler is active

                HRR_Power = SprinklerHRR

            End If
        End If

        If useT2fire = True Then
            'if useT2fire is set to true
            If Flashover = True And VM2 = True Then
                'if flashover and vm2 multizone are checked true
                'if flashover
                If tim < flashover_time + 15 Then
                    ' 15 second fire growth period.
                    Dim dummy2 As Double = 0
                    dummy2 = AlphaT * flashover_time ^ 2
                    If PeakHRR < dummy2 Then dummy2 = PeakHRR
                    ' Linear ramp over 15 s from the growth value at flashover, capped at PeakHRR,
                    ' up to PeakHRR. Example: AlphaT 0.0117 with flashover at 300 s gives 1053;
                    ' with PeakHRR 5000, 7.5 s later the rate is 1053 + 0.5 * 3947 ≈ 3027.
                    powerlawHRR = dummy2 + (tim - flashover_time) / 15 * (PeakHRR - dummy2)
                Else
                    powerlawHRR = PeakHRR
                End If
            Else
                powerlawHRR = AlphaT * tim ^ 2  'This is Danger, should not happen.
            End If
        Else
            'if useT2fire= false
            If Flashover = True And VM2 = True Then
                'if flashover and vm2 multizone are checked true
                If tim < flashover_time + 15 Then
                    ' 15 second fire growth period.
                    Dim dummy2 As Double = 0
                    dummy2 = AlphaT * flashover_time ^ 3 * StoreHeight
                    If PeakHRR < dummy2 Then dummy2 = PeakHRR
                    powerlawHRR = dummy2 + (tim - flashover_time) / 15 * (PeakHRR - dummy2)
                Else
                    powerlawHRR = PeakHRR
                End If
            Else
                ' Without the t-squared option growth is cubic in time and scaled by StoreHeight.
                powerlawHRR = AlphaT * tim ^ 3 * StoreHeight
            End If
        End If
        'Q will reflect if the user wants to limit the heat released based on the fuel load
        If PeakHRR < powerlawHRR Then powerlawHRR = PeakHRR
        'if sprinkler is active
        If SprinklerFlag = 1 Then

            ' With the sprinkler active, mode 0 and mode 2 with no spray keep the growth value.
            ' Mode 1 takes the lower of SprinklerHRR and the growth value, and mode 2 with spray
            ' takes the decay value even if the growth curve is lower.
            If sprink_mode = 0 Then HRR_Power = powerlawHRR

            If sprink_mode = 2 And WaterSprayDensity(fireroom) = 0 Then HRR_Power = powerlawHRR

            If sprink_mode = 1 And HRR_Power > powerlawHRR Then HRR_Power = powerlawHRR

            powerlawHRR = HRR_Power

        End If

        'make sure that HRR is >0 at first timestep
        If tim = 0 And powerlawHRR < 1.0E-06 Then powerlawHRR = 1.0E-06

        Get_HRR_powerlaw = powerlawHRR

        Q = powerlawHRR
    End Function

    ''' Get_HRR(id, tim): heat release rate, IN KILOWATTS!
    ''' <param name="id">integer object number of burn profile used</param>
    ''' <param name="tim">time can only increase from zero to end and never backwards</param>
    ''' <returns>heat release rate in kilowatts (equivalent to kiloJoules/second)</returns>
    ''' <remarks>There is memory in this function about the first time called</remarks>
    Function Get_HRR(ByVal id As Integer, ByVal tim As Double, ByRef Q As Double, ByRef Qburner As Double, ByRef QFloor As Double, ByRef QWall As Double, ByRef QCeiling As Double) As Double
        ' These Static values form a one-entry cache shared by all objects. A call at tim = 0
        ' clears the stored rates, and a later call with the same tim and id returns them without
        ' recomputing, so times must only move forward from zero.
        Static answerold As Double
        Static timeold As Double
        Static ID_old As Short
        Static temp As Double
        Static temp_burner As Double
        Static temp_wall As Double
        Static temp_ceiling As Double
        Static temp_floor As Double
        Static postFlashoverOption As Boolean
        Static RCNO As Boolean
        Static useQuintiere As Boolean

        Dim cnt As Short
        Dim answer As Double
        Dim answer2 As Double
        Dim MassLoss_wall As Double
        Dim MassLoss_ceil As Double


        'Check if we are doing this the fast way with FRE.
        If FuelResponseEffects = True Then
            ' This path skips the cache and the Static options. In the kinetic CLT case Q is
            ' replaced and the wall and ceiling rates are set; otherwise those outputs keep what
            ' the caller passed.
            Q = 1000 * EnergyYield(id) * FuelBurningRate(0, fireroom, stepcount)
            If useCLTmodel = True And IntegralModel = True Then
            ElseIf useCLTmodel = True And KineticModel = True Then
                Call MassLoss_Total_Kinetic(tim, MassLoss_wall, MassLoss_ceil)
                Q = FuelMassLossRate(stepcount, fireroom) * 1000.0 * EnergyYield(1)
                QWall = WallEffectiveHeatofCombustion(fireroom) * MassLoss_wall * 1000
                QCeiling = CeilingEffectiveHeatofCombustion(fireroom) * MassLoss_ceil * 1000
            End If
            Return (Q)
        End If

        'Return stored answer if everything is okay.
        If tim = 0.0# Then
            answerold = 0.0#
            temp = 0.0#
            temp_burner = 0.0#
            temp_wall = 0.0#
            temp_ceiling = 0.0#
            temp_floor = 0.0#
            ID_old = CShort(id)
        End If
        ' A cache hit needs exact equality of tim and id, and at tim = 0 the rate is always
        ' recomputed.
        If tim = timeold And id = ID_old And tim > 0.0# Then
            Get_HRR = answerold
            Q = temp
            Qburner = temp_burner
            QWall = temp_wall
            QCeiling = temp_ceiling
            QFloor = temp_floor
            Exit Function
        End If


        If tim = 0 Then
            postFlashoverOption = frmOptions1.optPostFlashover.Checked
            RCNO = frmOptions1.optRCNone.Checked
            useQuintiere = frmOptions1.optQuintiere.Checked
        End If
        'if flashover has occurred
        'flashover can never change false to true at a time in the middle of the simulation.
        'calculates the heat release rate for flaming objects times the effective heat of combustion of those items in a compartment that has flashed over
        If Flashover And postFlashoverOption = True Then

            ' IEEERemainder is zero only when tim is an exact multiple of Timestep, so the
            ' flashover rate is recomputed only at those times and any time in between gets the
            ' last stored values.
            If (Math.IEEERemainder(tim, Timestep) = 0) Then
                If useCLTmodel = True And IntegralModel = True Then
                    answer = MassLoss_Total_pluswood(tim, MassLoss_wall, MassLoss_ceil) * NewHoC_fuel * 1000
                ElseIf useCLTmodel = True And KineticModel = True Then
                    If FuelResponseEffects = False Then
                        answer = MassLoss_Total_Kinetic(tim, MassLoss_wall, MassLoss_ceil) * NewHoC_fuel * 1000.0
                    Else
                        answer = WallEffectiveHeatofCombustion(fireroom) * MassLoss_wall * 1000.0 + CeilingEffectiveHeatofCombustion(fireroom) * MassLoss_ceil * 1000.0
                    End If
                Else
                    answer = MassLoss_Total(tim) * NewHoC_fuel * 1000
                End If

                Get_HRR = answer
                timeold = tim
                answerold = answer
                ID_old = CShort(id)
                Q = answer
                temp = Q
                ' Qburner, QWall, QCeiling and QFloor are not computed on this path; whatever the
                ' caller passed is stored.
                temp_burner = Qburner
                temp_wall = QWall
                temp_ceiling = QCeiling
                temp_floor = QFloor
            Else

                Get_HRR = answerold
                Q = temp
                Qburner = temp_burner
                QWall = temp_wall
                QCeiling = temp_ceiling
                QFloor = temp_floor
            End If
            Exit Function
        End If

        If usepowerlawdesignfire = True Then
            ' Power-law fires burn only as object 1; every other object gets zero.
            If id = 1 Then
                answer = Get_HRR_powerlaw(tim, Q)

            Else
                answer = 0
                Q = 0.0#
            End If
            Get_HRR = answer
            timeold = tim
            answerold = answer
            ID_old = CShort(id)
            Q = answer
            temp = Q
            temp_burner = Qburner
            temp_wall = QWall
            temp_ceiling = QCeiling
            temp_floor = QFloor
            Exit Function
        End If
        'if there is no flashover
        'if flashover has not occurred and stepcount is greater than 1
        If postFlashoverOption = False And stepcount > 1 Then
            If RCNO Then
                'if radio button for RCN is set to True
                'sets the answers equal to zero if the total fuel is greater than the total fuel available when RCN mode has been selected
                If TotalFuel(stepcount - 1) > InitialFuelMass Then
                    ' Once fuel is used up the return value is zero, but Q and the component
                    ' outputs keep their last stored values. With the CLT model burning continues
                    ' while TotalFuel is below fuelmasswithCLT.
                    If useCLTmodel And TotalFuel(stepcount - 1) < fuelmasswithCLT Then 'fuelmasswithCLT is a storage variable for total fuel used while wall and ceiling fuel burn
                        'continue with calculations for wall and ceiling fuel burn
                    Else
                        answer = 0.0#
                        Get_HRR = answer
                        Q = temp
                        Qburner = temp_burner
                        QWall = temp_wall
                        QCeiling = temp_ceiling
                        QFloor = temp_floor
                        ID_old = CShort(id)
                        Exit Function
                    End If
                End If
            End If
        End If
        If sprink_mode = 2 Then
            'if sprink mode is 2
            If SprinklerFlag = 1 Then
                ' With the sprinkler active in modes 1 and 2, objects other than 1 leave without
                ' assigning a result, so they return 0 and their ByRef outputs are unchanged.
                If id > 1 Then
                    Exit Function
                Else
                    If WaterSprayDensity(fireroom) > 0 Then
                        'exponenial falloff in heat release rate due to water application
                        'time_constant - expression calculates equation 5 from McGrattan, K. B., Forney, G. P. 2004 Fire Dynamics Simulator Technical Reference Guide: Mathematical Model. n.d.
                        answer2 = SprinklerHRR * Exp(-(tim - SprinklerTime) / (3 * (WaterSprayDensity(fireroom) / 60) ^ (-1.85)))
                    End If
                End If
            End If
        ElseIf sprink_mode = 1 Then
            'if sprink mode is 1
            'answer2 equals the sprinkler HRR depending on if the sprinkler is active (does not vary with time or burning object)
            If SprinklerFlag = 1 Then
                If id > 1 Then
                    Exit Function
                Else
                    answer2 = SprinklerHRR
                End If
            End If
        End If

        ' Table interpolation serves every object in RCN mode, and otherwise every object but the
        ' burner, which uses HRR_Quintiere2 or HRR_ModelA.
        If RCNO = False Then
            GoTo Label1
        End If
Label0:
        'if there is RCN mode
        For cnt = 1 To CShort(NumberDataPoints(id) - 1)
            ' Only 500 table points are read; past that the previous answer is returned.
            If cnt + 1 > 500 Then
                answer = answerold
                Get_HRR = answer
                timeold = tim
                answerold = answer
                ID_old = CShort(id)
                Q = answer
                temp = Q
                temp_burner = Qburner
                temp_wall = QWall
                temp_ceiling = QCeiling
                temp_floor = QFloor
                Exit Function
            End If
            If tim >= HeatReleaseData(1, cnt, id) + ObjectIgnTime(id) Then
                'decompose heat release input data to 1. time, 2. heat release rate, 3. area (using the totals model).
                If tim < HeatReleaseData(1, cnt + 1, id) + ObjectIgnTime(id) Then

                    Dim time_diff As Double = tim - (HeatReleaseData(1, cnt, id) + ObjectIgnTime(id))
                    Dim time_denominator As Double = HeatReleaseData(1, cnt + 1, id) - HeatReleaseData(1, cnt, id)
                    Dim hrr_numerator As Double = HeatReleaseData(2, cnt + 1, id) - HeatReleaseData(2, cnt, id)

                    ' Table times are relative to ignition. Example: points (60, 100) and (120,
                    ' 400) with ignition at 30 and tim 120 give 100 + 30 / 60 * 300 = 250.
                    answer = HeatReleaseData(2, cnt, id) + (time_diff / time_denominator) * hrr_numerator
                    If answer < 0 Then answer = 0.0#

                    If SprinklerFlag = 1 Then
                        If sprink_mode = 0 Then answer2 = answer

                        If sprink_mode = 2 And WaterSprayDensity(fireroom) = 0 Then answer2 = answer

                        If sprink_mode = 1 And answer2 > answer Then answer2 = answer

                        answer = answer2

                    End If
                    If tim = 0 And answer < 1.0E-06 Then answer = 1.0E-06
                    'sets the value of Q for tenability and fre model inputs if useCLT is True and FO is False

                    If useCLTmodel = True And postFlashoverOption = False Then
                        QWall = wall_char(stepcount, 1) * WallEffectiveHeatofCombustion(fireroom) * 1000.0
                        QCeiling = ceil_char(stepcount, 1) * CeilingEffectiveHeatofCombustion(fireroom) * 1000.0
                        ' With CLT before flashover the returned value includes wall and ceiling
                        ' char burning, while Q holds only the object's own rate.
                        Get_HRR = answer + QWall + QCeiling

                    Else
                        Get_HRR = answer 'the actual heat release rate going into the room

                    End If

                    timeold = tim
                    answerold = answer
                    ID_old = CShort(id)
                    Q = answer
                    temp = Q
                    temp_burner = Qburner
                    temp_wall = QWall
                    temp_ceiling = QCeiling
                    temp_floor = QFloor
                    Exit Function
                End If
            End If
        Next cnt
        If (NumberDataPoints(id)) <> 0 Then
            ' Past the last point the final rate is held. Before the first point, or with no
            ' points, answer stays 0.
            If tim >= HeatReleaseData(1, CShort(NumberDataPoints(id)), id) + ObjectIgnTime(id) Then
                answer = HeatReleaseData(2, CShort(NumberDataPoints(id)), id)

                If SprinklerFlag = 1 Then
                    If sprink_mode = 0 Then answer2 = answer

                    If sprink_mode = 2 And WaterSprayDensity(fireroom) = 0 Then answer2 = answer

                    If sprink_mode = 1 And answer2 > answer Then answer2 = answer

                    answer = answer2

                End If
            End If
        End If
        GoTo Label2
Label1:
        If id = Max(1, burner_id) Then
            If useQuintiere = True Then
                answer = HRR_Quintiere2(id, tim, Q, Qburner, QFloor, QWall, QCeiling)
            Else
                answer = HRR_ModelA(id, tim, Q)
            End If

        Else
            GoTo Label0
        End If

        If SprinklerFlag = 1 Then
            If sprink_mode = 0 Then answer2 = answer

            If sprink_mode = 2 And WaterSprayDensity(fireroom) = 0 Then answer2 = answer

            If sprink_mode = 1 And answer2 > answer Then answer2 = answer

            answer = answer2

        End If
Label2:
        ' When flagstop is 1 the function returns 0 and stores nothing.
        If flagstop = 1 Then Exit Function
        Get_HRR = answer
        'store answer
        'stores the answer, its time and the corresponding object ID
        If id = Max(1, burner_id) Then
            timeold = tim
            answerold = answer
            ID_old = CShort(id)
            temp = Q
            temp_burner = Qburner
            temp_wall = QWall
            temp_ceiling = QCeiling
            temp_floor = QFloor
        End If

    End Function


    Sub Get_Plume()
        Static StrongPlume As Boolean

        ' PlumeModel follows the strong-plume option on every call.
        StrongPlume = frmOptions1.optStrongPlume.Checked

        If StrongPlume = True Then
            PlumeModel = "General"
        Else
            PlumeModel = "McCaffrey"
        End If
    End Sub

    Function Get_Visibility(ByVal MW_layer As Double, ByVal pressure As Double, ByVal T As Double, ByVal Y As Double, ByVal MT As Double, ByVal MSoot As Double, ByRef OpticalDensity As Single) As Single
        'using Jin's equation for extinction coefficient, in [1/m], CO2/CO Yields vs. Equivalence Ratio

        'declaring variable
        Dim Constant_Renamed As Single, Vis As Single, Koeff As Single

        Dim Equivalence_Ratio As Single
        ' When T is not positive the constant stays 0, giving optical density 0 and visibility 20
        ' m.
        If T > 0 Then
            ' Gauge pressure in Pa becomes absolute kPa, and P / (R / MW * T) is the layer
            ' density; times Y it gives the soot concentration. Example: gauge 0, 300 K, MW 29 and
            ' Y 1E-04 give 1.178 * 1E-04.
            Constant_Renamed = ((pressure / 1000) + 101.325) / (8.3145 / MW_layer * T) * Y
        End If

        ' The factor 8790 turns soot concentration into Koeff in 1/m; 1.178E-04 gives about 1.04.
        Koeff = Constant_Renamed * 8790 'Koeff as in Koeffizient
        ' Dividing by 2.3, about ln 10, turns the natural-log coefficient into optical density per
        ' metre.
        OpticalDensity = Koeff / 2.3
        ' Visibility is 3 / Koeff for reflective signs and 8 / Koeff for illuminated ones, capped
        ' at 20 m; Koeff 1.04 gives 2.9 m or 7.7 m. If neither option is checked the result is 0.
        If Koeff > 0 Then
            If frmOptions1.optReflectiveSign.Checked = True Then
                If 3 / Koeff < 20 Then
                    Get_Visibility = 3 / Koeff
                Else
                    Get_Visibility = 20
                End If
            ElseIf frmOptions1.optIlluminatedSign.Checked = True Then
                If 8 / Koeff < 20 Then
                    Get_Visibility = 8 / Koeff
                Else
                    Get_Visibility = 20
                End If
            End If
        Else 'If Koeff = 0 Then
            Get_Visibility = 20
        End If

    End Function

End Module
