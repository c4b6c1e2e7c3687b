' Lets the input form open a distribution editor for chosen input variables, plot Monte Carlo
' samples against the distribution assigned to them, and save the run log. Menu handlers pass a
' variable name, an axis title and a sample array to graph_CDF or graph_histogram. graph_CDF looks
' the name up in DistributionClass, sorts the completed iterations and plots their empirical CDF
' on Chart2 beside the theoretical curve. It writes the sample 90th percentile and a
' Kolmogorov-Smirnov statistic into the chart titles. It relies on form-level state
' (oDistributions, tempdatain, cdftempdata, IterationsCompleted, NumberTimeSteps, counter, room),
' so a simulation must have run before plotting.
Imports CenterSpace.NMath.Stats
Imports CenterSpace.NMath.Core

Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.IO
Imports System.Drawing.Printing
Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Class frmInputs
    Inherits System.Windows.Forms.Form

#Region "Utility"


    ''' <summary>
    ''' Returns True only when the file exists and cannot be opened for exclusive read/write; a
    ''' missing file gives False.
    ''' </summary>
    Public Function myFileInUse(ByVal sFile As String) As Boolean
        Dim _IsOk As Boolean = False
        If IO.File.Exists(sFile) Then
            Try
                Using f As New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)

                End Using
            Catch ex As Exception
                ' Every exception counts as in use, including access denied or a read-only file,
                ' not just a lock held by another process.
                _IsOk = True
            End Try
        End If
        Return _IsOk
    End Function
#End Region

#Region "Distributions: Excel"



    ''' <summary>
    ''' Each of these click handlers differs only in the title string it passes to
    ''' ShowDistributionForm.
    ''' </summary>
    Private Sub cmdDist_exteriortemp_Click(sender As Object, e As EventArgs)
        Dim vartitle As String = "Exterior Temperature"
        ShowDistributionForm(vartitle)


    End Sub

    Private Sub cmdDist_interiortemp_Click(sender As Object, e As EventArgs)
        Dim vartitle As String = "Interior Temperature"
        ShowDistributionForm(vartitle)


    End Sub

    Private Sub cmdDist_RH_Click(sender As Object, e As EventArgs)
        Dim vartitle As String = "Relative Humidity"
        ShowDistributionForm(vartitle)

    End Sub

    Private Sub cmdDist_FLED_Click(sender As Object, e As EventArgs)
        Dim vartitle As String = "Fire Load Energy Density"
        ShowDistributionForm(vartitle)

    End Sub

    Private Sub cmdDist_HOC_Click(sender As Object, e As EventArgs)
        Dim vartitle As String = "Heat of Combustion PFO"
        ShowDistributionForm(vartitle)


    End Sub

#End Region


