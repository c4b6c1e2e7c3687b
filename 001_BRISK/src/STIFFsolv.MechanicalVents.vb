' Computes the mechanical ventilation source terms for one room j in a two-layer zone model. Each
' routine decides whether a fan extracts room gas or supplies exterior air. It sizes the flow from
' a fixed rate or a pressure-dependent fan curve, ramps it in over its first 30 s, and splits it
' between the upper and lower layers. The split flow is subtracted from or added to the ByRef
' species_to_upper/species_to_lower accumulators and the layer enthalpy terms, so callers must
' fill those beforehand. mech_vent also writes the layer mass rates dMudt and dMldt from
' room-level fan settings. mech_vent2 reads one fan's fandata row and adds its signed flow to the
' upperfans and lowerfans totals instead.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module STIFFsolv

    ''' <summary>
    ''' Every path through mech_vent assigns dMudt and dMldt. Species and enthalpy accumulators
    ''' change only once X is past ExtractStartTime(j). Every fan term is multiplied by
    ''' NumberFans(j), so the room's fans act as identical copies.
    ''' </summary>
    Public Sub mech_vent(ByRef X As Double, ByRef j As Integer, ByRef layerz As Double, ByRef Y(,) As Double, ByRef denl As Double, ByRef denu As Double, ByRef species_to_upper() As Double, ByRef species_to_lower() As Double, ByRef Enthalpy_U As Double, ByRef Enthalpy_L As Double, ByRef cp_u() As Double, ByRef cp_l() As Double, ByRef massplume() As Double, ByRef M_wall_u As Double, ByRef M_wall_l As Double, ByRef fuelmassloss() As Double, ByRef Flow_to_Upper As Double, ByRef Flow_to_Lower As Double, ByRef dMudt As Double, ByRef dMldt As Double, ByRef M_wall As Double, ByRef frac_to_lower As Double)
        ' Minc is a volumetric rate, since kgs is Minc times a density. In the upper-extraction
        ' branch f_u_e holds a flow capacity and f_l_e the share taken from the upper layer. In
        ' the exterior branch f_u_e is the share delivered to the upper layer.
        Dim fanpressure, Minc, kgs, f_u_e, f_l_e As Double
        ' fromExterior starts False and is set whenever the flow must be treated as exterior air
        ' entering the room, including an extract fan whose curve reverses it.
        Dim fromExterior As Boolean

        ' Before the start time no fan flow is applied, and only the final Else branch fills the
        ' mass rates.
        If X > GLOBAL_Renamed.ExtractStartTime(j) Then
            ' Extract true means gas leaves the room through the fan; otherwise the fan supplies
            ' exterior air.
            If GLOBAL_Renamed.Extract(j) Then
                'Exterior/room wall temperatures must be chosen so density or pressure basis can be used
                If GLOBAL_Renamed.UseFanCurve(j) Then
                    If GLOBAL_Renamed.FanElevation(j) > layerz Then
                        ' fanpressure is exterior minus room pressure at the fan height. The first
                        ' term is the exterior hydrostatic drop: ideal-gas exterior density at
                        ' ExteriorTemp times 9.807 over FanElevation plus FloorElevation. The
                        ' bracket carries the room base pressure Y(j,4) down through the lower
                        ' layer to layerz, then through the upper layer to the fan.
                        fanpressure = -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (GLOBAL_Renamed.FanElevation(j) + GLOBAL_Renamed.FloorElevation(j)) - (Y(j, 4) - (denl * 9.807 * layerz) - denu * 9.807 * (GLOBAL_Renamed.FanElevation(j) - layerz))
                    Else
                        ' With the fan at or below the interface, only lower-layer density lies
                        ' between the floor and the fan.
                        fanpressure = -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (GLOBAL_Renamed.FanElevation(j) + GLOBAL_Renamed.FloorElevation(j)) - (Y(j, 4) - denl * 9.807 * GLOBAL_Renamed.FanElevation(j))
                    End If
                    ' Past MaxPressure the curve term turns negative and the fan flow reverses,
                    ' drawing exterior air in. Example: MaxPressure 100 and fanpressure 164 give
                    ' Minc = -ExtractRate*(0.64)^(1/6), about -0.93*ExtractRate.
                    If fanpressure > GLOBAL_Renamed.MaxPressure(j) Then
                        'assuming max_pressure is max allowable gage pressure for fans
                        Minc = -GLOBAL_Renamed.ExtractRate(j) * (((fanpressure - GLOBAL_Renamed.MaxPressure(j)) / GLOBAL_Renamed.MaxPressure(j)) ^ (1 / 6))
                        ' Minc is negative here, so kgs is a positive inflow. It is converted with
                        ' an exterior-air density built from ExteriorTemp, because the gas now
                        ' comes from outside.
                        kgs = -Minc * 101.325 / 0.2871 / GLOBAL_Renamed.ExteriorTemp
                        fromExterior = True
                    Else
                        ' Below MaxPressure the flow scales with the sixth root of the remaining
                        ' margin. Fanpressure 36 against MaxPressure 100 gives (64/100)^(1/6),
                        ' about 0.93 of ExtractRate. Fanpressure equal to MaxPressure gives zero,
                        ' and a negative fanpressure gives more than ExtractRate.
                        Minc = GLOBAL_Renamed.ExtractRate(j) * (((GLOBAL_Renamed.MaxPressure(j) - fanpressure) / GLOBAL_Renamed.MaxPressure(j)) ^ (1 / 6))
                    End If
                Else
                    ' Without a fan curve the rate is the fixed ExtractRate whatever the pressure
                    ' difference.
                    Minc = GLOBAL_Renamed.ExtractRate(j)
                End If
                If Not fromExterior Then
                    ' Gas is drawn partly from the upper layer only when Y(j,1) exceeds a
                    ' thousandth of RoomVolume and the fan sits at or above layerz. Both sides are
                    ' rounded to Single before comparing; otherwise all flow comes from the lower
                    ' layer.
                    If CSng(Y(j, 1)) > CSng(0.001 * GLOBAL_Renamed.RoomVolume(j)) And GLOBAL_Renamed.FanElevation(j) >= layerz Then
                        kgs = Minc * denu
                        ' Linear start-up ramp over the first 30 s after ExtractStartTime: 12 s
                        ' in, kgs is scaled by 12/30 = 0.4.
                        If X - GLOBAL_Renamed.ExtractStartTime(j) < 30 Then kgs = (X - GLOBAL_Renamed.ExtractStartTime(j)) / 30 * kgs
                        ' f_u_e is the most the upper layer can supply before lower gas is pulled
                        ' through the interface. It grows with the upper-layer depth RoomHeight -
                        ' layerz to the 2.5 power and with the density contrast. With denu not
                        ' below denl the capacity is set to zero, so no square root of a negative
                        ' number is taken.
                        If 1 - denu / denl > 0 Then
                            f_u_e = denu * 1.6 * (GLOBAL_Renamed.RoomHeight(j) - layerz) ^ 2.5 * Sqrt(9.807 * (1 - denu / denl))
                        Else
                            f_u_e = 0
                        End If
                        ' f_l_e is the share of kgs taken from the upper layer: kgs 2 against a
                        ' capacity of 0.5 gives 0.25 from upper and 0.75 from lower. When kgs is
                        ' within capacity, including kgs 0, everything comes from the upper layer
                        ' and no division by zero occurs.
                        If kgs > f_u_e Then
                            f_l_e = f_u_e / kgs
                        Else
                            f_l_e = 1
                        End If

                        ' Each accumulator slot holds the species named by the matching exterior
                        ' fraction in the supply block: 3 O2, 4 CO, 5 CO2, 6 soot, 7 H2O, 8 TUHC,
                        ' 9 HCN. The Y column read for each slot is that species' upper-layer
                        ' fraction, multiplied by the removed mass.
                        species_to_upper(3) = species_to_upper(3) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 5)

                        species_to_upper(4) = species_to_upper(4) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 8)

                        species_to_upper(5) = species_to_upper(5) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 10)

                        species_to_upper(6) = species_to_upper(6) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 12)

                        species_to_upper(7) = species_to_upper(7) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 16)

                        species_to_upper(8) = species_to_upper(8) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 6)

                        species_to_upper(9) = species_to_upper(9) - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * Y(j, 18)

                        ' Enthalpy leaves as mass flow times cp_u(j) times the upper-layer
                        ' temperature Y(j,2).
                        Enthalpy_U = Enthalpy_U - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs * cp_u(j) * Y(j, 2)

                        ' The remaining 1 - f_l_e share leaves the lower layer through the
                        ' lower-layer columns, which sit at different Y indices from the upper
                        ' ones but must keep the same slot order.
                        species_to_lower(3) = species_to_lower(3) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 15)
                        species_to_lower(4) = species_to_lower(4) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 9)
                        species_to_lower(5) = species_to_lower(5) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 11)
                        species_to_lower(6) = species_to_lower(6) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 13)
                        species_to_lower(7) = species_to_lower(7) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 17)
                        species_to_lower(8) = species_to_lower(8) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 7)
                        species_to_lower(9) = species_to_lower(9) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * Y(j, 14)
                        Enthalpy_L = Enthalpy_L - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs * cp_l(j) * Y(j, 3)

                        'This assumes wall flow occurs before the extraction flow
                        dMudt = massplume(j) - M_wall_u + (1 - frac_to_lower) * M_wall + fuelmassloss(j) + Flow_to_Upper - GLOBAL_Renamed.NumberFans(j) * f_l_e * kgs
                        ' Fan mass leaves each layer in the same shares used for species and
                        ' enthalpy. massplume moves mass from lower to upper and cancels when the
                        ' two rates are summed.
                        dMldt = Flow_to_Lower - M_wall_l + frac_to_lower * M_wall - massplume(j) - GLOBAL_Renamed.NumberFans(j) * (1 - f_l_e) * kgs

                    Else
                        'if extraction point is below interface
                        kgs = Minc * denl

                        ' kgs uses lower-layer density denl here, with the same 30 s ramp.
                        If X - GLOBAL_Renamed.ExtractStartTime(j) < 30 Then kgs = (X - GLOBAL_Renamed.ExtractStartTime(j)) / 30 * kgs
                        ' All flow comes from the lower layer, so no upper-layer species, enthalpy
                        ' or mass term is touched.
                        species_to_lower(3) = species_to_lower(3) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 15)

                        species_to_lower(4) = species_to_lower(4) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 9)

                        species_to_lower(5) = species_to_lower(5) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 11)

                        species_to_lower(6) = species_to_lower(6) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 13)

                        species_to_lower(7) = species_to_lower(7) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 17)

                        species_to_lower(8) = species_to_lower(8) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 7)

                        species_to_lower(9) = species_to_lower(9) - GLOBAL_Renamed.NumberFans(j) * kgs * Y(j, 14)

                        Enthalpy_L = Enthalpy_L - GLOBAL_Renamed.NumberFans(j) * kgs * cp_l(j) * Y(j, 3)
                        'This assumes wall flow occurs before the extraction flow
                        dMudt = massplume(j) - M_wall_u + (1 - frac_to_lower) * M_wall + fuelmassloss(j) + Flow_to_Upper
                        ' dMudt keeps its no-fan form because the upper layer loses nothing to
                        ' this fan.
                        dMldt = Flow_to_Lower - M_wall_l + frac_to_lower * M_wall - massplume(j) - GLOBAL_Renamed.NumberFans(j) * kgs
                    End If
                End If

            Else 'Supply from exterior
                ' The supply case builds the same pressure pieces with the sign flipped, giving
                ' room minus exterior pressure at the fan height.
                If GLOBAL_Renamed.UseFanCurve(j) Then 'FOR FANS, USE PRESSURE AT FAN LOCATION
                    If GLOBAL_Renamed.FanElevation(j) > layerz Then
                        fanpressure = Y(j, 4) - (denl * 9.807 * layerz) - denu * 9.807 * (GLOBAL_Renamed.FanElevation(j) - layerz) _
                                        - -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (GLOBAL_Renamed.FanElevation(j) + GLOBAL_Renamed.FloorElevation(j))
                    Else
                        fanpressure = Y(j, 4) - denl * 9.807 * GLOBAL_Renamed.FanElevation(j) _
                                        - -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (GLOBAL_Renamed.FanElevation(j) + GLOBAL_Renamed.FloorElevation(j))
                    End If

                    ' Only the magnitude of the difference enters the supply curve, so a room
                    ' above or below exterior pressure slows the fan equally.
                    If fanpressure < 0 Then fanpressure = -fanpressure

                    ' Exceeding MaxPressure makes Minc negative; kgs then becomes negative and
                    ' flips the sign of every supply term below.
                    If fanpressure > GLOBAL_Renamed.MaxPressure(j) Then
                        'assuming max_pressure is max allowable gage pressure for fans
                        Minc = -GLOBAL_Renamed.ExtractRate(j) * (((fanpressure - GLOBAL_Renamed.MaxPressure(j)) / GLOBAL_Renamed.MaxPressure(j)) ^ (1 / 6))
                    Else
                        Minc = GLOBAL_Renamed.ExtractRate(j) * (((GLOBAL_Renamed.MaxPressure(j) - fanpressure) / GLOBAL_Renamed.MaxPressure(j)) ^ (1 / 6))
                    End If
                Else
                    Minc = GLOBAL_Renamed.ExtractRate(j)
                End If
                ' Supplied volume is converted with exterior-air density at ExteriorTemp, and
                ' fromExterior routes it into the shared exterior block.
                kgs = Minc * 101.325 / 0.2871 / GLOBAL_Renamed.ExteriorTemp
                fromExterior = True
            End If

            If fromExterior Then
                ' The shared block serves supply fans and reversed extract fans alike. Neither
                ' path ramped kgs beforehand, so the 30 s ramp is applied exactly once, here.
                If X - GLOBAL_Renamed.ExtractStartTime(j) < 30 Then kgs = (X - GLOBAL_Renamed.ExtractStartTime(j)) / 30 * kgs

                ' Incoming air is placed by temperature. At or above the upper temperature Y(j,2)
                ' it all goes up, and at or below the lower temperature Y(j,3) it all goes down.
                ' In between it is split linearly: upper 500, lower 300, exterior 350 gives f_u_e
                ' = 50/200 = 0.25.
                If Y(j, 2) > Y(j, 3) Then
                    If GLOBAL_Renamed.ExteriorTemp >= Y(j, 2) Then
                        f_u_e = 1
                    ElseIf GLOBAL_Renamed.ExteriorTemp <= Y(j, 3) Then
                        f_u_e = 0
                    Else 'partial flow into both layers
                        f_u_e = (GLOBAL_Renamed.ExteriorTemp - Y(j, 3)) / (Y(j, 2) - Y(j, 3))
                    End If
                Else
                    ' Without an upper-above-lower temperature difference the split is all or
                    ' nothing against Y(j,2), and this also avoids dividing by Y(j,2) - Y(j,3).
                    ' Only an exact temperature tie falls back to fan height: above layerz up,
                    ' below down, at layerz half to each layer.
                    If GLOBAL_Renamed.ExteriorTemp > Y(j, 2) Then
                        f_u_e = 1
                    ElseIf GLOBAL_Renamed.ExteriorTemp < Y(j, 2) Then
                        f_u_e = 0
                    ElseIf GLOBAL_Renamed.FanElevation(j) > layerz Then
                        f_u_e = 1
                    ElseIf GLOBAL_Renamed.FanElevation(j) < layerz Then
                        f_u_e = 0
                    Else
                        f_u_e = 0.5
                    End If
                End If

                ' Species enter at the exterior mass fractions stored at index (j, 1, 2), scaled
                ' by NumberFans and the upper share.
                species_to_upper(3) = species_to_upper(3) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.O2MassFraction(j, 1, 2)

                species_to_upper(4) = species_to_upper(4) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.COMassFraction(j, 1, 2)

                species_to_upper(5) = species_to_upper(5) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.CO2MassFraction(j, 1, 2)

                species_to_upper(6) = species_to_upper(6) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.SootMassFraction(j, 1, 2)

                species_to_upper(7) = species_to_upper(7) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.H2OMassFraction(j, 1, 2)

                species_to_upper(8) = species_to_upper(8) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.TUHC(j, 1, 2)

                species_to_upper(9) = species_to_upper(9) + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.HCNMassFraction(j, 1, 2)

                ' Incoming enthalpy uses SpecificHeat_air and ExteriorTemp rather than the room's
                ' cp and layer temperatures.
                Enthalpy_U = Enthalpy_U + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs * GLOBAL_Renamed.SpecificHeat_air * GLOBAL_Renamed.ExteriorTemp

                ' The lower layer takes the 1 - f_u_e remainder, so the two layers together
                ' receive the whole NumberFans*kgs.
                species_to_lower(3) = species_to_lower(3) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.O2MassFraction(j, 1, 2)
                species_to_lower(4) = species_to_lower(4) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.COMassFraction(j, 1, 2)
                species_to_lower(5) = species_to_lower(5) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.CO2MassFraction(j, 1, 2)
                species_to_lower(6) = species_to_lower(6) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.SootMassFraction(j, 1, 2)
                species_to_lower(7) = species_to_lower(7) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.H2OMassFraction(j, 1, 2)
                species_to_lower(8) = species_to_lower(8) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.TUHC(j, 1, 2)
                species_to_lower(9) = species_to_lower(9) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.HCNMassFraction(j, 1, 2)
                Enthalpy_L = Enthalpy_L + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs * GLOBAL_Renamed.SpecificHeat_air * GLOBAL_Renamed.ExteriorTemp

                'This assumes wall flow occurs before the extraction flow
                dMudt = massplume(j) - M_wall_u + (1 - frac_to_lower) * M_wall + fuelmassloss(j) + Flow_to_Upper + GLOBAL_Renamed.NumberFans(j) * f_u_e * kgs
                ' Fan inflow adds to both layer mass rates in the same shares used for species and
                ' enthalpy.
                dMldt = Flow_to_Lower - M_wall_l + frac_to_lower * M_wall - massplume(j) + GLOBAL_Renamed.NumberFans(j) * (1 - f_u_e) * kgs
            End If

        Else
            'This assumes wall flow occurs before the extraction flow
            dMudt = massplume(j) - M_wall_u + (1 - frac_to_lower) * M_wall + fuelmassloss(j) + Flow_to_Upper
            ' Before the fan start time the mass rates carry only plume, wall, fuel and vent
            ' terms.
            dMldt = Flow_to_Lower - M_wall_l + frac_to_lower * M_wall - massplume(j)
        End If

    End Sub

    ''' <summary>
    ''' Handles one fan, fanid, using its fandata row and FANactive flag in place of the room
    ''' arrays. Column 3 plays the role ExtractStartTime has in mech_vent; 7 = -1 selects
    ''' extraction, 5 = -1 the fan curve, 6 is the fan elevation, 2 the curve pressure limit and 1
    ''' the rate. There is no NumberFans factor, and dMudt and dMldt are left unchanged. Callers sum
    ''' several fans by calling once per fan, carrying upperfans and lowerfans between calls.
    ''' </summary>
    Public Sub mech_vent2(ByRef upperfans As Single, ByRef lowerfans As Single, ByRef fanid As Integer, ByRef X As Double, ByRef j As Integer, ByRef layerz As Double, ByRef Y(,) As Double, ByRef denl As Double, ByRef denu As Double, ByRef species_to_upper() As Double, ByRef species_to_lower() As Double, ByRef Enthalpy_U As Double, ByRef Enthalpy_L As Double, ByRef cp_u() As Double, ByRef cp_l() As Double, ByRef massplume() As Double, ByRef M_wall_u As Double, ByRef M_wall_l As Double, ByRef fuelmassloss() As Double, ByRef Flow_to_Upper As Double, ByRef Flow_to_Lower As Double, ByRef dMudt As Double, ByRef dMldt As Double, ByRef M_wall As Double, ByRef frac_to_lower As Double)
        ' By the closing lines f_u_e must hold the share of kgs booked to the upper layer, because
        ' those lines read it on every path.
        Dim fanpressure, Minc, kgs, f_u_e, f_l_e As Double
        Dim fromExterior As Boolean

        'Extraction
        If X > fandata(fanid, 3) And FANactive(fanid) Then
            ' Pressure, fan-curve and reversal logic follow mech_vent, with fandata columns in
            ' place of the room arrays.
            If fandata(fanid, 7) = -1 Then 'extract from room
                'Exterior/room wall temperatures must be chosen so density or pressure basis can be used
                If fandata(fanid, 5) = -1 Then
                    If fandata(fanid, 6) > layerz Then
                        fanpressure = -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (fandata(fanid, 6) + GLOBAL_Renamed.FloorElevation(j)) _
                                        - (Y(j, 4) - denl * 9.807 * layerz - denu * 9.807 * (fandata(fanid, 6) - layerz))
                    Else
                        fanpressure = -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (fandata(fanid, 6) + GLOBAL_Renamed.FloorElevation(j)) _
                                        - (Y(j, 4) - denl * 9.807 * fandata(fanid, 6))
                    End If
                    ' A reversed extract fan is switched to exterior inflow just as in mech_vent.
                    If fanpressure > fandata(fanid, 2) Then
                        'assuming max_pressure is max allowable gage pressure for fans
                        Minc = -fandata(fanid, 1) * (((fanpressure - fandata(fanid, 2)) / fandata(fanid, 2)) ^ (1 / 6))
                        kgs = -Minc * 101.325 / 0.2871 / GLOBAL_Renamed.ExteriorTemp
                        fromExterior = True
                    Else
                        Minc = fandata(fanid, 1) * (((fandata(fanid, 2) - fanpressure) / fandata(fanid, 2)) ^ (1 / 6))
                    End If
                Else
                    Minc = fandata(fanid, 1)
                End If
                If Not fromExterior Then
                    ' Same upper-layer test as in mech_vent, using this fan's elevation
                    ' fandata(fanid, 6).
                    If CSng(Y(j, 1)) > CSng(0.001 * GLOBAL_Renamed.RoomVolume(j)) And fandata(fanid, 6) >= layerz Then
                        kgs = Minc * denu
                        If X - fandata(fanid, 3) < 30 Then kgs = (X - fandata(fanid, 3)) / 30 * kgs
                        ' Here f_l_e holds the upper-layer capacity and f_u_e the share taken from
                        ' the upper layer, the reverse of the roles in mech_vent; the closing
                        ' lines rely on f_u_e holding that share.
                        If 1 - denu / denl > 0 Then
                            f_l_e = denu * 1.6 * (GLOBAL_Renamed.RoomHeight(j) - layerz) ^ 2.5 * Sqrt(9.807 * (1 - denu / denl))
                        Else
                            f_l_e = 0
                        End If
                        If kgs > f_l_e Then
                            f_u_e = f_l_e / kgs
                        Else
                            f_u_e = 1
                        End If

                        ' Species removal matches mech_vent but for a single fan, with no
                        ' NumberFans factor.
                        species_to_upper(3) = species_to_upper(3) - f_u_e * kgs * Y(j, 5)

                        species_to_upper(4) = species_to_upper(4) - f_u_e * kgs * Y(j, 8)
                        species_to_upper(5) = species_to_upper(5) - f_u_e * kgs * Y(j, 10)
                        species_to_upper(6) = species_to_upper(6) - f_u_e * kgs * Y(j, 12)

                        species_to_upper(7) = species_to_upper(7) - f_u_e * kgs * Y(j, 16)

                        species_to_upper(8) = species_to_upper(8) - f_u_e * kgs * Y(j, 6)

                        species_to_upper(9) = species_to_upper(9) - f_u_e * kgs * Y(j, 18)

                        Enthalpy_U = Enthalpy_U - f_u_e * kgs * cp_u(j) * Y(j, 2)

                        species_to_lower(3) = species_to_lower(3) - (1 - f_u_e) * kgs * Y(j, 15)
                        species_to_lower(4) = species_to_lower(4) - (1 - f_u_e) * kgs * Y(j, 9)
                        species_to_lower(5) = species_to_lower(5) - (1 - f_u_e) * kgs * Y(j, 11)
                        species_to_lower(6) = species_to_lower(6) - (1 - f_u_e) * kgs * Y(j, 13)
                        species_to_lower(7) = species_to_lower(7) - (1 - f_u_e) * kgs * Y(j, 17)
                        species_to_lower(8) = species_to_lower(8) - (1 - f_u_e) * kgs * Y(j, 7)
                        species_to_lower(9) = species_to_lower(9) - (1 - f_u_e) * kgs * Y(j, 14)
                        Enthalpy_L = Enthalpy_L - (1 - f_u_e) * kgs * cp_l(j) * Y(j, 3)


                    Else
                        'if extraction point is below interface
                        kgs = Minc * denl

                        If X - fandata(fanid, 3) < 30 Then kgs = (X - fandata(fanid, 3)) / 30 * kgs

                        ' Lower-only extraction removes lower-layer species and enthalpy at the
                        ' full kgs.
                        species_to_lower(3) = species_to_lower(3) - kgs * Y(j, 15)
                        species_to_lower(4) = species_to_lower(4) - kgs * Y(j, 9)
                        species_to_lower(5) = species_to_lower(5) - kgs * Y(j, 11)
                        species_to_lower(6) = species_to_lower(6) - kgs * Y(j, 13)
                        species_to_lower(7) = species_to_lower(7) - kgs * Y(j, 17)
                        species_to_lower(8) = species_to_lower(8) - kgs * Y(j, 7)
                        species_to_lower(9) = species_to_lower(9) - kgs * Y(j, 14)
                        Enthalpy_L = Enthalpy_L - kgs * cp_l(j) * Y(j, 3)
                        ' f_u_e of 0 makes the closing lines book the whole kgs against lowerfans.
                        f_u_e = 0
                    End If
                End If
            Else 'Supply from exterior
                ' Supply pressure handling matches mech_vent: room minus exterior pressure at the
                ' fan height, then only its magnitude.
                If fandata(fanid, 5) = -1 Then 'FOR FANS, USE PRESSURE AT FAN LOCATION
                    If fandata(fanid, 6) > layerz Then
                        fanpressure = Y(j, 4) - (denl * 9.807 * layerz) - denu * 9.807 * (fandata(fanid, 6) - layerz) _
                                        - -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (fandata(fanid, 6) + GLOBAL_Renamed.FloorElevation(j))
                    Else
                        fanpressure = Y(j, 4) - denl * 9.807 * fandata(fanid, 6) _
                                        - -101.325 / (8.3145 / GLOBAL_Renamed.MW_air) / GLOBAL_Renamed.ExteriorTemp * 9.807 * (fandata(fanid, 6) + GLOBAL_Renamed.FloorElevation(j))
                    End If

                    If fanpressure < 0 Then fanpressure = -fanpressure

                    If fanpressure > fandata(fanid, 2) Then
                        'assuming max_pressure is max allowable gage pressure for fans
                        Minc = -fandata(fanid, 1) * (((fanpressure - fandata(fanid, 2)) / fandata(fanid, 2)) ^ (1 / 6))
                    Else
                        Minc = fandata(fanid, 1) * (((fandata(fanid, 2) - fanpressure) / fandata(fanid, 2)) ^ (1 / 6))
                    End If
                Else
                    Minc = fandata(fanid, 1)
                End If
                kgs = Minc * 101.325 / 0.2871 / GLOBAL_Renamed.ExteriorTemp
                fromExterior = True
            End If

            If fromExterior Then
                ' Ramp and temperature-based layer split are the same as in mech_vent.
                If X - fandata(fanid, 3) < 30 Then kgs = (X - fandata(fanid, 3)) / 30 * kgs

                'see how much flow from the exterior goes to each layer
                If Y(j, 2) > Y(j, 3) Then
                    If GLOBAL_Renamed.ExteriorTemp >= Y(j, 2) Then
                        f_u_e = 1
                    ElseIf GLOBAL_Renamed.ExteriorTemp <= Y(j, 3) Then
                        f_u_e = 0
                    Else 'partial flow into both layers
                        f_u_e = (GLOBAL_Renamed.ExteriorTemp - Y(j, 3)) / (Y(j, 2) - Y(j, 3))
                    End If
                Else
                    If GLOBAL_Renamed.ExteriorTemp > Y(j, 2) Then
                        f_u_e = 1
                    ElseIf GLOBAL_Renamed.ExteriorTemp < Y(j, 2) Then
                        f_u_e = 0
                    ElseIf fandata(fanid, 6) > layerz Then
                        f_u_e = 1
                    ElseIf fandata(fanid, 6) < layerz Then
                        f_u_e = 0
                    Else
                        f_u_e = 0.5
                    End If
                End If

                ' Only O2, CO2 and H2O are added from the exterior, into slots 3, 5 and 7; the
                ' other slots receive nothing from supplied air here.
                species_to_upper(3) = species_to_upper(3) + f_u_e * kgs * O2MassFraction(j, 1, 2)

                species_to_upper(5) = species_to_upper(5) + f_u_e * kgs * CO2MassFraction(j, 1, 2)

                species_to_upper(7) = species_to_upper(7) + f_u_e * kgs * H2OMassFraction(j, 1, 2)
                Enthalpy_U = Enthalpy_U + f_u_e * kgs * GLOBAL_Renamed.SpecificHeat_air * GLOBAL_Renamed.ExteriorTemp

                species_to_lower(3) = species_to_lower(3) + (1 - f_u_e) * kgs * O2MassFraction(j, 1, 2)
                species_to_lower(5) = species_to_lower(5) + (1 - f_u_e) * kgs * CO2MassFraction(j, 1, 2)

                species_to_lower(7) = species_to_lower(7) + (1 - f_u_e) * kgs * H2OMassFraction(j, 1, 2)
                Enthalpy_L = Enthalpy_L + (1 - f_u_e) * kgs * GLOBAL_Renamed.SpecificHeat_air * GLOBAL_Renamed.ExteriorTemp

                ' kgs is negated after the species terms so the closing totals record inflow as
                ' negative, opposite to extraction.
                kgs = -kgs
            End If

        Else
            ' An inactive fan, or one before its start time, contributes zero; f_u_e is still its
            ' default 0, so both totals gain 0.
            kgs = 0
        End If

        ' Extraction adds positive shares and supply adds negative ones. For example, supply kgs 1
        ' with f_u_e 0.25 adds -0.25 to upperfans and -0.75 to lowerfans.
        upperfans = upperfans + f_u_e * kgs
        lowerfans = lowerfans + (1 - f_u_e) * kgs
    End Sub
End Module
