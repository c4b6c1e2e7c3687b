' Sets up storage for a fire simulation's time-step results, derives vent soffit heights, and sums
' the soot mass generation rate over all fuel objects. Size_Arrays must run once the room,
' time-step, sprinkler and smoke-detector counts are known and before any result is stored,
' because ReDim without Preserve discards earlier contents. Soffit_Height fills soffitheight from
' the vent sill and height tables. The two soot functions share one scheme: each object's mass
' loss rate from a MassLoss routine times a soot yield chosen from sootmode, Flashover and the
' lining inputs, summed over every object.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Object
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports CenterSpace.NMath.Stats
Partial Module MAIN

    ''' <summary>
    ''' Each ReDim gives upper bounds on zero-based indices, so a dimension declared as n holds n +
    ''' 1 entries. Calling this again mid-run clears every result array it touches.
    ''' </summary>
    Sub Size_Arrays()

        'Sizes arrays for results.  Number of arrays size depends on inputs. Most are sized to number of rooms.
        Dim stepCount1 As Integer = NumberTimeSteps + 1
        ReDim tim(stepCount1, 1)
        ' NumberRooms + 1 adds a room index beyond the last room, the same index Soffit_Height
        ' reaches in its second loop; the last dimension 2 allows indices 0 to 2.
        ReDim HeatRelease(NumberRooms + 1, stepCount1, 2)
        ReDim FuelMassLossRate(stepCount1, NumberRooms)
        ReDim WoodBurningRate(stepCount1)
        ReDim FuelBurningRate(5, NumberRooms, stepCount1)
        ReDim SootMassGen(stepCount1)
        ReDim FuelHoC(stepCount1)
        ' CJetTemp indexes sprinklers from 0 to NumSprinklers - 1; with no sprinklers the bound is
        ' set to 0 so a single slot still exists.
        If NumSprinklers > 0 Then
            ReDim CJetTemp(stepCount1, 2, NumSprinklers - 1)
        Else
            ReDim CJetTemp(stepCount1, 2, 0)
        End If
        ReDim TotalFuel(stepCount1)
        ReDim TotalFuelwithoutCLT(stepCount1)
        ReDim massplumeflow(stepCount1, NumberRooms)
        ReDim qloss(stepCount1)
        ReDim layerheight(NumberRooms, stepCount1)
        ReDim UpperVolume(NumberRooms, stepCount1)
        ReDim uppertemp(NumberRooms, stepCount1)
        ReDim lowertemp(NumberRooms, stepCount1)
        ReDim upperemissivity(NumberRooms, stepCount1)
        ReDim RoomPressure(NumberRooms, stepCount1)
        ReDim energy(NumberRooms, stepCount1)
        ReDim VentMassOut(stepCount1, 4)
        ReDim UFlowToOutside(NumberRooms, stepCount1)
        ReDim FlowGER(NumberRooms, stepCount1)
        ReDim SPR(NumberRooms, stepCount1)
        ReDim FlowToUpper(NumberRooms, stepCount1)
        ReDim FlowToLower(NumberRooms, stepCount1)
        ReDim WallFlowtoUpper(NumberRooms, stepCount1)
        ReDim WallFlowtoLower(NumberRooms, stepCount1)
        ReDim ventflow(stepCount1, NumberRooms + 1, 2)
        ReDim LinkTemp(NumberRooms, stepCount1)
        ' SprinkTemp, unlike CJetTemp, takes NumSprinklers itself as its bound, so indices 0 to
        ' NumSprinklers are all valid.
        ReDim SprinkTemp(NumSprinklers, stepCount1)
        ReDim SmokeConcentration(NumberRooms, stepCount1)
        ' Arrays ending in SD are sized by NumSmokeDetectors rather than by the room count.
        ReDim SmokeConcentrationSD(NumSmokeDetectors, stepCount1)
        ReDim OD_outside(NumberRooms, stepCount1)
        ReDim OD_outsideSD(NumSmokeDetectors, stepCount1)
        ReDim OD_insideSD(NumSmokeDetectors, stepCount1)
        ReDim OD_inside(NumberRooms, stepCount1)
        ReDim ventfire(NumberRooms + 1, stepCount1)
        ReDim TUHC(NumberRooms + 1, stepCount1, 2)
        ReDim CO2MassFraction(NumberRooms + 1, stepCount1, 2)
        ReDim CO2VolumeFraction(NumberRooms + 1, stepCount1, 2)
        ReDim SootMassFraction(NumberRooms + 1, stepCount1, 2)
        ReDim H2OMassFraction(NumberRooms + 1, stepCount1, 2)
        ReDim HCNMassFraction(NumberRooms + 1, stepCount1, 2)
        ReDim COMassFraction(NumberRooms + 1, stepCount1, 2)
        ReDim GlobalER(stepCount1)
        ReDim absorb(NumberRooms, stepCount1, 2)
        ReDim COVolumeFraction(NumberRooms + 1, stepCount1, 2)
        ReDim H2OVolumeFraction(NumberRooms + 1, stepCount1, 2)
        ReDim HCNVolumeFraction(NumberRooms + 1, stepCount1, 2)
        ' These arrays take stepCount1 + 1, one more step slot than most, so code may store at one
        ' step past stepCount1 without going out of range.
        ReDim OD_upper(NumberRooms, stepCount1 + 1)
        ReDim OD_lower(NumberRooms, stepCount1 + 1)
        ReDim Visibility(NumberRooms, stepCount1 + 1)
        ReDim FEDSum(NumberRooms, stepCount1 + 1)
        ReDim FEDRadSum(NumberRooms, stepCount1 + 1)
        ReDim SurfaceRad(NumberRooms, stepCount1 + 1)
        ReDim Target(NumberRooms, stepCount1)
        ReDim O2MassFraction(NumberRooms + 1, stepCount1, 2)
        ReDim O2VolumeFraction(NumberRooms + 1, stepCount1, 2)
        ReDim IgFloorTemp(NumberRooms, stepCount1)
        ReDim IgWallTemp(NumberRooms, stepCount1)
        ReDim IgCeilingTemp(NumberRooms, stepCount1)
        ' These ignition arrays hold one value per room, with no time dimension.
        ReDim CeilingIgniteObject(NumberRooms)
        ReDim WallIgniteObject(NumberRooms)
        ReDim WallIgniteFlag(NumberRooms)
        ReDim FloorIgniteFlag(NumberRooms)
        ReDim CeilingIgniteFlag(NumberRooms)
        ReDim FloorIgniteTime(NumberRooms)
        ReDim CeilingIgniteTime(NumberRooms)
        ReDim CeilingIgniteStep(NumberRooms)
        ReDim FloorIgniteStep(NumberRooms)
        ReDim WallIgniteTime(NumberRooms)
        ReDim WallIgniteStep(NumberRooms)
        ReDim Upperwalltemp(NumberRooms, stepCount1)
        ReDim UnexposedUpperwalltemp(NumberRooms, stepCount1)
        ReDim UnexposedLowerwalltemp(NumberRooms, stepCount1)
        ReDim UnexposedCeilingtemp(NumberRooms, stepCount1)
        ReDim UnexposedFloortemp(NumberRooms, stepCount1)
        ReDim Upperwalltempi(NumberRooms, stepCount1)
        ReDim Lowerwalltempi(NumberRooms, stepCount1)
        ReDim Ceilingtempi(NumberRooms, stepCount1)
        ReDim Floortempi(NumberRooms, stepCount1)
        ReDim LowerWallTemp(NumberRooms, stepCount1)
        ReDim CeilingTemp(NumberRooms, stepCount1)
        ReDim FloorTemp(NumberRooms, stepCount1)
        ReDim QCeiling(NumberRooms, stepCount1)
        ReDim QUpperWall(NumberRooms, stepCount1)
        ReDim QLowerWall(NumberRooms, stepCount1)
        ReDim QFloor(NumberRooms, stepCount1)
        ' The middle bound of 3 gives four entries, indices 0 to 3, for each room and step.
        ReDim QCeilingAST(NumberRooms, 3, stepCount1)
        ReDim QUpperWallAST(NumberRooms, 3, stepCount1)
        ReDim QLowerWallAST(NumberRooms, 3, stepCount1)
        ReDim QFloorAST(NumberRooms, 3, stepCount1)
        ReDim TotalLosses(NumberRooms, stepCount1)
        ' NHL has indices 0 to 6 in its first dimension; NHLte, below, has indices 0 to 4 and no
        ' room dimension.
        ReDim NHL(6, NumberRooms, stepCount1)
        ReDim NHLte(4, stepCount1)
        ReDim Y_pyrolysis(NumberRooms, stepCount1 + 1)
        ReDim Yf_pyrolysis(NumberRooms, stepCount1 + 1)
        ReDim Y_burnout(NumberRooms, stepCount1 + 1)
        ReDim Yf_burnout(NumberRooms, stepCount1 + 1)
        ReDim X_pyrolysis(NumberRooms, stepCount1 + 1)
        ReDim Xf_pyrolysis(NumberRooms, stepCount1 + 1)
        ReDim Z_pyrolysis(NumberRooms, stepCount1 + 1)
        ' FlameVelocity and FloorVelocity use the stepCount1 + 1 bound, while pyrolarea and
        ' delta_area use stepCount1.
        ReDim FlameVelocity(NumberRooms, 3, stepCount1 + 1)
        ReDim FloorVelocity(NumberRooms, 3, stepCount1 + 1)
        ReDim pyrolarea(NumberRooms, 3, stepCount1)
        ReDim delta_area(NumberRooms, 3, stepCount1)

    End Sub

    ''' <summary>
    ''' Visits every room k, every second index j from 1 to NumberRooms + 1, and each vent L up to
    ''' NumberVents(k, j). Index 0 in each dimension is never written, and soffitheight must already
    ''' be large enough for these bounds.
    ''' </summary>
    Sub Soffit_Height()
        Dim j As Short
        Dim k As Short
        Dim L As Short
        For k = 1 To NumberRooms
            For j = 1 To NumberRooms + 1
                ' A count of zero or less skips the vent loop for that pair.
                If NumberVents(k, j) > 0 Then
                    For L = 1 To NumberVents(k, j)
                        ' The soffit is the top of the opening: a sill at 0.5 with a vent height
                        ' of 2.0 gives 2.5.
                        soffitheight(k, j, L) = VentSillHeight(k, j, L) + VentHeight(k, j, L)
                    Next L
                End If
            Next j
        Next k
    End Sub
    ''' <summary>
    ''' Returns the sum over all objects of mass loss rate times soot yield. Each object's rate
    ''' comes from MassLoss_Object at time T.
    ''' </summary>
    Function SootMass_Rate(ByVal T As Double, ByVal step_Renamed As Integer) As Double
        'This computes total rate of soot mass generation (burning rate x soot yield for each fuel object)
        Dim Sumsootmass As Double      'local variable for summing soot mass for all objects in a given room
        Dim sootmass As Double      'mass of soot produced 
        Dim dummy1 As Double
        Dim dummywall As Double
        Dim dummyceilig As Double
        Dim j As Integer
        For j = 1 To GLOBAL_Renamed.NumberObjects
            'Generate soot based on frmoptions settings, but before first object ignites soot yield is zero.
            If frmOptions1.optRCNone.Checked Or j > 1 Then
                ' With sootmode set, the per-object SootYield is replaced by the two stage values
                ' preSoot and postSoot.
                If sootmode Then

                    'added to accure for stage 1/2 burning
                    'October 31, 2013

                    If Flashover = True Then
                        ' After flashover every object uses postSoot.
                        sootmass = MassLoss_Object(j, T, Qburner, dummy1, dummywall, dummyceilig) * postSoot
                    Else
                        ' Before flashover, postSoot is still used when both VentilationLimitFlag
                        ' and VM2 are true; otherwise preSoot applies.
                        If VentilationLimitFlag And VM2 Then
                            sootmass = MassLoss_Object(j, T, Qburner, dummy1, dummywall, dummyceilig) * postSoot
                        Else
                            sootmass = MassLoss_Object(j, T, Qburner, dummy1, dummywall, dummyceilig) * preSoot
                        End If
                    End If

                Else
                    ' Without sootmode each object's own SootYield(j) scales its mass loss rate.
                    sootmass = MassLoss_Object(j, T, Qburner, dummy1, dummywall, dummyceilig) * SootYield(j)
                End If
            Else        '(Bring in frmoptions setting for specified RoomType.  Assume value in room object first.)


                ' The return value is discarded. The lines below use Qburner, dummywall and
                ' dummyceilig as they stand after this call.
                Call MassLoss_Object(j, T, Qburner, dummy1, dummywall, dummyceilig)

                ' Object 1 here gets a burner term plus one term per lining surface whose
                ' effective heat of combustion is positive. Each heat release is turned into a
                ' mass rate by dividing by heat of combustion times 1000. If both wall and ceiling
                ' values are zero or negative, no branch assigns sootmass, so object 1 adds the
                ' initial zero.
                If WallEffectiveHeatofCombustion(fireroom) > 0.0# And CeilingEffectiveHeatofCombustion(fireroom) > 0.0# Then
                    If sootmode Then


                        'added to accure for stage 1/2 burning
                        'October 31, 2013
                        If Flashover = True Then
                            ' A worked case: Qburner = 500 and NewEnergyYield(1) = 20 give 500 /
                            ' 20000 = 0.025; with postSoot = 0.1 the burner term is 0.0025, and
                            ' the wall and ceiling terms follow the same pattern with their own
                            ' yields. Unlike the object branch, only Flashover chooses between
                            ' postSoot and preSoot here.
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * postSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        Else
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * preSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        End If
                    Else
                        sootmass = Qburner / (NewEnergyYield(j) * 1000) * SootYield(j) + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                    End If
                ElseIf CeilingEffectiveHeatofCombustion(fireroom) <= 0.0# And WallEffectiveHeatofCombustion(fireroom) > 0.0# Then
                    If sootmode Then

                        'added to accure for stage 1/2 burning
                        'October 31, 2013
                        If Flashover = True Then
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * postSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom)
                        Else
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * preSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom)
                        End If
                    Else
                        sootmass = Qburner / (NewEnergyYield(j) * 1000) * SootYield(j) + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom)
                    End If
                ElseIf WallEffectiveHeatofCombustion(fireroom) <= 0.0# And CeilingEffectiveHeatofCombustion(fireroom) > 0.0# Then
                    If sootmode Then


                        'added to accure for stage 1/2 burning
                        'October 31, 2013
                        If Flashover = True Then
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * postSoot + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        Else
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * preSoot + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        End If
                    Else
                        sootmass = Qburner / (NewEnergyYield(j) * 1000) * SootYield(j) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                    End If
                End If
            End If
            ' sootmass is not reset between objects, so each object adds the value assigned in its
            ' own branch.
            Sumsootmass = Sumsootmass + sootmass
        Next
        SootMass_Rate = Sumsootmass

    End Function
    ''' <summary>
    ''' Computes the same per-object soot sum as SootMass_Rate but takes the mass loss rate from
    ''' MassLoss_ObjectwithFuelResponse. That routine also receives fire-room oxygen, ambient
    ''' temperature, plume flow and the Target value.
    ''' </summary>
    Function SootMass_Rate_withfuelresponse(ByVal T As Double, ByVal step_Renamed As Integer) As Double
        'This computes total rate of soot mass generation (burning rate x soot yield for each fuel object)
        Dim Sumsootmass As Double      'local variable for summing soot mass for all objects in a given room
        Dim sootmass As Double      'mass of soot produced 
        Dim dummy1 As Double
        Dim dummywall As Double
        Dim dummyceilig As Double
        Dim j As Integer
        Dim ox As Double
        Dim E As Double
        Dim plumeflow As Double
        Dim ambT As Double
        ' All four inputs are read once, before the object loop, at the module-level stepcount.
        ' Oxygen comes from layer index 2, and the lower-layer temperature is used as ambient.
        ox = O2MassFraction(fireroom, stepcount, 2)
        E = Target(fireroom, stepcount)
        plumeflow = massplumeflow(stepcount, fireroom)
        ambT = lowertemp(fireroom, stepcount)
        For j = 1 To GLOBAL_Renamed.NumberObjects
            'Generate soot based on frmoptions settings, but before first object ignites soot yield is zero.
            If frmOptions1.optRCNone.Checked Or j > 1 Then
                If sootmode Then

                    'added to accure for stage 1/2 burning
                    'October 31, 2013

                    If Flashover = True Then
                        ' The three trailing arguments are passed as zero for every object.
                        sootmass = MassLoss_ObjectwithFuelResponse(j, T, Qburner, ox, ambT, plumeflow, E, 0, 0, 0) * postSoot
                    Else
                        If VentilationLimitFlag And VM2 Then
                            sootmass = MassLoss_ObjectwithFuelResponse(j, T, Qburner, ox, ambT, plumeflow, E, 0, 0, 0) * postSoot
                        Else
                            sootmass = MassLoss_ObjectwithFuelResponse(j, T, Qburner, ox, ambT, plumeflow, E, 0, 0, 0) * preSoot
                        End If
                    End If

                Else
                    sootmass = MassLoss_ObjectwithFuelResponse(j, T, Qburner, ox, ambT, plumeflow, E, 0, 0, 0) * SootYield(j)
                    ' Only in the non-sootmode path, WoodBurningRate at stepcount times the
                    ' object's own yield is added on top of that object's term. With several
                    ' objects, the wood term is counted once for each of them.
                    sootmass = sootmass + WoodBurningRate(stepcount) * SootYield(j)
                End If
            Else        '(Bring in frmoptions setting for specified RoomType.  Assume value in room object first.)


                ' As in SootMass_Rate, only object 1 with optRCNone unchecked reaches this call,
                ' and its return value is not used.
                Call MassLoss_ObjectwithFuelResponse(j, T, Qburner, ox, ambT, plumeflow, E, 0, 0, 0)

                ' The lining formulas match SootMass_Rate: burner term plus wall and ceiling terms
                ' for each surface with a positive effective heat of combustion. If neither value
                ' is positive, object 1 contributes zero.
                If WallEffectiveHeatofCombustion(fireroom) > 0.0# And CeilingEffectiveHeatofCombustion(fireroom) > 0.0# Then
                    If sootmode Then


                        'added to accure for stage 1/2 burning
                        'October 31, 2013
                        If Flashover = True Then
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * postSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        Else
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * preSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        End If
                    Else
                        sootmass = Qburner / (NewEnergyYield(j) * 1000) * SootYield(j) + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                    End If
                ElseIf CeilingEffectiveHeatofCombustion(fireroom) <= 0.0# And WallEffectiveHeatofCombustion(fireroom) > 0.0# Then
                    If sootmode Then

                        'added to accure for stage 1/2 burning
                        'October 31, 2013
                        If Flashover = True Then
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * postSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom)
                        Else
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * preSoot + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom)
                        End If
                    Else
                        sootmass = Qburner / (NewEnergyYield(j) * 1000) * SootYield(j) + dummywall / (WallEffectiveHeatofCombustion(fireroom) * 1000) * WallSootYield(fireroom)
                    End If
                ElseIf WallEffectiveHeatofCombustion(fireroom) <= 0.0# And CeilingEffectiveHeatofCombustion(fireroom) > 0.0# Then
                    If sootmode Then


                        'added to accure for stage 1/2 burning
                        'October 31, 2013
                        If Flashover = True Then
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * postSoot + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        Else
                            sootmass = Qburner / (NewEnergyYield(j) * 1000) * preSoot + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                        End If
                    Else
                        sootmass = Qburner / (NewEnergyYield(j) * 1000) * SootYield(j) + dummyceilig / (CeilingEffectiveHeatofCombustion(fireroom) * 1000) * CeilingSootYield(fireroom)
                    End If
                End If
            End If
            ' Each object adds the sootmass set in its own branch.
            Sumsootmass = Sumsootmass + sootmass
        Next
        ' The result is the summed rate over all objects at time T.
        SootMass_Rate_withfuelresponse = Sumsootmass

    End Function
End Module
