' Builds Latin Hypercube samples for the per-vent input variables of a Monte Carlo run and stores
' them in the shared GLOBAL_Renamed tables, one row per vent and one column per iteration. The
' single method makes ten passes over the distribution entries, one pass per variable name, from
' height to duration. Each pass first draws one uniform probability in each of n equal strata of
' [0,1). It then maps those probabilities through the entry's Normal, Uniform, Triangular or Log
' Normal inverse CDF, or repeats a constant. Finally it shuffles the results into the iteration
' columns with a rejection loop. Two random generators are shared by all passes, so the order of
' passes and of entries affects which values each table receives.
Option Explicit On
Option Strict Off

Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Entries are read late-bound through their distribution, varname, varvalue, id, mean,
    ''' variance, lbound, ubound and mode members. n, the iteration count, sets both the number of
    ''' strata and the number of columns written. Tables for a variable get rows only for vents
    ''' whose entries carry that varname; other rows keep whatever they held. If one vent has two
    ''' entries with the same varname, the later entry in the collection overwrites the earlier
    ''' one's row.
    ''' </summary>
    Private Sub SampleVentData_LHS2(ByRef oVents As Object, ByRef oVentDistributions As Object)
        ' CInt runs before the Try block, so text that does not convert raises an exception with
        ' no message box from this method.
        Dim numberiterations As Integer = CInt(Me.txtNumberIterations.Text)
        Dim binrandom As RandGenUniform
        ' With a single iteration no bin generator is built and binrandom stays Nothing; every
        ' shuffle loop below checks for n = 1 and uses a fixed bin instead, so that check must
        ' stay wherever binrandom.Next is called.
        If numberiterations = 1 Then GoTo skip
        ' Draws span 1 to n, matching the bin numbers used as raninput indices; Next yields
        ' fractional values, and storing one into the Integer output rounds it to the nearest
        ' whole number, ties to even.
        binrandom = New RandGenUniform(1, numberiterations)
