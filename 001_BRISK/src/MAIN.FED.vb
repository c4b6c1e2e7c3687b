Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Partial Module MAIN

    'Allow for temperature interpolation in species production calculations
    Sub Interpolate2(ByRef X As Double(,), ByRef Y As Double(), ByVal n As Integer, ByVal Xint As Double, ByRef yinterp As Double)
        Dim i As Short
        Dim ylo, yhi, xlo, xhi As Double
        yinterp = 0
        ' X is read from column 1 and both arrays start at index 1. The first pair of rows that
        ' brackets Xint is used. For example, with X = 300, 500 and Y = 2, 6, an Xint of 400 gives
        ' 4. If Xint is outside every pair, yinterp stays 0.
        For i = 1 To n - 1
            If X(i, 1) <= Xint And X(i + 1, 1) >= Xint Then
                xlo = X(i, 1)
                xhi = X(i + 1, 1)
                ylo = Y(i)
                yhi = Y(i + 1)
                yinterp = (Xint - xlo) * (yhi - ylo) / (xhi - xlo) + ylo
                Exit For
            End If
        Next i
    End Sub


    Sub FED_radiation(ByVal room As Integer)
        Dim j As Short
        Dim Window1Area, door1area As Double
        Dim FEDD As Single
        Dim FEDRadTotal As Single
        Dim i As Integer
        Dim SurfaceFlux As Double
        ' Room 0 is treated as room 1.
        If room = 0 Then
            room = 1
        End If
        ' Any error leaves the handler silently. Steps already done keep their values and the rest
        ' are left unset.
        On Error GoTo errhandler
        For i = 1 To NumberTimeSteps + 1
            SurfaceFlux = 0
            FEDD = 0
            Call Radiation_to_Surface(room, layerheight(room, i), uppertemp(room, i), CO2MassFraction(room, i, 1), H2OMassFraction(room, i, 1), SurfaceFlux, UpperVolume(room, i), OD_upper(room, i), MonitorHeight, 0)
            'radiant FED for incapacitation
            'threshold for pain 2.5 kw/ m^2; incapacitation 7.7 kw/m^2
            'assume get pain when reagh 1.7kw/m^2 and incapact at 6.0 kw/m^2
            'FED pain = 1/(55*exp(-0.8*ln(Q)) where Q is the surface flux more than 1.7KW/m^2
            If tim(i, 1) >= StartOccupied And tim(i, 1) <= EndOccupied Then
                If SurfaceFlux > 1.7 Then
                    ' The pain dose is timestep * (q - 1.7)^0.8 / 55 for flux above 1.7 kW/m².
                    ' With 1 kW/m² over the threshold and a 5 s step, this adds 5/55 = 0.091.
                    FEDD = timestep / (55 * (SurfaceFlux - 1.7) ^ (-0.8))
                End If
                FEDRadTotal = FEDRadTotal + FEDD
            End If
            ' FEDRadSum is capped at 1 so the plotted dose never goes past the end point scale.
            If FEDRadTotal < 1 Then
                FEDRadSum(room, i) = FEDRadTotal
            Else
                FEDRadSum(room, i) = 1
            End If
            SurfaceRad(room, i) = SurfaceFlux
            If i = 1 Then j = False
            ' The target message is shown only when this room is the fire room, and only the first
            ' time the end point is reached.
            If TargetEndPoint <= FEDRadSum(fireroom, i) And j = False And room = fireroom Then
                frmEndPoints.lblTarget.Text = "FED Rad (incap) Exceeded " & VB6.Format(TargetEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                j = True
            End If
        Next i
        Exit Sub
errhandler:
    End Sub

    Sub FED_thermal_iso13571(ByVal room As Integer)
        Dim i As Integer
        Dim FEDD, FEDDusum As Single
        Dim upphot As Single
        Dim TTLowerC As Single
        Dim SurfaceFlux As Double
        Dim FLUXHF As Double
        Dim temp As Double
        Dim j As Short
        Dim Window1Area, door1area As Double
        Dim emissivity As Double
        'can't exceed FED = 1.
        'This assume that the thermal FED is determined by the
        'heat flux to a surface, not the gas temperature.  Based on
        'work done at NIST (Purser?); was ISO13571 earlier and ISO 13473 (revised)..
        'Purser has working model of skin exposed to conv/rad heating
        'In a gas stream
        'The following only applies to heating of the nose from above
        'the conv/rad fluxes are faked for now
        If room = 0 Then
            room = 1
        End If
        On Error GoTo errhandler
        For i = 1 To NumberTimeSteps + 1
            SurfaceFlux = 0
            FEDD = 0
            Call Radiation_to_Surface(room, layerheight(room, i), uppertemp(room, i), CO2MassFraction(room, i, 1), H2OMassFraction(room, i, 1), SurfaceFlux, UpperVolume(room, i), OD_upper(room, i), MonitorHeight, emissivity)
            'radiant FED for incapacitation
            'threshold for pain 2.5 kw/ m^2; incapacitation 7.7 kw/m^2)
            upperemissivity(room, i) = emissivity
            If tim(i, 1) >= StartOccupied And tim(i, 1) <= EndOccupied Then
                If SurfaceFlux > 2.5 Then
                    ' The radiant term needs more than 2.5 kW/m². With 10 kW/m² this adds timestep
                    ' * 36.3 / 414.
                    FEDD = timestep / (414 * SurfaceFlux ^ (-1.56))
                End If
                ' The gas temperature is taken from the upper layer when the monitor is above the
                ' layer height. It is converted from K to °C for the convective term.
                If MonitorHeight > layerheight(room, i) Then
                    TTLowerC = uppertemp(room, i) - 273
                Else : TTLowerC = lowertemp(room, i) - 273
                End If 'Monitorheight > layerheight
                ' The convective term is added at every occupied step, with no lower temperature
                ' limit.
                FEDD = FEDD + (timestep / (3000000000.0# * TTLowerC ^ (-3.4)))
                FEDDusum = FEDDusum + FEDD
            End If 'After start and before End time loop
            If FEDDusum < 1 Then
                FEDRadSum(room, i) = FEDDusum
            Else
                FEDRadSum(room, i) = 1
            End If
            SurfaceRad(room, i) = SurfaceFlux
            If i = 1 Then j = False
            If TargetEndPoint <= FEDRadSum(fireroom, i) And j = False Then
                frmEndPoints.lblTarget.Text = "FED thermal (incap) exceeded " & VB6.Format(TargetEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                j = True
            End If
        Next i
        Exit Sub
errhandler:
        MsgBox(Err.Description, , "Exception in FED_thermal_iso13571")
    End Sub

    Sub FED_gases_multi()
        'Now totals all the former procedures (FEDTOTAL)
        Dim FEDCOSum As Double
        Dim i, j As Short
        Dim RMV, FEDCO As Single
        Dim FEDD1, FEDD2, FEDCO2Average, COppm As Single
        Dim FEDHCNSum As Double
        Dim FEDO2Sum As Single
        Dim OccupiedRoom As Integer
        Try
            If IsNothing(tim) = True Then Exit Sub
            If NumberTimeSteps < 1 Then Exit Sub
            'This is on the dialog with which you calculate the FED.  It will
            'force it to be the same one in FEDS
            If frmOptions1.optAtRest.Checked = True Then Activity = "Rest"
            If frmOptions1.optLightWork.Checked = True Then Activity = "Light"
            If frmOptions1.optHeavyWork.Checked = True Then Activity = "Heavy"

            ' FEDCO and RMV depend on the activity level. Heavier work gives a larger RMV and a
            ' smaller FEDCO, so CO dose builds faster.
            Select Case Activity 'default is average only.
                Case "Rest"
                    FEDCO = 40
                    RMV = 8.5
                Case "Light"
                    FEDCO = 30
                    RMV = 25
                Case "Heavy"
                    FEDCO = 20
                    RMV = 50
            End Select
            FEDO2Sum = 0
            FEDCOSum = 0
            FEDHCNSum = 0
            For i = 1 To NumberTimeSteps + 1
                ' FEDPath holds up to three path segments, one per column: row 0 is the start
                ' time, row 1 the end time and row 2 the room. A step belongs to a segment when
                ' start < t <= end, and the first matching column wins. If no segment matches,
                ' OccupiedRoom and the occupied window keep their values from the previous step.
                If tim(i, 1) > FEDPath(0, 0) And tim(i, 1) <= FEDPath(1, 0) Then
                    OccupiedRoom = FEDPath(2, 0)
                    StartOccupied = FEDPath(0, 0)
                    EndOccupied = FEDPath(1, 0)
                ElseIf tim(i, 1) > FEDPath(0, 1) And tim(i, 1) <= FEDPath(1, 1) Then
                    OccupiedRoom = FEDPath(2, 1)
                    StartOccupied = FEDPath(0, 1)
                    EndOccupied = FEDPath(1, 1)

                ElseIf tim(i, 1) > FEDPath(0, 2) And tim(i, 1) <= FEDPath(1, 2) Then
                    OccupiedRoom = FEDPath(2, 2)
                    StartOccupied = FEDPath(0, 2)
                    EndOccupied = FEDPath(1, 2)

                End If
                ' Room 0 skips the step, so FEDSum for that step is not written. A room number
                ' above NumberRooms ends the whole calculation, leaving later steps unset.
                If OccupiedRoom = 0 Then
                    Continue For

                ElseIf OccupiedRoom > NumberRooms Then
                    Exit Sub
                End If
                If tim(i, 1) > StartOccupied And tim(i, 1) <= EndOccupied Then
                    'If you are in the upper layer
                    'After start and before End time loop
                    If layerheight(OccupiedRoom, i) <= MonitorHeight Then
                        If CSng(O2VolumeFraction(OccupiedRoom, i, 1)) < 0.13 Then
                            ' This adds the low-oxygen dose over timestep/60 minutes, using the
                            ' mean O2 percent of this step and the previous one. For example, at
                            ' 12% O2: 8.13 - 0.54*(20.9 - 12) = 3.324, and exp(3.324) = 27.8, so
                            ' each minute adds about 1/27.8.
                            FEDO2Sum = FEDO2Sum + (((timestep / 60) / Math.Exp(8.13 - (0.54 * (20.9 - (O2VolumeFraction(OccupiedRoom, i, 1) * 100 + O2VolumeFraction(OccupiedRoom, i - 1, 1) * 100) / 2)))))
                        End If
                        If CO2VolumeFraction(OccupiedRoom, i, 1) > 0.02 Then
                            ' The CO2 factor exp(0.2*%CO2) scales the CO and HCN uptake. At 5% CO2
                            ' the factor is exp(1) = 2.72. At or below 0.02 the factor is fixed at
                            ' 1.
                            FEDD1 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i, 1) * 100)
                            FEDD2 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i - 1, 1) * 100)
                        Else
                            FEDD1 = 1.0#
                            FEDD2 = 1.0#
                        End If
                        FEDCO2Average = (FEDD1 + FEDD2) / 2
                        ' CO counts only while it is above its value at the first time step. The
                        ' ppm used is the mean of this step and the previous one.
                        If CSng(COVolumeFraction(OccupiedRoom, i, 1)) > CSng(COVolumeFraction(OccupiedRoom, 1, 1)) Then
                            COppm = ((COVolumeFraction(OccupiedRoom, i, 1) + COVolumeFraction(OccupiedRoom, i - 1, 1)) / 2 * 1000000)
                            ' The CO dose per minute is 3.317e-5 * RMV / FEDCO * ppm^1.036. At
                            ' rest (RMV 8.5, FEDCO 40) and 1000 ppm this gives 7.05e-6 * 1282 =
                            ' 0.0090 per minute, before the CO2 factor.
                            FEDCOSum = FEDCOSum + (((timestep / 60) * FEDCO2Average * 0.00003317 * RMV / FEDCO * COppm ^ 1.036))
                        End If
                        If CSng(HCNVolumeFraction(OccupiedRoom, i, 1)) > CSng(HCNVolumeFraction(OccupiedRoom, 1, 1)) Then
                            ' HCN adds to the dose only when the mean of this step and the
                            ' previous one is above 80 ppm.
                            If CSng(HCNVolumeFraction(OccupiedRoom, i, 1) + HCNVolumeFraction(OccupiedRoom, i - 1, 1)) / 2 * 1000000.0# > 80 Then
                                FEDHCNSum = FEDHCNSum + ((timestep / 60) * FEDCO2Average / (Math.Exp(5.396 - 0.023 * ((HCNVolumeFraction(OccupiedRoom, i, 1) + HCNVolumeFraction(OccupiedRoom, i - 1, 1)) / 2 * 1000000))))
                            End If
                        End If
                    Else 'if below the plume layer otherwise (lower layer) ..
                        If CSng(O2VolumeFraction(OccupiedRoom, i, 2)) < 0.13 Then
                            FEDO2Sum = FEDO2Sum + (((timestep / 60) / Math.Exp(8.13 - (0.54 * (20.9 - (O2VolumeFraction(OccupiedRoom, i, 2) * 100 + O2VolumeFraction(OccupiedRoom, i - 1, 2) * 100) / 2)))))
                        End If
                        If CO2VolumeFraction(OccupiedRoom, i, 2) > 0.02 Then
                            FEDD1 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i, 2) * 100)
                            FEDD2 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i - 1, 2) * 100)
                        Else
                            FEDD1 = 1.0#
                            FEDD2 = 1.0#
                        End If
                        'Give the FED in terms of reaching the level assuming a constant
                        'concentration
                        FEDCO2Average = (FEDD1 + FEDD2) / 2
                        If CSng(COVolumeFraction(OccupiedRoom, i, 2)) > CSng(COVolumeFraction(OccupiedRoom, 1, 2)) Then
                            COppm = ((COVolumeFraction(OccupiedRoom, i, 2) + COVolumeFraction(OccupiedRoom, i - 1, 2)) / 2 * 1000000)
                            FEDCOSum = FEDCOSum + (((timestep / 60) * FEDCO2Average * 0.00003317 * RMV / FEDCO * COppm ^ 1.036))
                        End If
                        If CSng(HCNVolumeFraction(OccupiedRoom, i, 2)) > CSng(HCNVolumeFraction(OccupiedRoom, 1, 2)) Then
                            If CSng(HCNVolumeFraction(OccupiedRoom, i, 2) + HCNVolumeFraction(OccupiedRoom, i - 1, 2)) / 2 * 1000000.0# > 80 Then
                                FEDHCNSum = FEDHCNSum + ((timestep / 60) * FEDCO2Average / (Math.Exp(5.396 - 0.023 * ((HCNVolumeFraction(OccupiedRoom, i, 2) + HCNVolumeFraction(OccupiedRoom, i - 1, 2)) / 2 * 1000000))))
                            End If

                        End If
                    End If
                End If ' before time > Start, After < t < End conditional
                ' The gas total is capped at 1 and is always stored in the fireroom row, whichever
                ' room the occupant is in. The path result therefore reads from FEDSum(fireroom,
                ' ·).
                If FEDO2Sum + FEDCOSum + FEDHCNSum < 1 Then
                    FEDSum(fireroom, i) = FEDO2Sum + FEDCOSum + FEDHCNSum
                Else
                    FEDSum(fireroom, i) = 1
                End If
                ' j resets at the first step so each run reports the end point once: at the first
                ' step where the capped total reaches FEDEndPoint.
                If i = 1 Then j = False
                If FEDEndPoint <= FEDSum(fireroom, i) And j = False Then
                    Dim RESULTLOG As String
                    RESULTLOG = "FED(gases) Exceeded " & VB6.Format(FEDEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                    frmEndPoints.lblFED.Text = RESULTLOG
                    ' The newest message is put at the top of the log.
                    frmInputs.rtb_log.Text = RESULTLOG & vbCr & frmInputs.rtb_log.Text
                    j = 1
                End If
            Next i
            If NumberTimeSteps < 1 Then
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FED_gases_multi")
        End Try
    End Sub

    Sub FED_CO_iso13571_multi()
        Dim i, j As Integer
        Dim FEDO2Sum As Single
        Dim FEDCOSum As Double
        Dim FEDCO2Average As Single
        Dim OccupiedRoom As Integer
        Dim FEDD1, FEDD2 As Single
        Try
            If IsNothing(tim) = True Then Exit Sub
            If NumberTimeSteps < 1 Then Exit Sub
            ' Both sums restart at zero on each call, so redrawing does not add to the previous
            ' result.
            FEDO2Sum = 0 'in case of multiple redraws
            FEDCOSum = 0
            For i = 1 To NumberTimeSteps + 1
                ' This stops the loop if NumberTimeSteps + 1 goes past the rows held in tim.
                If i > tim.GetUpperBound(0) Then Exit For
                If tim(i, 1) > FEDPath(0, 0) And tim(i, 1) <= FEDPath(1, 0) Then
                    OccupiedRoom = FEDPath(2, 0)
                    StartOccupied = FEDPath(0, 0)
                    EndOccupied = FEDPath(1, 0)

                ElseIf tim(i, 1) > FEDPath(0, 1) And tim(i, 1) <= FEDPath(1, 1) Then
                    OccupiedRoom = FEDPath(2, 1)
                    StartOccupied = FEDPath(0, 1)
                    EndOccupied = FEDPath(1, 1)

                ElseIf tim(i, 1) > FEDPath(0, 2) And tim(i, 1) <= FEDPath(1, 2) Then
                    OccupiedRoom = FEDPath(2, 2)
                    StartOccupied = FEDPath(0, 2)
                    EndOccupied = FEDPath(1, 2)

                End If
                If OccupiedRoom = 0 Then
                    Continue For

                ElseIf OccupiedRoom > NumberRooms Then
                    Exit Sub
                End If
                If tim(i, 1) > StartOccupied And tim(i, 1) <= EndOccupied Then
                    'If you are in the upper layer
                    'After start and before End time loop
                    If layerheight(OccupiedRoom, i) <= MonitorHeight Then
                        If CSng(O2VolumeFraction(OccupiedRoom, i, 1)) < 0.13 Then
                            FEDO2Sum = FEDO2Sum + (((timestep / 60) / Math.Exp(8.13 - (0.54 * (20.9 - (O2VolumeFraction(OccupiedRoom, i, 1) * 100 + O2VolumeFraction(OccupiedRoom, i - 1, 1) * 100) / 2)))))
                        End If
                        ' Unlike FED_gases_multi, any CO2 above zero applies the exp(0.2*%CO2)
                        ' factor here.
                        If CO2VolumeFraction(OccupiedRoom, i, 1) > 0 Then
                            FEDD1 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i, 1) * 100)
                            FEDD2 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i - 1, 1) * 100)
                        Else
                            FEDD1 = 1.0#
                            FEDD2 = 1.0#
                        End If
                        'Give the FED in terms of reaching the level assuming a constant
                        'concentration
                        FEDCO2Average = (FEDD1 + FEDD2) / 2
                        If CSng(COVolumeFraction(OccupiedRoom, i, 1)) > CSng(COVolumeFraction(OccupiedRoom, 1, 1)) Then
                            ' The CO dose here is linear in ppm: timestep/2,100,000 * ppm. At 1000
                            ' ppm and a 60 s step this adds 60*1000/2.1e6 = 0.0286, before the CO2
                            ' factor.
                            FEDCOSum = FEDCOSum + timestep / 2100000 * FEDCO2Average * ((COVolumeFraction(OccupiedRoom, i, 1) + COVolumeFraction(OccupiedRoom, i - 1, 1)) / 2 * 1000000)
                        End If
                    Else 'if below the plume layer otherwise (lower layer) ..
                        If CSng(O2VolumeFraction(OccupiedRoom, i, 2)) < 0.13 Then
                            FEDO2Sum = FEDO2Sum + (((timestep / 60) / Math.Exp(8.13 - (0.54 * (20.9 - (O2VolumeFraction(OccupiedRoom, i, 2) * 100 + O2VolumeFraction(OccupiedRoom, i - 1, 2) * 100) / 2)))))
                        End If
                        If CO2VolumeFraction(OccupiedRoom, i, 2) > 0 Then
                            FEDD1 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i, 2) * 100)
                            FEDD2 = Math.Exp(0.2 * CO2VolumeFraction(OccupiedRoom, i - 1, 2) * 100)
                        Else
                            FEDD1 = 1.0#
                            FEDD2 = 1.0#
                        End If
                        'Give the FED in terms of reaching the level assuming a constant
                        'concentration
                        FEDCO2Average = (FEDD1 + FEDD2) / 2
                        If CSng(COVolumeFraction(OccupiedRoom, i, 2)) > CSng(COVolumeFraction(OccupiedRoom, 1, 2)) Then
                            FEDCOSum = FEDCOSum + timestep / 2100000 * FEDCO2Average * ((COVolumeFraction(OccupiedRoom, i, 2) + COVolumeFraction(OccupiedRoom, i - 1, 2)) / 2 * 1000000)
                        End If
                    End If
                End If ' before time > Start, After < t < End conditional

                If FEDO2Sum + FEDCOSum < 1 Then
                    FEDSum(fireroom, i) = FEDO2Sum + FEDCOSum
                Else
                    FEDSum(fireroom, i) = 1
                End If
                If i = 1 Then j = False
                If FEDEndPoint <= FEDSum(fireroom, i) And j = False Then
                    Dim RESULTLOG As String
                    RESULTLOG = "FED(CO) Exceeded " & VB6.Format(FEDEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                    frmEndPoints.lblFED.Text = RESULTLOG
                    frmInputs.rtb_log.Text = RESULTLOG & vbCr & frmInputs.rtb_log.Text
                    j = 1
                End If
            Next i
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FED_CO_iso13571_multi")
        End Try
    End Sub

    Sub FED_thermal_iso13571_multi()
        'ISO13473 - 1997 now eliminate.
        Dim i, room, occupiedroom As Integer
        Dim FEDD, FEDDusum As Single
        Dim TTLowerC As Single
        Dim SurfaceFlux As Double
        Dim j As Short
        Dim emissivity As Double
        'can't exceed FED = 1.
        'This assume that the thermal FED is determined by the
        'heat flux to a surface, not the gas temperature.  Based on
        'work done at NIST (Purser?); was ISO13571 earlier and ISO 13473 (revised)..
        'Purser has working model of skin exposed to conv/rad heating
        'In a gas stream
        'The following only applies to heating of the nose from above
        'the conv/rad fluxes are faked for now
        Try
            If IsNothing(tim) = True Then Exit Sub
            For i = 1 To NumberTimeSteps + 1
                SurfaceFlux = 0
                FEDD = 0
                If i > tim.GetUpperBound(0) Then Exit For
                If tim(i, 1) > FEDPath(0, 0) And tim(i, 1) <= FEDPath(1, 0) Then
                    occupiedroom = FEDPath(2, 0)
                    StartOccupied = FEDPath(0, 0)
                    EndOccupied = FEDPath(1, 0)

                ElseIf tim(i, 1) > FEDPath(0, 1) And tim(i, 1) <= FEDPath(1, 1) Then
                    occupiedroom = FEDPath(2, 1)
                    StartOccupied = FEDPath(0, 1)
                    EndOccupied = FEDPath(1, 1)

                ElseIf tim(i, 1) > FEDPath(0, 2) And tim(i, 1) <= FEDPath(1, 2) Then
                    occupiedroom = FEDPath(2, 2)
                    StartOccupied = FEDPath(0, 2)
                    EndOccupied = FEDPath(1, 2)

                End If
                'To make sure surface radiation calculated for each room (not just the occupied room)
                For room = 1 To NumberRooms
                    Call Radiation_to_Surface(room, layerheight(room, i), uppertemp(room, i), CO2MassFraction(room, i, 1), H2OMassFraction(room, i, 1), SurfaceFlux, UpperVolume(room, i), OD_upper(room, i), MonitorHeight, emissivity)
                    'Radiant threshold for incapacitation
                    'threshold for pain 2.5 kw/ m^2; incapacitation 7.7 kw/m^2
                    'put in upper emissivity to correct the calc if you use it
                    'when doing comparisons
                    upperemissivity(room, i) = emissivity
                    SurfaceRad(room, i) = SurfaceFlux
                    'assume get pain when reagh 1.7kw/m^2 and incapact at 6.0 kw/m^2
                    'FED pain = 1/(55*exp(-0.8*ln(Q)) where Q is the surface flux more than 1.7KW/m^2
                Next room
                If occupiedroom = 0 Then
                    Continue For

                ElseIf occupiedroom > NumberRooms Then
                    Exit Sub
                End If
                If tim(i, 1) > StartOccupied And tim(i, 1) <= EndOccupied Then
                    'just use the average incident radiative flux over the time
                    'interval.
                    If SurfaceRad(occupiedroom, i) > 2.5 Then FEDD = timestep / (414 * ((SurfaceRad(occupiedroom, i) + SurfaceRad(occupiedroom, i - 1)) / 2) ^ (-1.56))
                    'Temp is average between the two temperatures.
                    If MonitorHeight > layerheight(occupiedroom, i) Then
                        TTLowerC = ((uppertemp(occupiedroom, i) + uppertemp(occupiedroom, i - 1)) / 2) - 273
                    Else : TTLowerC = ((lowertemp(occupiedroom, i) + lowertemp(occupiedroom, i - 1)) / 2) - 273
                    End If
                    ' The convective dose is timestep * T^3.4 / 3e9, added only above 25 °C. At
                    ' 100 °C, 100^3.4 = 6.31e6, giving 0.0021 per second of timestep.
                    If TTLowerC > 25 Then 'assume that fluxes less than this effect skin temp appreciably
                        FEDD = FEDD + timestep / (3000000000.0# * (TTLowerC ^ (-3.4)))
                    End If
                    FEDDusum = FEDDusum + FEDD
                End If 'After start and before End time loop
                ' The thermal total is capped at 1 and always written to the fireroom row of
                ' FEDRadSum.
                If FEDDusum < 1 Then
                    FEDRadSum(fireroom, i) = FEDDusum
                Else
                    FEDRadSum(fireroom, i) = 1
                End If
                If i = 1 Then j = False
                If TargetEndPoint <= FEDRadSum(fireroom, i) And j = False Then
                    Dim RESULTLOG As String
                    RESULTLOG = "FED(thermal) Exceeded " & VB6.Format(TargetEndPoint, "") & " at " & VB6.Format(tim(i, 1), "0.0") & " Seconds."
                    frmEndPoints.lblTarget.Text = RESULTLOG
                    frmInputs.rtb_log.Text = RESULTLOG & vbCr & frmInputs.rtb_log.Text
                    j = 1
                End If
            Next i
        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in FED_thermal_iso13571_multi")
            Exit Sub
        End Try
    End Sub '	fed_thermal_iso13571_multi

End Module
