' Draws Latin hypercube samples of each room's length and then width, and writes them into
' GLOBAL_Renamed.mc_room_length and mc_room_width, one row per room id and one column per
' iteration. For each matching distribution record, the code splits the unit interval into n equal
' strata and draws one uniform point in each with MyGen2. It maps those points through the
' record's inverse CDF and then deals the n values out in random order using MyGen. The form-level
' tempdatain buffer, temp_sample_array, the use flags and both generators are reused across every
' room in the two passes.
Imports itextsharp.text
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Matrix
Imports CenterSpace.NMath.Analysis
Imports CenterSpace.NMath.Stats


Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both arguments are late-bound: each distribution record must expose distribution, varname,
    ''' varvalue, id, mean, variance, lbound, ubound and mode as needed. The length pass finishes
    ''' over all records before the width pass begins.
    ''' </summary>
    Private Sub SampleRoomData_LHS(ByRef oRooms, ByRef oRoomDistributions)

        Dim MyGen As RandGenUniform
        Dim MyGen2 As RandGenUniform
        Dim rho As Double
        Dim overrun As Double
        Dim MaxProb As Double
        Dim MinProb As Double


        ' The iteration count from the text box sets the number of strata and the number of output
        ' columns; non-numeric text throws before the Try block.
        Dim n As Integer = CInt(txtNumberIterations.Text)
        If n = 1 Then

        Else
            MyGen = New RandGenUniform(1, n)
        End If

        ' Seeding MyGen2 from BRISK.DFG.seed makes the stratified points repeatable for a given
        ' seed.
        MyGen2 = New RandGenUniform(0, 1, BRISK.DFG.seed)
        ' Slots 1..n flag which sample indices have already been placed; slot 0 is never used.
        Dim use(n) As Integer
        Dim g As Double


        Dim temp_sample_array(n - 1) As Double
        ' The form-level buffer is resized to n, so any previous contents are discarded.
        ReDim tempdatain(n - 1)
        Dim k As Integer
        Dim j As Integer
        Dim test As Integer

        Dim numsamples As Integer = oRooms.Count

        Try

            For Each room As Object In oRoomDistributions
                Dim distributionType As String = room.distribution
                Dim variable As String = room.varname
                Dim textvalue As Single = room.varvalue
                Dim room_id As Integer = room.id

                If variable = "length" Then
                    k = room_id

                    ' Stratum j covers [(j-1)/n, j/n). For example, with n = 4, j = 3 and a draw
                    ' of 0.5 the point is 0.25*0.5 + 0.5 = 0.625.
                    For j = 1 To n
                        tempdatain(j - 1) = 1 / n * MyGen2.Next + (j - 1) / n
                    Next

                    ' tempdatain is n x 1

                    If distributionType = "Normal" Then

                        Dim ndist As New NormalDistribution(room.mean, room.variance)

                        ' The probabilities at ubound and lbound become the clamp limits, so every
                        ' transformed sample falls within [lbound, ubound]. Any strata outside
                        ' those limits collapse onto the bound values.
                        rho = ndist.CDF(room.ubound)
                        overrun = ndist.CDF(room.lbound)

                        For j = 0 To n - 1

                            If tempdatain(j) < overrun Then
                                tempdatain(j) = overrun
                            End If

                            ' Take out the survival function effect
                            If tempdatain(j) > rho Then
                                tempdatain(j) = rho
                            End If
                        Next

                        ' transform
                        For i = 0 To n - 1
                            ' The inverse CDF keeps the stratum order, so temp_sample_array
                            ' ascends with j until the shuffle below.
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next

                    ElseIf distributionType = "Uniform" Then
                        Dim ndist As New UniformDistribution(room.lbound, room.ubound)

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next
                    ElseIf distributionType = "Triangular" Then
                        Dim ndist As New TriangularDistribution(room.lbound, room.ubound, room.mode)

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next
                    ElseIf distributionType = "Log Normal" Then


                        ' The lognormal is built from the mean and the square root of the
                        ' variance.
                        Dim ndist As New LognormalDistribution(room.mean, Math.Sqrt(room.variance))

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next







                    Else
                        ' Non-random variables are statid
                        For i = 0 To n - 1
                            ' A non-random variable repeats its fixed value in every iteration, so
                            ' the shuffle below has no effect on it.
                            temp_sample_array(i) = CDbl(textvalue.ToString)
                        Next
                    End If

                    ' The flags are cleared for each room; without this, the second room could
                    ' never find an unused index.
                    ReDim use(n)

                    j = 1
                    While j <= n ' can't do n>=0 because we need n values from 1 to n inclusive

                        If n = 1 Then
                            test = 1
                        Else
                            ' CInt rounds the uniform draw on [1, n] to an integer, and rejected
                            ' repeats are simply drawn again.
                            test = CInt(MyGen.Next())
                        End If

                        ' This is rejection sampling: j advances only when a fresh index is found,
                        ' so each stratum's value is used exactly once per room.
                        If use(test) = 0 And test <= n Then

                            ' Room ids are treated as 1-based rows, and column j-1 is the
                            ' iteration that receives a randomly chosen stratum value.
                            GLOBAL_Renamed.mc_room_length(k - 1, j - 1) = temp_sample_array(test - 1)

                            use(test) = 1
                            j = j + 1
                        End If

                    End While

                End If
            Next

            For Each room As Object In oRoomDistributions
                Dim distributionType As String = room.distribution
                Dim variable As String = room.varname
                Dim textvalue As Single = room.varvalue
                Dim room_id As Integer = room.id

                ' This pass repeats the length logic but writes to mc_room_width. A record counts
                ' only when varname equals "width" exactly, with case taken into account.
                If variable = "width" Then
                    k = room_id
                    ' generate the samples
                    For j = 1 To n
                        tempdatain(j - 1) = 1 / n * MyGen2.Next + (j - 1) / n
                    Next

                    ' tempdatain is n x 1

                    If distributionType = "Normal" Then


                        Dim ndist As New NormalDistribution(room.mean, room.variance)

                        rho = ndist.CDF(room.ubound)
                        overrun = ndist.CDF(room.lbound)

                        For j = 0 To n - 1

                            If tempdatain(j) < overrun Then
                                tempdatain(j) = overrun
                            End If

                            ' Take out the survival function effect
                            If tempdatain(j) > rho Then
                                tempdatain(j) = rho
                            End If
                        Next

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next

                    ElseIf distributionType = "Uniform" Then
                        Dim ndist As New UniformDistribution(room.lbound, room.ubound)

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next
                    ElseIf distributionType = "Triangular" Then
                        Dim ndist As New TriangularDistribution(room.lbound, room.ubound, room.mode)

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next
                    ElseIf distributionType = "Log Normal" Then
                        Dim ndist As New LognormalDistribution(room.mean, Math.Sqrt(room.variance))

                        ' transform
                        For i = 0 To n - 1
                            temp_sample_array(i) = ndist.InverseCDF(tempdatain(i))
                        Next

                    Else
                        ' Non-random variables are statid
                        For i = 0 To n - 1
                            temp_sample_array(i) = CDbl(textvalue.ToString)
                        Next

                    End If

                    ' The flags are cleared again for each width record, just as in the length
                    ' pass.
                    ReDim use(n)

                    j = 1
                    While j <= n ' can't do n>=0 because we need n values from 1 to n inclusive

                        If n = 1 Then
                            test = 1
                        Else
                            test = CInt(MyGen.Next())
                        End If

                        If use(test) = 0 And test <= n Then

                            ' A room id with no length record still gets a width row here, because
                            ' the rows are filled independently.
                            GLOBAL_Renamed.mc_room_width(k - 1, j - 1) = temp_sample_array(test - 1)

                            use(test) = 1
                            j = j + 1
                        End If

                    End While
                End If

            Next

        Catch ex As System.Exception
            ' Any exception stops both passes. After the message it goes on to the caller.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in frminputs.vb SampleRoomData_LHS")
            Throw
        End Try

    End Sub


End Class