skip:
        Dim k As Integer
        Dim j As Integer
        Dim ubound As Double
        Dim lbound As Double
        Dim output As Integer
        ' Only this generator receives DFG.seed, and it is shared by every pass, so the values a
        ' vent gets for a variable depend on how many draws earlier passes and entries used;
        ' reordering the passes or the collection changes results for the same seed.
        Dim lhsrandom As New RandGenUniform(0, 1, DFG.seed)
        Dim raninput() As Integer
        ' Sized n + 1 so that bin numbers 1 to n index it directly; slot 0 is never marked.
        ReDim raninput(numberiterations)
        Dim Yinput() As Double
        ReDim Yinput(numberiterations - 1)
        ' ReDim without Preserve clears tempdatain and gives it n slots, one stratified
        ' probability per iteration, reused by every pass.
        ReDim tempdatain(numberiterations - 1)
        Dim alljs As New Integer
        alljs = oVents.Count
        Try
            ' Height pass: the whole collection is scanned and only entries whose varname is
            ' exactly "height" are sampled; all others are skipped in this pass and picked up by
            ' later passes.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' The vent id is taken as 1-based; it becomes the 0-based table row below, so an
                ' id of 0 would point at row -1.
                If loc_variable_name = "height" Then


                    'define samples with Latin Hypercube Sampling
                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' Stratum k covers [(k-1)/n, k/n); the uniform draw places a point inside
                        ' it. With n = 4, k = 3 and a draw of 0.5 the point is 0.25 * 0.5 + 0.5 =
                        ' 0.625, inside [0.5, 0.75). Points come out in rising order and are
                        ' shuffled only later.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        ' Only the Normal branch bounds its samples: the lbound and ubound members
                        ' are turned into probabilities and the stratified points are clamped to
                        ' that range before inversion.
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' From here ubound and lbound hold CDF probabilities, not variable values;
                        ' they are overwritten in each Normal pass.
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            ' Clamping pins out-of-range points to the bound itself. If
                            ' CDF(lbound) is 0.1, a point of 0.05 becomes 0.1 and inverts back to
                            ' lbound, so several iterations can share exactly the bound value
                            ' rather than being redrawn.
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            ' Inverse CDF turns each stratified probability into a value of the
                            ' variable, keeping one value per probability stratum; Yinput(j) is
                            ' still in stratum order.
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        ' Here lbound and ubound are passed as the interval itself, so inverted
                        ' values already lie inside it and no clamping is done.
                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        ' The mode member sets the peak between lbound and ubound; inverting keeps
                        ' the stratum order, and no clamping is applied.
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        ' The variance member is square-rooted before it is passed, whereas the
                        ' Normal branch passes it unchanged; lbound and ubound are not used by
                        ' this branch.
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        ' Any distribution string not matching one of the four names exactly falls
                        ' here, so every iteration receives varvalue; the Single goes through its
                        ' string form and back to Double under Option Strict Off.
                        For j = 0 To numberiterations - 1
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    ' Rejection shuffle: column k takes a random unused bin, so each of the n
                    ' sampled values lands in exactly one column; k only moves on when a draw is
                    ' accepted, so the loop repeats draws until all n bins are used.
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' Rounded draws from 1 to n name the bin whose value will fill column
                            ' k.
                            output = binrandom.Next
                        End If
                        ' VB's And evaluates both sides, so raninput(output) is read even when the
                        ' size test fails; output must stay within 0 to n, which the generator
                        ' range and array size ensure.
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Trace with n = 3: draws rounding to 2, 2, 3, 1 give column 0
                            ' Yinput(1), reject the repeated 2, then give column 1 Yinput(2) and
                            ' column 2 Yinput(0).
                            GLOBAL_Renamed.mc_vent_height(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            ' With few free bins left most draws are rejected, so the expected
                            ' draw count grows faster than n, roughly n times the natural log of
                            ' n.
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Width pass: the same sampling and shuffle as the height pass, applied to entries
            ' named "width", continuing the same lhsrandom stream the height pass used.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' Only exact "width" names are taken; varname spelled another way is ignored by
                ' every pass.
                If loc_variable_name = "width" Then

                    'define samples with Latin Hypercube Sampling
                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' tempdatain is rewritten in full for each matching entry, so nothing from
                        ' the previous pass or vent carries over.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' Same clamping scheme: if CDF(ubound) is 0.95, any point above 0.95 is
                        ' set to 0.95 and inverts to ubound itself.
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        ' Constructed per entry, so each vent may have its own interval.
                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            ' A constant entry still goes through the shuffle below; all n columns
                            ' get the same value whatever order the bins are taken in.
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' Draws here continue binrandom's stream from the height pass;
                            ' binrandom is shared by all passes just like lhsrandom.
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Row tempvent - 1 and column k - 1 of mc_vent_width; the table must
                            ' already have at least as many rows as the largest vent id and n
                            ' columns.
                            GLOBAL_Renamed.mc_vent_width(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Probability pass: entries named "prob" fill mc_ventprob with the same stratify,
            ' invert and shuffle steps.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' Entries carrying the other nine names are skipped here; each entry is handled in
                ' at most one pass.
                If loc_variable_name = "prob" Then


                    'define samples with Latin Hypercube Sampling
                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' With n = 5, k = 5 and a draw of 0.9 the point is 0.2 * 0.9 + 0.8 = 0.98,
                        ' in the top stratum [0.8, 1).
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' If lbound is above ubound, the first clamp lifts every point to
                        ' CDF(lbound) and the second then lowers it to CDF(ubound), so all points
                        ' end at CDF(ubound).
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        ' lbound and ubound here are the prob entry's own members, read late-bound
                        ' from the current entry.
                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            ' varvalue was read into a Single, so the stored constant carries only
                            ' Single precision.
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            ' With one iteration bin 1 is taken at once, so column 0 gets the sole
                            ' sample, which for a distribution came from a point anywhere in
                            ' [0,1).
                            output = 1
                        Else
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Fills mc_ventprob; with n iterations each vent row receives exactly
                            ' n entries, columns 0 to n - 1.
                            GLOBAL_Renamed.mc_ventprob(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' HOreliability pass, writing mc_HOreliability; unlike the other passes its varname
            ' test appears after the entry fields are read with no blank gap, but the steps are
            ' the same.
            For Each oCurrentVent In oVentDistributions
                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id


                ' The comparison is against the mixed-case text "HOreliability", so the entry's
                ' varname must carry that same spelling.
                If loc_variable_name = "HOreliability" Then
                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' One lhsrandom draw per stratum, n draws per matching entry, further
                        ' advancing the stream shared with all other passes.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        ' The same variance member is passed unchanged here and square-rooted in
                        ' the Log Normal branch below.
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        ' Points in tempdatain stay in stratum order, so Yinput rises from lbound
                        ' toward ubound before the shuffle.
                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        ' Log Normal values come out in rising order, one per stratum, until the
                        ' shuffle below mixes them.
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            ' Fixed bin 1 avoids touching binrandom, which is Nothing when n is 1.
                            output = 1
                        Else
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Each accepted draw marks its bin so no sampled value is written
                            ' twice for the same vent.
                            GLOBAL_Renamed.mc_HOreliability(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Integrity pass: entries named "integrity" fill mc_integrity by the same steps.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' An entry whose varname matches none of the ten pass names is read in every pass
                ' but never sampled.
                If loc_variable_name = "integrity" Then


                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' Stratum width is 1 / n; with n = 10 and k = 1 a draw of 0.3 gives 0.03,
                        ' in [0, 0.1).
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ubound = dist.CDF(oCurrentVent.ubound)
                        ' A Normal entry whose lbound lies far below its mean gives a CDF near 0,
                        ' so clamping then alters only the lowest strata if any.
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            ' Values left at a clamp bound invert to exactly lbound or ubound.
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        ' Argument order is lbound, ubound, then mode.
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            ' All n slots get one value, so the shuffle writes a row of identical
                            ' entries.
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            output = binrandom.Next
                        End If
                        ' A rejected draw leaves k unchanged and loops for another draw.
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Writes row tempvent - 1 of mc_integrity; columns follow the order in
                            ' which bins are accepted, not the stratum order.
                            GLOBAL_Renamed.mc_integrity(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Maximum opening pass: entries named "maxopening" fill mc_maxopening.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' "maxopening" and "maxopeningtime" are distinct exact names; each has its own
                ' pass and table.
                If loc_variable_name = "maxopening" Then


                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' Every stratum gets exactly one point, so across the n columns the sample
                        ' covers each 1 / n slice of probability once.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        ' The bounds from this entry define both the CDF range for clamping and,
                        ' by inversion, the extreme values a column can take.
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            ' The constant path ignores lbound, ubound, mean and variance; only
                            ' varvalue is used.
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' Returned values are rounded into whole bin numbers before use as an
                            ' index.
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Writes row tempvent - 1 of mc_maxopening; the same column number in
                            ' other tables may hold a value from a different stratum, since each
                            ' pass shuffles separately.
                            GLOBAL_Renamed.mc_maxopening(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Maximum opening time pass: entries named "maxopeningtime" fill mc_maxopeningtime.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' Only an exact "maxopeningtime" name is taken here.
                If loc_variable_name = "maxopeningtime" Then


                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' tempdatain has n slots from the ReDim at the start, matching the loop
                        ' bound k = n.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' For a Normal entry with mean 5 and bounds symmetric about 5, the two CDF
                        ' values are equal distances from 0.5, so clamping trims both tails alike.
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        ' The square root of the variance member is the second argument; the mean
                        ' member is passed unchanged.
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' binrandom is shared with all earlier passes, so its stream continues
                            ' where the gastemp-preceding passes left it.
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Fills mc_maxopeningtime at row tempvent - 1 and column k - 1.
                            GLOBAL_Renamed.mc_maxopeningtime(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Gas temperature pass: entries named "gastemp" fill mc_gastemp.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' Exact name "gastemp" selects the entries for this pass.
                If loc_variable_name = "gastemp" Then


                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' Points rise with k: with n = 2, k = 1 gives a value in [0, 0.5) and k =
                        ' 2 one in [0.5, 1).
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' ubound and lbound are CDF values for this gastemp entry only; the
                        ' previous entry's values are overwritten here.
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        ' A Uniform gastemp entry spreads its n values evenly across the interval,
                        ' one per equal slice.
                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            ' A constant gastemp entry puts varvalue into every column of its row.
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' A draw that rounds to an already used bin is discarded, not moved to
                            ' a neighbouring bin.
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Fills mc_gastemp; a vent with no gastemp entry leaves its row
                            ' unchanged.
                            GLOBAL_Renamed.mc_gastemp(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next
            ' Opening time pass: entries named "opentime" fill mc_vent_opentime.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' The name tested is "opentime", while the table written is mc_vent_opentime.
                If loc_variable_name = "opentime" Then


                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' Same stratified points as every pass, drawn freshly for each matching
                        ' entry from the shared lhsrandom stream.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' The CDF bounds and clamping follow the same rules as the other Normal
                        ' branches.
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        ' Triangular values use the entry's lbound, ubound and mode, without
                        ' clamping.
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' Draws here follow all the draws made by earlier passes on the shared
                            ' binrandom.
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Writes row tempvent - 1 of mc_vent_opentime, one value per accepted
                            ' bin.
                            GLOBAL_Renamed.mc_vent_opentime(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next

            ' Duration pass, the last of the ten: entries named "duration" fill mc_vent_duration.
            For Each oCurrentVent In oVentDistributions


                Dim loc_variable_distribution As String = oCurrentVent.distribution
                Dim loc_variable_name As String = oCurrentVent.varname
                Dim loc_variable_value As Single = oCurrentVent.varvalue
                Dim loc_vent_id As Integer = oCurrentVent.id

                ' Exact "duration" name selects this pass's entries.
                If loc_variable_name = "duration" Then


                    'define samples with Latin Hypercube Sampling

                    Dim tempvent As Integer = loc_vent_id
                    Dim numberlhsbins As Integer = numberiterations
                    For k = 1 To numberlhsbins
                        ' Once more n points, one per stratum, read from the shared lhsrandom
                        ' stream.
                        tempdatain(k - 1) = (1 / numberiterations * lhsrandom.Next() + (k - 1) / numberiterations)
                    Next k

                    'START NORMAL DISTRIBUTION
                    If loc_variable_distribution = "Normal" Then
                        Dim dist As NormalDistribution = New NormalDistribution(oCurrentVent.mean, oCurrentVent.variance)
                        ' CDF bounds from the duration entry's own lbound and ubound.
                        ubound = dist.CDF(oCurrentVent.ubound)
                        lbound = dist.CDF(oCurrentVent.lbound)
                        For k = 0 To numberiterations - 1
                            If tempdatain(k) < lbound Then tempdatain(k) = lbound
                            If tempdatain(k) > ubound Then tempdatain(k) = ubound
                        Next k
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END NORMAL DISTRIBUTION
                        'START UNIFORM DISTRIBUTION
                    ElseIf loc_variable_distribution = "Uniform" Then

                        ' Uniform duration values spread across lbound to ubound, one per stratum.
                        Dim dist As UniformDistribution = New UniformDistribution(oCurrentVent.lbound, oCurrentVent.ubound)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END UNIFORM DISTRIBUTION
                        'START TRIANGULAR DISTRIBUTION
                    ElseIf loc_variable_distribution = "Triangular" Then
                        Dim dist As TriangularDistribution = New TriangularDistribution(oCurrentVent.lbound, oCurrentVent.ubound, oCurrentVent.mode)
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j

                        'END TRIANGULAR DISTRIBUTION
                        'START LOG NORMAL DISTRIBUTION
                    ElseIf loc_variable_distribution = "Log Normal" Then
                        ' Log Normal duration values use the square root of the variance member.
                        Dim dist As LognormalDistribution = New LognormalDistribution(oCurrentVent.mean, Math.Sqrt(oCurrentVent.variance))
                        For j = 0 To numberiterations - 1
                            Yinput(j) = dist.InverseCDF(tempdatain(j))
                        Next j
                        'END Log Normal DISTRIBUTION
                        'END CONSTANT DISTRIBUTION
                    Else
                        For j = 0 To numberiterations - 1
                            ' A constant duration puts varvalue in every column of the row.
                            Yinput(j) = loc_variable_value.ToString
                        Next j
                    End If
                    'NEXT STEP IS TO CONDUCT LSH
                    raninput = New Integer(numberiterations) {}
                    k = 1
                    Do While k <= numberiterations
                        'Generate U from U(0,n)
                        If numberiterations = 1 Then
                            output = 1
                        Else
                            ' Final use of binrandom in the method.
                            output = binrandom.Next
                        End If
                        If raninput(output) = 0 And output <= numberiterations Then
                            ' Fills mc_vent_duration at row tempvent - 1 and column k - 1; after
                            ' this pass every matching entry of all ten names has its row filled.
                            GLOBAL_Renamed.mc_vent_duration(tempvent - 1, k - 1) = Yinput(output - 1)
                            raninput(output) = 1
                            k = k + 1
                        End If

                    Loop

                End If
            Next

        Catch ex As Exception
            ' After the message the exception goes on to the caller, which then starts no run
            ' from the partly filled tables.
            MsgBox(Err.Description, , "Exception in frminputs.vb SampleVentData_LHS2")
            ' Throw with no operand passes on the caught exception with its stack trace; the
            ' message box shows Err.Description, which VB fills from that same exception.
            Throw
        End Try

    End Sub
End Class
