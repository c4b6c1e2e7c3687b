' Fills the ceiling-vent Monte Carlo tables by Latin hypercube sampling, with one pass for each of
' five vent properties. For each distribution entry of a property, it draws one probability in
' each of N equal strata. It maps those probabilities through the entry's inverse cumulative
' distribution, then scatters the results in random order across the N iteration columns of that
' vent's row. Every pass reuses the same local arrays x and check and the form-level tempdatain,
' and it overwrites them before reading them. The target tables are indexed at row id-1 and
' columns 0 to N-1, so they must already be that large.
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats
Imports System.Math

Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

#Region "Latin Hypercups Sampling things"
#Region "Lating hypercube"


    ''' <summary>
    ''' Both arguments are late-bound collections. Each item of ocVentDistributions must expose
    ''' distribution, varname, varvalue, id, mean, variance, lbound, ubound and mode, because these
    ''' are read by name at run time.
    ''' </summary>
    Private Sub SampleCVentData_LHS(ByRef ocVents As Object, ByRef ocVentDistributions As Object)



        Dim j As Integer
        ' N is read from the form's text box, so it must parse as an integer. It is both the
        ' number of strata drawn per entry and the number of columns filled in each table row.
        Dim N As Integer = CInt(txtNumberIterations.Text)
        Dim randint As RandGenUniform
        ' With a single iteration there is nothing to permute. The index generator is not built,
        ' and every placement loop below uses stratum 1 directly.
        If N = 1 Then
        Else
            randint = New RandGenUniform(1, N) ' NMath pseudorandom number generator
        End If
        ' This generator is seeded from DFG.seed, so the stratified probabilities repeat for the
        ' same seed. The index generator above is built without a seed argument.
        Dim randuni As New RandGenUniform(0, 1, DFG.seed) ' NMath pseudorandom number generator

        ' check has slots 0 to N, so the 1-based stratum number indexes it directly; slot 0 is
        ' never set.
        Dim check(N) As Integer
        ' x holds one sampled value per stratum in ascending stratum order, and tempdatain holds
        ' the matching probabilities.
        Dim x(N - 1) As Double
        tempdatain = New Double(N - 1) {}

        Dim nc As Integer = ocVents.Count

        ' In the Normal branches these two variables hold cumulative probabilities, not values in
        ' the variable's own units.
        Dim lbound, ubound As Double
        Try

            ' Each pass scans every entry but acts only on one property, so entries can arrive in
            ' any order. A property with no entries leaves its table untouched.
            For Each ovar In ocVentDistributions
                Dim distfam As String = ovar.distribution
                Dim varnm As String = ovar.varname

                Dim varvl As Single = ovar.varvalue
                Dim varid As Integer = ovar.id

                If varnm = "area" Then
                    ' The entry id selects row id-1, so ids are treated as 1-based vent numbers.
                    Dim i As Integer = varid
                    For j = 1 To N
                        ' Stratum j covers probabilities from (j-1)/N up to j/N. For example, N =
                        ' 4, j = 2 and a uniform draw of 0.5 give 0.25*0.5 + 0.25 = 0.375.
                        tempdatain(j - 1) = (1 / N) * randuni.Next + (j - 1) / N
                    Next
                    If distfam = "Normal" Then
                        Dim dist As New NormalDistribution(ovar.mean, ovar.variance)
                        ' This gives a truncated normal. The bounds become cumulative
                        ' probabilities, and the loop below pins any stratum outside them to the
                        ' nearest bound.
                        ubound = dist.CDF(ovar.ubound)
                        lbound = dist.CDF(ovar.lbound)


                        For j = 0 To N - 1
                            ' Example: if CDF(lbound) is 0.1 and a stratum probability is 0.05, it
                            ' becomes 0.1 and its sample maps back exactly to ovar.lbound. Several
                            ' strata can therefore share the same bound value.
                            If tempdatain(j) < lbound Then tempdatain(j) = lbound
                            If tempdatain(j) > ubound Then tempdatain(j) = ubound
                        Next
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Uniform" Then
                        ' Uniform and triangular entries are bounded by their own parameters, so
                        ' no clamping step is applied before inversion.
                        Dim dist As New UniformDistribution(ovar.lbound, ovar.ubound)

                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Triangular" Then
                        Dim dist As New TriangularDistribution(ovar.lbound, ovar.ubound, ovar.mode)
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next

                    ElseIf distfam = "Log Normal" Then
                        ' The lognormal is built from the mean and the square root of the
                        ' variance.
                        Dim dist As New LognormalDistribution(ovar.mean, Sqrt(ovar.variance))
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    Else

                        For j = 0 To N - 1
                            ' Any other distribution name gives a constant. varvalue is turned to
                            ' text and converted back to Double implicitly, and the same number is
                            ' repeated in every stratum.
                            x(j) = varvl.ToString

                        Next


                    End If
                    ' ReDim clears check, so every stratum is free again for this entry's
                    ' placement.
                    ReDim check(N)
                    Dim d As Integer = 1

                    ' This places the N sampled values into columns in random order. Each
                    ' property's strata are generated in ascending order, so without the shuffle
                    ' every property and vent would rise together from the first column to the
                    ' last.
                    While Not (d > N)

                        Dim ind As Integer
                        If N = 1 Then
                            ind = 1
                        Else

                            ' CInt rounds the continuous draw to a whole stratum number. A draw
                            ' that hits a stratum already used is simply repeated until all N
                            ' strata have been placed.
                            ind = CInt(randint.Next)

                        End If

                        ' d advances only when a stratum is unused. That way each stratum value
                        ' lands in exactly one column and each column receives exactly one value.
                        ' And evaluates both sides, so check(ind) is read before the range test.
                        If check(ind) = 0 And ind <= N Then
                            ' Column d-1 is the iteration index, and the value comes from the
                            ' randomly chosen stratum ind.
                            mc_vent_area(i - 1, d - 1) = x(ind - 1)
                            check(ind) = 1
                            d += 1
                        End If

                    End While

                End If
            Next
            ' Integrity uses the same procedure as area and writes to mc_integrity2. Both
            ' generators continue from where the area pass stopped, so any change to an earlier
            ' pass shifts the draws here.
            For Each ovar In ocVentDistributions
                Dim distfam As String = ovar.distribution
                Dim varnm As String = ovar.varname

                Dim varvl As Single = ovar.varvalue
                Dim varid As Integer = ovar.id

                If varnm = "integrity" Then
                    Dim i As Integer = varid
                    For j = 1 To N
                        ' New stratified probabilities are drawn for integrity, so its samples do
                        ' not reuse the area draws.
                        tempdatain(j - 1) = (1 / N) * randuni.Next + (j - 1) / N
                    Next
                    If distfam = "Normal" Then
                        Dim dist As New NormalDistribution(ovar.mean, ovar.variance)
                        ubound = dist.CDF(ovar.ubound)
                        lbound = dist.CDF(ovar.lbound)


                        For j = 0 To N - 1
                            If tempdatain(j) < lbound Then tempdatain(j) = lbound
                            If tempdatain(j) > ubound Then tempdatain(j) = ubound
                        Next
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Uniform" Then
                        Dim dist As New UniformDistribution(ovar.lbound, ovar.ubound)

                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Triangular" Then
                        Dim dist As New TriangularDistribution(ovar.lbound, ovar.ubound, ovar.mode)
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next

                    ElseIf distfam = "Log Normal" Then
                        Dim dist As New LognormalDistribution(ovar.mean, Sqrt(ovar.variance))
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    Else

                        For j = 0 To N - 1
                            x(j) = varvl.ToString
                        Next


                    End If
                    ' The check flags left over from the area pass are cleared before integrity
                    ' values are placed.
                    ReDim check(N)
                    Dim d As Integer = 1
                    While Not (d > N)

                        Dim ind As Integer
                        If N = 1 Then
                            ind = 1
                        Else

                            ind = CInt(randint.Next)

                        End If

                        If check(ind) = 0 And ind <= N Then
                            ' Integrity samples for vent id go into row id-1, column d-1.
                            mc_integrity2(i - 1, d - 1) = x(ind - 1)
                            check(ind) = 1
                            d += 1
                        End If

                    End While

                End If
            Next

            For Each ovar In ocVentDistributions
                Dim distfam As String = ovar.distribution
                Dim varnm As String = ovar.varname

                Dim varvl As Single = ovar.varvalue
                Dim varid As Integer = ovar.id

                ' Maximum opening entries follow the same steps and fill mc_maxopening2.
                If varnm = "maxopening" Then
                    Dim i As Integer = varid
                    For j = 1 To N
                        tempdatain(j - 1) = (1 / N) * randuni.Next + (j - 1) / N
                    Next
                    If distfam = "Normal" Then
                        Dim dist As New NormalDistribution(ovar.mean, ovar.variance)
                        ubound = dist.CDF(ovar.ubound)
                        lbound = dist.CDF(ovar.lbound)


                        For j = 0 To N - 1
                            If tempdatain(j) < lbound Then tempdatain(j) = lbound
                            If tempdatain(j) > ubound Then tempdatain(j) = ubound
                        Next
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Uniform" Then
                        Dim dist As New UniformDistribution(ovar.lbound, ovar.ubound)

                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Triangular" Then
                        Dim dist As New TriangularDistribution(ovar.lbound, ovar.ubound, ovar.mode)
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next

                    ElseIf distfam = "Log Normal" Then
                        Dim dist As New LognormalDistribution(ovar.mean, Sqrt(ovar.variance))
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    Else

                        For j = 0 To N - 1
                            x(j) = varvl.ToString
                        Next


                    End If
                    ' The stratum flags are reset for each maxopening entry, so a vent whose id
                    ' appears twice has its row overwritten by the later entry.
                    ReDim check(N)
                    Dim d As Integer = 1
                    While Not (d > N)

                        Dim ind As Integer
                        If N = 1 Then
                            ind = 1
                        Else

                            ind = CInt(randint.Next)

                        End If

                        If check(ind) = 0 And ind <= N Then
                            ' The row comes from the entry id, and the column is the iteration
                            ' slot reached by the placement loop.
                            mc_maxopening2(i - 1, d - 1) = x(ind - 1)
                            check(ind) = 1
                            d += 1
                        End If

                    End While

                End If
            Next
            For Each ovar In ocVentDistributions
                Dim distfam As String = ovar.distribution
                Dim varnm As String = ovar.varname

                Dim varvl As Single = ovar.varvalue
                Dim varid As Integer = ovar.id

                ' Maximum opening time entries follow the same steps and fill mc_maxopeningtime2.
                If varnm = "maxopeningtime" Then
                    Dim i As Integer = varid
                    For j = 1 To N
                        tempdatain(j - 1) = (1 / N) * randuni.Next + (j - 1) / N
                    Next
                    If distfam = "Normal" Then
                        Dim dist As New NormalDistribution(ovar.mean, ovar.variance)
                        ubound = dist.CDF(ovar.ubound)
                        lbound = dist.CDF(ovar.lbound)


                        For j = 0 To N - 1
                            If tempdatain(j) < lbound Then tempdatain(j) = lbound
                            If tempdatain(j) > ubound Then tempdatain(j) = ubound
                        Next
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Uniform" Then
                        Dim dist As New UniformDistribution(ovar.lbound, ovar.ubound)

                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Triangular" Then
                        Dim dist As New TriangularDistribution(ovar.lbound, ovar.ubound, ovar.mode)
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next

                    ElseIf distfam = "Log Normal" Then
                        Dim dist As New LognormalDistribution(ovar.mean, Sqrt(ovar.variance))
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    Else

                        For j = 0 To N - 1
                            x(j) = varvl.ToString
                        Next


                    End If
                    ' Each entry starts placement with all N strata free, independent of the
                    ' previous property.
                    ReDim check(N)
                    Dim d As Integer = 1
                    While Not (d > N)

                        Dim ind As Integer
                        If N = 1 Then
                            ind = 1
                        Else

                            ind = CInt(randint.Next)

                        End If

                        If check(ind) = 0 And ind <= N Then
                            ' Within this table each row ends as a random permutation of that
                            ' entry's N sampled values.
                            mc_maxopeningtime2(i - 1, d - 1) = x(ind - 1)
                            check(ind) = 1
                            d += 1
                        End If

                    End While

                End If
            Next
            For Each ovar In ocVentDistributions
                Dim distfam As String = ovar.distribution
                Dim varnm As String = ovar.varname

                Dim varvl As Single = ovar.varvalue
                Dim varid As Integer = ovar.id

                ' Gas temperature entries form the last pass and fill mc_gastemp2, again drawing
                ' fresh strata from the shared generators.
                If varnm = "gastemp" Then
                    Dim i As Integer = varid
                    For j = 1 To N
                        tempdatain(j - 1) = (1 / N) * randuni.Next + (j - 1) / N
                    Next
                    If distfam = "Normal" Then
                        ' As in the other Normal branches, samples are truncated to the entry's
                        ' lbound and ubound by clamping their probabilities.
                        Dim dist As New NormalDistribution(ovar.mean, ovar.variance)
                        ubound = dist.CDF(ovar.ubound)
                        lbound = dist.CDF(ovar.lbound)


                        For j = 0 To N - 1
                            If tempdatain(j) < lbound Then tempdatain(j) = lbound
                            If tempdatain(j) > ubound Then tempdatain(j) = ubound
                        Next
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Uniform" Then
                        Dim dist As New UniformDistribution(ovar.lbound, ovar.ubound)

                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    ElseIf distfam = "Triangular" Then
                        Dim dist As New TriangularDistribution(ovar.lbound, ovar.ubound, ovar.mode)
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next

                    ElseIf distfam = "Log Normal" Then
                        Dim dist As New LognormalDistribution(ovar.mean, Sqrt(ovar.variance))
                        For j = 0 To N - 1
                            x(j) = dist.InverseCDF(tempdatain(j))
                        Next
                    Else

                        For j = 0 To N - 1
                            ' A gastemp entry with an unrecognised distribution name fills its
                            ' whole row with varvalue.
                            x(j) = varvl.ToString
                        Next


                    End If
                    ReDim check(N)
                    Dim d As Integer = 1
                    While Not (d > N)

                        Dim ind As Integer
                        If N = 1 Then
                            ind = 1
                        Else

                            ind = CInt(randint.Next)

                        End If

                        If check(ind) = 0 And ind <= N Then
                            ' After this pass all five tables hold values in every column 0 to N-1
                            ' of each row that has an entry.
                            mc_gastemp2(i - 1, d - 1) = x(ind - 1)
                            check(ind) = 1
                            d += 1
                        End If

                    End While

                End If
            Next

        Catch ex As Exception
            ' On any failure the user is shown a message and the exception goes on to the caller,
            ' so no run starts from partly filled tables.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in frminputs.vb SampleCVentdata_LHS")
            Throw
        End Try
    End Sub

#End Region
#End Region

End Class
