' Computes the fire room's heat release for time step i by iterating between the plume entrainment
' rate and the fuel burning rate until the two agree, then updates heat losses, targets and
' fire-resistance loads for every room. mass_rate_withfuelresponse and MAIN.Mass_Plume_2012 are
' called alternately: each burning rate gives a heat release, which gives a new plume flow, which
' gives a new burning rate. HeatRelease(...,1) holds the rate implied by the fuel and lining
' generation terms, and HeatRelease(...,2) holds the rate implied by mass_burnt. Results for step
' i are read from step i-1 arrays (plume flow, target flux), so steps must run in order.
Partial Module STIFFsolv
    Sub Do_Stuff_fuelresponse(ByRef i As Integer)

        Dim sumC3f1 As Double
        Dim sumC1f1 As Double
        Dim sumc3 As Double
        Dim j1 As Integer
        Dim actual_hrr As Double
        Dim absorblower As Double
        Dim absorbupper As Double
        Dim massplume As Double
        Dim x1 As Integer
        Dim u As Integer
        Dim sumc2 As Double
        Dim mass_burnt As Double
        ' One generation rate per burning object, filled by mass_rate_withfuelresponse; the loops
        ' below read indices 1 to NumberObjects only.
        Dim Cg_fuel(GLOBAL_Renamed.NumberObjects) As Double
        Dim C1f2 As Double, C2f2 As Double, C4f2 As Double
        ' Shared buffer that heat_losses_stiff refills for each room in turn; only element (4,1)
        ' is kept, as that room's target flux.
        Dim TargetFluxes(4, 1) As Double
        Dim mwavg As Double, uppermass As Double, mwlower As Double, sumc1 As Double
        Dim o2lower As Double
        Dim lowerlayertemp As Double

        'Create some characteristics for the fire
        o2lower = GLOBAL_Renamed.O2MassFraction(GLOBAL_Renamed.fireroom, i, 2)
        ' The lower-layer oxygen fraction and temperature are needed only for the first
        ' burning-rate call; later calls read the arrays directly.
        lowerlayertemp = GLOBAL_Renamed.lowertemp(GLOBAL_Renamed.fireroom, i)
        'Molar mass upper layer
        mwavg = 28.0# * GLOBAL_Renamed.COMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) + 44.0# * GLOBAL_Renamed.CO2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) + 18.0# * GLOBAL_Renamed.H2OMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) + 27.0# * GLOBAL_Renamed.HCNMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) + 32.0# * GLOBAL_Renamed.O2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) + 28.0# * (1.0# - GLOBAL_Renamed.O2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) - GLOBAL_Renamed.COMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) - GLOBAL_Renamed.CO2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) - GLOBAL_Renamed.H2OMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1) - GLOBAL_Renamed.HCNMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 1))
        'Molar mass lower layer
        mwlower = 28.0# * GLOBAL_Renamed.COMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) + 44.0# * GLOBAL_Renamed.CO2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) + 18.0# * GLOBAL_Renamed.H2OMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) + 27.0# * GLOBAL_Renamed.HCNMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) + 32.0# * GLOBAL_Renamed.O2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) + 28.0# * (1.0# - GLOBAL_Renamed.O2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) - GLOBAL_Renamed.COMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) - GLOBAL_Renamed.CO2MassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) - GLOBAL_Renamed.H2OMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2) - GLOBAL_Renamed.HCNMassFraction(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount, 2))
        'Initialise plume mass flow rates to be that from Mcall
        massplume = GLOBAL_Renamed.massplumeflow(i - 1, GLOBAL_Renamed.fireroom)

        j1 = 0

        uppermass = UpperVolume(fireroom, i) * (101.325 + RoomPressure(fireroom, i) / 1000.0#) / (8.3145 / mwavg) / uppertemp(fireroom, i)
        ' First estimate, seeded with the previous step's plume flow and fire-room target flux;
        ' the wall (C1f2), ceiling (C2f2) and floor (C4f2) lining rates and mass_burnt read below
        ' come from this call.
        mass_rate_withfuelresponse(tim(i, 1), Cg_fuel, C1f2, C2f2, C4f2, o2lower, lowerlayertemp, massplume, Target(fireroom, i - 1), mass_burnt)

        ' Post-flashover with g_post uses object 1 alone with NewHoC_fuel; linings and other
        ' objects are left out.
        If flashover And g_post Then
            sumc2 = 0.0
            sumc1 = Cg_fuel(1)
            sumc2 = Cg_fuel(1) * NewHoC_fuel
            sumC3f1 = sumc1
            sumC1f1 = sumc2
        Else
            sumc1 = 0.0
            sumc2 = 0.0
            sumC3f1 = 0.0
            sumC1f1 = 0.0
            For x1 = 1 To NumberObjects
                sumc1 = sumc1 + Cg_fuel(x1)
                sumc2 = sumc2 + Cg_fuel(x1) * NewEnergyYield(x1)
                sumC3f1 = sumC3f1 + sumc1
                sumC1f1 = sumC1f1 + sumc2

                If x1 = 1 Then
                    ' Lining contributions are added once, on the first pass, so they are counted
                    ' exactly once in the totals.
                    sumc1 = sumc1 + C1f2 + C2f2 + C4f2
                    sumc2 = sumc2 + C1f2 * WallEffectiveHeatofCombustion(fireroom) + C2f2 * CeilingEffectiveHeatofCombustion(fireroom) + C4f2 * FloorEffectiveHeatofCombustion(fireroom)
                End If

            Next x1
        End If
        If sumc1 > 0.0 Then sumc3 = CDec(sumc2 / sumc1)
        If sumC3f1 > 0.0 Then sumC1f1 = CDec(sumC1f1 / sumC3f1)

        ' Equals 1000 * sumc2 when sumc1 > 0, e.g. sumc1 = 0.02 and sumc2 = 0.4 give sumc3 = 20
        ' and 400.
        HeatRelease(fireroom, i, 1) = 1000.0# * sumc3 * sumc1
        HeatRelease(fireroom, i, 2) = 1000 * EnergyYield(1) * mass_burnt
        ' One refinement pass: plume flow from the burning-rate heat release, then a new burning
        ' rate from that flow; j1 = 1 counts it.
        massplume = MAIN.Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), HeatRelease(fireroom, i, 2), uppertemp(fireroom, i), lowertemp(fireroom, i))
        mass_rate_withfuelresponse(tim(i, 1), Cg_fuel, C1f2, C2f2, C4f2, O2MassFraction(fireroom, i, 2), lowertemp(fireroom, i), massplume, Target(fireroom, i - 1), mass_burnt)
        HeatRelease(fireroom, i, 2) = 1000 * EnergyYield(1) * mass_burnt
        j1 = 1

        If useCLTmodel And KineticModel Then
            ' With the CLT kinetic model the generation heat release uses object 1 plus wall and
            ' ceiling linings only; the floor term is left out.
            HeatRelease(fireroom, i, 1) = 1000 * EnergyYield(1) * Cg_fuel(1) + 1000.0# * WallEffectiveHeatofCombustion(fireroom) * C1f2 + 1000.0# * CeilingEffectiveHeatofCombustion(fireroom) * C2f2
            massplume = MAIN.Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), HeatRelease(fireroom, i, 1), uppertemp(fireroom, i), lowertemp(fireroom, i))
            mass_rate_withfuelresponse(tim(i, 1), Cg_fuel, C1f2, C2f2, C4f2, O2MassFraction(fireroom, i, 2), lowertemp(fireroom, i), massplume, Target(fireroom, i - 1), mass_burnt)
            HeatRelease(fireroom, i, 2) = 1000 * EnergyYield(1) * mass_burnt
            massplume = MAIN.Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), HeatRelease(fireroom, i, 2), uppertemp(fireroom, i), lowertemp(fireroom, i))
            actual_hrr = HeatRelease(fireroom, i, 1)
            ' Fixed-point iteration until successive burning-rate heat releases differ by at most
            ' 0.1 percent, capped at 100 passes; leaving on a zero value keeps the next test from
            ' dividing by zero.
            While Math.Abs(actual_hrr - HeatRelease(fireroom, i, 2)) / actual_hrr > 0.001
                actual_hrr = HeatRelease(fireroom, i, 2)
                If actual_hrr = 0.0# Then Exit While
                massplume = MAIN.Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), actual_hrr, uppertemp(fireroom, i), lowertemp(fireroom, i))
                mass_rate_withfuelresponse(tim(i, 1), Cg_fuel, C1f2, C2f2, C4f2, O2MassFraction(fireroom, i, 2), lowertemp(fireroom, i), massplume, Target(fireroom, i - 1), mass_burnt)
                HeatRelease(fireroom, i, 2) = 1000 * EnergyYield(1) * mass_burnt
                j1 = j1 + 1
                If j1 > 100 Then Exit While
            End While
        Else
            ' actual_hrr is still 0 on entry here, so the first test divides by zero: a nonzero
            ' HeatRelease gives Infinity and the loop runs, a zero one gives NaN and the loop is
            ' skipped. Capped at 50 passes.
            While Math.Abs(actual_hrr - HeatRelease(fireroom, i, 2)) / actual_hrr > 0.001
                actual_hrr = HeatRelease(fireroom, i, 2)
                If actual_hrr = 0.0# Then Exit While
                massplume = MAIN.Mass_Plume_2012(tim(i, 1), layerheight(fireroom, i), actual_hrr, uppertemp(fireroom, i), lowertemp(fireroom, i))
                mass_rate_withfuelresponse(tim(i, 1), Cg_fuel, C1f2, C2f2, C4f2, O2MassFraction(fireroom, i, 2), lowertemp(fireroom, i), massplume, Target(fireroom, i - 1), mass_burnt)
                HeatRelease(fireroom, i, 2) = 1000 * EnergyYield(1) * mass_burnt
                j1 = j1 + 1
                If j1 > 50 Then Exit While
            End While
        End If

        ' Stored so the next step starts its first burning-rate call from this converged flow.
        massplumeflow(i, fireroom) = massplume
        Dim alphavalue As Single
        Dim ventilationtxt As String

        'alpha t
        If ventilationlimitflag = False Then
            ' At the first step the stored limit time is set past the end of the run; it is
            ' replaced only if a ventilation limit is found.
            If tim(i - 1, 1) = 0 Then
                alphaTfitted(4, itcounter - 1) = SimTime + 1
            End If

            ' The limit is flagged once, the first time generation exceeds burning by more than
            ' 0.1; the flag stops later steps from re-entering.
            If HeatRelease(fireroom, i, 1) - HeatRelease(fireroom, i, 2) > 0.1 Then
                ' The limit is the smaller of this and the previous step's burning rate, never
                ' below a limit already stored for this iteration.
                alphavalue = Math.Min(HeatRelease(fireroom, i - 1, 2), HeatRelease(fireroom, i, 2))
                If alphaTfitted(3, itcounter - 1) > alphavalue Then alphavalue = alphaTfitted(3, itcounter - 1)
                ventilationlimitflag = True
                ventilationtxt = tim(i - 1, 1) & " sec. Ventilation Limit " & Format(alphavalue, "0") & " kW."
                If (ProjectDirectory = RiskDataDirectory) Then
                    frmInputs.rtb_log.Text = ventilationtxt & vbCr & frmInputs.rtb_log.Text
                End If
                ' Example: alphavalue 800 and originalpeakhrr 2000 give PeakHRR = min(2000, 1200)
                ' = 1200.
                If VM2 = True Then PeakHRR = Math.Min(originalpeakhrr, 1.5 * alphavalue)
                alphaTfitted(3, itcounter - 1) = alphavalue
                alphaTfitted(4, itcounter - 1) = tim(i, 1)

            End If
        End If


        ' Only the fire room receives the converged heat release; other rooms pass 0 and get
        ' losses from their own layer state.
        For u = 1 To NumberRooms
            If u = GLOBAL_Renamed.fireroom Then
                DIFFEQNS.heat_losses_stiff(u, tim(i, 1), layerheight(u, i), uppertemp(u, i), lowertemp(u, i), Upperwalltemp(u, i), CeilingTemp(u, i), LowerWallTemp(u, i), FloorTemp(u, i), HeatRelease(fireroom, i, 2), absorbupper, absorblower, TargetFluxes, CO2MassFraction(u, i, 1), H2OMassFraction(u, i, 1), CO2MassFraction(u, i, 2), H2OMassFraction(u, i, 2), UpperVolume(u, i))
            Else
                DIFFEQNS.heat_losses_stiff(u, tim(i, 1), layerheight(u, i), uppertemp(u, i), lowertemp(u, i), Upperwalltemp(u, i), CeilingTemp(u, i), LowerWallTemp(u, i), FloorTemp(u, i), 0.0#, absorbupper, absorblower, TargetFluxes, CO2MassFraction(u, i, 1), H2OMassFraction(u, i, 1), CO2MassFraction(u, i, 2), H2OMassFraction(u, i, 2), UpperVolume(u, i))
            End If
            ' Read back as Target(fireroom, i - 1) by the next step's burning-rate calls.
            Target(u, i) = TargetFluxes(4, 1)
            absorb(u, i, 1) = absorbupper
            absorb(u, i, 2) = absorblower

            If calcFRR Then
                Normalised_Heat_Load(u, i, TargetFluxes)
                ' Adds timestep times the Stefan-Boltzmann constant, divided by 1000, times the
                ' fourth power of QCeilingAST(u,2,i).
                energy(u, i) = energy(u, i - 1) + timestep * 0.0000000566961 / 1000.0# * Math.Pow(QCeilingAST(u, 2, i), 4.0#)
                If NHL(0, u, i) > 0.0# Then
                    ' Trapezoidal integration of NHL(0) over the step; steps with a non-positive
                    ' rate carry the previous total forward unchanged.
                    NHL(1, u, i) = NHL(1, u, i - 1) + (NHL(0, u, i) + NHL(0, u, i - 1)) / 2 * timestep
                Else
                    NHL(1, u, i) = NHL(1, u, i - 1)
                End If
                NHL(2, u, i) = NHL_Minutes(NHL(1, u, i))
            End If
        Next

        ' Runs only after every room's heat release, absorption and target values for step i are
        ' stored.
        MAIN.Chemistry()

    End Sub

End Module
