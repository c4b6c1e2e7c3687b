Option Strict Off
Option Explicit On

Imports System.IO

Partial Module MAIN

    ''' <summary>
    ''' Writes the zone results file that Save_Smokeview2022's .smv names (name_zone.csv): a row of
    ''' device names as the .smv lists them (TIME, then ULT_, LLT_, HGT_, PRS_, ULOD_ and LLOD_ of
    ''' each room), a row of units, then one row per time step that the last run reached. Device
    ''' columns that the result arrays do not hold (per-object fire and vent flows) are left out.
    ''' </summary>
    Public Sub Save_Smokeview_Zone(ByVal filename As String)
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim names As New List(Of String) From {"TIME"}
        Dim units As New List(Of String) From {"s"}
        For room As Integer = 1 To NumberRooms
            names.AddRange({"ULT_" & room, "LLT_" & room, "HGT_" & room, "PRS_" & room, "ULOD_" & room, "LLOD_" & room})
            units.AddRange({"C", "C", "m", "Pa", "1/m", "1/m"})
        Next room
        Using writer As New StreamWriter(filename)
            writer.WriteLine(String.Join(",", names))
            writer.WriteLine(String.Join(",", units))
            For k As Integer = 1 To Math.Min(stepcount, NumberTimeSteps + 1)
                Dim row As New List(Of Double) From {tim(k, 1)}
                For room As Integer = 1 To NumberRooms
                    row.AddRange({uppertemp(room, k) - 273, lowertemp(room, k) - 273, layerheight(room, k), RoomPressure(room, k), OD_upper(room, k), OD_lower(room, k)})
                Next room
                writer.WriteLine(String.Join(",", row.Select(Function(v) v.ToString("G6", inv))))
            Next k
        End Using
    End Sub

End Module
