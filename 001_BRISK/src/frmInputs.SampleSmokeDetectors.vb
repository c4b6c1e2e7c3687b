' Draws Latin hypercube samples for four smoke detector inputs and stores them in the form's
' result arrays, one column per realization. For each distribution record with a matching varname,
' the unit interval is cut into c equal strata and one uniform point is drawn in each. Those
' points are mapped through the inverse CDF of the record's distribution. The c values are then
' written into the row given by the record's id in random order. Each variable therefore covers
' every stratum, while its pairing with other variables across realizations is random. The shared
' tempdatain field and the local arrays are rebuilt or reset for each variable.
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats

Partial Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' oSmokeDets is read only for its Count. Items of osdDistributions are late-bound and need
    ''' varname, id, distribution, mean, variance, lbound, ubound, mode and varvalue. c comes from
    ''' the iteration text box, so it must parse as an integer of at least 1. The row index is
    ''' item.id - 1, so ids are 1-based; each target array needs that row and c columns.
    ''' </summary>
    Private Sub SampleSmokeDetData_LHS2(ByRef oSmokeDets As Object, ByRef osdDistributions As Object)
        ' am places each point inside its stratum and is built with the form's seed; ia picks
        ' shuffle positions from 1 to c.
        Dim am, ia As RandGenUniform
        Dim el As Integer
        Dim c As Integer
        Dim i As Integer
        Dim j, j1 As Integer
        ' Cumulative probabilities of lbound and ubound under a Normal distribution, used to clamp
        ' stratum points.
        Dim ehatmax, ehatmin As Double

        '   ***Samples Smoke Detector, subdetector and fire protection steps for 
        '   latin hypercube samples

        '       c is total realizations
        c = CInt(txtNumberIterations.Text)

        '       Pick the random indexes for latin hypercube sampling
        If c = 1 Then
        Else
            ' With one realization there is nothing to shuffle, so ia stays Nothing and the
            ' shuffle loops use position 1 instead of calling it.
            ia = New RandGenUniform(1, c)
        End If
        am = New RandGenUniform(0, 1, seed)

        '       Distance temp arrays used with maximum number of latin 
        '       hypercube samples

        Dim ded(c) As Integer, ead2(c - 1) As Double
        ' ded runs from 0 to c so a position from 1 to c can be flagged directly, and ead2 holds
        ' the c mapped values before shuffling. tempdatain is a form field resized here, so it
        ' only ever holds the points of the variable being sampled.
        ReDim tempdatain(c - 1)

        '       j total number of objects of this class

        j = oSmokeDets.Count()

        Try

            '       Assign values to latin hypercube sampling groups
            '       Step 1
            '       Start with the smoke detector characteristics

            For Each item In osdDistributions
                ' Each of the four blocks repeats the same three steps for its variable: draw
                ' stratum points, map them through the distribution, shuffle them into the result
                ' row. Records with any other varname are passed over.
                If item.varname = "OD" Then
                    j1 = item.id
                    For i = 1 To c
                        ' Point i lies in stratum [(i-1)/c, i/c). With c = 4, i = 3 and am.Next =
                        ' 0.5 it is 0.25 * 0.5 + 0.5 = 0.625, so each quarter of the interval gets
                        ' one point.
                        tempdatain(i - 1) = (1 / c) * am.Next + (i - 1) / c
                    Next i

                    ' Names are matched exactly; any other string, including an empty one, falls
                    ' through to the constant branch.
                    If item.distribution = "Normal" Then
                        Dim distNormal As New NormalDistribution(item.mean, item.variance)
                        ehatmax = distNormal.CDF(item.ubound)
                        ehatmin = distNormal.CDF(item.lbound)
                        ' Points outside the probability range between the bounds are clamped in
                        ' place, so they map back to lbound or ubound themselves. With CDF(ubound)
                        ' = 0.9 and c = 10, the top stratum's point becomes 0.9 and yields ubound.
                        For i = 0 To c - 1
                            If tempdatain(i) < ehatmin Then tempdatain(i) = ehatmin
                            If tempdatain(i) > ehatmax Then tempdatain(i) = ehatmax
                        Next i
                        For i = 0 To c - 1
                            ead2(i) = distNormal.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Uniform" Then
                        ' No clamping here, since the uniform and triangular inverse CDFs already
                        ' stay between lbound and ubound.
                        Dim distUniform As New UniformDistribution(item.lbound, item.ubound)
                        For i = 0 To c - 1
                            ead2(i) = distUniform.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Triangular" Then
                        Dim distTriangular As New TriangularDistribution(item.lbound, item.ubound, item.mode)
                        For i = 0 To c - 1
                            ead2(i) = distTriangular.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Log Normal" Then
                        ' The square root of item.variance is passed here, while the Normal branch
                        ' passes item.variance unchanged.
                        Dim distLognormal As New LognormalDistribution(item.mean, Math.Sqrt(item.variance))
                        For i = 0 To c - 1
                            ead2(i) = distLognormal.InverseCDF(tempdatain(i))
                        Next i
                    Else
                        For i = 0 To c - 1
                            ' Any other distribution name makes the variable constant, and every
                            ' realization gets varvalue converted through Decimal.
                            ead2(i) = CDec(item.varvalue)
                        Next i
                    End If

                    '                      re-randomize radial distances to simulate shuffle
                    '                     end of latin hypercube sampling for a random variable

                    '                       Randomize_Renamed next latin hypercube sampling values
                    '                      into a new vector

                    ReDim ded(c)
                    ' ded was cleared just above. Without that reset, every flag from the previous
                    ' variable would still be set and this loop would never end.
                    i = 1
                    Do Until i > c
                        If c = 1 Then
                            el = 1
                        Else
                            ' CInt rounds the uniform draw to a whole position from 1 to c.
                            el = CInt(ia.Next)
                        End If
                        ' A draw that hits a used position is skipped and i does not advance, so
                        ' after c accepted draws each ead2 value lands exactly once. Example with
                        ' c = 3: draws 2, 2, 3, 1 fill columns 0, 1, 2 with ead2(1), ead2(2),
                        ' ead2(0), and the second 2 is rejected.
                        If ded(el) = 0 And el <= c Then
                            ' j1 - 1 converts the 1-based record id to a row, and i - 1 is the
                            ' realization column.
                            mc_SDOD(j1 - 1, i - 1) = ead2(el - 1)
                            ded(el) = 1
                            i = i + 1
                        End If
                    Loop

                End If

                '            & sdr & sdr

                If item.varname = "sdr" Then
                    ' Same steps as for OD, with results going to mc_SDRadialDist.
                    j1 = item.id
                    For i = 1 To c
                        tempdatain(i - 1) = (1 / c) * am.Next + (i - 1) / c
                    Next i

                    If item.distribution = "Normal" Then
                        Dim distNormal As New NormalDistribution(item.mean, item.variance)
                        ehatmax = distNormal.CDF(item.ubound)
                        ehatmin = distNormal.CDF(item.lbound)
                        For i = 0 To c - 1
                            If tempdatain(i) < ehatmin Then tempdatain(i) = ehatmin
                            If tempdatain(i) > ehatmax Then tempdatain(i) = ehatmax
                        Next i
                        For i = 0 To c - 1
                            ead2(i) = distNormal.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Uniform" Then
                        Dim distUniform As New UniformDistribution(item.lbound, item.ubound)
                        For i = 0 To c - 1
                            ead2(i) = distUniform.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Triangular" Then
                        Dim distTriangular As New TriangularDistribution(item.lbound, item.ubound, item.mode)
                        For i = 0 To c - 1
                            ead2(i) = distTriangular.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Log Normal" Then
                        Dim distLognormal As New LognormalDistribution(item.mean, Math.Sqrt(item.variance))
                        For i = 0 To c - 1
                            ead2(i) = distLognormal.InverseCDF(tempdatain(i))
                        Next i
                    Else
                        For i = 0 To c - 1
                            ead2(i) = CDec(item.varvalue)
                        Next i
                    End If

                    '                      re-randomize radial distances to simulate shuffle
                    '                     end of latin hypercube sampling for a random variable

                    '                       Randomize_Renamed next latin hypercube sampling values
                    '                      into a new vector

                    ReDim ded(c)
                    i = 1
                    Do Until i > c
                        If c = 1 Then
                            el = 1
                        Else
                            el = CInt(ia.Next)
                        End If
                        ' Same reject-and-retry shuffle, filling row j1 - 1 of mc_SDRadialDist.
                        If ded(el) = 0 And el <= c Then
                            mc_SDRadialDist(j1 - 1, i - 1) = ead2(el - 1)
                            ded(el) = 1
                            i = i + 1
                        End If
                    Loop

                End If

                '            & sdz & sdz

                If item.varname = "sdz" Then
                    ' Same steps as for OD, with results going to mc_SDZ.
                    j1 = item.id
                    For i = 1 To c
                        tempdatain(i - 1) = (1 / c) * am.Next + (i - 1) / c
                    Next i

                    If item.distribution = "Normal" Then
                        Dim distNormal As New NormalDistribution(item.mean, item.variance)
                        ehatmax = distNormal.CDF(item.ubound)
                        ehatmin = distNormal.CDF(item.lbound)
                        For i = 0 To c - 1
                            If tempdatain(i) < ehatmin Then tempdatain(i) = ehatmin
                            If tempdatain(i) > ehatmax Then tempdatain(i) = ehatmax
                        Next i
                        For i = 0 To c - 1
                            ead2(i) = distNormal.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Uniform" Then
                        Dim distUniform As New UniformDistribution(item.lbound, item.ubound)
                        For i = 0 To c - 1
                            ead2(i) = distUniform.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Triangular" Then
                        Dim distTriangular As New TriangularDistribution(item.lbound, item.ubound, item.mode)
                        For i = 0 To c - 1
                            ead2(i) = distTriangular.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Log Normal" Then
                        Dim distLognormal As New LognormalDistribution(item.mean, Math.Sqrt(item.variance))
                        For i = 0 To c - 1
                            ead2(i) = distLognormal.InverseCDF(tempdatain(i))
                        Next i
                    Else
                        For i = 0 To c - 1
                            ead2(i) = CDec(item.varvalue)
                        Next i
                    End If

                    '                      re-randomize radial distances to simulate shuffle
                    '                     end of latin hypercube sampling for a random variable

                    '                       Randomize_Renamed next latin hypercube sampling values
                    '                      into a new vector

                    ReDim ded(c)
                    i = 1
                    Do Until i > c
                        If c = 1 Then
                            el = 1
                        Else
                            el = CInt(ia.Next)
                        End If
                        If ded(el) = 0 And el <= c Then
                            mc_SDZ(j1 - 1, i - 1) = ead2(el - 1)
                            ded(el) = 1
                            i = i + 1
                        End If
                    Loop
                End If


                '            & charlength & charlength

                If item.varname = "charlength" Then
                    ' Same steps as for OD, with results going to mc_SDcharlength.
                    j1 = item.id
                    For i = 1 To c
                        tempdatain(i - 1) = (1 / c) * am.Next + (i - 1) / c
                    Next i

                    If item.distribution = "Normal" Then
                        Dim distNormal As New NormalDistribution(item.mean, item.variance)
                        ehatmax = distNormal.CDF(item.ubound)
                        ehatmin = distNormal.CDF(item.lbound)
                        For i = 0 To c - 1
                            If tempdatain(i) < ehatmin Then tempdatain(i) = ehatmin
                            If tempdatain(i) > ehatmax Then tempdatain(i) = ehatmax
                        Next i
                        For i = 0 To c - 1
                            ead2(i) = distNormal.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Uniform" Then
                        Dim distUniform As New UniformDistribution(item.lbound, item.ubound)
                        For i = 0 To c - 1
                            ead2(i) = distUniform.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Triangular" Then
                        Dim distTriangular As New TriangularDistribution(item.lbound, item.ubound, item.mode)
                        For i = 0 To c - 1
                            ead2(i) = distTriangular.InverseCDF(tempdatain(i))
                        Next i
                    ElseIf item.distribution = "Log Normal" Then
                        Dim distLognormal As New LognormalDistribution(item.mean, Math.Sqrt(item.variance))
                        For i = 0 To c - 1
                            ead2(i) = distLognormal.InverseCDF(tempdatain(i))
                        Next i
                    Else
                        For i = 0 To c - 1
                            ead2(i) = CDec(item.varvalue)
                        Next i
                    End If

                    '                      re-randomize radial distances to simulate shuffle
                    '                     end of latin hypercube sampling for a random variable

                    '                       Randomize_Renamed next latin hypercube sampling values
                    '                      into a new vector

                    ReDim ded(c)
                    i = 1
                    Do Until i > c
                        If c = 1 Then
                            el = 1
                        Else
                            el = CInt(ia.Next)
                        End If
                        If ded(el) = 0 And el <= c Then
                            mc_SDcharlength(j1 - 1, i - 1) = ead2(el - 1)
                            ded(el) = 1
                            i = i + 1
                        End If
                    Loop
                End If


            Next

        Catch ex As Exception
            ' Any failure ends sampling for the remaining variables. The message is shown and the
            ' exception goes on to the caller.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in DFG.vb SampleSmokeDetData_LHS2")
            ' Throw with no argument keeps the original stack trace. Rows already written for
            ' earlier variables stay in their arrays.
            Throw
        End Try

    End Sub

End Class
