Option Strict Off
Option Explicit On

Imports System.IO
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Stats

''' <summary>
''' The Monte Carlo run of the console: Start Simulation samples the base model's distributed
''' variables, writes sampledata.dat, then for each iteration puts the iteration's values into the
''' model, writes input&lt;N&gt;.xml, runs the fire model and writes output&lt;N&gt;.xml and its
''' record of dumpdata.dat. Stop Simulation ends the run after the current time step.
''' </summary>
Partial Public Class frmInputs

    ' Set by Stop Simulation: the iteration loop ends, as the fire model does through flagstop.
    Private mcStop As Boolean
    Private mcRunning As Boolean

    Private Sub StartToolStripLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartToolStripLabel1.Click
        If mcRunning Then Exit Sub
        If basefile = "" OrElse Not File.Exists(basefile) Then
            MsgBox("Open a base model first.", MsgBoxStyle.Exclamation, "Start Simulation")
            Exit Sub
        End If
        Try
            ' The boxes' own checks (their Validating handlers) come first: nothing is deleted
            ' while one refuses its text.
            If Not ValidateChildren() Then Exit Sub
            ' The settings, as Close Console and the text boxes' handlers commit them.
            SimTime = txtSimTime.Text
            NumberIterations = txtNumberIterations.Text
            seed = txtSeed.Text
            ExcelInterval = txtExcelInterval.Text
            DisplayInterval = txtDisplayInterval.Text
            OutputInterval = CInt(txtOutputInterval.Text)
            ventlog = chkSaveVentFlow.Checked
            Run_MonteCarlo()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in StartToolStripLabel1_Click")
        End Try
    End Sub

    Private Sub StopToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopToolStripButton1.Click
        mcStop = True
        flagstop = 1
    End Sub

    ''' <summary>
    ''' Runs NumberIterations iterations of the loaded base model in RiskDataDirectory, then loads
    ''' the results as opening the base model does. The base file is saved first with the run's
    ''' settings, because Read_OutputFile_xml takes the output interval from it.
    ''' </summary>
    Friend Sub Run_MonteCarlo()
        Dim n As Integer = NumberIterations, done As Integer = 0
        Dim sprinklers = SprinklerDB.GetSprinklers2, smokedets = SmokeDetDB.GetSmokDets, fans = FanDB.GetFans
        Dim vents = VentDB.GetVents, cvents = VentDB.GetCVents
        mcRunning = True
        mcStop = False
        StartToolStripLabel1.Enabled = False
        ToolStripProgressBar1.Maximum = n
        ToolStripProgressBar1.Value = 0
        ToolStripProgressBar1.Visible = True
        rtb_log.Clear()
        Try
            Save_BaseFile_xml(basefile)
            ' Earlier results go: the readers count the input and output files as the iterations.
            For Each f As String In Directory.GetFiles(RiskDataDirectory, "input*.xml").Concat(Directory.GetFiles(RiskDataDirectory, "output*.xml"))
                File.Delete(f)
            Next
            File.Delete(RiskDataDirectory & "dumpdata.dat")
            ' Secondary items of a populated room ignite only when the user allows it.
            If autopopulate And Not chkIgniteTargets.Checked Then
                For i As Integer = 2 To NumberObjects
                    ObjectIgnTime(i) = SimTime + 1
                Next
            End If

            Sample_Inputs()
            Write_SampleData(n)
            For k As Integer = 1 To n
                itcounter = k
                ToolStripStatusLabel1.Text = "Iteration " & k & " of " & n
                Application.DoEvents()
                ' Checked here, as the fire model clears flagstop when it starts.
                If mcStop Then Exit For
                Set_Iteration(k - 1, sprinklers, smokedets, fans, vents, cvents)
                DataFile = "input" & k & ".xml"
                Save_InputFile_xml(RiskDataDirectory & DataFile)
                ceilingventarrays(cvents, VentDB.GetCVentDistributions, itcounter)
                Dim clock As Stopwatch = Stopwatch.StartNew()
                Run_Simulation()
                runtime = clock.Elapsed.TotalSeconds
                ' The steps that ran: all of them, or fewer when the run ended at flashover, when
                ' the fuel was consumed or on Stop.
                NumberTimeSteps = stepcount - 1
                If mcStop Or flagstop = 1 Then
                    ' The unfinished iteration is left out, so the completed ones stay readable.
                    File.Delete(RiskDataDirectory & DataFile)
                    Exit For
                End If

                Dim released As Double = 0
                For i As Integer = 1 To NumberTimeSteps
                    released = released + HeatRelease(fireroom, i, 2) * Timestep / 1000.0
                Next
                mc_FLED_actual(k - 1) = released / RoomFloorArea(fireroom)
                For s As Integer = 1 To sprinklers.Count
                    sprinklers(s - 1).responsetime = SprinklerResponseTime(s)
                Next
                For Each d As oSmokeDet In smokedets
                    d.responsetime = SmokeDetectorTime(d.room)
                Next
                ' Time equivalences (min): C/VM2, then the fire room's ceiling, upper wall and floor NHL at the end.
                timeequiv(0, k - 1) = TEeurocode
                For Each r As Integer In {1, 2, 4}
                    timeequiv(r, k - 1) = NHLte(r, stepcount)
                Next
                alphaTfitted(0, k - 1) = Fitted_Alpha()
                save_mc_output_xml(sprinklers, smokedets, fans)
                Append_Dump()
                Write_SampleData(n)
                done = k
                ' Saved after each kept iteration, so that after a Stop the file holds the last
                ' kept one; Create_excel may double ExcelInterval, so it comes back from its box.
                If chkAutosaveXL.Checked Then Create_excel() : ExcelInterval = txtExcelInterval.Text
                rtb_log.Text = "Iteration " & k & " of " & n & " completed (" & Format(runtime, "0.0") & " s): " & DataFile & vbCrLf & rtb_log.Text
                ToolStripProgressBar1.Value = k
            Next
            rtb_log.Text = done & " of " & n & " iterations completed in " & RiskDataDirectory & vbCrLf & rtb_log.Text

            ' The base model comes back and the results are loaded as on opening it.
            Read_BaseFile_xml(basefile, False)
            Read_OutputFile_xml(basefile)
            Read_InputFile_dat()
            If ChkAutosavePdf.Checked Then Save_Log_Pdf(Mid(basefile, 1, Len(basefile) - 4) & "_log.pdf")
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in Run_MonteCarlo")
        Finally
            ' A single run of the model (Run_Simulation) takes its sprinklers from iteration 1.
            itcounter = 0
            mcRunning = False
            StartToolStripLabel1.Enabled = True
            ToolStripProgressBar1.Visible = False
            ToolStripStatusLabel1.Text = done & " of " & n & " iterations completed"
        End Try
    End Sub

    ''' <summary>Sizes the mc_ arrays for the iterations in txtNumberIterations and fills them with
    ''' every sampler.</summary>
    Friend Sub Sample_Inputs()
        Dim n As Integer = CInt(txtNumberIterations.Text)
        Dim rows = Function(count As Integer) Math.Max(count, 1) - 1
        Dim nr = rows(NumberRooms), ns = rows(SprinklerDB.GetSprinklers2.Count), nd = rows(SmokeDetDB.GetSmokDets.Count)
        Dim nf = rows(FanDB.GetFans.Count), nv = rows(VentDB.GetVents.Count), nc = rows(VentDB.GetCVents.Count), ni = rows(NumberObjects)
        ReDim mc_InteriorTemp(n - 1), mc_ExteriorTemp(n - 1), mc_RelativeHumidity(n - 1), mc_FLED(n - 1), mc_FLED_actual(n - 1),
            mc_HoC_fuel(n - 1), mc_presoot(n - 1), mc_preCO(n - 1), mc_SDReliability(n - 1), mc_FanReliability(n - 1),
            mc_SprReliability(n - 1), mc_SprSuppressProb(n - 1), mc_SprCooling(n - 1), mc_PeakHRR(n - 1), mc_AlphaT(n - 1)
        ReDim mc_room_length(nr, n - 1), mc_room_width(nr, n - 1)
        ReDim mc_RTI(ns, n - 1), mc_cfactor(ns, n - 1), mc_waterdensity(ns, n - 1), mc_RadialDist(ns, n - 1), mc_dist(ns, n - 1), mc_acttemp(ns, n - 1)
        ReDim mc_SDRadialDist(nd, n - 1), mc_SDOD(nd, n - 1), mc_SDZ(nd, n - 1), mc_SDcharlength(nd, n - 1)
        ReDim mc_fanflowrate(nf, n - 1), mc_fanstarttime(nf, n - 1), mc_fanpressurelimit(nf, n - 1), mc_fanIDreliability(nf, n - 1)
        ReDim mc_vent_height(nv, n - 1), mc_vent_width(nv, n - 1), mc_ventprob(nv, n - 1), mc_HOreliability(nv, n - 1), mc_integrity(nv, n - 1),
            mc_maxopening(nv, n - 1), mc_maxopeningtime(nv, n - 1), mc_gastemp(nv, n - 1), mc_vent_opentime(nv, n - 1), mc_vent_duration(nv, n - 1)
        ReDim mc_vent_area(nc, n - 1), mc_integrity2(nc, n - 1), mc_maxopening2(nc, n - 1), mc_maxopeningtime2(nc, n - 1), mc_gastemp2(nc, n - 1)
        ReDim mc_item_co2(ni, n - 1), mc_item_hoc(ni, n - 1), mc_item_hrrua(ni, n - 1), mc_item_lhog(ni, n - 1), mc_item_RLF(ni, n - 1),
            mc_item_soot(ni, n - 1), mc_item_elev(ni, n - 1)
        ReDim alphaTfitted(4, n - 1), timeequiv(4, n - 1)

        SampleRoomData_LHS(Enumerable.Range(1, NumberRooms).ToList(), DistributionClass.GetRoomDistributions)
        SampleVentData_LHS2(VentDB.GetVents, VentDB.GetVentDistributions)
        SampleCVentData_LHS(VentDB.GetCVents, VentDB.GetCVentDistributions)
        SampleSprinklerData_LHS2(SprinklerDB.GetSprinklers2, SprinklerDB.GetSprDistributions)
        SampleSmokeDetData_LHS2(SmokeDetDB.GetSmokDets, SmokeDetDB.GetSDDistributions)
        SampleFanData_LHS2(FanDB.GetFans, FanDB.GetFanDistributions)
        SampleGlobalData_LHS(DistributionClass.GetDistributions, ItemDB.GetItemDistributions)
    End Sub

    ''' <summary>
    ''' Fills the model-wide inputs (mc_InteriorTemp to mc_PeakHRR) from the global distributions
    ''' and row (item id - 1) of the items' mc_item_ arrays from the item distributions, with n Latin
    ''' hypercube samples each in random iteration order. A model-wide input with no distribution
    ''' keeps the model's value in every iteration.
    ''' </summary>
    Private Sub SampleGlobalData_LHS(ByRef oDistributions As Object, ByRef oItemDistributions As Object)
        Dim n As Integer = CInt(txtNumberIterations.Text)
        ' The stratum draws take the seed; the shuffle generator is built without one.
        Dim randuni As New RandGenUniform(0, 1, seed)
        Dim randindex As RandGenUniform = Nothing
        If n <> 1 Then randindex = New RandGenUniform(1, n)

        Dim globals = {New With {.name = "Interior Temperature", .data = mc_InteriorTemp, .value = InteriorTemp},
                       New With {.name = "Exterior Temperature", .data = mc_ExteriorTemp, .value = ExteriorTemp},
                       New With {.name = "Relative Humidity", .data = mc_RelativeHumidity, .value = RelativeHumidity},
                       New With {.name = "Fire Load Energy Density", .data = mc_FLED, .value = FLED},
                       New With {.name = "Heat of Combustion PFO", .data = mc_HoC_fuel, .value = HoC_fuel},
                       New With {.name = "Soot Preflashover Yield", .data = mc_presoot, .value = preSoot},
                       New With {.name = "CO Preflashover Yield", .data = mc_preCO, .value = preCO},
                       New With {.name = "Sprinkler Reliability", .data = mc_SprReliability, .value = 0.0},
                       New With {.name = "Sprinkler Suppression Probability", .data = mc_SprSuppressProb, .value = 0.0},
                       New With {.name = "Sprinkler Cooling Coefficient", .data = mc_SprCooling, .value = 0.0},
                       New With {.name = "Smoke Detector Reliability", .data = mc_SDReliability, .value = SDReliability},
                       New With {.name = "Mechanical Ventilation Reliability", .data = mc_FanReliability, .value = FanReliability},
                       New With {.name = "Alpha T", .data = mc_AlphaT, .value = AlphaT},
                       New With {.name = "Peak HRR", .data = mc_PeakHRR, .value = PeakHRR}}
        Dim items As New Dictionary(Of String, Double(,)) From {{"co2", mc_item_co2}, {"hoc", mc_item_hoc}, {"hrrua", mc_item_hrrua},
            {"lhog", mc_item_lhog}, {"RLF", mc_item_RLF}, {"soot", mc_item_soot}, {"elev", mc_item_elev}}
        Try
            For Each g In globals
                For j As Integer = 0 To n - 1
                    g.data(j) = g.value
                Next
            Next
            For Each objtempDist In oDistributions
                Dim g = globals.FirstOrDefault(Function(x) x.name = objtempDist.varname)
                If g IsNot Nothing Then Array.Copy(LHS_Samples(objtempDist, n, randuni, randindex), g.data, n)
            Next
            For Each objtempDist In oItemDistributions
                If items.ContainsKey(objtempDist.varname) Then
                    Dim dVal() As Double = LHS_Samples(objtempDist, n, randuni, randindex)
                    For j As Integer = 0 To n - 1
                        items(objtempDist.varname)(objtempDist.id - 1, j) = dVal(j)
                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in frmInputs.vb SampleGlobalData_LHS")
            Throw
        End Try
    End Sub

    ' n samples of one distribution, one in each of n equal slices of probability, mapped through
    ' its inverse CDF (a normal one clamped to its bounds) and placed in random iteration order.
    Private Function LHS_Samples(ByVal objtempDist As Object, ByVal n As Integer, ByVal randuni As RandGenUniform, ByVal randindex As RandGenUniform) As Double()
        Dim p(n - 1), dVal(n - 1), result(n - 1) As Double
        For j As Integer = 1 To n
            p(j - 1) = 1 / n * randuni.Next + (j - 1) / n
        Next
        Dim dist As Object = Nothing
        Select Case objtempDist.distribution
            Case "Normal"
                dist = New NormalDistribution(objtempDist.mean, objtempDist.variance)
                Dim lo As Double = dist.CDF(objtempDist.lbound), hi As Double = dist.CDF(objtempDist.ubound)
                For j As Integer = 0 To n - 1
                    p(j) = Math.Min(Math.Max(p(j), lo), hi)
                Next
            Case "Uniform"
                dist = New UniformDistribution(objtempDist.lbound, objtempDist.ubound)
            Case "Triangular"
                dist = New TriangularDistribution(objtempDist.lbound, objtempDist.ubound, objtempDist.mode)
            Case "Log Normal"
                dist = New LognormalDistribution(objtempDist.mean, Math.Sqrt(objtempDist.variance))
        End Select
        For j As Integer = 0 To n - 1
            ' Any other distribution name (None) puts varvalue into every sample.
            dVal(j) = If(dist Is Nothing, CDbl(objtempDist.varvalue), dist.InverseCDF(p(j)))
        Next
        Dim dFlag(n) As Boolean, k As Integer = 1
        While k <= n
            Dim temp As Integer = If(n = 1, 1, CInt(randindex.Next()))
            If Not dFlag(temp) Then
                result(k - 1) = dVal(temp - 1)
                dFlag(temp) = True
                k = k + 1
            End If
        End While
        Return result
    End Function

    ''' <summary>Puts the sampled values of iteration it (0-based) into the model and the component
    ''' records that the input file is written from.</summary>
    Private Sub Set_Iteration(ByVal it As Integer, ByVal sprinklers As List(Of oSprinkler), ByVal smokedets As List(Of oSmokeDet),
                              ByVal fans As List(Of oFan), ByVal vents As List(Of oVent), ByVal cvents As List(Of oCVent))
        InteriorTemp = mc_InteriorTemp(it) : ExteriorTemp = mc_ExteriorTemp(it) : RelativeHumidity = mc_RelativeHumidity(it)
        FLED = mc_FLED(it) : HoC_fuel = mc_HoC_fuel(it) : preSoot = mc_presoot(it) : preCO = mc_preCO(it)
        SDReliability = mc_SDReliability(it) : FanReliability = mc_FanReliability(it) : PeakHRR = mc_PeakHRR(it) : AlphaT = mc_AlphaT(it)
        For r As Integer = 1 To NumberRooms
            RoomLength(r) = mc_room_length(r - 1, it) : RoomWidth(r) = mc_room_width(r - 1, it)
        Next
        For i As Integer = 1 To NumberObjects
            CO2Yield(i) = mc_item_co2(i - 1, it) : EnergyYield(i) = mc_item_hoc(i - 1, it) : ObjectLHoG(i) = mc_item_lhog(i - 1, it)
            ObjectRLF(i) = mc_item_RLF(i - 1, it) : SootYield(i) = mc_item_soot(i - 1, it) : ObjElevation(i) = mc_item_elev(i - 1, it)
        Next
        For Each v As oVent In vents
            Dim k As Integer = v.id - 1
            VentHeight(v.room1, v.room2, v.ventno) = mc_vent_height(k, it)
            VentWidth(v.room1, v.room2, v.ventno) = mc_vent_width(k, it)
            HOReliability(v.room1, v.room2, v.ventno) = mc_HOreliability(k, it)
            VentOpenTime(v.room1, v.room2, v.ventno) = mc_vent_opentime(k, it)
            ' A duration of 0 leaves the closing time as it is (0 = never closes).
            If mc_vent_duration(k, it) > 0 Then VentCloseTime(v.room1, v.room2, v.ventno) = mc_vent_opentime(k, it) + mc_vent_duration(k, it)
        Next
        For Each c As oCVent In cvents
            Dim k As Integer = c.id - 1
            c.area = mc_vent_area(k, it) : c.integrity = mc_integrity2(k, it) : c.maxopening = mc_maxopening2(k, it)
            c.maxopeningtime = mc_maxopeningtime2(k, it) : c.gastemp = mc_gastemp2(k, it)
        Next
        For Each s As oSprinkler In sprinklers
            Dim k As Integer = s.sprid - 1
            s.rti = mc_RTI(k, it) : s.cfactor = mc_cfactor(k, it) : s.acttemp = mc_acttemp(k, it)
            s.sprdensity = mc_waterdensity(k, it) : s.sprr = mc_RadialDist(k, it) : s.sprz = mc_dist(k, it)
            s.responsetime = 0
        Next
        For Each d As oSmokeDet In smokedets
            Dim k As Integer = d.sdid - 1
            d.OD = mc_SDOD(k, it) : d.sdr = mc_SDRadialDist(k, it) : d.sdz = mc_SDZ(k, it) : d.charlength = mc_SDcharlength(k, it)
            SmokeOD(d.room) = d.OD : SDRadialDist(d.room) = d.sdr : SDdepth(d.room) = d.sdz : SDdelay(d.room) = d.charlength
            d.responsetime = 0
        Next
        For Each f As oFan In fans
            Dim k As Integer = f.fanid - 1
            f.fanflowrate = mc_fanflowrate(k, it) : f.fanstarttime = mc_fanstarttime(k, it)
            f.fanpressurelimit = mc_fanpressurelimit(k, it) : f.fanreliability = mc_fanIDreliability(k, it)
            fandata(f.fanid, 1) = f.fanflowrate : fandata(f.fanid, 2) = f.fanpressurelimit
            fandata(f.fanid, 3) = f.fanstarttime : fandata(f.fanid, 8) = f.fanreliability
        Next
    End Sub

    ''' <summary>Writes sampledata.dat (version 2024.3) with every iteration's samples, in the
    ''' order Read_InputFile_dat reads them.</summary>
    Private Sub Write_SampleData(ByVal n As Integer)
        Dim nspr As Integer = SprinklerDB.GetSprinklers2.Count, nsd As Integer = SmokeDetDB.GetSmokDets.Count
        Dim nfan As Integer = FanDB.GetFans.Count, nv As Integer = VentDB.GetVents.Count
        Using w As New BinaryWriter(File.Create(RiskDataDirectory & "sampledata.dat"))
            For Each x As Double In {2024.3, nspr, nv, VentDB.GetCVents.Count, NumberObjects}
                w.Write(x)
            Next
            For j As Integer = 0 To n - 1
                For Each x As Double In {mc_InteriorTemp(j), mc_ExteriorTemp(j), mc_RelativeHumidity(j), mc_FLED(j), mc_FLED_actual(j),
                                         mc_HoC_fuel(j), mc_presoot(j), mc_preCO(j), mc_SDReliability(j), mc_FanReliability(j),
                                         mc_SprReliability(j), mc_SprSuppressProb(j), mc_SprCooling(j), mc_PeakHRR(j), mc_AlphaT(j)}
                    w.Write(x)
                Next
                Write_Rows(w, j, nspr, mc_RadialDist, mc_RTI, mc_cfactor, mc_acttemp, mc_dist, mc_waterdensity)
                Write_Rows(w, j, nsd, mc_SDRadialDist, mc_SDOD, mc_SDZ, mc_SDcharlength)
                Write_Rows(w, j, nfan, mc_fanflowrate, mc_fanstarttime, mc_fanpressurelimit, mc_fanIDreliability)
                Write_Rows(w, j, nv, mc_vent_height, mc_vent_width)
                Write_Rows(w, j, nv, mc_ventprob)
                Write_Rows(w, j, nv, mc_HOreliability)
                Write_Rows(w, j, nv, mc_integrity, mc_maxopening, mc_maxopeningtime)
                Write_Rows(w, j, nv, mc_gastemp)
                Write_Rows(w, j, nv, mc_vent_opentime, mc_vent_duration)
                Write_Rows(w, j, NumberRooms, mc_room_length, mc_room_width)
                Write_Rows(w, j, NumberObjects, mc_item_co2, mc_item_hoc, mc_item_hrrua, mc_item_lhog, mc_item_RLF, mc_item_soot)
                Write_Rows(w, j, NumberObjects, mc_item_elev)
            Next
        End Using
    End Sub

    ' For each of count components, the values of iteration j of the given arrays in turn.
    Private Shared Sub Write_Rows(ByVal w As BinaryWriter, ByVal j As Integer, ByVal count As Integer, ByVal ParamArray data()(,) As Double)
        For i As Integer = 0 To count - 1
            For Each a As Double(,) In data
                w.Write(a(i, j))
            Next
        Next
    End Sub

    ''' <summary>Appends the iteration's time series to dumpdata.dat in the layout ExportFromDump
    ''' reads: for each room and step the 44 values, 7 more in the fire room, then the vent fire
    ''' outside.</summary>
    Private Sub Append_Dump()
        Using w As New BinaryWriter(New FileStream(RiskDataDirectory & "dumpdata.dat", FileMode.Append))
            w.Write(basefile)
            w.Write(DataFile)
            If InStrRev(DataFile, "201") <> 0 Then w.Write(0)
            w.Write(itcounter)
            w.Write(NumberTimeSteps)
            w.Write(NumberRooms)
            w.Write(fireroom)
            If NumberTimeSteps > 0 Then
                For r As Integer = 1 To NumberRooms
                    For i As Integer = 1 To NumberTimeSteps + 1
                        For Each x As Double In {At(tim, i, 1), At(layerheight, r, i), At(uppertemp, r, i), At(HeatRelease, r, i, 1),
                                At(HeatRelease, r, i, 2), At(FuelMassLossRate, i, r), At(massplumeflow, i, r), At(ventfire, r, i),
                                At(CO2MassFraction, r, i, 1), At(COMassFraction, r, i, 1), At(O2MassFraction, r, i, 1),
                                At(CO2MassFraction, r, i, 2), At(COMassFraction, r, i, 2), At(O2MassFraction, r, i, 2), At(FEDSum, r, i),
                                At(Upperwalltemp, r, i), At(CeilingTemp, r, i), At(Target, r, i), At(lowertemp, r, i), At(LowerWallTemp, r, i),
                                At(FloorTemp, r, i), At(Y_pyrolysis, r, i), At(X_pyrolysis, r, i), At(Z_pyrolysis, r, i),
                                At(FlameVelocity, r, 1, i), At(FlameVelocity, r, 2, i), At(RoomPressure, r, i), At(Visibility, r, i),
                                At(FlowToUpper, r, i), At(FlowToLower, r, i), At(SurfaceRad, r, i), At(FEDRadSum, r, i), At(OD_upper, r, i),
                                At(OD_lower, r, i), At(UFlowToOutside, r, i), At(HCNMassFraction, r, i, 1), At(HCNMassFraction, r, i, 2),
                                At(SPR, r, i), At(UnexposedUpperwalltemp, r, i), At(UnexposedLowerwalltemp, r, i),
                                At(UnexposedCeilingtemp, r, i), At(UnexposedFloortemp, r, i), At(upperemissivity, r, i), At(NHL, 1, r, i)}
                            w.Write(x)
                        Next
                        If r = fireroom Then
                            For Each x As Double In {At(CJetTemp, i, 1, 0), At(CJetTemp, i, 2, 0), At(CJetTemp, i, 0, 0), At(GlobalER, i),
                                                     At(OD_outsideSD, 1, i), At(OD_insideSD, 1, i), At(LinkTemp, r, i)}
                                w.Write(x)
                            Next
                        End If
                        w.Write(At(ventfire, NumberRooms + 1, i))
                    Next
                Next
            End If
        End Using
    End Sub

    ' The element of a result array, or 0 where the model has not sized it that far.
    Private Shared Function At(ByVal a As Array, ByVal ParamArray index() As Integer) As Double
        If a Is Nothing OrElse a.Rank <> index.Length Then Return 0
        For d As Integer = 0 To index.Length - 1
            If index(d) > a.GetUpperBound(d) Then Return 0
        Next
        Return CDbl(a.GetValue(index))
    End Function

    ' The t-squared coefficient (kW/s2) that fits the fire room's heat release by least squares, from
    ' time 0 to the first step of its peak; a later step that only equals the peak within rounding
    ' (a fire held by a sprinkler) doesn't move it.
    Private Shared Function Fitted_Alpha() As Double
        Dim peak As Integer = 1, qt2 As Double = 0, t4 As Double = 0
        For i As Integer = 1 To stepcount
            If HeatRelease(fireroom, i, 2) > HeatRelease(fireroom, peak, 2) * (1 + 0.000000001) Then peak = i
        Next
        For i As Integer = 1 To peak
            qt2 += HeatRelease(fireroom, i, 2) * tim(i, 1) ^ 2
            t4 += tim(i, 1) ^ 4
        Next
        Return If(t4 > 0, qt2 / t4, 0)
    End Function

    ''' <summary>Writes the run's log as a PDF.</summary>
    Private Sub Save_Log_Pdf(ByVal filename As String)
        Dim doc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
        Using fs As New FileStream(filename, FileMode.Create)
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, fs)
            doc.Open()
            doc.Add(New iTextSharp.text.Paragraph("Simulation log: " & basefile))
            doc.Add(New iTextSharp.text.Paragraph(rtb_log.Text))
            doc.Close()
        End Using
    End Sub

End Class
