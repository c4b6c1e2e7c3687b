Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MAIN

    ''' <summary>Heat released per kg of oxygen consumed, kJ/kg (Huggett).</summary>
    Private Const HeatPerKgO2 As Double = 13100
    ''' <summary>Oxygen volume fraction below which flames go out (lower oxygen limit).</summary>
    Private Const LowerOxygenLimit As Double = 0.1
    Private Const StefanBoltzmann As Double = 0.0000000566961

    ''' <summary>
    ''' Unconstrained heat release rate (kW) of the whole fuel package at time T: the sum of
    ''' Get_HRR over the objects. After flashover with the post-flashover option the room burns
    ''' as one fuel, object 1.
    ''' </summary>
    Public Function Composite_HRR(ByVal T As Double) As Double
        Dim id As Integer
        Dim Q, Qb, QF, QW, QC As Double
        Dim total As Double = 0
        Dim last As Integer = NumberObjects
        If Flashover And g_post Then last = Math.Min(1, NumberObjects)
        For id = 1 To last
            Qb = Qburner
            total += Get_HRR(id, T, Q, Qb, QF, QW, QC)
            If id = Math.Max(1, burner_id) Then Qburner = Qb
        Next id
        If total < 0 Then total = 0
        Return total
    End Function

    ''' <summary>
    ''' Fuel mass loss rate (kg/s) of object id at time T from its heat release rate and heat of
    ''' combustion. The ByRef outputs receive the floor, wall and ceiling lining heat release
    ''' (kW) that a flame spread model adds to the burner; their fuel is counted with the
    ''' linings' own heats of combustion.
    ''' </summary>
    Public Function MassLoss_Object(ByVal id As Integer, ByVal T As Double, ByRef Qburner As Double, ByRef mrate_floor As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double) As Double
        Dim Q, hrr, mass, own As Double
        If Flashover And g_post Then
            If id = 1 Then Return MassLoss_Total(T)
            Return 0
        End If
        ' The kinetic timber model advances with object 1, so that the step's ceiling rate is
        ' in CeilingWoodMLR_tot when mass_rate reads it.
        If useCLTmodel And KineticModel And id = 1 Then MassLoss_surfaceonly_Kinetic(T, mrate_wall, mrate_ceiling)
        mrate_floor = 0 : mrate_wall = 0 : mrate_ceiling = 0
        hrr = Get_HRR(id, T, Q, Qburner, mrate_floor, mrate_wall, mrate_ceiling)
        If hrr <= 0 Then Return 0
        own = hrr
        ' The lining shares are taken out of the total and turned into fuel with their own heats
        ' of combustion; a lining without one stays in the object's share.
        If WallEffectiveHeatofCombustion(fireroom) > 0 And mrate_wall > 0 Then
            own -= mrate_wall : mass += mrate_wall / (WallEffectiveHeatofCombustion(fireroom) * 1000)
        End If
        If CeilingEffectiveHeatofCombustion(fireroom) > 0 And mrate_ceiling > 0 Then
            own -= mrate_ceiling : mass += mrate_ceiling / (CeilingEffectiveHeatofCombustion(fireroom) * 1000)
        End If
        If FloorEffectiveHeatofCombustion(fireroom) > 0 And mrate_floor > 0 Then
            own -= mrate_floor : mass += mrate_floor / (FloorEffectiveHeatofCombustion(fireroom) * 1000)
        End If
        If own > 0 Then mass += own / (ObjectHeatOfCombustion(id) * 1000)
        Return mass
    End Function

    ''' <summary>Heat of combustion (MJ/kg) of object id, as the chemistry set it up.</summary>
    Private Function ObjectHeatOfCombustion(ByVal id As Integer) As Double
        If NewEnergyYield IsNot Nothing AndAlso id <= NewEnergyYield.GetUpperBound(0) AndAlso NewEnergyYield(id) > 0 Then Return NewEnergyYield(id)
        If EnergyYield(id) > 0 Then Return EnergyYield(id)
        Return 20
    End Function

    ''' <summary>
    ''' Post-flashover mass loss of the room's fuel with the exposed mass timber: the fuel of
    ''' MassLoss_Total plus the char (integral model) or pyrolysis (kinetic model) of the walls and
    ''' ceiling, whose rates (kg/s) are returned ByRef.
    ''' </summary>
    Public Function MassLoss_ObjectwithCLT(ByVal id As Integer, ByVal T As Double, ByRef Qburner As Double, ByRef mrate_floor As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double) As Double
        mrate_floor = 0
        If id <> 1 Then Return 0
        If KineticModel Then Return MassLoss_Total_Kinetic(T, mrate_wall, mrate_ceiling)
        Return MassLoss_Total_pluswood(T, mrate_wall, mrate_ceiling)
    End Function

    ''' <summary>
    ''' Mass loss of object id (kg/s) responding to its surroundings: the free-burning rate is
    ''' raised by the heat flux incident on the burning area (flux / heat of gasification) and
    ''' reduced by vitiated air (Peatross and Beyler: rate falls by 10% per point of oxygen below
    ''' ambient). burningrate returns the total rate that can burn, the fuel lost by all objects
    ''' so far in this pass plus the linings, limited by the oxygen the plume brings.
    ''' </summary>
    Public Function MassLoss_ObjectwithFuelResponse(ByVal id As Integer, ByVal T As Double, ByRef Qburner As Double, ByVal O2lower As Double, ByVal ambT As Double, ByVal plumeflow As Double, ByVal incidentflux As Double, ByRef burningrate As Double, ByVal mrate_wall As Double, ByVal mrate_ceiling As Double) As Double
        Static pyrolysed As Double
        Dim free, area, mlua, extra, factor, xO2, rate, oxygenlimited As Double

        ' Get_HRR returns the fed-back burning rate in this mode, so the free-burning rate comes
        ' from the object's own heat release table.
        If Flashover And g_post Then
            rate = If(id = 1, MassLoss_Total(T), 0)
        Else
            free = Table_HRR(id, T) / (ObjectHeatOfCombustion(id) * 1000)
            ' The burning area follows from the free-burning rate and the rate per unit area.
            mlua = ObjectMLUA(0, id)
            If mlua > 0 And ObjectLHoG(id) > 0 And incidentflux > 0 Then
                area = free / mlua
                extra = area * incidentflux / (ObjectLHoG(id) * 1000)
            End If
            xO2 = O2lower * MW_air / 32
            factor = Max(0, Min(1, (10 * xO2 - 1.1) / (10 * 0.2095 - 1.1)))
            rate = (free + extra) * factor
        End If

        If id = 1 Then pyrolysed = mrate_wall + mrate_ceiling
        pyrolysed += rate
        ' Fuel that finds no oxygen in the plume does not burn here.
        oxygenlimited = plumeflow * O2lower * HeatPerKgO2 / (ObjectHeatOfCombustion(1) * 1000)
        If plumeflow > 0 Then burningrate = Min(pyrolysed, oxygenlimited) Else burningrate = pyrolysed

        If FuelBurningRate IsNot Nothing AndAlso stepcount <= FuelBurningRate.GetUpperBound(2) AndAlso fireroom <= FuelBurningRate.GetUpperBound(1) Then
            FuelBurningRate(0, fireroom, stepcount) = burningrate
        End If
        If FuelMassLossRate IsNot Nothing AndAlso stepcount <= FuelMassLossRate.GetUpperBound(0) AndAlso fireroom <= FuelMassLossRate.GetUpperBound(1) Then
            FuelMassLossRate(stepcount, fireroom) = pyrolysed
        End If
        Return rate
    End Function

    ''' <summary>
    ''' Post-flashover fuel mass loss rate of the fire room (kg/s): the lower of the
    ''' ventilation-controlled rate (Kawagoe, 0.092 A sqrt(H) kg/s over the open vents, times the
    ''' excess fuel factor) and the fuel-controlled rate of the wood-crib fuel (Babrauskas:
    ''' surface regression 2.2E-6 b^-0.6 m/s, or porosity control), zero once InitialFuelMass has
    ''' burned.
    ''' </summary>
    Public Function MassLoss_Total(ByVal T As Double) As Double
        Dim ventrate, fuelrate, b, surfacerate, porosityrate As Double
        If stepcount > 1 AndAlso TotalFuel IsNot Nothing AndAlso stepcount - 1 <= TotalFuel.GetUpperBound(0) Then
            If TotalFuel(stepcount - 1) >= InitialFuelMass Then Return 0
        End If

        ventrate = 0.092 * VentilationFactor(fireroom, T)
        If ExcessFuelFactor > 1 Then ventrate *= ExcessFuelFactor

        fuelrate = Double.MaxValue
        b = Fuel_Thickness
        If b > 0 And InitialFuelMass > 0 Then
            surfacerate = 4 * InitialFuelMass * 0.0000022 * b ^ -0.6 / b
            fuelrate = surfacerate
            If Stick_Spacing > 0 And Cribheight > 0 Then
                porosityrate = 0.00044 * (Stick_Spacing / Cribheight) * InitialFuelMass / b
                fuelrate = Min(surfacerate, porosityrate)
            End If
        End If
        If ventrate <= 0 Then Return If(fuelrate = Double.MaxValue, 0, fuelrate)
        Return Min(ventrate, fuelrate)
    End Function

    ''' <summary>
    ''' Sum of A sqrt(H) (m^2.5) of the wall vents of room that are open at time T. A vent opens at
    ''' VentOpenTime and closes at VentCloseTime when that is later.
    ''' </summary>
    Private Function VentilationFactor(ByVal room As Integer, ByVal T As Double) As Double
        Dim j, k As Integer
        Dim total As Double = 0
        For j = 1 To NumberRooms + 1
            If j <> room Then
                For k = 1 To NumberVents(room, j)
                    If T >= VentOpenTime(room, j, k) And (VentCloseTime(room, j, k) <= VentOpenTime(room, j, k) Or T < VentCloseTime(room, j, k)) Then
                        total += VentWidth(room, j, k) * VentHeight(room, j, k) * Sqrt(Max(0, VentHeight(room, j, k)))
                    End If
                Next k
            End If
        Next j
        Return total
    End Function

    ''' <summary>
    ''' Post-flashover fuel mass loss plus the charring of the exposed mass timber (integral
    ''' model). Char depth follows the parametric-exposure form d = (sum T^2 dt/60 / 135000)^0.625
    ''' mm of ChardepthEC5; its growth rate times the exposed area and density gives the wall and
    ''' ceiling mass loss (kg/s), capped at the member thickness.
    ''' </summary>
    Public Function MassLoss_Total_pluswood(ByVal T As Double, ByRef MassLoss_wall As Double, ByRef MassLoss_ceil As Double) As Double
        Dim r As Integer = fireroom
        Dim heat As Double = 0, depth, rate, Tu As Double
        Dim i As Integer
        Dim last As Integer = Math.Min(stepcount, uppertemp.GetUpperBound(1))
        For i = 1 To last
            heat += Timestep / 60 * uppertemp(r, i) ^ 2
        Next i
        MassLoss_wall = 0 : MassLoss_ceil = 0
        If heat > 0 And last >= 1 Then
            Tu = uppertemp(r, last)
            depth = (heat / 135000) ^ 0.625
            ' d(depth)/dt in mm/s from the derivative of the power law.
            rate = 0.625 * depth / heat * Tu ^ 2 / 60
            If depth < WallThickness(r) Then
                MassLoss_wall = 2 * (RoomLength(r) + RoomWidth(r)) * RoomHeight(r) * CLTwallpercent / 100 * rate / 1000 * WallDensity(r)
            End If
            If depth < CeilingThickness(r) Then
                MassLoss_ceil = RoomLength(r) * RoomWidth(r) * CLTceilingpercent / 100 * rate / 1000 * CeilingDensity(r)
            End If
        End If
        Return MassLoss_Total(T) + MassLoss_wall + MassLoss_ceil
    End Function

    ''' <summary>
    ''' Post-flashover fuel mass loss plus the kinetic pyrolysis of the exposed timber walls and
    ''' ceiling (MassLoss_surfaceonly_Kinetic), whose rates are returned ByRef.
    ''' </summary>
    Public Function MassLoss_Total_Kinetic(ByVal T As Double, ByRef MassLoss_wall As Double, ByRef MassLoss_ceil As Double) As Double
        Dim surfaces As Double = MassLoss_surfaceonly_Kinetic(T, MassLoss_wall, MassLoss_ceil)
        Return MassLoss_Total(T) + surfaces
    End Function

    ' Fraction of virgin wood left at each conduction node, (surface 1 ceiling / 2 wall, node),
    ' and the step it was last advanced to.
    Private woodLeft(,) As Double
    Private woodStep As Integer = -1
    Private woodRate(2) As Double

    ''' <summary>
    ''' Pyrolysis of the exposed timber of the fire room with a one-step first-order Arrhenius
    ''' reaction of wood (A = 1.43E4 1/s, E = 88.6 kJ/mol, char yield 0.2; Thurner and Mann) at
    ''' the conduction node temperatures (UWallNode, CeilingNode). Each node stands for its slab of
    ''' the lining; the rates (kg/s) are the exposed areas times the mass lost per unit area. The
    ''' conversion advances once per step, and the ceiling rate is kept in CeilingWoodMLR_tot.
    ''' </summary>
    Public Function MassLoss_surfaceonly_Kinetic(ByVal T As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double) As Double
        Const A As Double = 14300, E As Double = 88600, R As Double = 8.3145, charYield As Double = 0.2
        Dim r1 As Integer = fireroom
        If CeilingNode Is Nothing Or UWallNode Is Nothing Then Return 0
        Dim s As Integer = Math.Max(0, Math.Min(stepcount, CeilingNode.GetUpperBound(2)))
        Dim n As Integer = Math.Max(CeilingNode.GetUpperBound(1), UWallNode.GetUpperBound(1))
        If woodLeft Is Nothing OrElse woodLeft.GetUpperBound(1) <> n OrElse s < woodStep Then
            ReDim woodLeft(2, n)
            For i As Integer = 1 To n
                woodLeft(1, i) = 1 : woodLeft(2, i) = 1
            Next i
            woodStep = s
        End If
        If s <> woodStep Then
            For surface As Integer = 1 To 2
                Dim nodes As Integer = If(surface = 1, CeilingNode.GetUpperBound(1), UWallNode.GetUpperBound(1))
                Dim thick As Double = If(surface = 1, CeilingThickness(r1), WallThickness(r1)) / 1000
                Dim rho As Double = If(surface = 1, CeilingDensity(r1), WallDensity(r1))
                Dim slab As Double = thick / Math.Max(1, nodes - 1)
                Dim lost As Double = 0
                For i As Integer = 1 To nodes
                    Dim Tn As Double = If(surface = 1, CeilingNode(r1, i, s), UWallNode(r1, i, s))
                    If Tn > 0 Then
                        Dim k As Double = A * Exp(-E / (R * Tn))
                        Dim before As Double = woodLeft(surface, i)
                        woodLeft(surface, i) = before * Exp(-k * Timestep * (s - woodStep))
                        Dim w As Double = If(i = 1 Or i = nodes, 0.5, 1.0)
                        lost += (before - woodLeft(surface, i)) * (1 - charYield) * rho * slab * w
                    End If
                Next i
                woodRate(surface) = lost / Math.Max(Timestep * (s - woodStep), 0.000001)
            Next surface
            woodStep = s
        End If
        mrate_ceiling = woodRate(1) * RoomLength(r1) * RoomWidth(r1) * CLTceilingpercent / 100
        mrate_wall = woodRate(2) * 2 * (RoomLength(r1) + RoomWidth(r1)) * RoomHeight(r1) * CLTwallpercent / 100
        If CeilingWoodMLR_tot Is Nothing OrElse CeilingWoodMLR_tot.GetUpperBound(0) < NumberTimeSteps + 1 Then ReDim Preserve CeilingWoodMLR_tot(NumberTimeSteps + 1)
        If stepcount >= 0 And stepcount <= CeilingWoodMLR_tot.GetUpperBound(0) Then CeilingWoodMLR_tot(stepcount) = mrate_ceiling
        Return mrate_wall + mrate_ceiling
    End Function

    ''' <summary>
    ''' Plume mass flow (kg/s) entrained below the layer interface layerz of the fire room by a
    ''' fire of Q kW. PlumeModel "McCaffrey" uses McCaffrey's three regimes (flaming,
    ''' intermittent, plume); otherwise Heskestad's plume with virtual origin and convective
    ''' fraction 1 - radiant loss fraction. A fire against a wall (FireLocation 1) or in a corner
    ''' (2) entrains as a half or quarter of a plume of 2Q or 4Q.
    ''' </summary>
    Public Function Mass_Plume_2012(ByVal T As Double, ByVal layerz As Double, ByVal Q As Double, ByVal UT As Double, ByVal LT As Double) As Double
        Dim z, mirror, Qm, m, zq, Qc, D, z0, L, rlf As Double
        If Q <= 0 Then Return 0
        z = layerz - FireHeight(1)
        If z <= 0 Then Return 0
        ' The plume option is taken up when a run starts, as Get_HRR takes its options.
        If T = 0 Or PlumeModel = "" Then Get_Plume()

        mirror = 1
        If FireLocation(1) = 1 Then mirror = 2
        If FireLocation(1) = 2 Then mirror = 4
        Qm = mirror * Q

        If PlumeModel = "McCaffrey" Then
            zq = z / Qm ^ 0.4
            If zq < 0.08 Then
                m = Qm * 0.011 * zq ^ 0.566
            ElseIf zq < 0.2 Then
                m = Qm * 0.026 * zq ^ 0.909
            Else
                m = Qm * 0.124 * zq ^ 1.895
            End If
        Else
            rlf = 0.35
            If NewRadiantLossFraction IsNot Nothing AndAlso NewRadiantLossFraction.Length > 1 AndAlso NewRadiantLossFraction(1) > 0 Then rlf = NewRadiantLossFraction(1)
            Qc = (1 - rlf) * Qm
            If ObjLength(1) > 0 And ObjWidth(1) > 0 Then D = Sqrt(4 * ObjLength(1) * ObjWidth(1) / PI)
            z0 = 0.083 * Qm ^ 0.4 - 1.02 * D
            L = 0.235 * Qm ^ 0.4 - 1.02 * D
            If z > L Or L <= 0 Then
                m = 0.071 * Qc ^ (1 / 3) * (z - z0) ^ (5 / 3) * (1 + 0.026 * Qc ^ (2 / 3) * (z - z0) ^ (-5 / 3))
            Else
                m = 0.0056 * Qc * z / L
            End If
        End If
        Return m / mirror
    End Function

    ''' <summary>
    ''' Heat release rate (kW) that the oxygen at hand allows a fire of Q kW, CFAST style. The
    ''' plume's entrained gas (plumeflow kg/s at lower-layer oxygen O2lower) burns fuel first; its
    ''' share is returned in plumeHRR. Fuel left over burns with the upper-layer oxygen (mass kg
    ''' at O2upper) that one time step can supply. Oxygen counts only above the lower oxygen
    ''' limit, reached smoothly. mw_upper and mw_lower are the layers' molar masses.
    ''' </summary>
    Public Function O2_limit_cfast(ByVal room As Integer, ByVal mass As Double, ByVal Q As Double, ByVal plumeflow As Double, ByVal T As Double, ByVal O2upper As Double, ByVal O2lower As Double, ByVal mw_upper As Double, ByVal mw_lower As Double, ByRef plumeHRR As Double) As Double
        Dim available, upperHRR As Double
        If Q <= 0 Then
            plumeHRR = 0
            Return 0
        End If
        available = Max(0, plumeflow) * O2lower * OxygenFactor(O2lower, mw_lower) * HeatPerKgO2
        plumeHRR = Min(Q, available)
        If Q > plumeHRR And mass > 0 And Timestep > 0 Then
            upperHRR = Min(Q - plumeHRR, mass * O2upper * OxygenFactor(O2upper, mw_upper) * HeatPerKgO2 / Timestep)
        End If
        Return plumeHRR + upperHRR
    End Function

    ''' <summary>
    ''' Share (0 to 1) of the oxygen that can burn: 0 at the lower oxygen limit, rising smoothly
    ''' (tanh) to 1 about two points of oxygen above it.
    ''' </summary>
    Private Function OxygenFactor(ByVal massfraction As Double, ByVal mw As Double) As Double
        If mw <= 0 Then mw = MW_air
        Dim x As Double = massfraction * mw / 32
        If x <= LowerOxygenLimit Then Return 0
        Return Min(1, Tanh(100 * (x - LowerOxygenLimit)))
    End Function

    ''' <summary>
    ''' CO yield (g/g). With the manual option (comode) it is postCO after flashover and preCO
    ''' before; otherwise the pre-flashover yield rises with the global equivalence ratio as in
    ''' Tewarson's correlation, y = y0 (1 + 44 / exp(2.5 GER^-1.2)).
    ''' </summary>
    Public Function Get_CO_yield(ByVal GER As Double, ByVal comode As Boolean, ByVal postflashover As Boolean) As Single
        If comode Then
            If postflashover Then Return CSng(postCO)
            Return CSng(preCO)
        End If
        If GER <= 0 Then Return CSng(preCO)
        Return CSng(preCO * (1 + 44 / Exp(2.5 * GER ^ -1.2)))
    End Function

    ''' <summary>
    ''' Radiant heat flux (kW/m2, above ambient) from the hot upper layer of room to a target at
    ''' height. The layer is a grey body: soot (extinction 2.3 OD 1/m) and CO2 + H2O (1 per atm.m)
    ''' over the mean beam length 3.6 V / A of the layer; its emissivity is returned ByRef. A
    ''' target in the layer sees it all round; one below it sees the layer's underside with the
    ''' view factor of a parallel rectangle the size of the room, centred above it.
    ''' </summary>
    Public Sub Radiation_to_Surface(ByVal room As Integer, ByVal layerz As Double, ByVal UT As Double, ByVal CO2 As Double, ByVal H2O As Double, ByRef SurfaceFlux As Double, ByVal UVol As Double, ByVal OD As Double, ByVal height As Double, ByRef emissivity As Double)
        Dim W, L, depth, area, beam, kappa, F, d, a, b, Tamb As Double
        W = RoomWidth(room) : L = RoomLength(room)
        depth = RoomHeight(room) - layerz
        SurfaceFlux = 0 : emissivity = 0
        If depth <= 0 Or UT <= 0 Then Exit Sub
        If UVol <= 0 Then UVol = W * L * depth
        area = 2 * W * L + 2 * (W + L) * depth
        beam = 3.6 * UVol / area
        kappa = 2.3 * Max(0, OD) + (Max(0, CO2) * MW_air / 44 + Max(0, H2O) * MW_air / 18)
        emissivity = 1 - Exp(-kappa * beam)
        Tamb = InteriorTemp
        If Tamb <= 0 Then Tamb = 293
        If height >= layerz Then
            F = 1
        Else
            d = layerz - height
            a = W / 2 / d : b = L / 2 / d
            F = 4 * (1 / (2 * PI)) * (a / Sqrt(1 + a * a) * Atan(b / Sqrt(1 + a * a)) + b / Sqrt(1 + b * b) * Atan(a / Sqrt(1 + b * b)))
        End If
        SurfaceFlux = Max(0, F * emissivity * StefanBoltzmann * (UT ^ 4 - Tamb ^ 4) / 1000)
    End Sub

End Module
