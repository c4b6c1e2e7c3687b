' Advances the fire model by time step i. It first finds the fire room's layer molecular weights
' and upper-layer gas mass, and a mass-weighted heat of combustion from the objects' and linings'
' burning rates. It sets the unlimited heat release from Composite_HRR, then iterates
' Mass_Plume_2012 against O2_limit_cfast to get the oxygen-limited heat release in
' HeatRelease(...,2). That limited value drives a one-time ventilation-limit record, then the
' per-room heat losses, target flux and optional fire-resistance heat load. All inputs and results
' pass through shared module arrays, and Chemistry runs last on the stored values.
Partial Module STIFFsolv


    Public Sub Do_Stuff(ByRef i As Integer)

        ''set up temporary arrays to hold output

        Dim absorblower As Double ''heat gained by the lower layer
        Dim absorbupper As Double ''heat gained by the upper layer
        Dim MM As Integer
        Dim fireradius As Double
        Dim FlameHeight As Double
        Dim radialdistance As Double
        Dim BRn As Integer
        Dim J As Integer, DefaultSpeciesweight As Double
        Dim o As Double

        Dim k As Integer
        Dim aveTR As Double
        Dim cumulativeenergy As Double
        Dim newaveTR As Double
        Dim HcProd As Double
        Dim HcCons As Double
        Dim alphaw As Double
        Dim integratedk As Double
        Dim cumFSP As Double
        Dim designthreshold As Double
        Dim FlagVar As Single
        Dim Flagstring2 As String
        Dim effectiveheatcon As Double, Ratio As Double
        Dim originalHRR As Double
        Dim CumulativeO2Flow_o As Double
        Dim CumulativeO2Flow_fo As Double
        Dim CumulativeO2Flow_l As Double
        Dim CumulativeO2Flow_hvac As Double
        Dim LA As Double
        Dim HC_own_room As Double

        Dim OxygenTimeStep As Double
        Dim O2combustion As Double
        Dim Oxygenlimit As Double

        Dim [type] As String
        Dim OxygenFlow As Double
        Dim AirFlow As Double
        Dim NitrogenFlow As Double
        Dim CarbonDioxideFlow As Double
        Dim Acrid As Double
        Dim AcridFlow As Double
        Dim Check As Double
        Dim TargetHeatFlux As Double
        Dim TargetArea As Double
        Dim TargetEmissionsFlow As Double

        Dim O2Calc As Double

        Dim q_dot_double_prime As Double
        Dim CumHRRfrombasefloor As Double
        Dim CumHRRfromotherfloors As Double
        Dim TotalHRRfrombasefloor As Double
        Dim TotalHRRfromotherfloors As Double
        Dim Firesource As Integer
        Dim EnergyYield As Double, NewAverageHoc_fuel_x As Double
        Dim NewCumulativeEnergy_fuel_x As Double, CumulativeHoc_fuel_x As Double
        Dim AverageHoc_fuel As Double
        Dim MeanL As Double
        Dim Trad As Double
        Dim WallFuel As Double, CeilingFuel As Double, FloorFuel As Double
        Dim Choc(4, 1) As Double
        Dim Tobj(NumberObjects) As Double
        Dim tempair(NumberObjects) As Double
        Dim mwUpper As Double
        Dim mwLower As Double
        Dim NewROOMHoc As Double
        Dim NewCumROOMHoc As Double

        ' Mass-fraction-weighted molecular weight, with everything other than O2, CO, CO2, H2O and
        ' HCN counted at 28 as nitrogen; for example 0.23 O2 and 0.77 remainder gives 0.23*32 +
        ' 0.77*28 = 28.92. Fractions are read at stepcount, not i.
        mwUpper = (COMassFraction(fireroom, stepcount, 1) * 28 + CO2MassFraction(fireroom, stepcount, 1) * 44 + H2OMassFraction(fireroom, stepcount, 1) * 18 + HCNMassFraction(fireroom, stepcount, 1) * 27 + O2MassFraction(fireroom, stepcount, 1) * 32 + (1 - O2MassFraction(fireroom, stepcount, 1) - COMassFraction(fireroom, stepcount, 1) - CO2MassFraction(fireroom, stepcount, 1) - H2OMassFraction(fireroom, stepcount, 1) - HCNMassFraction(fireroom, stepcount, 1)) * 28)

        mwLower = (COMassFraction(fireroom, stepcount, 2) * 28 + CO2MassFraction(fireroom, stepcount, 2) * 44 + H2OMassFraction(fireroom, stepcount, 2) * 18 + HCNMassFraction(fireroom, stepcount, 2) * 27 + O2MassFraction(fireroom, stepcount, 2) * 32 + (1 - O2MassFraction(fireroom, stepcount, 2) - COMassFraction(fireroom, stepcount, 2) - CO2MassFraction(fireroom, stepcount, 2) - H2OMassFraction(fireroom, stepcount, 2) - HCNMassFraction(fireroom, stepcount, 2)) * 28)

        k = 0

        If (i > 1) Then
            ' Carries the previous step's target flux forward; the room loop below overwrites it
            ' from Choc.
            Target(fireroom, i) = Target(fireroom, i - 1)
        End If

        ''Convert vol flow to kg/s of air at upper gas layer condition
        OxygenTimeStep = UpperVolume(fireroom, i) * (101.325 + RoomPressure(fireroom, i) / 1000) / (8.3145 / mwUpper) / uppertemp(fireroom, i)

        If (Flashover = True And g_post = True) Then

            ' In this branch only Tobj(1) counts as fuel, with NewHoC_fuel as its heat of
            ' combustion, so AverageHoc_fuel becomes NewHoC_fuel whenever Tobj(1) is positive.
            mass_rate(tim(i, 1), Tobj, WallFuel, CeilingFuel, FloorFuel)

            NewCumROOMHoc = 0
            NewROOMHoc = Tobj(1)
            NewCumROOMHoc = Tobj(1) * NewHoC_fuel
            NewCumulativeEnergy_fuel_x = NewROOMHoc
            NewAverageHoc_fuel_x = NewCumROOMHoc

        Else

            mass_rate(tim(i, 1), Tobj, WallFuel, CeilingFuel, FloorFuel)

            NewROOMHoc = 0
            NewCumROOMHoc = 0
            NewCumulativeEnergy_fuel_x = 0
            NewAverageHoc_fuel_x = 0

            ' Builds a mass-weighted heat of combustion: each object's rate times its
            ' NewEnergyYield, plus the wall, ceiling and floor fuels added once at J = 1. For
            ' example, 0.1 kg/s at 20 and 0.05 kg/s wall fuel at 15 give 2.75 / 0.15 = 18.33.
            For J = 1 To NumberObjects

                NewROOMHoc = NewROOMHoc + Tobj(J)
                NewCumROOMHoc = NewCumROOMHoc + Tobj(J) * NewEnergyYield(J)

                NewCumulativeEnergy_fuel_x = NewCumulativeEnergy_fuel_x + NewROOMHoc
                NewAverageHoc_fuel_x = NewAverageHoc_fuel_x + NewCumROOMHoc

                If (J = 1) Then
                    NewROOMHoc = NewROOMHoc + WallFuel + CeilingFuel + FloorFuel
                    NewCumROOMHoc = NewCumROOMHoc + WallFuel * WallEffectiveHeatofCombustion(fireroom) + CeilingFuel * CeilingEffectiveHeatofCombustion(fireroom) + FloorFuel * FloorEffectiveHeatofCombustion(fireroom)
                End If

            Next

        End If


        ' Guards the division; with no burning fuel AverageHoc_fuel stays at its default of zero.
        If NewROOMHoc > 0.0# Then
            AverageHoc_fuel = CDec(NewCumROOMHoc / NewROOMHoc)
        End If

        If NewCumulativeEnergy_fuel_x > 0.0# Then
            NewAverageHoc_fuel_x = CDec(NewAverageHoc_fuel_x / NewCumulativeEnergy_fuel_x)
        End If

        ' Both branches make the same call, so TUHC does not change the result.
        If TUHC(fireroom, i, 1) > 0.00001 Then
            HeatRelease(fireroom, i, 1) = Composite_HRR(tim(i, 1))
        Else
            ''Calculate total heat release from Composite fuel package
            HeatRelease(fireroom, i, 1) = Composite_HRR(tim(i, 1))
        End If

        ''Calculate the plume mass flow
        o = Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), HeatRelease(fireroom, stepcount, 1), uppertemp(fireroom, i), lowertemp(fireroom, i))

        ''Comparison of O2 consumed to available O2 starts hear.....
        HeatRelease(fireroom, i, 2) = O2_limit_cfast(fireroom, OxygenTimeStep, HeatRelease(fireroom, i, 1), o, uppertemp(fireroom, i), O2MassFraction(fireroom, i, 1), O2MassFraction(fireroom, i, 2), mwUpper, mwLower, LA)

        ''Calculate the plume mass flow if flow is reduced due to lack of O2
        If LA > 0.0# Then
            ' Recomputes the plume flow with LA in place of the heat release. When LA is not
            ' positive, the plume flow is set to zero.
            o = Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), LA, uppertemp(fireroom, i), lowertemp(fireroom, i))
        Else
            o = 0.0
        End If

        ''Calculate heat release to include combustion of species (CO etc) produced in a rich mixture of fire gases
        k = 1

        ''store the original HRR
        originalHRR = HeatRelease(fireroom, i, 1)

        ' Skipping a zero HRR avoids dividing by zero in the convergence test.
        If originalHRR > 0.0 Then

            ' Fixed-point iteration on the oxygen-limited HRR, which repeats while successive
            ' estimates differ by more than 0.1%. For example, 1000 then 998 kW gives 0.002 and
            ' another pass; 1000 then 999.5 stops.
            Do While (Math.Abs(originalHRR - HeatRelease(fireroom, i, 2)) / originalHRR > 0.001)

                ''copy the previous estimate (including species combustion) of the HRR 
                originalHRR = HeatRelease(fireroom, i, 2)

                ''if the original HRR = 0 then stop looking....
                If originalHRR = 0.0 Then Exit Do

                ''Calculate the plume mass flow if flow is reduced due to lack of O2
                o = Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), LA, uppertemp(fireroom, i), lowertemp(fireroom, i))

                ' OxygenTimeStep is the upper-layer gas mass from the ideal gas law: volume times
                ' (101.325 + gauge pressure in Pa / 1000) kPa, divided by 8.3145/mwUpper and by
                ' the upper temperature.
                HeatRelease(fireroom, i, 2) = O2_limit_cfast(fireroom, OxygenTimeStep, originalHRR, o, uppertemp(fireroom, i), O2MassFraction(fireroom, i, 1), O2MassFraction(fireroom, i, 2), mwUpper, mwLower, LA)

                ''Iteration to improve estimate of Heat release
                k = k + 1
                ' At most 50 passes run, since k starts at 1; the estimate current at that point
                ' is kept.
                If k > 50 Then Exit Do
            Loop

        End If

        ' Stores the last plume flow computed for this step.
        massplumeflow(i, fireroom) = o

        ' Runs only until the first detection, because the block sets VentilationLimitFlag and
        ' nothing here clears it.
        If (VentilationLimitFlag = False) Then
            ''determine if the recorded HRR is ventilation limited

            If (tim(i - 1, 1) = 0.0) Then
                ' On the first step the recorded limit time is placed one second past the end of
                ' the simulation, standing until a limit is found.
                alphaTfitted(4, itcounter - 1) = SimTime + 1
            End If

            ' The step counts as ventilation limited only when the oxygen cap removes more than
            ' 0.1 kW.
            If ((HeatRelease(fireroom, i, 1) - HeatRelease(fireroom, i, 2)) > 0.1) Then
                ' The threshold is the lower of the previous and current limited HRR. It is raised
                ' to any larger value already in alphaTfitted(3) and held as a Single.
                designthreshold = Math.Min(HeatRelease(fireroom, i - 1, 2), HeatRelease(fireroom, i, 2))
                FlagVar = designthreshold
                If (alphaTfitted(3, itcounter - 1) > FlagVar) Then
                    FlagVar = alphaTfitted(3, itcounter - 1)
                End If
                VentilationLimitFlag = True
                Flagstring2 = tim(i - 1, 1) & " sec. Ventilation Limit " & Format(FlagVar, "0") & " kW."
                ' The message is logged only when the project directory equals RiskDataDirectory,
                ' and it is prepended so the newest entry comes first.
                If ProjectDirectory = RiskDataDirectory Then
                    frmInputs.rtb_log.Text = Flagstring2 & vbCr & frmInputs.rtb_log.Text
                End If
                If VM2 = True Then
                    ' Caps the peak at 1.5 times the limit; for example, FlagVar 2000 kW allows at
                    ' most 3000 kW unless originalpeakhrr is lower.
                    PeakHRR = Math.Min(originalpeakhrr, 1.5 * FlagVar)
                End If
                alphaTfitted(3, itcounter - 1) = FlagVar
                alphaTfitted(4, itcounter - 1) = CType(tim(i, 1), Single)
            End If

        End If


        ' absorbupper, absorblower and Choc are reused as per-room outputs, so each must be copied
        ' out before the next room overwrites it.
        For J = 1 To NumberRooms

            If J = fireroom Then
                ' Only the fire room receives the oxygen-limited heat release; every other room is
                ' passed zero.
                heat_losses_stiff(J, tim(i, 1), layerheight(J, i), uppertemp(J, i), lowertemp(J, i), Upperwalltemp(J, i), CeilingTemp(J, i), LowerWallTemp(J, i), FloorTemp(J, i), HeatRelease(fireroom, i, 2), absorbupper, absorblower, Choc, CO2MassFraction(J, i, 1), H2OMassFraction(J, i, 1), CO2MassFraction(J, i, 2), H2OMassFraction(J, i, 2), UpperVolume(J, i))
            Else
                heat_losses_stiff(J, tim(i, 1), layerheight(J, i), uppertemp(J, i), lowertemp(J, i), Upperwalltemp(J, i), CeilingTemp(J, i), LowerWallTemp(J, i), FloorTemp(J, i), 0.0, absorbupper, absorblower, Choc, CO2MassFraction(J, i, 1), H2OMassFraction(J, i, 1), CO2MassFraction(J, i, 2), H2OMassFraction(J, i, 2), UpperVolume(J, i))
            End If

            ' Choc(4,1) from heat_losses_stiff becomes this room's target flux for step i.
            Target(J, i) = Choc(4, 1)

            absorb(J, i, 1) = absorbupper
            absorb(J, i, 2) = absorblower

            If calcFRR = True Then
                Normalised_Heat_Load(J, i, Choc)
                ' Accumulates sigma*T^4 using the Stefan–Boltzmann constant; dividing by 1000
                ' gives kW/m2 and multiplying by Timestep gives kJ/m2. For example, QCeilingAST at
                ' 1000 K adds about 56.7 kW/m2 times Timestep.
                energy(J, i) = energy(J, i - 1) + Timestep * 5.66961E-08 / 1000 * QCeilingAST(J, 2, i) ^ 4.0#

                If NHL(0, J, i) > 0.0 Then
                    ' Trapezoidal integral of NHL(0), increased only while it is positive.
                    NHL(1, J, i) = NHL(1, J, i - 1) + (NHL(0, J, i) + NHL(0, J, i - 1)) / 2.0 * Timestep
                Else
                    ' A non-positive NHL(0) leaves the integral unchanged, so it never decreases.
                    NHL(1, J, i) = NHL(1, J, i - 1)
                End If
                ' The integrated heat load is converted by NHL_Minutes into an equivalent-minutes
                ' value.
                NHL(2, J, i) = NHL_Minutes(NHL(1, J, i))
            End If

        Next

        ''call chemistry subroutine to update species 
        Chemistry()

        ' Chemistry has already run at this point, after all heat release, plume and absorption
        ' values for step i were stored.
        Return
    End Sub

End Module
