' Works out per-step mass, energy and species transfers between the upper and lower layers of the
' two rooms joined by one vent. Index 1 or 2 picks the room (TU, TL, ylay, conu, conl and the
' r1/r2, e1/e2 and prod1/prod2 accumulators). The mixing routines move a rate ye from a room's
' upper layer into its lower layer. The entrainment routines move a rate dms from a lower layer
' into an upper layer, and may also add vent-fire heat. Each transfer changes r by the mass, e by
' 1000 * cp * mass * T of the source layer, and each product slot 3 to NProd + 2 by the source
' concentration (slot - 2) times the mass. The same amount is taken from one layer as is given to
' the other. The entrainment loops re-run until their dms agrees with the ventfire value returned
' by MAIN.O2_limit_cfast.
Imports System.Math
Partial Module STIFFsolv

    ''' <summary>
    ''' Moves part of a room's lower-layer rate back out of its upper layer as door mixing, for
    ''' whichever room case the UFLW2 signs select. At most one of the two cases runs per call. The
    ''' mass, energy and product accumulators are changed in place.
    ''' </summary>
    Public Sub door_mixing_flow(ByVal NProd As Integer, ByVal nelev As Integer, ByVal m As Integer, ByVal i As Integer, ByVal j As Integer, ByRef conu(,) As Double,
ByRef prod2U() As Double, ByRef prod2L() As Double, ByRef prod1U() As Double, ByRef prod1L() As Double, ByRef TU() As Double, ByRef TL() As Double, ByRef cpu() As Double, ByRef cpl() As Double,
ByRef e1u As Double, ByRef e1l As Double, ByRef e2u As Double, ByRef e2l As Double, ByRef r1u As Double, ByRef r1l As Double, ByRef r2l As Double, ByRef r2u As Double, ByRef ylay() As Double,
ByRef UFLW2(,,) As Double, ByRef dp1m2() As Double, ByRef yelev() As Double)

    'Uflow shoot into the lower layer

        Dim Term2 As Double, dz As Double
        Dim ze As Integer, l As Integer
        Dim Mredir As Double(,), ye() As Double
' ReDim leaves both entries at 0. ye(1) holds the room-1 amount and ye(2) holds the room-2 amount.
ReDim ye(2)
        ' The room-1 case needs UFLW2(1, 1, 1) positive and UFLW2(1, 1, 2) negative. If that
        ' fails, the room-2 case is tried, and only for j up to NumberRooms.
        If UFLW2(1, 1, 1) > 0 And UFLW2(1, 1, 2) < 0 Then
            ' Takes the first elevation where dp1m2 is within 1e-6 of zero. If no elevation
            ' matches, dz keeps its initial 0.
            For l = 1 To nelev
            If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                dz = yelev(l)
                Exit For
            End If
            Next
            ' Mixing happens only when that elevation lies between the room-1 interface ylay(1)
            ' and the room-2 interface ylay(2). The j test then chooses the geometry factor: a
            ' quarter power of WallLength2 / VentWidth, or the square root of 2 when j is
            ' NumberRooms + 1.
            If dz <= ylay(2) And dz >= ylay(1) Then
                'bottom vent    
                If j <> NumberRooms + 1 Then
                    'Use Heskestad's plume entrainment (corner doorway)
                    ye(1) = 0.5 * TL(2) / TU(1) * (1 - ylay(1) / (dz)) * (WallLength2(i, j, m) / VentWidth(i, j, m)) ^ (1 / 4) * r1l
                Else
                    'Use Heskestad's plume entrainment (1/2 length from center)
                    ye(1) = 0.5 * TL(2) / TU(1) * (1 - ylay(1) / (dz)) * (2 ^ 0.5) * r1l
                End If
                ' ye(1) is computed from r1l as it was on entry, before the update below. Example:
                ' TL(2)/TU(1) = 0.75, ylay(1) = 0.5, dz = 1 and a width ratio of 16 give 0.5 *
                ' 0.75 * 0.5 * 2 = 0.375 times r1l.
                r1u = r1u - ye(1)
                r1l = r1l + ye(1)
                ' The energy uses the upper layer's cpu(1) and TU(1), because the moved gas leaves
                ' that layer. The same amount is removed and added, so the room's total energy
                ' rate is unchanged.
                e1u = e1u - 1000 * cpu(1) * ye(1) * TU(1)
                e1l = e1l + 1000 * cpu(1) * ye(1) * TU(1)
                ' Product slots start at 3, and conu is indexed two lower. So slot 3 uses conu(1,
                ' room).
                For ze = 3 To NProd + 2
                    prod1U(ze) = prod1U(ze) - conu(ze - 2, 1) * ye(1)
                    prod1L(ze) = prod1L(ze) + conu(ze - 2, 1) * ye(1)
                Next ze
            End If
        ElseIf UFLW2(2, 1, 1) > 0 And UFLW2(2, 1, 2) < 0 And j <= NumberRooms Then
            ' Same neutral-plane search for the room-2 case.
            For l = 1 To nelev
            If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                dz = yelev(l)
                Exit For
            End If
            Next
            ' The bounds are reversed: dz must lie between ylay(2) and ylay(1).
            If dz <= ylay(1) And dz >= ylay(2) Then
                'bottom vent 
                'Use Heskestad's plume entrainment (corner doorway)
                ye(2) = 0.5 * TL(1) / TU(2) * (1 - ylay(2) / (dz)) * (WallLength1(i, j, m) / VentWidth(i, j, m)) ^ (1 / 4) * r2l
                ' This mirrors the room-1 transfer. It uses WallLength1, r2l as it was on entry,
                ' and the room-2 upper-layer properties.
                r2u = r2u - ye(2)
                r2l = r2l + ye(2)
                e2u = e2u - 1000 * cpu(2) * ye(2) * TU(2)
                e2l = e2l + 1000 * cpu(2) * ye(2) * TU(2)
                For ze = 3 To NProd + 2
                    prod2U(ze) = prod2U(ze) - conu(ze - 2, 2) * ye(2)
                    prod2L(ze) = prod2L(ze) + conu(ze - 2, 2) * ye(2)
                Next ze
            End If
        End If
    End Sub

#Region "Mixing_Flow"

    ''' <summary>
    ''' Mixes upper-layer gas into the lower layer near the vent. The amount is a multiple of the
    ''' vent flow UFLW2(room, 1, 1), not of the lower-layer rate. When FuelResponseEffects is set
    ''' and neither flow-sign case applies, a fixed-ratio room-1 transfer is used instead.
    ''' </summary>
    Public Sub near_vent_mixing(ByVal NProd As Integer, ByVal nelev As Integer, ByVal m As Integer, ByVal i As Integer, ByVal j As Integer, ByRef conu(,) As Double,
ByRef prod2U() As Double, ByRef prod2L() As Double, ByRef prod1U() As Double, ByRef prod1L() As Double, ByRef TU() As Double, ByRef TL() As Double, ByRef cpu() As Double, ByRef cpl() As Double,
ByRef e1u As Double, ByRef e1l As Double, ByRef e2u As Double, ByRef e2l As Double, ByRef r1u As Double, ByRef r1l As Double, ByRef r2l As Double, ByRef r2u As Double, ByRef ylay() As Double,
ByRef UFLW2(,,) As Double, ByRef dp1m2() As Double, ByRef yelev() As Double)

        'Uflow shoot into the lower layer

        Dim Term2 As Double, dz As Double
        Dim ze As Integer, l As Integer
        Dim ye() As Double