#Region "Graphs"

    ''' <summary>
    ''' Parameters are untyped, so they are late-bound Objects; param is compared with each
    ''' distribution's varname, and mc_data is indexed from 0 to IterationsCompleted - 1.
    ''' </summary>
    Private Sub graph_CDF(ByVal param, ByVal xtitle2, ByVal mc_data)
        'param is a number designated in DistributionClass for the variable desired
        'xtitle is the variable title (e.g., Temperature (C)) or mc_SprReliability, mc_preco
        'mc_data is the monte carlo data at each timestep
        Dim testin As Double
        Dim Title As String = ""
        oDistributions = DistributionClass.GetDistributions()
        Dim vartitle As String
        Dim idx As Integer
        ' Looks up the entry for param; idx = id - 1 assumes ids are 1-based and match list
        ' positions. If no name matches, idx keeps its default of 0, so the first entry's
        ' parameters are used.
        For Each oDist As oDistribution In oDistributions
            If oDist.varname = param Then
                idx = oDist.id - 1
                vartitle = oDist.distribution
                If vartitle = "None" Then
                    MsgBox("No data distribution")
                    Exit Sub
                Else
                    Exit For
                End If
            End If
        Next

        Dim dist As String = oDistributions(idx).distribution
        Dim var As Double = oDistributions(idx).variance
        Dim m As Double = oDistributions(idx).mean
        Dim ub As Double = oDistributions(idx).ubound
        Dim lb As Double = oDistributions(idx).lbound


        Dim mode As Double = oDistributions(idx).mode
        ' Triangular needs lb <= mode <= ub, so an out-of-range mode is moved to the midpoint and
        ' written back to the shared list, e.g. lb = 10, ub = 30, mode = 50 gives mode = 20.
        If mode < lb Or mode > ub Then mode = (lb + ub) / 2 : oDistributions(idx).mode = mode

        Dim alpha As Double = oDistributions(idx).alpha
        Dim beta As Double = oDistributions(idx).beta

        If var <= 0 Then var = 1 ' MUST PREVENT ERROR ON WIDTH<=0 OR NEG. VARIANCE ERROR

        ' This second check covers the case where no name matched and the first entry, reached
        ' through idx = 0, has no distribution.
        If dist = "None" Then
            MsgBox("No data distribution")
            Exit Sub
        End If
        If NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Hides the room and iteration selectors and fixes counter and room at 1, so samples go
        ' only to the "Room 1" series and the theory loop below draws one curve.
        Try
            NumericUpDown1.Visible = False
            Label18.Visible = False
            NumericUpDownRoom.Visible = False
            Label19.Visible = False
            IterationUpDown.Hide()
            Label40.Hide()
            counter = 1
            room = 1
            Dim X As Double = 0
            cdf_include_input(xtitle2, Title, X, room)

            Chart2.Series.Add("theory")
            Chart2.Series("theory").Points.Clear()
            Chart2.Series("theory").ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            Chart2.ChartAreas("ChartArea1").AxisX.LabelStyle.Format = "0.00"

            Dim n As New CenterSpace.NMath.Stats.NormalDistribution(m, var)
            Dim u As New CenterSpace.NMath.Stats.UniformDistribution(lb, ub)
            Dim Tr As New CenterSpace.NMath.Stats.TriangularDistribution(lb, ub, mode)
            ' The normal gets var directly, while the log normal gets its square root as its
            ' second argument.
            Dim l As New CenterSpace.NMath.Stats.LognormalDistribution(m, Math.Sqrt(var))

            ' Copies only the completed iterations, so mc_data must hold at least
            ' IterationsCompleted values. Sorting makes point j the j-th smallest sample.
            ReDim tempdatain(IterationsCompleted - 1)
            For j As Integer = 0 To IterationsCompleted - 1
                tempdatain(j) = mc_data(j)


            Next

            tempdatain = CenterSpace.NMath.Stats.StatsFunctions.Sort(tempdatain, CenterSpace.NMath.Stats.SortingType.Ascending)
            For j As Integer = 0 To IterationsCompleted - 1

                ' cdftempdata must already hold at least IterationsCompleted entries in its third
                ' dimension. With IterationsCompleted = 1 the level is 0.
                cdftempdata(0, 0, j) = CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, (j / Math.Max(IterationsCompleted - 1, 1)))
                ' Plots sample j at level j/(n-1); with 5 iterations the levels are 0, 0.25, 0.5,
                ' 0.75 and 1, so the smallest sample sits at 0 and the largest at 1.
                Chart2.Series("Room " + CStr(room)).Points.AddXY(tempdatain(j), j / Math.Max(IterationsCompleted - 1, 1))
            Next
            ' The 90th percentile is taken from the sorted sample, not from the theoretical
            ' distribution.
            Dim titlestr = String.Format("{0:f2}", CenterSpace.NMath.Stats.StatsFunctions.Percentile(tempdatain, 0.9))
            Chart2.Titles("Title2").Text = "90-percentile for sample = " + titlestr

            ' The body runs only when i = room - 1 and k = counter - 1, which with room = counter
            ' = 1 is one pass of 101 levels, 0 to 1 in steps of 0.01, provided NumberRooms >= 1.
            For i = 0 To NumberRooms - 1
                For k = 0 To counter - 1
                    For j = 0 To 100
                        If room - 1 = i And k = counter - 1 Then
                            Select Case dist
                                Case "Normal"
                                    testin = n.InverseCDF(j / 100)
                                    ' Levels 0 and 1 are skipped because the inverse CDF is
                                    ' infinite at 1, and for the normal also at 0.
                                    If j > 0 And j < 100 Then
                                        Chart2.Series("theory").Points.AddXY(testin, j / 100)
                                    End If
                                Case "Log Normal"
                                    testin = l.InverseCDF(j / 100)
                                    If j > 0 And j < 100 Then
                                        Chart2.Series("theory").Points.AddXY(testin, j / 100)
                                    End If
                                ' Uniform and triangular are bounded, so all 101 points are drawn,
                                ' from lb at level 0 to ub at level 1.
                                Case "Uniform"
                                    testin = u.InverseCDF(j / 100)
                                    Chart2.Series("theory").Points.AddXY(testin, j / 100)

                                Case "Triangular"
                                    testin = Tr.InverseCDF(j / 100)
                                    Chart2.Series("theory").Points.AddXY(testin, j / 100)
                            End Select

                        End If

                    Next
                Next
            Next
            ' Each test compares the sorted sample with the same distribution object used for the
            ' curve. Alpha is set, but only the statistic is shown, with no p-value or reject
            ' decision. Any other distribution name leaves Title3 unchanged.
            Dim pvalue As Double = 0.01
            Select Case dist

                Case "Normal"
                    Dim test As New OneSampleKSTest(tempdatain, n)
                    test.Alpha = pvalue
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " + CStr(test.Statistic)
                Case "Log Normal"
                    Dim test As New OneSampleKSTest(tempdatain, l)
                    test.Alpha = pvalue
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " + CStr(test.Statistic)
                Case "Uniform"
                    Dim test As New OneSampleKSTest(tempdatain, u)
                    test.Alpha = pvalue
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " + CStr(test.Statistic)
                Case "Triangular"
                    Dim test As New OneSampleKSTest(tempdatain, Tr)
                    test.Alpha = pvalue
                    Chart2.Titles("Title3").Text = "Kolmogorov-Smirnov Test: statistic = " + CStr(test.Statistic)

            End Select


            Chart2.Series("theory").LegendText = dist

        Catch ex As Exception
            ' Err.Description is filled from the caught exception, so this shows the same message
            ' as ex.Message.
            MsgBox(Err.Description, , "Exception in graph_CDF")
        End Try
    End Sub


    ''' <summary>
    ''' The histogram handlers and the CDF handlers below pass matching param and title pairs; param
    ''' must equal a varname in DistributionClass for the lookup to find it.
    ''' </summary>
    Private Sub ToolStripMenuItem22_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem22.Click
        Dim param As String = "CO Preflashover Yield"
        Dim xtitle2 As String = "CO Preflashover Yield (g/g)"
        graph_histogram(param, xtitle2, mc_preCO)
    End Sub

    Private Sub ReliabilityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReliabilityToolStripMenuItem.Click
        Dim param As String = "Sprinkler Reliability"
        Dim xtitle2 As String = "Sprinkler Reliability (-)"
        graph_histogram(param, xtitle2, mc_SprReliability)
    End Sub


    Private Sub ReliabilityToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ReliabilityToolStripMenuItem1.Click
        Dim param As String = "Sprinkler Reliability"
        Dim xtitle2 As String = "Sprinkler Reliability (-)"
        graph_CDF(param, xtitle2, mc_SprReliability)
    End Sub


    Private Sub SuppressionProbabilityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SuppressionProbabilityToolStripMenuItem.Click
        Dim param As String = "Sprinkler Suppression Probability"
        Dim xtitle2 As String = "Sprinkler Suppression Probability (g/g)"

        graph_CDF(param, xtitle2, mc_SprSuppressProb)
    End Sub

    Private Sub SuppressionProbabilityToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SuppressionProbabilityToolStripMenuItem1.Click
        Dim param As String = "Sprinkler Suppression Probability"
        Dim xtitle2 As String = "Sprinkler Suppression Probability (g/g)"
        graph_histogram(param, xtitle2, mc_SprSuppressProb)

    End Sub
#End Region

    Private Sub SaveLogTortfFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveLogTortfFileToolStripMenuItem.Click
        Try

            ' In VB, Nothing compares equal to "", so an unset basefile also returns here without
            ' saving.
            If basefile = "" Then Exit Sub
            ' The file extension is replaced, e.g. "run.xml" becomes "run_log.rtf". SaveFile
            ' with a path alone writes RTF.
            Dim logfile As String = Path.ChangeExtension(basefile, Nothing) + "_log.rtf"
            rtb_log.SaveFile(logfile)
        Catch ex As Exception
            ' Path or write failures, such as a read-only folder, end up here as a message box,
            ' and no log file is written.
            MsgBox(Err.Description, , "Exception in  SaveLogTortfFileToolStripMenuItem_Click")
        End Try

    End Sub

End Class
