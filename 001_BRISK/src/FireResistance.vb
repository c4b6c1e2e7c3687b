Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MAIN

    ''' <summary>
    ''' Radiant exposure of room up to time T: te = sum of sigma Tu^4 dt over the upper layer
    ''' temperatures, in kJ/m2 (the emissive power integral that ISO_energy matches).
    ''' </summary>
    Public Sub FRating(ByVal T As Double, ByRef te As Double, ByVal room As Integer)
        CumTempCharring(T, te, room)
    End Sub

    ''' <summary>
    ''' Time (minutes) in a standard furnace whose emissive power integral, sigma T^4 over the ISO
    ''' 834 curve T = T0 + 345 log10(8 t + 1) (t in minutes, T0 = 20 °C), equals te (kJ/m2).
    ''' Integrated in 1 s steps; an exposure past 24 hours gives 1440.
    ''' </summary>
    Public Sub ISO_energy(ByVal te As Double, ByRef FRR As Double)
        Dim total, before, q0, q1 As Double
        Dim s As Integer
        FRR = 0
        If te <= 0 Then Exit Sub
        q0 = ISO834_EmissivePower(0)
        For s = 1 To 86400
            q1 = ISO834_EmissivePower(s)
            before = total
            total += (q0 + q1) / 2
            If total >= te Then
                ' Linear within the last second.
                FRR = (s - 1 + (te - before) / (total - before)) / 60
                Exit Sub
            End If
            q0 = q1
        Next s
        FRR = 1440
    End Sub

    ''' <summary>sigma T^4 (kW/m2) of the ISO 834 furnace at s seconds.</summary>
    Private Function ISO834_EmissivePower(ByVal s As Double) As Double
        Dim Tk As Double = 293 + 345 * Log10(8 * s / 60 + 1)
        Return StefanBoltzmann * Tk ^ 4 / 1000
    End Function

    ''' <summary>
    ''' Normalised heat load of a room at step i from the net fluxes (kW/m2) into its ceiling, upper
    ''' wall, lower wall and floor (Choc(k, 0), k = 1 to 4, from heat_losses_stiff), each divided by
    ''' the square root of its lining's thermal inertia (k rho c): NHL(0) is their area-weighted mean
    ''' (K/s^½), which the step integrates into NHL(1) (s^½ K);
    ''' NHL(2 + k) sums surface k's while it takes in heat. NHLte(k) is the fire room's in furnace minutes.
    ''' </summary>
    Public Sub Normalised_Heat_Load(ByVal room As Integer, ByVal i As Integer, ByRef Choc(,) As Double)
        Dim z As Double = Min(Max(layerheight(room, i), 0.0), RoomHeight(room)), perim As Double = 2 * (RoomWidth(room) + RoomLength(room))
        Dim A() As Double = {0, RoomFloorArea(room), perim * (RoomHeight(room) - z), perim * z, RoomFloorArea(room)}
        Dim b() As Double = {0, ThermalInertiaCeiling(room), ThermalInertiaWall(room), ThermalInertiaWall(room), ThermalInertiaFloor(room)}
        Dim Atot As Double = 2 * RoomFloorArea(room) + perim * RoomHeight(room)
        NHL(0, room, i) = 0
        For k As Integer = 1 To 4
            Dim q As Double = If(b(k) > 0, Choc(k, 0) / Sqrt(b(k)), 0)
            NHL(0, room, i) += q * A(k) / Atot
            NHL(2 + k, room, i) = NHL(2 + k, room, i - 1) + Max(q, 0) * Timestep
            If room = fireroom Then NHLte(k, i) = NHL_Minutes(NHL(2 + k, room, i))
        Next k
    End Sub

    ''' <summary>Minutes of a standard fire resistance test that impose the normalised heat load H (s^½ K),
    ''' after Harmathy and Mehaffey: hours = 0.11 + 0.16E-4 H + 0.13E-8 H^2; no load gives 0.</summary>
    Public Function NHL_Minutes(ByVal H As Double) As Double
        If H <= 0 Then Return 0
        Return 60 * (0.11 + 0.000016 * H + 0.0000000013 * H ^ 2)
    End Function

    ''' <summary>
    ''' Equivalent time of standard fire exposure (minutes) of the fire room after NZBC C/VM2 2.4.4, in
    ''' the Eurocode form te = ef kb wf Km with Km = 1: ef the fire load energy density FLED (MJ/m2);
    ''' kb 0.04, 0.055 or 0.07 for an area-weighted lining b = sqrt(k rho c) above 2500, from 720 or below
    ''' 720; wf = (6/H)^0.3 (0.62 + 90 (0.4 - av)^4 / (1 + bv ah)), at least 0.5, with av the wall
    ''' openings over the floor area (0.025 to 0.25), ah the roof openings over it and
    ''' bv = 12.5 (1 + 10 av - av^2), at least 10.
    ''' </summary>
    Public Function Time_Equivalence() As Double
        Dim fr As Integer = fireroom, Af As Double = RoomFloorArea(fr), Awall As Double = 0, Aroof As Double = 0
        For j As Integer = 1 To NumberRooms + 1
            Dim lo As Integer = Min(fr, j), hi As Integer = Max(fr, j)
            For k As Integer = 1 To If(j = fr, 0, NumberVents(lo, hi))
                Awall += VentHeight(lo, hi, k) * VentWidth(lo, hi, k)
            Next k
            For k As Integer = 1 To NumberCVents(j, fr)
                Aroof += CVentArea(j, fr, k)
            Next k
        Next j
        Dim walls As Double = 2 * (RoomWidth(fr) + RoomLength(fr)) * RoomHeight(fr)
        Dim b As Double = 1000 * (Af * (Sqrt(ThermalInertiaCeiling(fr)) + Sqrt(ThermalInertiaFloor(fr))) + walls * Sqrt(ThermalInertiaWall(fr))) / (2 * Af + walls)
        Dim kb As Double = If(b > 2500, 0.04, If(b >= 720, 0.055, 0.07))
        Dim alphav As Double = Min(Max(Awall / Af, 0.025), 0.25), bv As Double = Max(12.5 * (1 + 10 * alphav - alphav ^ 2), 10)
        Dim wf As Double = Max((6 / RoomHeight(fr)) ^ 0.3 * (0.62 + 90 * (0.4 - alphav) ^ 4 / (1 + bv * Aroof / Af)), 0.5)
        Return FLED * kb * wf
    End Function

    ''' <summary>
    ''' Writes the input summary of the model to filename, replacing what it held; View_output
    ''' appends the results after it.
    ''' </summary>
    Public Sub View_input(ByVal filename As String)
        Dim i, j, k As Integer
        Dim f As Integer = FreeFile()
        FileOpen(f, filename, OpenMode.Output)
        Try
            PrintLine(f, "====================================================================")
            PrintLine(f, "Input Data")
            PrintLine(f, "====================================================================")
            PrintLine(f, "Description: " & Description)
            PrintLine(f, "Simulation time (s): " & SimTime & "    Time step (s): " & Timestep & "    Display interval (s): " & DisplayInterval)
            PrintLine(f, "Interior temperature (C): " & Format(InteriorTemp - 273, "0.0") & "    Exterior temperature (C): " & Format(ExteriorTemp - 273, "0.0") & "    Relative humidity (%): " & RelativeHumidity)
            PrintLine(f)
            For i = 1 To NumberRooms
                PrintLine(f, "Room " & i & ": " & RoomDescription(i))
                PrintLine(f, "    Width (m) " & RoomWidth(i) & ", length (m) " & RoomLength(i) & ", height (m) " & RoomHeight(i) & ", floor elevation (m) " & FloorElevation(i))
                PrintLine(f, "    Wall lining: " & WallSurface(i) & ", " & WallThickness(i) & " mm, k " & WallConductivity(i) & " W/m.K, c " & WallSpecificHeat(i) & " J/kg.K, density " & WallDensity(i) & " kg/m3")
                PrintLine(f, "    Ceiling lining: " & CeilingSurface(i) & ", " & CeilingThickness(i) & " mm, k " & CeilingConductivity(i) & " W/m.K, c " & CeilingSpecificHeat(i) & " J/kg.K, density " & CeilingDensity(i) & " kg/m3")
                PrintLine(f, "    Floor lining: " & FloorSurface(i) & ", " & FloorThickness(i) & " mm, k " & FloorConductivity(i) & " W/m.K, c " & FloorSpecificHeat(i) & " J/kg.K, density " & FloorDensity(i) & " kg/m3")
            Next i
            PrintLine(f)
            For i = 1 To NumberRooms
                For j = i + 1 To NumberRooms + 1
                    For k = 1 To NumberVents(i, j)
                        PrintLine(f, "Wall vent " & k & " from room " & i & " to " & If(j > NumberRooms, "outside", "room " & j) & ": width (m) " & VentWidth(i, j, k) & ", height (m) " & VentHeight(i, j, k) & ", sill (m) " & VentSillHeight(i, j, k) & ", opens (s) " & VentOpenTime(i, j, k) & ", closes (s) " & VentCloseTime(i, j, k))
                    Next k
                Next j
            Next i
            For i = 1 To NumberRooms + 1
                For j = 1 To NumberRooms + 1
                    For k = 1 To NumberCVents(i, j)
                        PrintLine(f, "Ceiling vent " & k & " between room " & i & " and " & If(j > NumberRooms, "outside", "room " & j) & ": area (m2) " & CVentArea(i, j, k))
                    Next k
                Next j
            Next i
            PrintLine(f)
            PrintLine(f, "Fire in room " & fireroom & ", " & NumberObjects & " object(s)")
            For i = 1 To NumberObjects
                PrintLine(f, "    Object " & i & ": " & ObjectDescription(i) & ", heat of combustion (MJ/kg) " & EnergyYield(i) & ", soot yield " & SootYield(i) & ", CO2 yield " & CO2Yield(i) & ", radiant fraction " & ObjectRLF(i) & ", elevation (m) " & FireHeight(i) & ", ignition (s) " & ObjectIgnTime(i))
                For k = 1 To NumberDataPoints(i)
                    PrintLine(f, "        " & HeatReleaseData(1, k, i) & " s  " & HeatReleaseData(2, k, i) & " kW")
                Next k
            Next i
            PrintLine(f, "Fuel: C" & nC & " H" & nH & " O" & nO & " N" & nN & ", stoichiometric air/fuel " & Format(StoichAFratio, "0.00") & ", CO yield pre/post flashover " & preCO & "/" & postCO & ", soot yield pre/post flashover " & preSoot & "/" & postSoot)
            PrintLine(f, "Tenability monitoring height (m) " & MonitorHeight & ", visibility end point (m) " & VisibilityEndPoint & ", FED end point " & FEDEndPoint)
            PrintLine(f)
        Finally
            FileClose(f)
        End Try
    End Sub

End Module
