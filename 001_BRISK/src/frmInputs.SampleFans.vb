' Generates Latin hypercube samples for fan input variables and writes them into per-fan,
' per-iteration arrays on the form. For each distribution record it builds one stratified uniform
' probability per iteration. It maps those probabilities through the chosen distribution's inverse
' CDF, then scatters the resulting values across iterations in random order. The seeded uniform
' generator is shared by every variable, so the values a variable receives depend on the order of
' records in the distribution collection. The iteration count is read from the form's text box on
' every call, and the scratch buffers are resized from it before sampling starts.
Imports System.Data.OleDb
Imports System.Math
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats
Imports CenterSpace.NMath.Stats.Random
Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Only records whose varname matches one of the four fan names are sampled, and other records
    ''' are skipped silently. Each matching record fills row id - 1 of its target array for columns
    ''' 0 to n - 1, so the target arrays must already hold at least id rows and n columns.
    ''' </summary>
    Private Sub SampleFanData_LHS2(ByRef oFans, ByRef ofanDistributions)

        ' Draws shuffle positions in the range 1 to n; the Double returned by Next is converted to
        ' Integer when it is stored in n1.
        Dim i As CenterSpace.NMath.Core.RandGenUniform
        Dim n, n1 As Integer
        Dim u As Integer
        ' Marks which sample positions, 1 to n, have already been placed; index 0 is never used.
        Dim flag() As Integer
        Dim temp() As Double
        ' n is the number of Monte Carlo iterations and so the number of strata per variable; a
        ' non-numeric entry makes CInt throw before the Try block is reached.
        n = CInt(txtNumberIterations.Text)
        ' With one iteration no shuffle generator is created, and each placement loop below takes
        ' position 1 directly instead of calling i.Next.
        If n = 1 Then
            ' 'if only one iteration then it is the mean value
        Else
            i = New RandGenUniform(1, n)
        End If
        Dim k As Integer
        Dim normcdfub, normcdflb As Double
        ' Seeding this generator makes the stratified probabilities repeatable for a given seed.
        ' It is created once, so successive variables continue one stream rather than restarting
        ' it.
        Dim r1 As New RandGenUniform(0, 1, seed)
        ReDim flag(n)
        ReDim temp(n - 1)
        ' tempdatain is a form-level buffer reused by every variable, so its contents are
        ' overwritten each time a record is processed.
        ReDim tempdatain(n - 1)

        Dim nFans As Integer = oFans.Count
        Try
            'many fan variables are read into this routine 
            'fanflowrate
            'fanreliability
            'fanstarttime
            'fanpressurelimit
            For Each fanfield In ofanDistributions
                If fanfield.varname = "fanflowrate" Then
                    Dim tableid As Integer = fanfield.id
                    ' Splits [0,1) into n equal strata and places one random point in each. For n
                    ' = 4, u = 3 and a draw of 0.5 this gives 0.5/4 + 2/4 = 0.625, which lies
                    ' inside the third stratum [0.5, 0.75).
                    For u = 1 To n
                        tempdatain(u - 1) = ((1 / n) * r1.Next) + ((u - 1) / n)
                    Next
                    'normal distribution
                    If fanfield.distribution = "Normal" Then
                        ' Built from the record's mean and variance fields; the bounds below are
                        ' applied in probability space rather than by rejecting samples.
                        Dim tempdist As New NormalDistribution(fanfield.mean, fanfield.variance)
                        normcdfub = tempdist.CDF(fanfield.ubound)
                        normcdflb = tempdist.CDF(fanfield.lbound)
                        ' Clamping the probabilities to [CDF(lbound), CDF(ubound)] keeps every
                        ' inverse-CDF value inside the bounds. If CDF(lbound) is 0.1 and the first
                        ' stratum point is 0.05, that point becomes 0.1 and its sample equals
                        ' lbound exactly, so several strata can collapse onto one bound. This loop
                        ' reuses u as its index, which is why u is set back to 1 before the
                        ' placement loop.
                        For u = 0 To n - 1 'truncate outliers beyond the bounds
                            If tempdatain(u) < normcdflb Then
                                tempdatain(u) = normcdflb
                            End If
                            If tempdatain(u) > normcdfub Then
                                tempdatain(u) = normcdfub
                            End If

                        Next
                        ' Maps each probability to a value of the distribution, so temp(k) comes
                        ' from stratum k; temp is therefore sorted in stratum order until it is
                        ' shuffled below.
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Uniform" Then
                        ' Uniform and triangular bounds are built into the distribution itself, so
                        ' these branches skip the clamping step.
                        Dim tempdist As New UniformDistribution(fanfield.lbound, fanfield.ubound)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Triangular" Then
                        Dim tempdist As New TriangularDistribution(fanfield.lbound, fanfield.ubound, fanfield.mode)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Log Normal" Then
                        ' The log-normal receives the square root of the variance field as its
                        ' second parameter, whereas the normal branch receives the variance
                        ' itself.
                        Dim tempdist As New LognormalDistribution(fanfield.mean, Sqrt(fanfield.variance))
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    Else
                        ' Any other distribution name, including an empty one, yields a constant:
                        ' every iteration gets varvalue, converted through Decimal into the Double
                        ' buffer.
                        For k = 0 To n - 1
                            temp(k) = CDec(fanfield.varvalue)
                        Next
                    End If
                    ' ReDim clears all flags to zero, so each variable gets its own full
                    ' permutation of positions.
                    ReDim flag(n)
                    u = 1
                    ' Rejection shuffle: random positions are drawn until each of the n samples
                    ' has been placed once, so column u - 1 receives the sample from a random
                    ' stratum. Random pairing across iterations keeps the different fan variables
                    ' from lining up by stratum order. More draws are rejected as the free
                    ' positions thin out.
                    Do While u <= n
                        If n = 1 Then 'if only one iteration then use the first element of temp
                            n1 = 1
                        Else
                            n1 = i.Next
                        End If
                        ' A position that is already flagged is ignored and another draw is taken,
                        ' and u only advances on a successful placement. And evaluates both sides,
                        ' so flag(n1) is read before the n1 <= n test; flag has n + 1 slots, so
                        ' indexes 0 to n stay in range.
                        If flag(n1) = 0 And n1 <= n Then
                            ' tableid is one-based, so fan 1 fills row 0, and iteration u - 1 is
                            ' the column.
                            mc_fanflowrate(tableid - 1, u - 1) = temp(n1 - 1)
                            flag(n1) = 1
                            u = u + 1

                        End If
                    Loop
                End If
                ' Repeats the stratify, transform and shuffle steps of the flow-rate block,
                ' writing to mc_fanIDreliability instead.
                If fanfield.varname = "fanreliability" Then
                    Dim tableid As Integer = fanfield.id


                    ' r1 continues from where the previous variable left off, so these strata get
                    ' fresh draws rather than copies of the flow-rate probabilities.
                    For u = 1 To n
                        tempdatain(u - 1) = ((1 / n) * r1.Next) + ((u - 1) / n)
                    Next
                    'normal distribution
                    If fanfield.distribution = "Normal" Then
                        Dim tempdist As New NormalDistribution(fanfield.mean, fanfield.variance)
                        normcdfub = tempdist.CDF(fanfield.ubound)
                        normcdflb = tempdist.CDF(fanfield.lbound)
                        For u = 0 To n - 1 'truncate outliers beyond the bounds
                            If tempdatain(u) < normcdflb Then
                                tempdatain(u) = normcdflb
                            End If
                            If tempdatain(u) > normcdfub Then
                                tempdatain(u) = normcdfub
                            End If

                        Next
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Uniform" Then
                        Dim tempdist As New UniformDistribution(fanfield.lbound, fanfield.ubound)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Triangular" Then
                        Dim tempdist As New TriangularDistribution(fanfield.lbound, fanfield.ubound, fanfield.mode)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Log Normal" Then
                        Dim tempdist As New LognormalDistribution(fanfield.mean, Sqrt(fanfield.variance))
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    Else
                        For k = 0 To n - 1
                            temp(k) = CDec(fanfield.varvalue)
                        Next
                    End If
                    ' The flags are cleared again because the flow-rate pass left every position
                    ' marked; without this the loop below could never place a sample.
                    ReDim flag(n)
                    u = 1
                    Do While u <= n
                        If n = 1 Then 'if only one iteration then use the first element of temp
                            n1 = 1
                        Else
                            n1 = i.Next
                        End If
                        If flag(n1) = 0 And n1 <= n Then
                            mc_fanIDreliability(tableid - 1, u - 1) = temp(n1 - 1)
                            flag(n1) = 1
                            u = u + 1

                        End If
                    Loop


                End If

                ' Same steps again, with results stored in mc_fanstarttime.
                If fanfield.varname = "fanstarttime" Then
                    Dim tableid As Integer = fanfield.id


                    For u = 1 To n
                        tempdatain(u - 1) = ((1 / n) * r1.Next) + ((u - 1) / n)
                    Next
                    'normal distribution
                    If fanfield.distribution = "Normal" Then
                        Dim tempdist As New NormalDistribution(fanfield.mean, fanfield.variance)
                        normcdfub = tempdist.CDF(fanfield.ubound)
                        normcdflb = tempdist.CDF(fanfield.lbound)
                        For u = 0 To n - 1 'truncate outliers beyond the bounds
                            If tempdatain(u) < normcdflb Then
                                tempdatain(u) = normcdflb
                            End If
                            If tempdatain(u) > normcdfub Then
                                tempdatain(u) = normcdfub
                            End If

                        Next
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Uniform" Then
                        Dim tempdist As New UniformDistribution(fanfield.lbound, fanfield.ubound)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Triangular" Then
                        Dim tempdist As New TriangularDistribution(fanfield.lbound, fanfield.ubound, fanfield.mode)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Log Normal" Then
                        Dim tempdist As New LognormalDistribution(fanfield.mean, Sqrt(fanfield.variance))
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    Else
                        For k = 0 To n - 1
                            temp(k) = CDec(fanfield.varvalue)
                        Next
                    End If
                    ReDim flag(n)
                    u = 1
                    Do While u <= n
                        If n = 1 Then 'if only one iteration then use the first element of temp
                            n1 = 1
                        Else
                            n1 = i.Next
                        End If
                        If flag(n1) = 0 And n1 <= n Then
                            mc_fanstarttime(tableid - 1, u - 1) = temp(n1 - 1)
                            flag(n1) = 1
                            u = u + 1

                        End If
                    Loop


                End If

                ' Last of the four recognised variables; its shuffled samples go to
                ' mc_fanpressurelimit.
                If fanfield.varname = "fanpressurelimit" Then
                    Dim tableid As Integer = fanfield.id

                    For u = 1 To n
                        tempdatain(u - 1) = ((1 / n) * r1.Next) + ((u - 1) / n)
                    Next
                    'normal distribution
                    If fanfield.distribution = "Normal" Then
                        Dim tempdist As New NormalDistribution(fanfield.mean, fanfield.variance)
                        normcdfub = tempdist.CDF(fanfield.ubound)
                        normcdflb = tempdist.CDF(fanfield.lbound)
                        For u = 0 To n - 1 'truncate outliers beyond the bounds
                            If tempdatain(u) < normcdflb Then
                                tempdatain(u) = normcdflb
                            End If
                            If tempdatain(u) > normcdfub Then
                                tempdatain(u) = normcdfub
                            End If

                        Next
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Uniform" Then
                        Dim tempdist As New UniformDistribution(fanfield.lbound, fanfield.ubound)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Triangular" Then
                        Dim tempdist As New TriangularDistribution(fanfield.lbound, fanfield.ubound, fanfield.mode)
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    ElseIf fanfield.distribution = "Log Normal" Then
                        Dim tempdist As New LognormalDistribution(fanfield.mean, Sqrt(fanfield.variance))
                        For k = 0 To n - 1
                            temp(k) = tempdist.InverseCDF(tempdatain(k))
                        Next
                    Else
                        For k = 0 To n - 1
                            temp(k) = CDec(fanfield.varvalue)
                        Next
                    End If
                    ' Each variable needs a fresh permutation, so the flags from the previous
                    ' record are discarded here as well.
                    ReDim flag(n)
                    u = 1
                    Do While u <= n
                        If n = 1 Then 'if only one iteration then use the first element of temp
                            n1 = 1
                        Else
                            n1 = i.Next
                        End If
                        If flag(n1) = 0 And n1 <= n Then
                            mc_fanpressurelimit(tableid - 1, u - 1) = temp(n1 - 1)
                            flag(n1) = 1
                            u = u + 1

                        End If

                    Loop
                End If

            Next
        Catch ex As Exception
            ' Shows the error text to the user, then Throw rethrows the original exception with
            ' its stack trace, so the caller still has to handle the failure.
            MsgBox(Err.Description, , "Exception in DFG.vb SampleFanData_LHS2")
            Throw
        End Try
    End Sub

End Class
