' Draws Latin hypercube samples for sprinkler inputs and writes them into the shared Monte Carlo
' arrays on GLOBAL_Renamed. Each entry of osprDistributions is matched by varname to one of six
' targets. For a match, one uniform draw is taken from each of numSamples equal probability
' strata. These draws are mapped through the inverse CDF of the named distribution and then
' scattered over the sample columns in random order. Entries are handled in collection order and
' share two random generators, so each entry's values depend on the entries before it. Option
' Strict Off allows the late-bound member reads.
Option Strict Off
Option Explicit On

Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats

Imports System.Data.SqlClient
Imports System.Linq
Imports System.Math

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' oSprinklers is read only for its Count. Every item of osprDistributions must expose varname.
    ''' Items that match also need id and distribution, plus mean, variance, lbound, ubound, mode or
    ''' varvalue as their distribution requires. The id picks the first index of the target array,
    ''' so the GLOBAL_Renamed arrays must already be sized for the largest id and for numSamples
    ''' columns.
    ''' </summary>
    Private Sub SampleSprinklerData_LHS2(ByRef oSprinklers As Object, ByRef osprDistributions As Object)
        'this routine creates numSamples realizations of each distribution
        'associated with each sprinkler using the current distributions in
        'osprDistributions. It places the values in the arrays
        'accessible to the main program through DFG.vb:

        ''mc_waterdensity
        ''mc_RadialDist
        ''mc_dist
        ''mc_RTI
        ''mc_cfactor

        Dim objtempDist As Object
        ' Probability-scale limits used only by the Normal branches; each Normal block recomputes
        ' both before use, so values left from an earlier entry are never read.
        Dim CDFubound As Double
        Dim CDFlbound As Double

        'generate a random sample:
        Dim numSamples As Integer = txtNumberIterations.Text
        Dim i As Integer
        Dim temp As Integer
        ' After the inverse CDF step, dVal(k) holds the value for stratum k+1. Strata rise with k
        ' and every inverse CDF used is increasing, so for the four named distributions dVal is
        ' non-decreasing before the shuffle.
        Dim dVal() As Double

        ' Needed only for the shuffle. With a single sample the shuffle always takes index 1, so
        ' leaving this as Nothing never causes a call on it. Unlike randiUniform, it is built
        ' without the seed argument.
        Dim randiDiscrete As RandGenUniform
        If numSamples <> 1 Then
            randiDiscrete = New RandGenUniform(1, numSamples)
        End If
        ' Seeded and shared across all entries, so the same seed reproduces the stratum draws only
        ' while osprDistributions keeps the same order and contents.
        Dim randiUniform As New RandGenUniform(0, 1, seed)
        ' Flags are read at 1-based positions 1 to numSamples, so the array has numSamples + 1
        ' slots and slot 0 is never set.
        Dim dFlag(numSamples) As Integer

        Dim j As Integer
        ' Both buffers are reused by every matching entry; ReDim without Preserve gives numSamples
        ' zeroed slots, and each block overwrites all of them before reading.
        ReDim dVal(numSamples - 1)
        ReDim tempdatain(numSamples - 1)


        Dim numSpr As Integer = oSprinklers.Count

        ' The numSamples conversion from txtNumberIterations runs before this Try, so text that
        ' cannot convert to Integer fails outside this handler.
        Try
            ' Entries whose varname matches none of the six tests are passed over. A late-bound
            ' member that the item lacks raises an exception that reaches the Catch below.
            For Each objtempDist In osprDistributions
                ' Each of the six blocks runs the same three steps: stratified uniforms, inverse
                ' CDF, random pairing to columns. They differ only in the array written, so a
                ' change to one block usually has to be repeated in the other five.
                If objtempDist.varname = "rti" Then
                    'generate arrays for each value of the loadings
                    Dim componentid As Integer = objtempDist.id
                    For j = 1 To numSamples
                        ' Stratum j covers [(j-1)/n, j/n), and one uniform draw places a point
                        ' inside it. Example with n = 4, j = 3 and a draw of 0.4: 0.25 * 0.4 + 0.5
                        ' = 0.6, which lies in [0.5, 0.75). With n = 1 the result is just the
                        ' draw.
                        tempdatain(j - 1) = 1 / numSamples * randiUniform.Next + (j - 1) / numSamples
                    Next

                    ' Clamping the probabilities to [CDF(lbound), CDF(ubound)] keeps every Normal
                    ' sample between lbound and ubound, and all strata beyond a bound map onto
                    ' that bound. Example: mean 0, variance 1, bounds -1 and 1 give limits near
                    ' 0.1587 and 0.8413, so a stratum value of 0.05 becomes 0.1587 and yields -1.
                    If objtempDist.distribution = "Normal" Then
                        ' The stored variance is passed unchanged as the second argument, whereas
                        ' the Log Normal branch passes its square root.
                        Dim ND As New NormalDistribution(objtempDist.mean, objtempDist.variance)
                        CDFubound = ND.CDF(objtempDist.ubound)
                        CDFlbound = ND.CDF(objtempDist.lbound)
                        For j = 0 To numSamples - 1
                            ' A first-stratum draw of exactly 0 is also lifted here, so InverseCDF
                            ' only sees probabilities inside the two limits.
                            If tempdatain(j) < CDFlbound Then
                                tempdatain(j) = CDFlbound
                            End If
                            If tempdatain(j) > CDFubound Then
                                tempdatain(j) = CDFubound
                            End If
                        Next
                        For j = 0 To numSamples - 1
                            dVal(j) = ND.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Uniform" Then
                        ' Uniform and Triangular take lbound and ubound as their support directly,
                        ' so their samples stay in range without clamping.
                        Dim Utmp As New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
                        For j = 0 To numSamples - 1
                            dVal(j) = Utmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Triangular" Then
                        ' mode is read only in the Triangular branches.
                        Dim Ttmp As New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
                        For j = 0 To numSamples - 1
                            dVal(j) = Ttmp.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Log Normal" Then
                        ' The stored mean is passed as the first parameter and the square root of
                        ' the stored variance as the second, both handed to the library as given.
                        Dim LNTmp As New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
                        For j = 0 To numSamples - 1
                            dVal(j) = LNTmp.InverseCDF(tempdatain(j))
                        Next
                    Else
                        For j = 0 To numSamples - 1
                            ' Any other distribution text, including an unrecognised spelling,
                            ' lands here. Every sample gets varvalue after conversion to Single,
                            ' so the stored constant keeps only single precision.
                            dVal(j) = CSng(objtempDist.varvalue)
                        Next   'end loop over j
                        'Do nothing you have a single value
                    End If
                    ' Clearing the flags starts a fresh permutation for this entry, independent of
                    ' the pairing used for the previous variable, which is what decorrelates the
                    ' columns across variables.
                    ReDim dFlag(numSamples)
                    j = 1
                    ' Builds a random permutation by rejection: draw an index and keep it only if
                    ' unused. Example with n = 3 and draws 2, 2, 1, 3: column 0 gets dVal(1), the
                    ' second 2 is rejected, column 1 gets dVal(0), and column 2 gets dVal(2).
                    ' Rejections grow as indices run out, so the number of draws rises faster than
                    ' n.
                    Do While j <= numSamples
                        If numSamples = 1 Then
                            temp = 1
                        Else
                            ' Next returns a Double between 1 and numSamples, and CInt rounds it
                            ' to the nearest integer, halves to even. So every index from 1 to
                            ' numSamples can appear, with the two end values about half as likely
                            ' as the others.
                            temp = CInt(randiDiscrete.Next)  'reset temp to a random integer value between 1 and numSamples
                        End If
                        ' VB And evaluates both sides, so dFlag(temp) is read before the range
                        ' test; because temp never exceeds numSamples here, that read stays inside
                        ' the array.
                        If dFlag(temp) = 0 And temp <= numSamples Then
                            ' The row is the 1-based id moved to 0-based; the column is the sample
                            ' number. Each column of this row is written once per call, and rows
                            ' for other ids are left untouched.
                            GLOBAL_Renamed.mc_RTI(componentid - 1, j - 1) = dVal(temp - 1)
                            dFlag(temp) = 1  'toggle flag to mark this temp variable has been taken
                            j = j + 1  'increment the row-counter
                        End If
                    Loop
                End If

                ' Same three steps as the rti block, with the results written to mc_cfactor.
                If objtempDist.varname = "cfactor" Then
                    'generate arrays for each value of the loadings
                    Dim componentid As Integer = objtempDist.id
                    For j = 1 To numSamples
                        tempdatain(j - 1) = 1 / numSamples * randiUniform.Next + (j - 1) / numSamples
                    Next

                    If objtempDist.distribution = "Normal" Then
                        Dim ND As New NormalDistribution(objtempDist.mean, objtempDist.variance)
                        CDFubound = ND.CDF(objtempDist.ubound)
                        CDFlbound = ND.CDF(objtempDist.lbound)
                        For j = 0 To numSamples - 1
                            If tempdatain(j) < CDFlbound Then
                                tempdatain(j) = CDFlbound
                            End If
                            If tempdatain(j) > CDFubound Then
                                tempdatain(j) = CDFubound
                            End If
                        Next
                        For j = 0 To numSamples - 1
                            dVal(j) = ND.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Uniform" Then
                        Dim Utmp As New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
                        For j = 0 To numSamples - 1
                            dVal(j) = Utmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Triangular" Then
                        Dim Ttmp As New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
                        For j = 0 To numSamples - 1
                            dVal(j) = Ttmp.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Log Normal" Then
                        Dim LNTmp As New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
                        For j = 0 To numSamples - 1
                            dVal(j) = LNTmp.InverseCDF(tempdatain(j))
                        Next
                    Else
                        For j = 0 To numSamples - 1
                            dVal(j) = CSng(objtempDist.varvalue)
                        Next   'end loop over j
                        'Do nothing you have a single value
                    End If
                    ReDim dFlag(numSamples)
                    j = 1
                    Do While j <= numSamples
                        If numSamples = 1 Then
                            temp = 1
                        Else
                            temp = CInt(randiDiscrete.Next)  'reset temp to a random integer value between 1 and numSamples
                        End If
                        If dFlag(temp) = 0 And temp <= numSamples Then
                            ' Two entries sharing a varname and id would overwrite the same row,
                            ' and the later entry in the collection wins.
                            GLOBAL_Renamed.mc_cfactor(componentid - 1, j - 1) = dVal(temp - 1)
                            dFlag(temp) = 1  'toggle flag to mark this temp variable has been taken
                            j = j + 1  'increment the row-counter
                        End If
                    Loop
                End If

                ' Same three steps again; sprdensity entries fill mc_waterdensity, whose name
                ' differs from the varname.
                If objtempDist.varname = "sprdensity" Then
                    'generate arrays for each value of the loadings
                    Dim componentid As Integer = objtempDist.id
                    For j = 1 To numSamples
                        tempdatain(j - 1) = 1 / numSamples * randiUniform.Next + (j - 1) / numSamples
                    Next

                    If objtempDist.distribution = "Normal" Then
                        Dim ND As New NormalDistribution(objtempDist.mean, objtempDist.variance)
                        CDFubound = ND.CDF(objtempDist.ubound)
                        CDFlbound = ND.CDF(objtempDist.lbound)
                        For j = 0 To numSamples - 1
                            If tempdatain(j) < CDFlbound Then
                                tempdatain(j) = CDFlbound
                            End If
                            If tempdatain(j) > CDFubound Then
                                tempdatain(j) = CDFubound
                            End If
                        Next
                        For j = 0 To numSamples - 1
                            dVal(j) = ND.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Uniform" Then
                        Dim Utmp As New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
                        For j = 0 To numSamples - 1
                            dVal(j) = Utmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Triangular" Then
                        Dim Ttmp As New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
                        For j = 0 To numSamples - 1
                            dVal(j) = Ttmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Log Normal" Then
                        Dim LNTmp As New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
                        For j = 0 To numSamples - 1
                            dVal(j) = LNTmp.InverseCDF(tempdatain(j))
                        Next
                    Else
                        For j = 0 To numSamples - 1
                            dVal(j) = CSng(objtempDist.varvalue)
                        Next   'end loop over j
                        'Do nothing you have a single value
                    End If
                    ReDim dFlag(numSamples)
                    j = 1
                    Do While j <= numSamples
                        If numSamples = 1 Then
                            temp = 1
                        Else
                            temp = CInt(randiDiscrete.Next)  'reset temp to a random integer value between 1 and numSamples
                        End If
                        If dFlag(temp) = 0 And temp <= numSamples Then
                            ' The row is chosen by the entry's id, just as in the other blocks.
                            GLOBAL_Renamed.mc_waterdensity(componentid - 1, j - 1) = dVal(temp - 1)
                            dFlag(temp) = 1  'toggle flag to mark this temp variable has been taken
                            j = j + 1  'increment the row-counter
                        End If
                    Loop

                End If

                ' Same three steps; sprr entries fill mc_RadialDist.
                If objtempDist.varname = "sprr" Then
                    'generate arrays for each value of the loadings
                    Dim componentid As Integer = objtempDist.id
                    For j = 1 To numSamples
                        tempdatain(j - 1) = 1 / numSamples * randiUniform.Next + (j - 1) / numSamples
                    Next

                    If objtempDist.distribution = "Normal" Then
                        Dim ND As New NormalDistribution(objtempDist.mean, objtempDist.variance)
                        CDFubound = ND.CDF(objtempDist.ubound)
                        CDFlbound = ND.CDF(objtempDist.lbound)
                        For j = 0 To numSamples - 1
                            If tempdatain(j) < CDFlbound Then
                                tempdatain(j) = CDFlbound
                            End If
                            If tempdatain(j) > CDFubound Then
                                tempdatain(j) = CDFubound
                            End If
                        Next
                        For j = 0 To numSamples - 1
                            dVal(j) = ND.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Uniform" Then
                        Dim Utmp As New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
                        For j = 0 To numSamples - 1
                            dVal(j) = Utmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Triangular" Then
                        Dim Ttmp As New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
                        For j = 0 To numSamples - 1
                            dVal(j) = Ttmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Log Normal" Then
                        Dim LNTmp As New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
                        For j = 0 To numSamples - 1
                            dVal(j) = LNTmp.InverseCDF(tempdatain(j))
                        Next

                    Else
                        For j = 0 To numSamples - 1
                            dVal(j) = CSng(objtempDist.varvalue)
                        Next   'end loop over j
                        'Do nothing you have a single value
                    End If
                    ReDim dFlag(numSamples)
                    j = 1
                    Do While j <= numSamples
                        If numSamples = 1 Then
                            temp = 1
                        Else
                            temp = CInt(randiDiscrete.Next)  'reset temp to a random integer value between 1 and numSamples
                        End If
                        If dFlag(temp) = 0 And temp <= numSamples Then
                            GLOBAL_Renamed.mc_RadialDist(componentid - 1, j - 1) = dVal(temp - 1)
                            dFlag(temp) = 1  'toggle flag to mark this temp variable has been taken
                            j = j + 1  'increment the row-counter
                        End If
                    Loop
                End If

                ' Same three steps; sprz entries fill mc_dist.
                If objtempDist.varname = "sprz" Then
                    'generate arrays for each value of the loadings
                    Dim componentid As Integer = objtempDist.id
                    For j = 1 To numSamples
                        tempdatain(j - 1) = 1 / numSamples * randiUniform.Next + (j - 1) / numSamples
                    Next

                    If objtempDist.distribution = "Normal" Then
                        Dim ND As New NormalDistribution(objtempDist.mean, objtempDist.variance)
                        CDFubound = ND.CDF(objtempDist.ubound)
                        CDFlbound = ND.CDF(objtempDist.lbound)
                        For j = 0 To numSamples - 1
                            If tempdatain(j) < CDFlbound Then
                                tempdatain(j) = CDFlbound
                            End If
                            If tempdatain(j) > CDFubound Then
                                tempdatain(j) = CDFubound
                            End If
                        Next
                        For j = 0 To numSamples - 1
                            dVal(j) = ND.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Uniform" Then
                        Dim Utmp As New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
                        For j = 0 To numSamples - 1
                            dVal(j) = Utmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Triangular" Then
                        Dim Ttmp As New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
                        For j = 0 To numSamples - 1
                            dVal(j) = Ttmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Log Normal" Then
                        Dim LNTmp As New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
                        For j = 0 To numSamples - 1
                            dVal(j) = LNTmp.InverseCDF(tempdatain(j))
                        Next
                    Else
                        For j = 0 To numSamples - 1
                            ' With a single value, every column receives the same number, so the
                            ' shuffle below changes nothing but still consumes draws from
                            ' randiDiscrete.
                            dVal(j) = CSng(objtempDist.varvalue)
                        Next   'end loop over j
                        'Do nothing you have a single value
                    End If
                    ReDim dFlag(numSamples)
                    j = 1
                    Do While j <= numSamples
                        If numSamples = 1 Then
                            temp = 1
                        Else
                            temp = CInt(randiDiscrete.Next)  'reset temp to a random integer value between 1 and numSamples
                        End If
                        If dFlag(temp) = 0 And temp <= numSamples Then
                            GLOBAL_Renamed.mc_dist(componentid - 1, j - 1) = dVal(temp - 1)
                            dFlag(temp) = 1  'toggle flag to mark this temp variable has been taken
                            j = j + 1  'increment the row-counter
                        End If
                    Loop

                End If

                ' Same three steps; acttemp entries fill mc_acttemp.
                If objtempDist.varname = "acttemp" Then
                    'generate arrays for each value of the loadings
                    Dim componentid As Integer = objtempDist.id
                    For j = 1 To numSamples
                        tempdatain(j - 1) = 1 / numSamples * randiUniform.Next + (j - 1) / numSamples
                    Next

                    If objtempDist.distribution = "Normal" Then
                        Dim ND As New NormalDistribution(objtempDist.mean, objtempDist.variance)
                        CDFubound = ND.CDF(objtempDist.ubound)
                        CDFlbound = ND.CDF(objtempDist.lbound)
                        For j = 0 To numSamples - 1
                            If tempdatain(j) < CDFlbound Then
                                tempdatain(j) = CDFlbound
                            End If
                            If tempdatain(j) > CDFubound Then
                                tempdatain(j) = CDFubound
                            End If
                        Next
                        For j = 0 To numSamples - 1
                            dVal(j) = ND.InverseCDF(tempdatain(j))
                        Next
                    ElseIf objtempDist.distribution = "Uniform" Then
                        Dim Utmp As New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
                        For j = 0 To numSamples - 1
                            dVal(j) = Utmp.InverseCDF(tempdatain(j))
                        Next

                    ElseIf objtempDist.distribution = "Triangular" Then
                        Dim Ttmp As New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
                        For j = 0 To numSamples - 1
                            dVal(j) = Ttmp.InverseCDF(tempdatain(j))
                        Next


                    ElseIf objtempDist.distribution = "Log Normal" Then
                        Dim LNTmp As New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
                        For j = 0 To numSamples - 1
                            dVal(j) = LNTmp.InverseCDF(tempdatain(j))
                        Next
                    Else
                        'place the single value in all cells of temp arr
                        For j = 0 To numSamples - 1
                            dVal(j) = CSng(objtempDist.varvalue)
                        Next   'end loop over j

                    End If
                    ' Reset again so flags set by the previous block cannot block indices for this
                    ' one.
                    ReDim dFlag(numSamples)

                    j = 1
                    Do While j <= numSamples
                        If numSamples = 1 Then
                            temp = 1
                        Else
                            temp = CInt(randiDiscrete.Next)  'reset temp to a random integer value between 1 and numSamples
                        End If
                        If dFlag(temp) = 0 And temp <= numSamples Then
                            ' Only after this loop ends has every column from 0 to numSamples - 1
                            ' of this row been filled.
                            GLOBAL_Renamed.mc_acttemp(componentid - 1, j - 1) = dVal(temp - 1)
                            dFlag(temp) = 1  'toggle flag to mark this temp variable has been taken
                            j = j + 1  'increment the row-counter
                        End If
                    Loop

                End If


            Next

        Catch ex As Exception
            ' The shared arrays may be partly filled when this runs, so the exception goes on to
            ' the caller after the message.
            MsgBox(Err.Description, , "Exception in DFG.vb SampleSprinklerData_LHS2")
            ' Throw with no argument rethrows the same exception with its original stack trace, so
            ' the caller sees where sampling failed.
            Throw
        End Try

    End Sub

End Class
