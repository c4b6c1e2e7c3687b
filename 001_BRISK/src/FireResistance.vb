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
        Return 0.0000000566961 * Tk ^ 4 / 1000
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
