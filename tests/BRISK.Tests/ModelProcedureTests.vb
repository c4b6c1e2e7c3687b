Imports BRISK

' The fire model's set-up and physics procedures: chemistry, geometry and array sizing, plume,
' oxygen limit, post-flashover burning, radiation, CO yield, regression and interpolation, and the
' fire resistance equivalence. Expected values are worked out here from the formulas.
Public Class ModelProcedureTests

    Private Const Sigma As Double = 0.0000000566961

    Private Shared Sub One_Room(ByVal w As Double, ByVal l As Double, ByVal h As Double)
        NumberRooms = 1
        Resize_Rooms()
        RoomWidth(1) = w : RoomLength(1) = l : RoomHeight(1) = h
        CeilingSlope(1) = False
        fireroom = 1
        InteriorTemp = 293
        NumberObjects = 1
        Resize_Objects()
        FireHeight(1) = 0 : FireLocation(1) = 0 : ObjLength(1) = 0 : ObjWidth(1) = 0
    End Sub

    <Fact>
    Public Sub Chemistry_gives_the_stoichiometric_ratio_and_volume_fractions()
        nC = 1 : nH = 4 : nO = 0 : nN = 0
        MolecularWeightFuel = 16
        StoichAFratio = 0
        NumberRooms = 1 : NumberObjects = 0 : stepcount = 1
        ReDim O2MassFraction(2, 2, 2) : ReDim COMassFraction(2, 2, 2) : ReDim CO2MassFraction(2, 2, 2)
        ReDim H2OMassFraction(2, 2, 2) : ReDim HCNMassFraction(2, 2, 2)
        ReDim O2VolumeFraction(2, 2, 2) : ReDim COVolumeFraction(2, 2, 2) : ReDim CO2VolumeFraction(2, 2, 2)
        ReDim H2OVolumeFraction(2, 2, 2) : ReDim HCNVolumeFraction(2, 2, 2)
        O2MassFraction(1, 1, 1) = 0.232
        CO2MassFraction(1, 2, 2) = 0.1

        Chemistry()

        ' CH4 + 2 (O2 + 3.76 N2): 2 * 4.76 mol of air per 16 g of fuel.
        Assert.Equal(2 * 4.76 * MW_air / 16, StoichAFratio, 6)
        Dim o2 As Double = 0.232 / 32, n2 As Double = 0.768 / 28
        Assert.Equal(o2 / (o2 + n2), O2VolumeFraction(1, 1, 1), 6)
        Dim co2 As Double = 0.1 / 44, rest As Double = 0.9 / 28
        Assert.Equal(co2 / (co2 + rest), CO2VolumeFraction(1, 2, 2), 6)
        ' A ratio given in the input is kept.
        StoichAFratio = 9
        Chemistry()
        Assert.Equal(9.0, StoichAFratio)
    End Sub

    <Fact>
    Public Sub Room_geometry_and_vent_arrays()
        One_Room(3, 4, 2.4)
        Room_Volume() : Room_FloorArea()
        Assert.Equal(28.8, RoomVolume(1), 9)
        Assert.Equal(12.0, RoomFloorArea(1), 9)
        ' A ceiling sloping down to 1.6 m holds the mean height.
        CeilingSlope(1) = True : MinStudHeight(1) = 1.6
        Room_Volume()
        Assert.Equal(24.0, RoomVolume(1), 9)

        ' Vents read so far survive the growth of the arrays; a new file read clears the counts.
        NumberVents(1, 2) = 1 : Resize_Vents()
        VentWidth(1, 2, 1) = 0.8
        NumberVents(1, 2) = 3 : Resize_Vents()
        Assert.Equal(3, MaxNumberVents)
        Assert.Equal(0.8, VentWidth(1, 2, 1))
        Assert.Equal(3, UBound(soffitheight, 3))
        Resize_Rooms()
        Assert.Equal(0, NumberVents(1, 2))
    End Sub

    <Fact>
    Public Sub Number_of_time_steps_and_missing_files()
        SimTime = 600 : Timestep = 0.1
        Number_TimeSteps()
        Assert.Equal(6000, NumberTimeSteps)
        Dim existing As String = Path.GetTempFileName()
        Assert.Equal(1, Confirm_File(existing, 3, 1))
        Assert.Equal(0, Confirm_File(existing & ".missing", 3, 1))
        Assert.Equal(0, Confirm_File("", 3, 1))
        File.Delete(existing)
    End Sub

    <Fact>
    Public Sub Plume_entrainment_follows_McCaffrey_and_Heskestad()
        One_Room(3, 4, 2.4)
        PlumeModel = "McCaffrey"
        ' z / Q^0.4 = 1 / 100^0.4 = 0.158: the intermittent regime.
        Dim zq As Double = 1 / 100 ^ 0.4
        Assert.Equal(100 * 0.026 * zq ^ 0.909, Mass_Plume_2012(10, 1, 100, 400, 293), 9)
        ' Against a wall: half the plume of a 200 kW fire.
        FireLocation(1) = 1
        Dim zq2 As Double = 2 / 200 ^ 0.4
        Assert.Equal(200 * 0.124 * zq2 ^ 1.895 / 2, Mass_Plume_2012(10, 2, 100, 400, 293), 9)
        FireLocation(1) = 0
        ' The interface below the fire base entrains nothing.
        FireHeight(1) = 1.5
        Assert.Equal(0.0, Mass_Plume_2012(10, 1, 100, 400, 293))
        FireHeight(1) = 0

        ' Heskestad, point source: above the flame, 0.071 Qc^1/3 (z - z0)^5/3 (1 + 0.026 Qc^2/3 (z - z0)^-5/3).
        PlumeModel = "General"
        ReDim NewRadiantLossFraction(1) : NewRadiantLossFraction(1) = 0.3
        Dim Qc As Double = 0.7 * 100, z0 As Double = 0.083 * 100 ^ 0.4, dz As Double = 2 - z0
        Assert.Equal(0.071 * Qc ^ (1 / 3) * dz ^ (5 / 3) * (1 + 0.026 * Qc ^ (2 / 3) * dz ^ (-5 / 3)), Mass_Plume_2012(10, 2, 100, 400, 293), 9)
    End Sub

    <Fact>
    Public Sub Oxygen_limits_the_heat_release()
        Timestep = 1
        Dim plume As Double
        ' Plenty of air: the fire burns as it is.
        Assert.Equal(100.0, O2_limit_cfast(1, 0, 100, 1.0, 400, 0.23, 0.23, 29, 29, plume), 9)
        Assert.Equal(100.0, plume, 9)
        ' 0.1 kg/s of air carries 0.023 kg/s of O2, worth 13100 kJ per kg.
        Assert.Equal(0.1 * 0.23 * 13100, O2_limit_cfast(1, 0, 1000, 0.1, 400, 0.23, 0.23, 29, 29, plume), 3)
        ' Fuel the plume cannot burn burns with the upper layer's oxygen of one step.
        Assert.Equal(0.1 * 0.23 * 13100 + 2 * 0.23 * 13100, O2_limit_cfast(1, 2, 100000, 0.1, 400, 0.23, 0.23, 29, 29, plume), 3)
        ' Below the lower oxygen limit nothing burns.
        Assert.Equal(0.0, O2_limit_cfast(1, 2, 1000, 1.0, 400, 0.08, 0.08, 29, 29, plume))
    End Sub

    <Fact>
    Public Sub Post_flashover_burning_is_ventilation_or_fuel_controlled()
        One_Room(3, 4, 2.4)
        NumberVents(1, 2) = 1 : Resize_Vents()
        VentWidth(1, 2, 1) = 1 : VentHeight(1, 2, 1) = 2 : VentOpenTime(1, 2, 1) = 0 : VentCloseTime(1, 2, 1) = 0
        stepcount = 1 : InitialFuelMass = 500 : ExcessFuelFactor = 0
        Fuel_Thickness = 0 : Stick_Spacing = 0 : Cribheight = 0
        ' Kawagoe: 0.092 A sqrt(H) kg/s.
        Assert.Equal(0.092 * 2 * Math.Sqrt(2), MassLoss_Total(60), 9)
        ' Thick sticks burn more slowly than the opening allows: 4 m0 2.2E-6 b^-0.6 / b.
        Fuel_Thickness = 0.1
        Assert.Equal(4 * 500 * 0.0000022 * 0.1 ^ -0.6 / 0.1, MassLoss_Total(60), 9)
        ' A closed vent gives no ventilation.
        Fuel_Thickness = 0 : VentCloseTime(1, 2, 1) = 30
        Assert.Equal(0.0, MassLoss_Total(60))
    End Sub

    <Fact>
    Public Sub Layer_radiation_and_CO_yield()
        One_Room(3, 4, 2.4)
        Dim flux, emis As Double
        ' A target in a thick sooty layer sees a black body at the layer temperature.
        Radiation_to_Surface(1, 1.2, 800, 0, 0, flux, 0, 50, 2.0, emis)
        Assert.Equal(1.0, emis, 6)
        Assert.Equal(Sigma * (800.0 ^ 4 - 293.0 ^ 4) / 1000, flux, 6)
        ' Below a clear layer nothing arrives; a cold layer radiates nothing above ambient.
        Radiation_to_Surface(1, 1.2, 800, 0, 0, flux, 0, 0, 0.5, emis)
        Assert.Equal(0.0, flux)
        Radiation_to_Surface(1, 1.2, 293, 0.1, 0.05, flux, 0, 1, 0.5, emis)
        Assert.Equal(0.0, flux, 9)

        preCO = 0.004 : postCO = 0.4
        Assert.Equal(0.4F, Get_CO_yield(1, True, True))
        Assert.Equal(0.004F, Get_CO_yield(1, True, False))
        Assert.Equal(CSng(0.004 * (1 + 44 / Math.Exp(2.5))), Get_CO_yield(1, False, False), 5)
    End Sub

    <Fact>
    Public Sub FED_CO_counts_only_the_layer_the_occupant_breathes()
        NumberRooms = 1 : fireroom = 1 : NumberTimeSteps = 2 : Timestep = 60
        Size_Arrays()
        tim(2, 1) = 60 : tim(3, 1) = 120
        StartOccupied = 0 : EndOccupied = 1000 : MonitorHeight = 1.5 : FEDEndPoint = 1
        For i = 1 To 3
            O2VolumeFraction(1, i, 1) = 0.209 : O2VolumeFraction(1, i, 2) = 0.209
            layerheight(1, i) = 1 ' below the monitor: the occupant is in the upper layer
        Next
        ' From step 2: 1000 ppm of CO above the interface and 500 ppm below it.
        COVolumeFraction(1, 2, 1) = 0.001 : COVolumeFraction(1, 3, 1) = 0.001
        COVolumeFraction(1, 2, 2) = 0.0005 : COVolumeFraction(1, 3, 2) = 0.0005

        FED_CO_13571(1)

        ' 60 s at 1000 ppm over 35000 ppm min; the lower layer adds nothing.
        Assert.Equal(60 * 1000 / 2100000.0, FEDSum(1, 2), 9)
    End Sub

    <Fact>
    Public Sub Regression_and_interpolation()
        Dim x() As Double = {0, 1, 2, 3, 4}, y() As Double = {0, 5, 8, 11, 14}
        Dim b, m, r As Double
        RegressionL(x, y, 4, b, m, r)
        Assert.Equal(2.0, b, 9) : Assert.Equal(3.0, m, 9) : Assert.Equal(1.0, r, 9)
        Dim yd() As Double = {0, 14, 11, 8, 5}
        RegressionL(x, yd, 4, b, m, r)
        Assert.Equal(-1.0, r, 9)

        ' Temperatures rising towards the exposed face against depth (mm).
        Dim temps() As Double = {0, 300, 400, 600, 900}, depth() As Double = {0, 30, 20, 10, 0}
        Dim d As Double
        Interpolate_D(temps, depth, 4, 573, d)
        Assert.Equal(11.35, d, 9)
        Interpolate_D(temps, depth, 4, 1000, d)
        Assert.Equal(0.0, d)
        Interpolate_D(temps, depth, 4, 250, d)
        Assert.Equal(30.0, d)
    End Sub

    <Fact>
    Public Sub Fire_resistance_equals_the_ISO_834_furnace_exposure()
        ' The emissive power integral of 60 minutes of ISO 834, by the midpoint rule in 0.05 s.
        Dim te As Double = 0
        For k As Integer = 0 To 72000 - 1
            Dim t As Double = (k + 0.5) * 0.05
            te += Sigma * (293 + 345 * Math.Log10(8 * t / 60 + 1)) ^ 4 / 1000 * 0.05
        Next k
        Dim frr As Double
        ISO_energy(te, frr)
        Assert.Equal(60.0, frr, 1)
        ISO_energy(0, frr)
        Assert.Equal(0.0, frr)

        ' FRating sums sigma Tu^4 dt of the run up to the time asked for.
        NumberRooms = 1 : NumberTimeSteps = 10 : Timestep = 10
        ReDim uppertemp(1, 11) : ReDim tim(11, 1)
        For i As Integer = 1 To 11
            uppertemp(1, i) = 1000 : tim(i, 1) = (i - 1) * 10
        Next i
        FRating(50, te, 1)
        Assert.Equal(6 * 10 * Sigma * 1000.0 ^ 4 / 1000, te, 6)
    End Sub

    <Fact>
    Public Sub Cone_data_give_the_ignition_properties_and_the_lining_ignites_on_time()
        One_Room(3, 4, 2.4)
        IgnCorrelation = 0
        BRISK.My.MyProject.Forms.frmQuintiere.optUseOneCurve.Checked = False
        ' Janssens' form q = qcr (1 + 0.73 (k rho c / (h^2 t))^0.547) for a surface igniting at
        ' 350 C (emissivity 1, convection 0.015 kW/m2 K from 293 K) with k rho c = 0.5.
        Dim qcr As Double = Sigma * (623.0 ^ 4 - 293.0 ^ 4) / 1000 + 0.015 * 330
        Dim h As Double = qcr / 330
        Dim file As String = Path.GetTempFileName()
        Dim lines As New List(Of String) From {"# test cone data"}
        For Each flux As Double In {25.0, 35.0, 50.0}
            Dim t As Double = ((flux / qcr - 1) / (0.73 * (0.5 / h ^ 2) ^ 0.547)) ^ (-1 / 0.547)
            lines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "test,{0},{1},15", flux, t))
            lines.AddRange({"0," & 6 * flux, "100," & 6 * flux, "200,0"})
        Next flux
        IO.File.WriteAllLines(file, lines)

        Dim TI, Tig, ehc, hog, area, ftp, qc As Double, n As Single
        Flame_Spread_Props(1, 1, 0.0F, file, 1.0, TI, Tig, ehc, hog, area, ftp, qc, n)
        IO.File.Delete(file)
        Assert.Equal(qcr, qc, 2)
        Assert.Equal(350.0, Tig, 1)
        Assert.Equal(0.5, TI, 2)
        Assert.Equal(1 / 0.547, n, 2)
        ' Energy of the 50 kW/m2 curve: 300 kW/m2 for 100 s, then down to 0 over 100 s.
        Assert.Equal(45.0, area, 6)

        ' The burner flame (50 kW/m2) ignites the wall after (pi/4) k rho c ((Tig - T0)/q)^2.
        ThermalInertiaWall(1) = 0.5 : IgTempW(1) = 350 : WallQCrit(1) = qcr
        WallHeatFlux = 50 : BurnerWidth = 0.17 : FlameAreaConstant = 0 : FlameLengthPower = 0
        NumberDataPoints(1) = 2 : ObjectIgnTime(1) = 0
        HeatReleaseData(1, 1, 1) = 0 : HeatReleaseData(2, 1, 1) = 100
        HeatReleaseData(1, 2, 1) = 1000 : HeatReleaseData(2, 2, 1) = 100
        Dim ignition As Double = Math.PI / 4 * 0.5 * (330 / 50.0) ^ 2
        Dim Qt, Qb, Qf, Qw, Qceil As Double
        For t As Integer = 0 To CInt(Math.Ceiling(ignition))
            Dim total As Double = HRR_Quintiere2(1, t, Qt, Qb, Qf, Qw, Qceil)
            Assert.Equal(100.0, Qb)
            Assert.Equal(Qb + Qf + Qw + Qceil, total, 9)
            If t < ignition Then Assert.Equal(0.0, Qw) Else Assert.True(Qw > 0)
        Next t
    End Sub

    <Fact>
    Public Sub Fuel_response_to_vitiated_air_and_the_plume_oxygen()
        One_Room(3, 4, 2.4)
        Flashover = False
        EnergyYield(1) = 20 : ReDim NewEnergyYield(1) : NewEnergyYield(1) = 20
        NumberDataPoints(1) = 2 : ObjectIgnTime(1) = 0 : ObjectMLUA(0, 1) = 0 : ObjectLHoG(1) = 0
        HeatReleaseData(1, 1, 1) = 0 : HeatReleaseData(2, 1, 1) = 1000
        HeatReleaseData(1, 2, 1) = 1000 : HeatReleaseData(2, 2, 1) = 1000
        Dim Qb, burnt As Double
        ' In fresh air the table's 1000 kW at 20 MJ/kg, 0.05 kg/s, burns in full.
        Dim fresh As Double = MassLoss_ObjectwithFuelResponse(1, 10, Qb, 0.2095 * 32 / MW_air, 293, 10, 0, burnt, 0, 0)
        Assert.Equal(0.05, fresh, 9)
        Assert.Equal(0.05, burnt, 9)
        ' At 15% oxygen (Peatross and Beyler) the rate falls to (1.5 - 1.1) / (2.095 - 1.1).
        Dim vitiated As Double = MassLoss_ObjectwithFuelResponse(1, 10, Qb, 0.15 * 32 / MW_air, 293, 10, 0, burnt, 0, 0)
        Assert.Equal(0.05 * 0.4 / 0.995, vitiated, 9)
        ' A plume of 0.1 kg/s of air burns 0.1 * 0.232 * 13.1 / 20 kg/s of fuel at most.
        MassLoss_ObjectwithFuelResponse(1, 10, Qb, 0.232, 293, 0.1, 0, burnt, 0, 0)
        Assert.Equal(0.1 * 0.232 * 13.1 / 20, burnt, 9)
        ' Heat flux on the burning area (0.05 / 0.01 m2) adds flux / heat of gasification.
        ObjectMLUA(0, 1) = 0.01 : ObjectLHoG(1) = 2
        Assert.Equal(0.05 + 5 * 20 / 2000, MassLoss_ObjectwithFuelResponse(1, 10, Qb, 0.2095 * 32 / MW_air, 293, 10, 20, burnt, 0, 0), 9)
    End Sub

End Class
