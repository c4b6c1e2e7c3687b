Imports System.Reflection
Imports System.Xml.Linq
Imports BRISK

' The Monte Carlo run of the console (Start Simulation, Stop Simulation) on a copy of the sample
' base model, opened as Open Base Model does, with a short simulated time.
Public Class RunDriverTests
    Implements IDisposable

    Private Shared ReadOnly Sample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", "base_sample.xml")
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "brisk_run_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly f As frmInputs = Global.BRISK.My.MyProject.Forms.frmInputs

    Public Sub New()
        Directory.CreateDirectory(dir)
        basefile = dir & "base_run.xml"
        File.Copy(Sample, basefile)
        RiskDataDirectory = dir : ProjectDirectory = dir
        MAIN.Read_BaseFile_xml(basefile, False)
        DistributionClass.Read_Distributions()
        f.txtSimTime.Text = "20"
        f.txtSeed.Text = "1" : seed = 1
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        f.chkAutosaveXL.Checked = False : f.ChkAutosavePdf.Checked = False
        Directory.Delete(dir, True)
    End Sub

    ' Runs act (by default a click on Start) and closes any message box it shows (one would block
    ' the test); returns their texts.
    Private Function Start(Optional ByVal act As Action = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each o In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       Dim msg = o.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       shown.Add(o.Text & ": " & If(msg IsNot Nothing, CStr(msg.GetValue(o)), ""))
                                       o.Close()
                                   Next
                               End Sub
            t.Start()
            If act Is Nothing Then f.StartToolStripLabel1.PerformClick() Else act()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub Start_runs_the_iterations_writes_the_files_and_loads_the_results()
        f.txtNumberIterations.Text = "3"
        f.chkAutosaveXL.Checked = True : f.ChkAutosavePdf.Checked = True
        Assert.Empty(Start())

        For k = 1 To 3
            Assert.True(File.Exists(dir & "input" & k & ".xml") And File.Exists(dir & "output" & k & ".xml"), "iteration " & k)
        Next
        Assert.Contains("Iteration 3 of 3 completed", f.rtb_log.Text)
        Assert.True(File.Exists(dir & "base_run_log.pdf"))
        Assert.NotEmpty(Directory.GetFiles(dir, "base_run_results_Room 1.csv"))
        ' Loaded back as on opening the base model: 3 runs, output every 10 s to 20 s.
        Assert.Equal(3, IterationsCompleted)
        Assert.Equal(3, f.mc_FLED.Length)
        Assert.Equal(3, mc_ULTemp.GetLength(2))
        Assert.Equal(20.0, f.mc_Time(1, 2, 2))
        Assert.True(f.mc_HRR(1, 2, 2) > 0 And mc_ULTemp(1, 2, 2) > mc_ULTemp(1, 0, 2))
        Assert.Equal(293.0, InteriorTemp) ' the base model again
        ' No sprinkler operates in 20 s, so none counts as operating at any output time.
        Assert.All(f.mc_sprnum.Cast(Of Integer)(), Sub(v) Assert.Equal(0, v))
        ' Output XML of the last iteration holds the ceiling jet at its sprinkler step by step.
        DataFile = "last_input.xml"
        MAIN.Save_output_xml()
        Dim jet = XDocument.Load(dir & "last_output.xml")...<CJetTemp>.Select(Function(e) CDbl(e.@value)).ToList()
        Assert.True(jet.Distinct().Count() > 1 And jet.All(Function(t) t > 0), String.Join(",", jet))
        Assert.Equal(2, XDocument.Load(dir & "last_output.xml").Root.Elements("room").Count())

        ' Opening the base model again (in a new session) reads the same results.
        Dim ult = mc_ULTemp.Clone(), temps = f.mc_InteriorTemp.Clone()
        NumSmokeDetectors = 0
        Assert.Empty(Start(Sub()
                               MAIN.Read_BaseFile_xml(basefile, False)
                               f.Read_OutputFile_xml(basefile)
                               f.Read_InputFile_dat()
                           End Sub))
        Assert.Equal(ult, mc_ULTemp)
        Assert.Equal(temps, f.mc_InteriorTemp)

        ' sampledata.dat as Read_InputFile_dat read it agrees with each iteration's input file,
        ' from the first scalar to the last item value.
        For j = 0 To 2
            Dim doc = XDocument.Load(dir & "input" & (j + 1) & ".xml")
            Assert.Equal(f.mc_InteriorTemp(j), CDbl(doc...<InteriorTemp>.Single().Value), 6)
            Assert.Equal(mc_room_length(0, j), CDbl(doc...<room>.First().<length>.Value), 6)
            Assert.Equal(mc_item_hoc(0, j), CDbl(doc...<fire>.First().<EnergyYield>.Value), 6)
            Assert.Equal(mc_item_elev(1, j), CDbl(doc...<fire>.Last().<Elevation>.Value), 6)
        Next

        ' dumpdata.dat holds 3 records of the layout ExportFromDump reads, and nothing more.
        Using r As New BinaryReader(File.OpenRead(dir & "dumpdata.dat"))
            For k = 1 To 3
                r.ReadString()
                Assert.Equal("input" & k & ".xml", r.ReadString())
                r.ReadInt32()
                Dim steps = r.ReadInt32(), rooms = r.ReadInt32(), fedroom = r.ReadInt32()
                Assert.Equal({20, 2, 1}, {steps, rooms, fedroom})
                Assert.Equal(0.0, r.ReadDouble()) ' time of the first step
                r.BaseStream.Seek(((rooms * 45 + 7) * (steps + 1) - 1) * 8, SeekOrigin.Current)
            Next
            Assert.Equal(r.BaseStream.Length, r.BaseStream.Position)
        End Using
    End Sub

    <Fact>
    Public Sub Sampled_vent_durations_reach_the_opening_duration_chart()
        Dim d = VentDB.GetVentDistributions().First(Function(x) x.id = 1 And x.varname = "duration")
        d.distribution = "Uniform" : d.lbound = 60 : d.ubound = 120
        f.txtNumberIterations.Text = "3"
        Assert.Empty(Start())
        f.NumericUpDownCounter.Value = 1 ' Vent ID
        Assert.Empty(Start(Sub() f.OpeningDurationToolStripMenuItem.PerformClick()))
        Dim shown = f.Chart1.Series("Series1").Points.Select(Function(p) p.YValues(0)).ToArray()
        For j = 0 To 2
            ' What iteration j ran with: vent 1 closes its duration after it opens.
            Dim v = XDocument.Load(dir & "input" & (j + 1) & ".xml")...<closetime>.First().Parent
            Assert.Equal(CDbl(v.<closetime>.Value) - CDbl(v.<opentime>.Value), shown(j), 6)
            Assert.InRange(shown(j), 60, 120)
        Next
    End Sub

    <Fact>
    Public Sub Cdf_of_the_log_normal_fire_load_lies_on_its_samples()
        ' A single iteration is plotted as its one sample.
        f.txtNumberIterations.Text = "1"
        Assert.Empty(Start())
        Assert.Empty(Start(Sub() f.ToolStripMenuItem38.PerformClick()))
        f.txtNumberIterations.Text = "20"
        Assert.Empty(Start())
        Assert.Empty(Start(Sub() f.ToolStripMenuItem38.PerformClick()))
        ' Kolmogorov-Smirnov: the run's Latin hypercube puts one sample in each twentieth of the
        ' theory's probability.
        Assert.InRange(CDbl(f.Chart2.Titles("Title3").Text.Split("="c).Last()), 0, 0.0500001)
        ' The theory curve stops short of probability 1, where the log-normal is unbounded.
        Assert.False(f.Chart2.Series("theory").Points.Any(Function(p) Double.IsInfinity(p.XValue)))
    End Sub

    <Fact>
    Public Sub Save_log_writes_beside_a_base_model_of_any_extension_and_keeps_it()
        basefile = dir & "BASE_RUN.XML"
        File.Copy(Sample, basefile)
        f.rtb_log.Text = "run log"
        f.SaveLogTortfFileToolStripMenuItem.PerformClick()
        Assert.Equal(File.ReadAllText(Sample), File.ReadAllText(basefile))
        Assert.True(File.Exists(dir & "BASE_RUN_log.rtf"))
    End Sub

    <Fact>
    Public Sub Each_iteration_burns_its_sampled_design_fire_and_writes_its_time_equivalences()
        f.txtNumberIterations.Text = "3" : f.txtSimTime.Text = "120"
        Assert.Empty(Start())

        Dim runs = Enumerable.Range(1, 3).Select(Function(k) XDocument.Load(dir & "output" & k & ".xml").Root.<run>.Single()).ToList()
        For Each name In {"time_equiv_vm", "time_equiv_c", "time_equiv_uw", "time_equiv_f"}
            Dim te = runs.Select(Function(r) CDbl(r.Attribute(name).Value)).ToList()
            Assert.True(te.Min() > 0, name)
        Next
        ' The C/VM2 one follows each iteration's own fire load; the surfaces' heat loads of two
        ' sprinkler-held fires can agree to the written third decimal.
        Assert.Equal(3, runs.Select(Function(r) r.@time_equiv_vm).Distinct().Count())
        ' The VM2 sample burns Alpha T t^2: its heat release at 20 s and the fitted alpha follow the sample.
        For j = 0 To 2
            Assert.InRange(f.mc_HRR(1, 2, j) - f.mc_AlphaT(j) * 400, -0.06, 0.06)
            Assert.InRange(alphaTfitted(0, j) - f.mc_AlphaT(j), -0.0006, 0.0006)
        Next
    End Sub

    <Fact>
    Public Sub Fitted_alpha_stops_at_the_peak_that_a_sprinkler_holds()
        ' 0.18 t^2 up to a sprinkler at 44 s, then held to 240 s, rising only by rounding.
        fireroom = 1 : stepcount = 241
        ReDim tim(stepcount, 1), HeatRelease(1, stepcount, 2)
        For i = 1 To stepcount
            tim(i, 1) = i - 1
            HeatRelease(1, i, 2) = 0.18 * Math.Min(i - 1, 44) ^ 2 + Math.Max(0, i - 45) * 0.0000000000001
        Next
        Dim fit = GetType(frmInputs).GetMethod("Fitted_Alpha", BindingFlags.NonPublic Or BindingFlags.Static)
        Assert.Equal(0.18, CDbl(fit.Invoke(Nothing, Nothing)), 6)
    End Sub

    ' The samples of distribution d of the given group, in iteration order.
    Private Function Samples(ByVal group As String, ByVal d As oDistribution) As Double()
        Dim scalars As New Dictionary(Of String, Double()) From {{"Interior Temperature", f.mc_InteriorTemp},
            {"Exterior Temperature", f.mc_ExteriorTemp}, {"Relative Humidity", f.mc_RelativeHumidity}, {"Fire Load Energy Density", f.mc_FLED},
            {"Heat of Combustion PFO", f.mc_HoC_fuel}, {"Soot Preflashover Yield", f.mc_presoot}, {"CO Preflashover Yield", f.mc_preCO},
            {"Sprinkler Reliability", f.mc_SprReliability}, {"Sprinkler Suppression Probability", f.mc_SprSuppressProb},
            {"Sprinkler Cooling Coefficient", f.mc_SprCooling}, {"Smoke Detector Reliability", f.mc_SDReliability},
            {"Mechanical Ventilation Reliability", f.mc_FanReliability}, {"Alpha T", f.mc_AlphaT}, {"Peak HRR", f.mc_PeakHRR}}
        If group = "global" Then Return scalars(d.varname)
        Dim rows As New Dictionary(Of String, Double(,)) From {{"room length", mc_room_length}, {"room width", mc_room_width},
            {"sprinkler rti", mc_RTI}, {"sprinkler cfactor", mc_cfactor}, {"sprinkler acttemp", mc_acttemp}, {"sprinkler sprdensity", mc_waterdensity},
            {"sprinkler sprr", mc_RadialDist}, {"sprinkler sprz", mc_dist}, {"smoke_detector OD", mc_SDOD}, {"smoke_detector sdr", mc_SDRadialDist},
            {"smoke_detector sdz", mc_SDZ}, {"smoke_detector charlength", mc_SDcharlength}, {"fan fanflowrate", mc_fanflowrate},
            {"fan fanstarttime", mc_fanstarttime}, {"fan fanpressurelimit", mc_fanpressurelimit}, {"fan fanreliability", mc_fanIDreliability},
            {"vent height", mc_vent_height}, {"vent width", mc_vent_width}, {"vent prob", mc_ventprob}, {"vent HOreliability", mc_HOreliability},
            {"vent integrity", mc_integrity}, {"vent maxopening", mc_maxopening}, {"vent maxopeningtime", mc_maxopeningtime},
            {"vent gastemp", mc_gastemp}, {"vent opentime", mc_vent_opentime}, {"vent duration", mc_vent_duration},
            {"cvent area", mc_vent_area}, {"cvent integrity", mc_integrity2}, {"cvent maxopening", mc_maxopening2},
            {"cvent maxopeningtime", mc_maxopeningtime2}, {"cvent gastemp", mc_gastemp2}, {"item co2", mc_item_co2}, {"item hoc", mc_item_hoc},
            {"item hrrua", mc_item_hrrua}, {"item lhog", mc_item_lhog}, {"item RLF", mc_item_RLF}, {"item soot", mc_item_soot}, {"item elev", mc_item_elev}}
        Dim a = rows(group & " " & d.varname)
        Return Enumerable.Range(0, a.GetLength(1)).Select(Function(j) a(d.id - 1, j)).ToArray()
    End Function

    Private Function All_Samples() As List(Of Double())
        Return (From g In DistributionClass.Groups From d In DistributionClass.GetGroup(g) Select Samples(g, d)).ToList()
    End Function

    <Fact>
    Public Sub Every_sampler_keeps_its_distributions_bounds_one_sample_a_stratum()
        Const n = 8
        f.txtNumberIterations.Text = CStr(n)
        f.Sample_Inputs()
        Dim sampled = 0
        For Each g In DistributionClass.Groups
            For Each d In DistributionClass.GetGroup(g)
                Dim x = Samples(g, d), what = g & " " & d.id & " " & d.varname
                Assert.Equal(n, x.Length)
                If d.distribution = "None" Then
                    Assert.All(x, Sub(v) Assert.Equal(d.varvalue, v, 5))
                    Continue For
                End If
                sampled += 1
                Dim tol = 0.000001 * (d.ubound - d.lbound)
                Assert.True(x.Min() >= d.lbound - tol And x.Max() <= d.ubound + tol, what)
                Assert.True(x.Distinct().Count() > 1, what)
                If d.distribution = "Uniform" Then
                    ' Latin hypercube: the k-th smallest sample lies in the k-th of n equal slices.
                    Dim s = x.OrderBy(Function(v) v).ToArray(), w = (d.ubound - d.lbound) / n
                    For k = 0 To n - 1
                        Assert.InRange(s(k), d.lbound + k * w - tol, d.lbound + (k + 1) * w + tol)
                    Next
                End If
            Next
        Next
        Assert.Equal(14, sampled) ' every sampled variable of the sample, in all seven samplers
    End Sub

    <Fact>
    Public Sub The_same_seed_gives_the_same_samples()
        f.txtNumberIterations.Text = "6"
        Dim sorted = Function() All_Samples().Select(Function(x) String.Join(",", x.OrderBy(Function(v) v))).ToList()
        f.Sample_Inputs()
        Dim first = sorted()
        f.Sample_Inputs()
        Assert.Equal(first, sorted())
        seed = 2
        f.Sample_Inputs()
        Assert.NotEqual(first, sorted())
    End Sub

    <Fact>
    Public Sub Start_with_an_invalid_iteration_count_runs_nothing_and_keeps_the_folder()
        Dim kept = {"input1.xml", "output1.xml", "dumpdata.dat", "sampledata.dat"}
        For Each name In kept
            File.WriteAllText(dir & name, name)
        Next
        Dim base = File.ReadAllText(basefile)
        For Each bad In {"0", "ten"}
            f.txtNumberIterations.Text = bad
            Assert.Empty(Start())
            Assert.Equal("Invalid Entry. Number of iterations must be greater than 0.", f.ErrorProvider1.GetError(f.txtNumberIterations))
            Assert.All(kept, Sub(name) Assert.Equal(name, File.ReadAllText(dir & name)))
            Assert.Equal(base, File.ReadAllText(basefile))
        Next
    End Sub

    <Fact>
    Public Sub Stop_ends_the_run_and_leaves_the_completed_iterations_readable()
        f.txtNumberIterations.Text = "5"
        Dim stopper As EventHandler = Sub() If f.rtb_log.Text.Contains("Iteration 2 of 5 completed") Then f.StopToolStripButton1.PerformClick()
        AddHandler f.rtb_log.TextChanged, stopper
        Try
            Assert.Empty(Start())
        Finally
            RemoveHandler f.rtb_log.TextChanged, stopper
        End Try

        Assert.Equal(2, Directory.GetFiles(dir, "input*.xml").Length)
        Assert.Equal(2, Directory.GetFiles(dir, "output*.xml").Length)
        Assert.Equal(2, IterationsCompleted)
        Assert.Equal(2, mc_ULTemp.GetLength(2))
        Assert.Equal(20.0, f.mc_Time(1, 2, 1))
        Assert.Equal("2 of 5 iterations completed", f.ToolStripStatusLabel1.Text)
        Assert.True(f.StartToolStripLabel1.Enabled)
    End Sub

End Class