ReDim ye(2)
        Dim sill As Double = VentSillHeight(i, j, m)
        Dim vheight As Double = VentHeight(i, j, m)
        Dim phip As Double = 0
        Dim y0 As Double = 0

        ' Both flow-sign cases are tested first. So the FuelResponseEffects branch is reached only
        ' when neither room case applies.
        If UFLW2(1, 1, 1) > 0 And UFLW2(1, 1, 2) < 0 Then
            For l = 1 To nelev
                If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                    dz = yelev(l)
                    Exit For
                End If
            Next
            ' Term2 grows with the temperature ratio and with how far dz sits above the interface.
            ' The factor (dz - sill) / vheight places dz within the vent opening.
            If dz <= ylay(2) And dz >= ylay(1) Then

                'bottom vent    
                Term2 = (TL(2) / TU(1)) * (1 + ((dz - sill) / vheight)) * (dz - ylay(1)) / (dz - sill)
                ' Linear in Term2 below 1.1, fixed at 1.28 times the flow above. For example,
                ' TL/TU 0.5, dz - sill 1, vheight 2 and dz - ylay(1) 0.5 give Term2 0.375 and
                ' ye(1) about 0.43 times UFLW2(1, 1, 1). At Term2 = 1.1 the linear form gives
                ' 1.254 against 1.28.
                If Term2 < 1.1 Then
                    ye(1) = 1.14 * Term2 * (UFLW2(1, 1, 1))
                Else
                    ' This is the ceiling of the relation: the mixed amount never exceeds 1.28
                    ' times the vent flow.
                    ye(1) = 1.28 * (UFLW2(1, 1, 1))
                End If
                r1u = r1u - ye(1)
                r1l = r1l + ye(1)
                e1u = e1u - 1000 * cpu(1) * ye(1) * TU(1)
                e1l = e1l + 1000 * cpu(1) * ye(1) * TU(1)
                For ze = 3 To NProd + 2
                    prod1U(ze) = prod1U(ze) - conu(ze - 2, 1) * ye(1)
                    prod1L(ze) = prod1L(ze) + conu(ze - 2, 1) * ye(1)
                Next ze
            End If
            'lower vents
        ElseIf UFLW2(2, 1, 1) > 0 And UFLW2(2, 1, 2) < 0 And j <= NumberRooms Then
            For l = 1 To nelev
                If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                    dz = yelev(l)
                    Exit For
                End If
            Next
            If dz <= ylay(1) And dz >= ylay(2) Then

                'bottom vent 
                Term2 = (TL(1) / TU(2)) * (1 + ((dz - sill) / vheight)) * (dz - ylay(2)) / (dz - sill)
                ' Same piecewise relation for room 2. It uses TL(1)/TU(2), the depth below
                ' ylay(2), and UFLW2(2, 1, 1).
                If Term2 < 1.1 Then
                    ye(2) = 1.14 * Term2 * (UFLW2(2, 1, 1))
                Else
                    ye(2) = 1.28 * (UFLW2(2, 1, 1))
                End If
                r2u = r2u - ye(2)
                r2l = r2l + ye(2)
                e2u = e2u - 1000 * cpu(2) * ye(2) * TU(2)
                e2l = e2l + 1000 * cpu(2) * ye(2) * TU(2)

                For ze = 3 To NProd + 2
                    prod2U(ze) = prod2U(ze) - conu(ze - 2, 2) * ye(2)
                    prod2L(ze) = prod2L(ze) + conu(ze - 2, 2) * ye(2)
                Next ze
            End If
        ElseIf FuelResponseEffects = True Then

            ' With FuelResponseEffects, the mixed amount is a flat 1.28 times the vent flow. That
            ' applies only while ylay(1) is below 99% of the fire room's height and UFLW2(1, 1, 1)
            ' is positive.
            If ylay(1) < 0.99 * RoomHeight(fireroom) And UFLW2(1, 1, 1) > 0 Then
                ye(1) = 1.28 * (UFLW2(1, 1, 1))
            End If
            ' If the test above fails, ye(1) is still 0 from the ReDim. The transfer below then
            ' adds nothing.
            r1u = r1u - ye(1)
            r1l = r1l + ye(1)
            e1u = e1u - 1000 * cpu(1) * ye(1) * TU(1)
            e1l = e1l + 1000 * cpu(1) * ye(1) * TU(1)
            For ze = 3 To NProd + 2
                prod1U(ze) = prod1U(ze) - conu(ze - 2, 1) * ye(1)
                prod1L(ze) = prod1L(ze) + conu(ze - 2, 1) * ye(1)
            Next ze
        End If
    End Sub
