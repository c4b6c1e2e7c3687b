''' <summary>
''' Estimates the charring of exposed timber from a room's upper-layer temperature history.
''' ChardepthEC5 adds up squared temperatures over the steps run so far and turns that sum into a
''' char depth, capped at the surface thickness. It then converts the charred volume into extra fuel
''' load per floor area, returned through FLED. CumTempCharring adds up radiant energy over the same
''' history until simulated time reaches tlimit.
''' </summary>
Module MassTimber
    Function ChardepthEC5(idr As Integer, ByRef FLED As Double, surface As String)
        Dim cdef As Object 'char depth for EC5
        Try
            Dim I As Integer
            Dim tstep As Integer = stepcount
            Dim dens As Double
            Dim effheat As Double
            Dim percentexp As Double
            Dim heatcon As Double
            ' Surface code "c" picks the ceiling and "w" the walls; any other code leaves FLED
            ' unchanged and returns cdef unset.
            If surface = "c" Then
                dens = CeilingDensity(idr)
                effheat = CeilingEffectiveHeatofCombustion(idr)
                percentexp = CLTceilingpercent / 100
                heatcon = 0
                Dim temp1 As Single = 0
                For I = 1 To tstep
                    heatcon = heatcon + Timestep / 60 * uppertemp(idr, I) ^ 2
                Next
                ' A sum of 135000 gives a depth of 1, and the 0.625 exponent makes depth grow more
                ' slowly than the sum.
                cdef = (heatcon / 135000) ^ 0.625
                If cdef > CeilingThickness(idr) Then cdef = CeilingThickness(idr)
                Dim g1 As Double = RoomLength(idr) * RoomWidth(idr) * percentexp
                ' The depth is divided by 1000 before it multiplies the exposed area to give
                ' charred volume.
                Dim g2 As Double = g1 * cdef / 1000
                Dim g3 As Double = g2 * dens
                FLED = g3 * effheat / RoomFloorArea(idr)
            ElseIf surface = "w" Then
                dens = WallDensity(idr)
                effheat = WallEffectiveHeatofCombustion(idr)
                percentexp = CLTwallpercent / 100
                heatcon = 0
                Dim temp1 As Single = 0
                For I = 1 To tstep
                    heatcon = heatcon + Timestep / 60 * uppertemp(idr, I) ^ 2
                Next
                cdef = (heatcon / 135000) ^ 0.625
                If cdef > WallThickness(idr) Then cdef = WallThickness(idr)
                ' Wall area is the room perimeter times the height, scaled by the exposed
                ' fraction.
                Dim g1 As Double = 2 * (RoomLength(idr) + RoomWidth(idr)) * RoomHeight(idr) * percentexp
                Dim g2 As Double = g1 * cdef / 1000
                Dim g3 As Double = g2 * dens
                FLED = g3 * effheat / RoomFloorArea(idr)
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in chardepthEC5()")
        End Try
        Return cdef
    End Function
    Sub CumTempCharring(ByRef tlimit As Double, ByRef energy As Double, ByRef room As Integer)
        Try
            energy = 0
            Dim I As Integer
            Dim tothour As Double = 0
            For I = 1 To NumberTimeSteps
                ' Each step adds Timestep times the Stefan-Boltzmann constant times temperature to
                ' the fourth power, then divides by 1000.
                tothour = Timestep * _
                                0.0000000566961 * (uppertemp(room, I) ^ 4)
                energy = energy + tothour / 1000
                ' The step that reaches tlimit is still counted before the loop stops.
                If tim(I, 1) >= tlimit Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox(Err.Description & " Line " & Err.Erl, vbExclamation, "Exception in FRating ")
        End Try
    End Sub
End Module
