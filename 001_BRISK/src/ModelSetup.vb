Option Strict Off
Option Explicit On

Imports System.IO

Partial Module MAIN

    ''' <summary>
    ''' Node data of the implicit conduction scheme, indexed (room, surface, node) with surface 1
    ''' ceiling, 2 upper wall, 3 lower wall and 4 floor (the Surface_Emissivity order). Node 1 is
    ''' the exposed face. Filled by Implicit_thermal_props.
    ''' </summary>
    Public NodeCount(,) As Integer
    Public NodeSpacing(,,) As Double     ' distance from node to node + 1 (m)
    Public NodeConductivity(,,) As Double ' conductivity between node and node + 1 (kW/m K)
    Public NodeHeatCapacity(,,) As Double ' rho c times the slab that node stands for (kJ/m2 K)

    ''' <summary>
    ''' Number of time steps of a run: SimTime / Timestep, whole steps only. The result arrays run
    ''' from step 1 (time 0) to NumberTimeSteps + 1 (time SimTime).
    ''' </summary>
    Public Sub Number_TimeSteps()
        If Timestep > 0 Then
            ' The small margin keeps 600 / 0.1 from giving 5999 through rounding.
            NumberTimeSteps = CInt(Int(SimTime / Timestep + 0.000001))
        Else
            NumberTimeSteps = 0
        End If
    End Sub

    ''' <summary>
    ''' Gas volume of each room (m3). A sloping ceiling runs from RoomHeight down to
    ''' MinStudHeight, so the room holds the mean of the two heights over its floor.
    ''' </summary>
    Public Sub Room_Volume()
        Dim i As Integer
        ReDim Preserve RoomVolume(NumberRooms + 1)
        For i = 1 To NumberRooms
            If CeilingSlope(i) = True And MinStudHeight(i) > 0 And MinStudHeight(i) < RoomHeight(i) Then
                RoomVolume(i) = RoomWidth(i) * RoomLength(i) * (RoomHeight(i) + MinStudHeight(i)) / 2
            Else
                RoomVolume(i) = RoomWidth(i) * RoomLength(i) * RoomHeight(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Floor area of each room (m2).
    ''' </summary>
    Public Sub Room_FloorArea()
        Dim i As Integer
        ReDim Preserve RoomFloorArea(NumberRooms + 1)
        For i = 1 To NumberRooms
            RoomFloorArea(i) = RoomWidth(i) * RoomLength(i)
        Next i
    End Sub

    ''' <summary>
    ''' The largest number of wall vents between any two rooms (or a room and outside, index
    ''' NumberRooms + 1); the third bound of the wall-vent arrays.
    ''' </summary>
    Public Sub Max_Vent()
        Dim i, j As Integer
        MaxNumberVents = 0
        For i = 1 To NumberRooms + 1
            For j = 1 To NumberRooms + 1
                If NumberVents(i, j) > MaxNumberVents Then MaxNumberVents = NumberVents(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Sizes the per-room arrays to NumberRooms (+1, the outside slot) before Read_File_xml fills
    ''' them; values already held are kept. The wall and ceiling vent counts are cleared, because
    ''' the file read that calls this counts its vents again from zero.
    ''' </summary>
    Public Sub Resize_Rooms()
        Dim n As Integer = NumberRooms + 1
        ReDim Preserve CeilingSlope(n)
        ReDim Preserve RoomWidth(n)
        ReDim Preserve RoomLength(n)
        ReDim Preserve RoomHeight(n)
        ReDim Preserve RoomDescription(n)
        ReDim Preserve MinStudHeight(n)
        ReDim Preserve FloorElevation(n)
        ReDim Preserve TwoZones(n)
        ReDim Preserve RoomAbsX(n)
        ReDim Preserve RoomAbsY(n)
        ReDim Preserve RoomVolume(n)
        ReDim Preserve RoomFloorArea(n)
        ReDim Preserve Surface_Emissivity(4, n)

        ReDim Preserve WallSurface(n)
        ReDim Preserve WallThickness(n)
        ReDim Preserve WallConductivity(n)
        ReDim Preserve WallSpecificHeat(n)
        ReDim Preserve WallDensity(n)
        ReDim Preserve WallConeDataFile(n)
        ReDim Preserve WallTSMin(n)
        ReDim Preserve WallFlameSpreadParameter(n)
        ReDim Preserve WallEffectiveHeatofCombustion(n)
        ReDim Preserve WallSootYield(n)
        ReDim Preserve WallCO2Yield(n)
        ReDim Preserve WallH2OYield(n)
        ReDim Preserve WallHCNYield(n)
        ReDim Preserve HaveWallSubstrate(n)
        ReDim Preserve WallSubstrate(n)
        ReDim Preserve WallSubThickness(n)
        ReDim Preserve WallSubConductivity(n)
        ReDim Preserve WallSubSpecificHeat(n)
        ReDim Preserve WallSubDensity(n)

        ReDim Preserve CeilingSurface(n)
        ReDim Preserve CeilingThickness(n)
        ReDim Preserve CeilingConductivity(n)
        ReDim Preserve CeilingSpecificHeat(n)
        ReDim Preserve CeilingDensity(n)
        ReDim Preserve CeilingConeDataFile(n)
        ReDim Preserve CeilingEffectiveHeatofCombustion(n)
        ReDim Preserve CeilingSootYield(n)
        ReDim Preserve CeilingCO2Yield(n)
        ReDim Preserve CeilingH2OYield(n)
        ReDim Preserve CeilingHCNYield(n)
        ReDim Preserve HaveCeilingSubstrate(n)
        ReDim Preserve CeilingSubstrate(n)
        ReDim Preserve CeilingSubThickness(n)
        ReDim Preserve CeilingSubConductivity(n)
        ReDim Preserve CeilingSubSpecificHeat(n)
        ReDim Preserve CeilingSubDensity(n)

        ReDim Preserve FloorSurface(n)
        ReDim Preserve FloorThickness(n)
        ReDim Preserve FloorConductivity(n)
        ReDim Preserve FloorSpecificHeat(n)
        ReDim Preserve FloorDensity(n)
        ReDim Preserve FloorConeDataFile(n)
        ReDim Preserve FloorTSMin(n)
        ReDim Preserve FloorFlameSpreadParameter(n)
        ReDim Preserve FloorEffectiveHeatofCombustion(n)
        ReDim Preserve FloorSootYield(n)
        ReDim Preserve FloorCO2Yield(n)
        ReDim Preserve FloorH2OYield(n)
        ReDim Preserve FloorHCNYield(n)
        ReDim Preserve HaveFloorSubstrate(n)
        ReDim Preserve FloorSubstrate(n)
        ReDim Preserve FloorSubThickness(n)
        ReDim Preserve FloorSubConductivity(n)
        ReDim Preserve FloorSubSpecificHeat(n)
        ReDim Preserve FloorSubDensity(n)

        ' Lining properties that Derived_Variables and Flame_Spread_Props work out per room.
        ReDim Preserve ThermalInertiaWall(n)
        ReDim Preserve ThermalInertiaCeiling(n)
        ReDim Preserve ThermalInertiaFloor(n)
        ReDim Preserve IgTempW(n)
        ReDim Preserve IgTempC(n)
        ReDim Preserve IgTempF(n)
        ReDim Preserve WallHeatofGasification(n)
        ReDim Preserve CeilingHeatofGasification(n)
        ReDim Preserve FloorHeatofGasification(n)
        ReDim Preserve AreaUnderWallCurve(n)
        ReDim Preserve AreaUnderCeilingCurve(n)
        ReDim Preserve AreaUnderFloorCurve(n)
        ReDim Preserve WallFTP(n)
        ReDim Preserve CeilingFTP(n)
        ReDim Preserve FloorFTP(n)
        ReDim Preserve WallQCrit(n)
        ReDim Preserve CeilingQCrit(n)
        ReDim Preserve FloorQCrit(n)
        ReDim Preserve Walln(n)
        ReDim Preserve Ceilingn(n)
        ReDim Preserve Floorn(n)
        ReDim Preserve CurveNumber_W(n)

        ' Smoke detectors, sprinkler spray and fans are kept per room.
        ReDim Preserve HaveSD(n)
        ReDim Preserve SmokeOD(n)
        ReDim Preserve SDRadialDist(n)
        ReDim Preserve SDdepth(n)
        ReDim Preserve SDdelay(n)
        ReDim Preserve WaterSprayDensity(n)
        ReDim Preserve NumberFans(n)
        ReDim Preserve FanElevation(n)
        ReDim Preserve Extract(n)
        ReDim Preserve ExtractRate(n)
        ReDim Preserve ExtractStartTime(n)
        ReDim Preserve MaxPressure(n)
        ReDim Preserve UseFanCurve(n)

        ReDim NumberVents(13, 13)
        ReDim NumberCVents(13, 13)
        MaxNumberVents = 0
    End Sub

    ''' <summary>
    ''' Grows the wall-vent arrays (13, 13, MaxNumberVents) after NumberVents has grown, keeping
    ''' the vents already read; the pattern of Resize_CVents.
    ''' </summary>
    Public Sub Resize_Vents()
        Max_Vent()
        If MaxNumberVents > 0 Then
            Dim m As Integer = MaxNumberVents
            ReDim Preserve VentHeight(13, 13, m)
            ReDim Preserve VentWidth(13, 13, m)
            ReDim Preserve VentSillHeight(13, 13, m)
            ReDim Preserve VentOpenTime(13, 13, m)
            ReDim Preserve VentCloseTime(13, 13, m)
            ReDim Preserve VentCD(13, 13, m)
            ReDim Preserve WallLength1(13, 13, m)
            ReDim Preserve WallLength2(13, 13, m)
            ReDim Preserve VentOffset(13, 13, m)
            ReDim Preserve VentFace(13, 13, m)
            ReDim Preserve HOReliability(13, 13, m)
            ReDim Preserve HOactive(13, 13, m)
            ReDim Preserve AutoBreakGlass(13, 13, m)
            ReDim Preserve GLASSconductivity(13, 13, m)
            ReDim Preserve GLASSemissivity(13, 13, m)
            ReDim Preserve GLASSexpansion(13, 13, m)
            ReDim Preserve GLASSthickness(13, 13, m)
            ReDim Preserve GLASSshading(13, 13, m)
            ReDim Preserve GLASSbreakingstress(13, 13, m)
            ReDim Preserve GLASSalpha(13, 13, m)
            ReDim Preserve GlassYoungsModulus(13, 13, m)
            ReDim Preserve GLASSFalloutTime(13, 13, m)
            ReDim Preserve GLASSdistance(13, 13, m)
            ReDim Preserve GlassFlameFlux(13, 13, m)
            ReDim Preserve spillplume(13, 13, m)
            ReDim Preserve Downstand(13, 13, m)
            ReDim Preserve SpillPlumeBalc(13, 13, m)
            ReDim Preserve spillplumemodel(13, 13, m)
            ReDim Preserve spillbalconyprojection(13, 13, m)
            ReDim Preserve soffitheight(13, 13, m)
        End If
    End Sub

    ''' <summary>
    ''' Sizes the per-object arrays to NumberObjects, keeping the objects already held. The heat
    ''' release table holds up to 500 (time, HRR) points per object, the most Get_HRR reads.
    ''' </summary>
    Public Sub Resize_Objects()
        Dim n As Integer = NumberObjects
        ReDim Preserve ObjectItemID(n)
        ReDim Preserve ObjectDescription(n)
        ReDim Preserve ObjLabel(n)
        ReDim Preserve EnergyYield(n)
        ReDim Preserve CO2Yield(n)
        ReDim Preserve SootYield(n)
        ReDim Preserve HCNuserYield(n)
        ReDim Preserve FireHeight(n)
        ReDim Preserve FireLocation(n)
        ReDim Preserve NumberDataPoints(n)
        ReDim Preserve ObjCRF(n)
        ReDim Preserve ObjFTPindexpilot(n)
        ReDim Preserve ObjFTPlimitpilot(n)
        ReDim Preserve ObjCRFauto(n)
        ReDim Preserve ObjFTPindexauto(n)
        ReDim Preserve ObjFTPlimitauto(n)
        ReDim Preserve ObjLength(n)
        ReDim Preserve ObjWidth(n)
        ReDim Preserve ObjHeight(n)
        ReDim Preserve ObjDimX(n)
        ReDim Preserve ObjDimY(n)
        ReDim Preserve ObjElevation(n)
        ReDim Preserve ObjectIgnTime(n)
        ReDim Preserve ObjectIgnMode(n)
        ReDim Preserve ObjectRLF(n)
        ReDim Preserve ObjectWindEffect(n)
        ReDim Preserve ObjectPyrolysisOption(n)
        ReDim Preserve ObjectPoolDensity(n)
        ReDim Preserve ObjectPoolDiameter(n)
        ReDim Preserve ObjectPoolFBMLR(n)
        ReDim Preserve ObjectPoolRamp(n)
        ReDim Preserve ObjectPoolVolume(n)
        ReDim Preserve ObjectMLUA(2, n)
        ReDim Preserve ObjectLHoG(n)
        ReDim Preserve NewEnergyYield(n)
        ReDim Preserve NewRadiantLossFraction(n)

        ' ReDim Preserve may change only the last bound, so a table of another shape is copied.
        If HeatReleaseData Is Nothing OrElse HeatReleaseData.GetUpperBound(0) <> 2 OrElse HeatReleaseData.GetUpperBound(1) <> 500 Then
            Dim old(,,) As Double = HeatReleaseData
            ReDim HeatReleaseData(2, 500, n)
            If old IsNot Nothing Then
                For a As Integer = 0 To Math.Min(2, old.GetUpperBound(0))
                    For p As Integer = 0 To Math.Min(500, old.GetUpperBound(1))
                        For k As Integer = 0 To Math.Min(n, old.GetUpperBound(2))
                            HeatReleaseData(a, p, k) = old(a, p, k)
                        Next k
                    Next p
                Next a
            End If
        Else
            ReDim Preserve HeatReleaseData(2, 500, n)
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 when the named file (kind 1) or folder (kind 2) exists and 0 when it does not
    ''' or the name is empty. With mode 3 the check is silent; any other mode tells the user
    ''' which file is missing.
    ''' </summary>
    Public Function Confirm_File(ByVal filename As String, ByVal mode As Integer, ByVal kind As Integer) As Integer
        Dim found As Boolean
        If String.IsNullOrEmpty(filename) Then
            found = False
        ElseIf kind = 2 Then
            found = Directory.Exists(filename)
        Else
            found = File.Exists(filename)
        End If
        If found Then Return 1
        If mode <> 3 Then MsgBox("The file " & filename & " could not be found.", MsgBoxStyle.Exclamation)
        Return 0
    End Function

    ''' <summary>
    ''' Fuel chemistry. Sets the stoichiometric air to fuel mass ratio of the fuel CnHhOoNn (when
    ''' the input gives none), the heats of combustion and radiant fractions the solver uses, and
    ''' turns the layer mass fractions of the current step into the volume fractions that the
    ''' FED and output code read. Called once before a run and after each step.
    ''' </summary>
    Public Sub Chemistry()
        Dim i As Integer
        If MolecularWeightFuel <= 0 Then MolecularWeightFuel = nC * 12 + nH * 1 + nO * 16 + nN * 14

        ' nC + nH/4 - nO/2 mol of O2 burn one mol of fuel; each mol of O2 comes with 3.76 mol of
        ' N2 in air. For CH4 this gives 2 * 4.76 * 28.97 / 16 = 17.2 kg of air per kg of fuel.
        If StoichAFratio <= 0 And MolecularWeightFuel > 0 Then
            Dim molO2 As Double = nC + nH / 4 - nO / 2
            If molO2 > 0 Then StoichAFratio = molO2 * 4.76 * MW_air / MolecularWeightFuel
        End If

        ' The post-flashover fuel burns with HoC_fuel; without one it takes the first object's.
        If HoC_fuel > 0 Then
            NewHoC_fuel = HoC_fuel
        ElseIf EnergyYield IsNot Nothing AndAlso EnergyYield.Length > 1 Then
            NewHoC_fuel = EnergyYield(1)
        End If

        If EnergyYield IsNot Nothing Then
            ReDim Preserve NewEnergyYield(NumberObjects)
            ReDim Preserve NewRadiantLossFraction(NumberObjects)
            For i = 1 To Math.Min(NumberObjects, EnergyYield.GetUpperBound(0))
                NewEnergyYield(i) = EnergyYield(i)
                If ObjectRLF IsNot Nothing AndAlso i <= ObjectRLF.GetUpperBound(0) Then NewRadiantLossFraction(i) = ObjectRLF(i)
            Next i
        End If

        ' Volume fractions follow from the mass fractions and molar masses; whatever mass is not
        ' a tracked species is nitrogen. 23.2% O2 by mass in air gives 20.9% by volume.
        If O2MassFraction Is Nothing OrElse O2VolumeFraction Is Nothing Then Exit Sub
        Dim s As Integer
        For s = Math.Max(0, stepcount) To Math.Min(stepcount + 1, O2MassFraction.GetUpperBound(1))
            For i = 1 To Math.Min(NumberRooms, O2MassFraction.GetUpperBound(0))
                For layer As Integer = 1 To 2
                    Dim yO2 As Double = O2MassFraction(i, s, layer)
                    Dim yCO As Double = COMassFraction(i, s, layer)
                    Dim yCO2 As Double = CO2MassFraction(i, s, layer)
                    Dim yH2O As Double = H2OMassFraction(i, s, layer)
                    Dim yHCN As Double = HCNMassFraction(i, s, layer)
                    Dim yN2 As Double = Math.Max(0, 1 - yO2 - yCO - yCO2 - yH2O - yHCN)
                    Dim moles As Double = yO2 / 32 + yCO / 28 + yCO2 / 44 + yH2O / 18 + yHCN / 27 + yN2 / 28
                    If moles > 0 Then
                        O2VolumeFraction(i, s, layer) = yO2 / 32 / moles
                        COVolumeFraction(i, s, layer) = yCO / 28 / moles
                        CO2VolumeFraction(i, s, layer) = yCO2 / 44 / moles
                        H2OVolumeFraction(i, s, layer) = yH2O / 18 / moles
                        HCNVolumeFraction(i, s, layer) = yHCN / 27 / moles
                    End If
                Next layer
            Next i
        Next s
    End Sub

    ''' <summary>
    ''' Sets up the implicit conduction of each room's linings. Each surface (1 ceiling, 2 upper
    ''' wall, 3 lower wall, 4 floor) gets its node count, node spacing, conductivity and heat
    ''' capacity per node; a substrate adds nodes - 1 nodes behind the lining. The node
    ''' temperature records CeilingNode and UWallNode (room, node, step) start at InteriorTemp.
    ''' Thicknesses are in mm, conductivity in W/m K, density in kg/m3 and specific heat in J/kg K.
    ''' </summary>
    Public Sub Implicit_thermal_props()
        Dim room, surface, node, maxnodes, baseNodes As Integer
        Dim thick, k, rho, cp, subThick, subK, subRho, subCp As Double
        Dim hasSub As Boolean

        maxnodes = 2 * Math.Max(Math.Max(Ceilingnodes, Wallnodes), Math.Max(Floornodes, 2))
        ReDim NodeCount(NumberRooms, 4)
        ReDim NodeSpacing(NumberRooms, 4, maxnodes)
        ReDim NodeConductivity(NumberRooms, 4, maxnodes)
        ReDim NodeHeatCapacity(NumberRooms, 4, maxnodes)

        For room = 1 To NumberRooms
            For surface = 1 To 4
                Select Case surface
                    Case 1
                        baseNodes = Ceilingnodes : thick = CeilingThickness(room) : k = CeilingConductivity(room) : rho = CeilingDensity(room) : cp = CeilingSpecificHeat(room)
                        hasSub = HaveCeilingSubstrate(room) : subThick = CeilingSubThickness(room) : subK = CeilingSubConductivity(room) : subRho = CeilingSubDensity(room) : subCp = CeilingSubSpecificHeat(room)
                    Case 2, 3
                        baseNodes = Wallnodes : thick = WallThickness(room) : k = WallConductivity(room) : rho = WallDensity(room) : cp = WallSpecificHeat(room)
                        hasSub = HaveWallSubstrate(room) : subThick = WallSubThickness(room) : subK = WallSubConductivity(room) : subRho = WallSubDensity(room) : subCp = WallSubSpecificHeat(room)
                    Case Else
                        baseNodes = Floornodes : thick = FloorThickness(room) : k = FloorConductivity(room) : rho = FloorDensity(room) : cp = FloorSpecificHeat(room)
                        hasSub = HaveFloorSubstrate(room) : subThick = FloorSubThickness(room) : subK = FloorSubConductivity(room) : subRho = FloorSubDensity(room) : subCp = FloorSubSpecificHeat(room)
                End Select
                If baseNodes < 2 Then baseNodes = 2
                If Not hasSub Or subThick <= 0 Then hasSub = False
                NodeCount(room, surface) = If(hasSub, 2 * baseNodes - 1, baseNodes)

                For node = 1 To NodeCount(room, surface) - 1
                    If node < baseNodes Then
                        NodeSpacing(room, surface, node) = thick / 1000 / (baseNodes - 1)
                        NodeConductivity(room, surface, node) = k / 1000
                    Else
                        NodeSpacing(room, surface, node) = subThick / 1000 / (baseNodes - 1)
                        NodeConductivity(room, surface, node) = subK / 1000
                    End If
                Next node
                ' Each node stores heat over half of the gap on each side of it.
                For node = 1 To NodeCount(room, surface)
                    Dim c As Double = 0
                    If node > 1 Then
                        Dim left As Integer = node - 1
                        c += NodeSpacing(room, surface, left) / 2 * If(left < baseNodes, rho * cp, subRho * subCp)
                    End If
                    If node < NodeCount(room, surface) Then
                        c += NodeSpacing(room, surface, node) / 2 * If(node < baseNodes, rho * cp, subRho * subCp)
                    End If
                    NodeHeatCapacity(room, surface, node) = c / 1000
                Next node
            Next surface
        Next room

        Dim steps As Integer = Math.Max(NumberTimeSteps + 1, 1)
        Dim nc As Integer = 2, nw As Integer = 2
        For room = 1 To NumberRooms
            nc = Math.Max(nc, NodeCount(room, 1))
            nw = Math.Max(nw, NodeCount(room, 2))
        Next room
        ' The kinetic timber model keeps its ceiling mass loss rate per step.
        ReDim CeilingWoodMLR_tot(steps)
        ReDim CeilingNode(NumberRooms, nc, steps)
        ReDim UWallNode(NumberRooms, nw, steps)
        For room = 1 To NumberRooms
            For s As Integer = 0 To steps
                For node = 1 To nc
                    CeilingNode(room, node, s) = InteriorTemp
                Next node
                For node = 1 To nw
                    UWallNode(room, node, s) = InteriorTemp
                Next node
            Next s
        Next room
    End Sub

End Module