#End Region

    ''' <summary>
    ''' This variant of near_vent_mixing drops the negative-UFLW2(., 1, 2) requirement. It gates the
    ''' two room cases on FuelResponseEffects being off. When FuelResponseEffects is on, it runs
    ''' only the room-1 Term2 relation, and still requires dz inside the room-1 layer span.
    ''' </summary>
    Public Sub near_vent_mixing2(ByVal NProd As Integer, ByVal nelev As Integer, ByVal m As Integer, ByVal i As Integer, ByVal j As Integer, ByRef conu(,) As Double,
ByRef prod2U() As Double, ByRef prod2L() As Double, ByRef prod1U() As Double, ByRef prod1L() As Double, ByRef TU() As Double, ByRef TL() As Double, ByRef cpu() As Double, ByRef cpl() As Double,
ByRef e1u As Double, ByRef e1l As Double, ByRef e2u As Double, ByRef e2l As Double, ByRef r1u As Double, ByRef r1l As Double, ByRef r2l As Double, ByRef r2u As Double, ByRef ylay() As Double,
ByRef UFLW2(,,) As Double, ByRef dp1m2() As Double, ByRef yelev() As Double)
#Region "mixed"

        'Uflow shoot into the lower layer

        Dim Term2 As Double, dz As Double
        Dim ze As Integer, l As Integer
        Dim ye() As Double
ReDim ye(2)
        Dim sill As Double = VentSillHeight(i, j, m)
        Dim vheight As Double = VentHeight(i, j, m)
        Dim phip As Double = 0
        Dim y0 As Double = 0

        ' With FuelResponseEffects off, only the sign of UFLW2(1, 1, 1) decides whether room 1 is
        ' handled. Room 2 is considered only when that flow is not positive.
        If UFLW2(1, 1, 1) > 0 And Not FuelResponseEffects Then
            For l = 1 To nelev
                If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                    dz = yelev(l)
                    Exit For
                End If
            Next
            If dz <= ylay(2) And dz >= ylay(1) Then

                'bottom vent    
                Term2 = (TL(2) / TU(1)) * (1 + ((dz - sill) / vheight)) * (dz - ylay(1)) / (dz - sill)
                If Term2 < 1.1 Then
                    ye(1) = 1.14 * Term2 * (UFLW2(1, 1, 1))   'these are the plume entrain equations
                Else
                    ye(1) = 1.28 * (UFLW2(1, 1, 1))
                End If
                r1u = r1u - ye(1)
                r1l = r1l + ye(1)
                e1u = e1u - 1000 * cpu(1) * ye(1) * TU(1)
                e1l = e1l + 1000 * cpu(1) * ye(1) * TU(1)

                For ze = 3 To NProd + 2
                    prod1U(ze) = prod1U(ze) - conu(ze - 2, 1) * ye(1)
                    prod1L(ze) = prod1L(ze) + conu(ze - 2, 1) * ye(1)
                Next ze
            End If
            'lower vents
        ElseIf UFLW2(2, 1, 1) > 0 And Not FuelResponseEffects And j <= NumberRooms Then
            ' Neutral-plane search for the room-2 case. If nothing matches, dz stays 0, and the
            ' range test below then decides.
            For l = 1 To nelev
                If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                    dz = yelev(l)
                    Exit For
                End If
            Next
            If dz <= ylay(1) And dz >= ylay(2) Then

                'bottom vent 
                Term2 = (TL(1) / TU(2)) * (1 + ((dz - sill) / vheight)) * (dz - ylay(2)) / (dz - sill)
                If Term2 < 1.1 Then
                    ye(2) = 1.14 * Term2 * (UFLW2(2, 1, 1))
                Else
                    ye(2) = 1.28 * (UFLW2(2, 1, 1))
                End If
                r2u = r2u - ye(2)
                r2l = r2l + ye(2)
                e2u = e2u - 1000 * cpu(2) * ye(2) * TU(2)
                e2l = e2l + 1000 * cpu(2) * ye(2) * TU(2)

                For ze = 3 To NProd + 2
                    prod2U(ze) = prod2U(ze) - conu(ze - 2, 2) * ye(2)
                    prod2L(ze) = prod2L(ze) + conu(ze - 2, 2) * ye(2)
                Next ze
            End If
        ElseIf FuelResponseEffects = True Then
            ' This branch applies the room-1 relation without testing the sign of UFLW2(1, 1, 1).
            ' So ye(1) carries that flow's sign.
            For l = 1 To nelev
                If dp1m2(l) < 0.000001 And dp1m2(l) > -0.000001 Then
                    dz = yelev(l)
                    Exit For
                End If
            Next
            If dz <= ylay(2) And dz >= ylay(1) Then

                'bottom vent    
                Term2 = (TL(2) / TU(1)) * (1 + ((dz - sill) / vheight)) * (dz - ylay(1)) / (dz - sill)
                If Term2 < 1.1 Then
                    ye(1) = 1.14 * Term2 * (UFLW2(1, 1, 1))
                Else
                    ye(1) = 1.28 * (UFLW2(1, 1, 1))
                End If
                r1u = r1u - ye(1)
                r1l = r1l + ye(1)
                e1u = e1u - 1000 * cpu(1) * ye(1) * TU(1)
                e1l = e1l + 1000 * cpu(1) * ye(1) * TU(1)
                For ze = 3 To NProd + 2
                    prod1U(ze) = prod1U(ze) - conu(ze - 2, 1) * ye(1)
                    prod1L(ze) = prod1L(ze) + conu(ze - 2, 1) * ye(1)
                Next ze
            End If
        End If
#End Region
    End Sub

#Region "Door_Entrain"

    ''' <summary>
    ''' Computes how much room-2 lower-layer gas is drawn into the upper layer at the vent. The
    ''' driver is the flow Ms plus the vent-fire heat ventfire. The result is iterated against
    ''' MAIN.O2_limit_cfast when ventfire is positive. The final dms is stored in vententrain(sroom,
    ''' room, vent) and moved between the room-2 layers.
    ''' </summary>
    Public Sub standard_entrain(ByVal minwidth As Single, ByVal Ms As Double, ByVal dteps As Double, ByRef Mass_Upper() As Double, ByRef vententrain(,,) As Double, ByVal vent As Integer, ByVal sroom As Integer,
ByVal NProd As Short, ByRef prod1L() As Double, ByRef prod2L() As Double, ByRef prod2U() As Double, ByRef prod1U() As Double, ByRef conu(,) As Double, ByRef conl(,) As Double, ByVal TU() As Double,
ByVal TL() As Double, ByVal cpu() As Double, ByVal cpl() As Double, ByVal room As Short, ByRef e1l As Double, ByRef e1u As Double, ByRef e2l As Double, ByRef e2u As Double,
ByRef r2u As Double, ByRef r2l As Double, ByRef r1u As Double, ByRef r1l As Double, ByVal ylay() As Double, ByRef UFLW2(,,) As Double, ByRef ventfire As Double, ByRef mw_upper() As Double,
ByRef mw_lower() As Double, ByVal weighted_hc As Double, ByVal nelev As Integer)

        Dim MCHNG As Double
        Dim zz1 As Double
        Dim dms As Double
        Dim y2 As Double, tabangle As Single, angle As Double, rad As Single, w As Double, acoef As Double
        Dim zcrit As Double, y3 As Double, z As Double, mdot As Double

        ' y2, y3, w, zcrit and dms are declared outside the loop. So a pass with z = 0 reuses
        ' values from the previous pass; on the first pass they are 0.
        Do
            'entrain in the layer at the low pressure neutral plane
            z = (cpu(1) * TU(1) - cpl(2) * TL(2)) * Abs(Ms) + ventfire
            ' z is the enthalpy difference between the source upper layer and the room-2 lower
            ' layer, times |Ms|, plus the fire heat. A negative result is clamped to 0. That
            ' zeroes dms below, because zcrit then stays 0.
            If z < 0 Then z = 0
            If z > 0 Then
                ' These are three candidate offsets from the ratio |Ms| / z. Example: Ms = 1 and z
                ' = 1000 give y3 = 0.0909 ^ 1.76, which is about 0.0147.
                y3 = ((90.9 * Abs(Ms)) / z) ^ 1.76
                y2 = ((38.5 * Abs(Ms)) / z) ^ 1.001
                w = ((8.1 * Abs(Ms)) / z) ^ 0.528
            End If
            ' The first candidate in its own range wins: y3 in (0, 0.08], then y2 in (0.08, 0.2],
            ' then w above 0.2. If none fits, acoef is 0.2.
            If (y3 > 0) And (y3 <= 0.08) Then
                acoef = y3
            ElseIf (y2 > 0.08) And (y2 <= 0.2) Then
                acoef = y2
            ElseIf w > 0.2 Then
                acoef = w
            Else
                acoef = 0.2
            End If
            If (z > 0) Then
                tabangle = 30
                rad = tabangle * (PI / 180)
                ' The length is minwidth divided by tan 30°, about 1.732 * minwidth. The layer
                ' depth ylay(2) - ylay(1) is used unless it exceeds this length.
                Dim x1 As Double = minwidth / Tan(rad)
                If (ylay(2) - ylay(1)) < x1 Then
                    angle = (ylay(2) - ylay(1)) / (z ^ 0.4) + acoef
                Else : angle = x1 / (z ^ 0.4) + acoef
                End If
                zcrit = angle
            End If
            ' Three power laws in zcrit, each scaled by z. They nearly meet at the joins: at 0.08
            ' they give about 0.00263 z and 0.00262 z. Continuing the example, a depth of 1 gives
            ' zcrit = 1 / 1000^0.4 + 0.0147, which is about 0.078. Then dms = 11 * 0.078^0.566,
            ' about 2.6.
            If zcrit >= 0 And zcrit < 0.08 Then dms = z * 0.011 * zcrit ^ 0.566 _
                Else If zcrit >= 0.08 And zcrit < 0.2 Then dms = z * 0.026 * zcrit ^ 0.909 _
                    Else : dms = z * 0.124 * zcrit ^ 1.895

            ' Entrainment runs only while TU(1) exceeds TU(2) by more than dteps. dms is capped at
            ' z divided by the room-2 upper/lower enthalpy gap. Example: z = 1000 and a gap of 100
            ' cap dms at 10.
            If TU(1) > (TU(2) + dteps) Then
                If dms > z / ((cpu(2) * TU(2) - cpl(2) * TL(2))) Then dms = z / ((cpu(2) * TU(2) - cpl(2) * TL(2)))
            Else
                dms = 0
            End If

            ' ventfire is replaced by the oxygen-limited value for this dms. The loop repeats
            ' until the relative change is at most 0.1%, or ventfire is not positive. The loop has
            ' no pass limit.
            If ventfire > 0 Then
                mdot = MAIN.O2_limit_cfast(room, Mass_Upper(room), ventfire, dms, TU(2), conu(1, 2), conl(1, 2), mw_upper(room), mw_lower(room), zz1)
                If Abs(mdot - ventfire) / ventfire > 0.001 Then
                    ventfire = mdot
                Else : Exit Do
                End If
            Else : Exit Do
            End If
        Loop
        ' Only the converged dms is recorded and applied. Earlier passes change no accumulator.
        vententrain(sroom, room, vent) = dms

        ' The entrained gas carries lower-layer concentrations conl into the upper layer. The
        ' lower-layer energy 1000 * cpl(2) * dms * TL(2) moves with it.
        For zz = 3 To NProd + 2
            prod2U(zz) = prod2U(zz) + conl(zz - 2, 2) * dms
            prod2L(zz) = prod2L(zz) - conl(zz - 2, 2) * dms
        Next zz

        r2u = r2u + dms
        r2l = r2l - dms
        e2u = e2u + 1000 * cpl(2) * dms * TL(2)
        e2l = e2l - 1000 * cpl(2) * dms * TL(2)

    End Sub

    ''' <summary>
    ''' Chooses one of five vent cases from the sign of UFLW2(1, 1, 2), the order of the two
    ''' interfaces, and, in the last case, UFLW2(2, 1, 1) and UFLW2(1, 1, 1). It sets ventfire, the
    ''' vent-fire heat rate, and adds its non-radiant share to an upper layer. In some cases it also
    ''' entrains lower-layer gas as standard_entrain does. For rooms beyond NumberRooms, it only
    ''' updates ventfire from the previous step's GlobalER.
    ''' </summary>
    Public Sub door_entrain2(ByVal dteps As Double, ByRef Mass_Upper() As Double, ByRef vententrain(,,) As Double, ByVal vent As Integer, ByVal sroom As Integer,
                           ByVal NProd As Short, ByRef prod1L() As Double, ByRef prod2L() As Double, ByRef prod2U() As Double, ByRef prod1U() As Double, ByRef conu(,) As Double, ByRef conl(,) As Double, ByRef TU() As Double,
                           ByRef TL() As Double, ByRef cpu() As Double, ByRef cpl() As Double, ByVal room As Short, ByRef e1l As Double, ByRef e1u As Double, ByRef e2l As Double, ByRef e2u As Double,
                           ByRef r2u As Double, ByRef r2l As Double, ByRef r1u As Double, ByRef r1l As Double, ByRef ylay() As Double, ByRef UFLW2(,,) As Double, ByRef ventfire As Double,
                           ByRef mw_upper() As Double, ByRef mw_lower() As Double, ByRef weighted_hc As Double, ByVal nelev As Integer, ByRef dp1m2() As Double, ByRef yelev() As Double)


        'Uflow shoots into the lower room

        Dim zfire As Double
        Dim y2 As Double, acoef As Double, y3 As Double, w As Double, CA As Double, zcrit As Double, l As Integer, ze As Integer, haz As Double
        Dim drop As Double
        Dim MCHNG As Double, fire_enth As Double, lower_layer_enth As Double, ERi As Double
        Dim o2_minus_limit As Double
        Dim ufire As Double
        Dim zz2 As Double
        Dim dms As Double
        Dim z As Double, mdot As Double


        ' This default threshold ERi comes from room 1's upper temperature, room 2's lower
        ' temperature, conu(6, 1) and conl(1, 2). Later branches recompute it with their own
        ' layers. ventfire is taken from the flow only while GlobalER is above ERi.
        fire_enth = TU(1) + TL(2) * ((weighted_hc / 3) * conu(6, 1)) / (1 + ((weighted_hc / 3) * conu(6, 1)))
        lower_layer_enth = 13400 * conl(1, 2) / SpecificHeat_air / (1700 - fire_enth)
        If weighted_hc > 0 Then
            ' When weighted_hc is not positive, ERi keeps its initial 0. Any positive GlobalER
            ' then passes the test.
            ERi = lower_layer_enth / (lower_layer_enth - 3 / weighted_hc - 1)
        End If
        ufire = UFLW2(1, 1, 2)
        ' Rooms numbered up to NumberRooms take the vent cases below. The Else part covers the
        ' rest.
        If (room <= NumberRooms) Then
        'lower room is in question
        If (ufire < 0) And (ylay(1) < ylay(2)) Then

                'O2 limit uses the upper layer because the smoke is moving upward towards the upper layer

                If UFLW2(2, 8, 2) <= 1.0E-05 Then
                    ' A UFLW2(2, 8, 2) flow of 1e-5 or less switches the vent fire off.
                    ventfire = 0
                Else
                    ' ventfire becomes that flow times weighted_hc times 1000 only above the
                    ' threshold. Otherwise it keeps the value it was passed in with, before the
                    ' 0.001 floor is applied.
                    If GlobalER(stepcount) > ERi Then
                        ventfire = UFLW2(2, 8, 2) * weighted_hc * 1000
                    End If
                    If ventfire < 0.001 Then ventfire = 0
                End If


                ' Same fixed-point loop as standard_entrain. Here |UFLW2(2, 1, 2)| is the driving
                ' flow, and WallLength1 gives the width limit.
                Do
                    'entrain in the layer at the low pressure neutral plane
                    z = (cpu(1) * TU(1) - cpl(2) * TL(2)) * Abs(UFLW2(2, 1, 2)) + ventfire
                    If z < 0 Then z = 0
                    If z > 0 Then
                        y3 = ((90.9 * Abs(UFLW2(2, 1, 2))) / z) ^ 1.76
                        y2 = ((38.5 * Abs(UFLW2(2, 1, 2))) / z) ^ 1.001
                        w = ((8.1 * Abs(UFLW2(2, 1, 2))) / z) ^ 0.528
                    End If
                    If (y3 > 0) And (y3 <= 0.08) Then
                        acoef = y3
                    ElseIf (y2 > 0.08) And (y2 <= 0.2) Then
                        acoef = y2
                    ElseIf w > 0.2 Then
                        acoef = w
                    Else : acoef = 0.2
                    End If
                    If z > 0 Then
                        ' haz is WallLength1 / tan 30°, about 1.732 times the wall length. It caps
                        ' the entrainment depth ylay(2) - ylay(1).
                        haz = WallLength1(sroom, room, vent) / Tan((30) * PI / 180)
                        If (ylay(2) - ylay(1)) < haz Then
                            CA = (ylay(2) - ylay(1)) / (z ^ 0.4) + acoef
                        Else : CA = haz / (z ^ 0.4) + acoef
                        End If
                        zcrit = CA
                    End If
                    If zcrit >= 0 And zcrit < 0.08 Then dms = z * 0.011 * zcrit ^ 0.566 _
                        Else If zcrit >= 0.08 And zcrit < 0.2 Then dms = z * 0.026 * zcrit ^ 0.909 _
                            Else : dms = z * 0.124 * zcrit ^ 1.895
                    If TU(1) > (TU(2) + dteps) Then
                        If dms > z / ((cpu(2) * TU(2) - cpl(2) * TL(2))) Then dms = z / ((cpu(2) * TU(2) - cpl(2) * TL(2)))
                    Else : dms = 0
                    End If
                    If ventfire > 0 Then
                        mdot = MAIN.O2_limit_cfast(room, Mass_Upper(room), ventfire, dms, TU(2), conu(1, 2), conl(1, 2), mw_upper(room), mw_lower(room), zz2)
                        If Abs(mdot - ventfire) / ventfire > 0.001 Then
                            ventfire = mdot
                        Else : Exit Do
                        End If
                    Else : Exit Do
                    End If
                Loop
                ' The converged dms is stored under (sroom, room, vent) and moved from room 2's
                ' lower layer to its upper layer.
                vententrain(sroom, room, vent) = dms

                For zz = 3 To NProd + 2
                    prod2U(zz) = prod2U(zz) + conl(zz - 2, 2) * dms
                    prod2L(zz) = prod2L(zz) - conl(zz - 2, 2) * dms
                Next zz

                r2u = r2u + dms
                r2l = r2l - dms
                e2u = e2u + 1000 * cpl(2) * dms * TL(2)
                e2l = e2l - 1000 * cpl(2) * dms * TL(2)

                ' Only the non-radiant share of the vent fire, 1 - NewRadiantLossFraction(1),
                ' enters room 2's upper-layer energy.
                e2u = e2u + (1.0! - NewRadiantLossFraction(1)) * ventfire * 1000
            ElseIf (UFLW2(1, 1, 2) < 0) And (ylay(2) < ylay(1)) Then
                'O2 limit uses the lower layer
                dms = 0.0#

                ' In this case no gas is entrained (dms is 0). ventfire is limited once by
                ' MAIN.O2_limit_cfast, without iteration. ERi is recomputed from TU(2) and conu(1,
                ' 2).
                If (UFLW2(2, 8, 2) <= 0.00001) Then
                    ventfire = 0
                Else


                    fire_enth = TU(1) + TU(2) * ((weighted_hc / 3) * conu(6, 1)) / (1 + ((weighted_hc / 3) * conu(6, 1)))
                    lower_layer_enth = 13400 * conu(1, 2) / SpecificHeat_air / (1700 - fire_enth)
                    If weighted_hc > 0 Then
                        ERi = lower_layer_enth / (lower_layer_enth - 3 / weighted_hc - 1)
                    End If

                    If GlobalER(stepcount) > ERi Then
                        ventfire = UFLW2(2, 8, 2) * weighted_hc * 1000
                    End If
                    If ventfire < 0.001 Then
                        ventfire = 0
                    Else
                        ' The oxygen limit here sees a zero entrainment rate. So the result
                        ' depends only on the layer state passed in.
                        ventfire = MAIN.O2_limit_cfast(room, Mass_Upper(room), ventfire, dms, TU(2), conu(1, 2), conl(1, 2), mw_upper(room), mw_lower(room), zz2)
                    End If

                End If
                e2u = e2u + (1.0! - NewRadiantLossFraction(1)) * ventfire * 1000

            ElseIf (UFLW2(1, 1, 2) > 0) And (ylay(2) > ylay(1)) Then

                dms = 0.0#
                ' This mirrors the case above, seen from room 1. It uses UFLW2(1, 8, 2) and
                ' conu(6, 2) and conu(1, 1), and heats room 1's upper layer. There is no
                ' entrainment.
                If (UFLW2(1, 8, 2) <= 0.00001) Then
                    ventfire = 0
                Else


                    fire_enth = TU(2) + TU(1) * ((weighted_hc / 3) * conu(6, 2)) / (1 + ((weighted_hc / 3) * conu(6, 2)))
                    lower_layer_enth = 13400 * conu(1, 1) / SpecificHeat_air / (1700 - fire_enth)
                    If weighted_hc > 0 Then
                        ERi = lower_layer_enth / (lower_layer_enth - 3 / weighted_hc - 1)
                    End If

                    If GlobalER(stepcount) > ERi Then
                        ventfire = UFLW2(1, 8, 2) * weighted_hc * 1000
                    End If
                    If ventfire < 0.001 Then
                        ventfire = 0
                    Else
                        ventfire = MAIN.O2_limit_cfast(room, Mass_Upper(room), ventfire, dms, TU(1), conu(1, 1), conl(1, 1), mw_upper(room), mw_lower(room), zz2)
                    End If

                End If

                ' The non-radiant vent-fire share goes to room 1's upper layer.
                e1u = e1u + (1.0! - NewRadiantLossFraction(1)) * ventfire * 1000

            ElseIf (UFLW2(1, 1, 2) > 0) And (ylay(1) > ylay(2)) Then
                'O2 limit uses the lower layer
                If (UFLW2(1, 8, 2) <= 0.00001) Then
                    ventfire = 0
                Else

                    ' In this case, room 1's lower layer sets the threshold. Unlike the earlier
                    ' cases, ventfire has no 0.001 floor here. Instead, the loop below only calls
                    ' the oxygen limit while ventfire exceeds 0.001.
                    fire_enth = TU(2) + TL(1) * ((weighted_hc / 3) * conu(6, 2)) / (1 + ((weighted_hc / 3) * conu(6, 2)))
                    lower_layer_enth = 13400 * conl(1, 1) / SpecificHeat_air / (1700 - fire_enth)
                    If weighted_hc > 0 Then
                        ERi = lower_layer_enth / (lower_layer_enth - 3 / weighted_hc - 1)
                    End If

                    If GlobalER(stepcount) > ERi Then
                        ventfire = UFLW2(1, 8, 2) * weighted_hc * 1000
                    End If

                End If

                'entrain in the layer at the low pressure neutral plane
                Do
                    ' z uses SpecificHeat_air for both layers and is not clamped. If z is not
                    ' positive, zcrit keeps its previous value, which is 0 on the first pass, so
                    ' dms comes out 0.
                    z = SpecificHeat_air * (TU(2) - TL(1)) * Abs(UFLW2(1, 1, 2)) + ventfire
                    If z > 0 Then
                        y3 = ((90.9 * Abs(UFLW2(1, 1, 2))) / z) ^ 1.76
                        y2 = ((38.5 * Abs(UFLW2(1, 1, 2))) / z) ^ 1.001
                        w = ((8.1 * Abs(UFLW2(1, 1, 2))) / z) ^ 0.528
                    End If
                    If (y3 > 0) And (y3 <= 0.08) Then
                        acoef = y3
                    ElseIf (y2 > 0.08) And (y2 <= 0.2) Then
                        acoef = y2
                    ElseIf w > 0.2 Then
                        acoef = w
                    Else : acoef = 0.2
                    End If
                    If z > 0 Then
                        haz = WallLength1(sroom, room, vent) / Tan((30) * PI / 180)
                        If (ylay(1) - ylay(2)) < haz Then
                            CA = (ylay(1) - ylay(2)) / (z ^ 0.4) + acoef
                        Else : CA = haz / (z ^ 0.4) + acoef
                        End If
                        zcrit = CA
                    End If
                    If zcrit >= 0 And zcrit < 0.08 Then dms = z * 0.011 * zcrit ^ 0.566 _
                        Else If zcrit >= 0.08 And zcrit < 0.2 Then dms = z * 0.026 * zcrit ^ 0.909 _
                            Else : dms = z * 0.124 * zcrit ^ 1.895
                    ' Entrainment needs TU(2) to exceed TU(1) by more than dteps. The cap divides
                    ' z by room 1's own upper/lower gap SpecificHeat_air * (TU(1) - TL(1)).
                    If TU(2) > (TU(1) + dteps) Then
                        If dms > z / ((SpecificHeat_air * (TU(1) - TL(1)))) Then dms = z / ((SpecificHeat_air * (TU(1) - TL(1))))
                    Else : dms = 0
                    End If

                    If ventfire > 0.001 Then
                        mdot = MAIN.O2_limit_cfast(room, Mass_Upper(room), ventfire, dms, TU(1), conu(1, 1), conl(1, 1), mw_upper(room), mw_lower(room), zz2)
                        If Abs(mdot - ventfire) / ventfire > 0.001 Then
                            ventfire = mdot
                        Else : Exit Do
                        End If
                    Else : Exit Do
                    End If
                Loop
                ' This case records dms under (room, sroom, vent), the reverse order of the other
                ' cases.
                vententrain(room, sroom, vent) = dms

                r1u = r1u + dms
                r1l = r1l - dms
                e1u = e1u + 1000 * cpl(1) * dms * TL(1)
                e1l = e1l - 1000 * cpl(1) * dms * TL(1)

                ' The fire heat is added after the entrained enthalpy, and both go to room 1's
                ' upper layer.
                e1u = e1u + (1.0! - NewRadiantLossFraction(1)) * ventfire * 1000 'return fire to upper layer along with new enthalpy


                For zz = 3 To NProd + 2
                    prod1U(zz) = prod1U(zz) + conl(zz - 2, 1) * dms
                    prod1L(zz) = prod1L(zz) - conl(zz - 2, 1) * dms
                Next zz


            ElseIf UFLW2(2, 1, 2) > 0 And UFLW2(1, 1, 2) = 0 And UFLW2(1, 1, 1) < 0 Then
                ' This two-sided vent case looks for an exact zero of dp1m2, with no tolerance. If
                ' none is found, zfire stays 0. The entrainment depth is then ylay(2) - zfire.
                For l = 1 To nelev
                    If dp1m2(l) = 0 Then
                        zfire = yelev(l)
                        Exit For
                    End If
                Next
                ' Only lower-layer enthalpies drive z here, with no fire term. The result is
                ' computed once, without the oxygen iteration.
                z = (cpl(1) * TL(1) - cpl(2) * TL(2)) * Abs(UFLW2(2, 1, 2))   '2 sided vent
                    ' Rounding to 5 decimals sends any gap below 0.000005 to exactly 0. The z > 0
                    ' guards then leave dms at 0.
                    z = Round(z, 5)
                    If z < 0 Then z = 0
                    If z > 0 Then
                        y3 = ((90.9 * Abs(UFLW2(2, 1, 2))) / z) ^ 1.76
                        y2 = ((38.5 * Abs(UFLW2(2, 1, 2))) / z) ^ 1.001
                        w = ((8.1 * Abs(UFLW2(2, 1, 2))) / z) ^ 0.528
                    End If
                    If (y3 > 0) And (y3 <= 0.08) Then
                        acoef = y3
                    ElseIf (y2 > 0.08) And (y2 <= 0.2) Then
                        acoef = y2
                    ElseIf w > 0.2 Then
                        acoef = w
                    Else : acoef = 0.2
                    End If
                    If z > 0 Then
                        haz = WallLength1(sroom, room, vent) / Tan((30) * PI / 180)
                        If (ylay(2) - zfire) < haz Then
                            CA = (ylay(2) - zfire) / (z ^ 0.4) + acoef
                        Else : CA = haz / (z ^ 0.4) + acoef
                        End If
                        zcrit = CA
                        ' Clamping zcrit at 0 keeps a negative depth (zfire above ylay(2)) out of
                        ' the fractional powers below.
                        If zcrit < 0 Then zcrit = 0
                    End If
                    If zcrit >= 0 And zcrit < 0.08 Then dms = z * 0.011 * zcrit ^ 0.566 _
                Else If zcrit >= 0.08 And zcrit < 0.2 Then dms = z * 0.026 * zcrit ^ 0.909 _
                Else : dms = z * 0.124 * zcrit ^ 1.895
                    If TU(1) > (TU(2) + dteps) Then
                        If dms > z / ((cpu(2) * TU(2) - cpl(2) * TL(2))) Then dms = z / ((cpu(2) * TU(2) - cpl(2) * TL(2)))
                    Else : dms = 0
                    End If

                    vententrain(sroom, room, vent) = dms

                    For zz = 3 To NProd + 2
                        prod2U(zz) = prod2U(zz) + conl(zz - 2, 2) * dms
                        prod2L(zz) = prod2L(zz) - conl(zz - 2, 2) * dms
                    Next zz

                    r2u = r2u + dms
                    r2l = r2l - dms
                    e2u = e2u + 1000 * cpl(2) * dms * TL(2)
                    e2l = e2l - 1000 * cpl(2) * dms * TL(2)

                    ' ventfire is used as it was passed in, since this case does not change it.
                    e2u = e2u + (1.0! - NewRadiantLossFraction(1)) * ventfire * 1000
            End If
        Else
            ' For rooms beyond NumberRooms, only ventfire is updated, and only after the first
            ' step. The threshold compares against the previous step's GlobalER, so stepcount - 1
            ' must be a valid index.
            If stepcount > 1 Then

                fire_enth = TU(1) + TL(2) * ((weighted_hc / 3) * conu(6, 1)) / (1 + ((weighted_hc / 3) * conu(6, 1)))

                lower_layer_enth = 13400 * conl(1, 2) / SpecificHeat_air / (1700 - fire_enth)


                If weighted_hc > 0 Then
                    ERi = lower_layer_enth / (lower_layer_enth - 3 / weighted_hc - 1)
                End If


                ' If the threshold is not exceeded, ventfire keeps its incoming value. The 0.001
                ' floor applies only when the threshold is exceeded.
                If GlobalER(stepcount - 1) > ERi Then
                    ventfire = UFLW2(2, 8, 2) * weighted_hc * 1000
                    If ventfire < 0.001 Then
                        ventfire = 0
                    End If
                End If
            End If

        End If

    End Sub

#End Region


End Module
