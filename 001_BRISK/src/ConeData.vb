Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math

Partial Module MAIN

    ''' <summary>One cone calorimeter test: its heat flux and heat release rate curve.</summary>
    Private Class ConeTest
        Public Flux As Double             ' external heat flux, kW/m2
        Public IgnitionTime As Double     ' s
        Public HeatOfCombustion As Double ' effective, MJ/kg
        Public Times As New List(Of Double)   ' s after ignition
        Public HRR As New List(Of Double)     ' kW/m2
    End Class

    ' The tests read for each (room, surface id: 1 wall, 2 ceiling, 3 floor), by rising flux.
    Private ConeTests As New Dictionary(Of Integer, List(Of ConeTest))
    ' The tests of the last file read, for EHoG_Correlation.
    Private LastConeTests As New List(Of ConeTest)

    Private Function ConeKey(ByVal room As Integer, ByVal id As Integer) As Integer
        Return room * 10 + id
    End Function

    ''' <summary>
    ''' Reads a cone calorimeter data file for surface id (1 wall, 2 ceiling, 3 floor) of room.
    ''' The file is comma separated text; lines starting with # or ' are comments:
    '''   ignitiontemp,value (°C) / thermalinertia,value (kW2 s/m4 K2) /
    '''   heatofgasification,value (MJ/kg) / areaundercurve,value (MJ/m2) / qcritical,value (kW/m2)
    '''     optional material properties that the correlations then keep;
    '''   test,flux (kW/m2),ignition time (s),effective heat of combustion (MJ/kg)
    '''     starts a test; the lines "time (s after ignition),HRR (kW/m2)" after it are its curve.
    ''' At most 20 tests, returned by rising flux in hrrq, time and HoC (from index 1). The wall
    ''' and ceiling curves are also kept at 1 s steps in ConeXW / ConeXC (room, test, step) for
    ''' Interpolate_hrr.
    ''' </summary>
    Public Sub Read_Cone_Data(ByVal room As Integer, ByVal id As Integer, ByVal high As Single, ByVal ConeDataFile As Object, ByRef hrrq() As Double, ByRef time() As Double, ByRef tablelength As Short, ByRef HoC() As Double, ByRef IgnitionTemp As Double, ByRef ThermalInertia As Double, ByRef HeatofGasification As Double, ByRef AreaUnderCurve As Double, ByRef QCritical As Double)
        Dim tests As New List(Of ConeTest)
        Dim current As ConeTest = Nothing
        Dim path As String = CStr(ConeDataFile)
        If Not File.Exists(path) AndAlso Not String.IsNullOrEmpty(ProjectDirectory) AndAlso File.Exists(System.IO.Path.Combine(ProjectDirectory, path)) Then
            path = System.IO.Path.Combine(ProjectDirectory, path)
        End If
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        For Each raw As String In File.ReadAllLines(path)
            Dim line As String = raw.Trim()
            If line = "" OrElse line.StartsWith("#") OrElse line.StartsWith("'") Then Continue For
            Dim f() As String = line.Split(","c)
            Dim key As String = f(0).Trim().ToLowerInvariant()
            Select Case key
                Case "ignitiontemp" : IgnitionTemp = Double.Parse(f(1), inv)
                Case "thermalinertia" : ThermalInertia = Double.Parse(f(1), inv)
                Case "heatofgasification" : HeatofGasification = Double.Parse(f(1), inv)
                Case "areaundercurve" : AreaUnderCurve = Double.Parse(f(1), inv)
                Case "qcritical" : QCritical = Double.Parse(f(1), inv)
                Case "test"
                    current = New ConeTest With {.Flux = Double.Parse(f(1), inv), .IgnitionTime = Double.Parse(f(2), inv)}
                    If f.Length > 3 Then current.HeatOfCombustion = Double.Parse(f(3), inv)
                    tests.Add(current)
                Case Else
                    If current Is Nothing Then Throw New InvalidDataException("Cone data line before the first test: " & line)
                    current.Times.Add(Double.Parse(f(0), inv))
                    current.HRR.Add(Double.Parse(f(1), inv))
            End Select
        Next raw

        tests.Sort(Function(a, b) a.Flux.CompareTo(b.Flux))
        If tests.Count > 20 Then tests.RemoveRange(20, tests.Count - 20)
        tablelength = CShort(tests.Count)
        For i As Integer = 1 To tests.Count
            hrrq(i) = tests(i - 1).Flux
            time(i) = tests(i - 1).IgnitionTime
            HoC(i) = tests(i - 1).HeatOfCombustion
        Next i
        ConeTests(ConeKey(room, id)) = tests
        LastConeTests = tests
        If id = 1 Or id = 2 Then Store_Cone_Curves(room, id, tests)
    End Sub

    ''' <summary>
    ''' Copies the curves of a wall (id 1) or ceiling (id 2) into ConeXW / ConeXC at 1 s steps
    ''' (step 1 is ignition), with the point counts in ConeNumber_W / ConeNumber_C and the test
    ''' count in CurveNumber_W.
    ''' </summary>
    Private Sub Store_Cone_Curves(ByVal room As Integer, ByVal id As Integer, ByVal tests As List(Of ConeTest))
        Dim steps As Integer = 1
        For Each t As ConeTest In tests
            If t.Times.Count > 0 Then steps = Max(steps, CInt(Ceiling(t.Times(t.Times.Count - 1))) + 1)
        Next t
        Dim table(,,) As Double = If(id = 1, ConeXW, ConeXC)
        Dim counts(,) As Integer = If(id = 1, ConeNumber_W, ConeNumber_C)
        Dim rooms As Integer = Max(NumberRooms, room)
        If table Is Nothing OrElse table.GetUpperBound(0) < rooms OrElse table.GetUpperBound(2) < steps Then
            Dim old(,,) As Double = table
            Dim oldSteps As Integer = If(old Is Nothing, 0, old.GetUpperBound(2))
            ReDim table(rooms, 20, Max(steps, oldSteps))
            If old IsNot Nothing Then
                For r As Integer = 0 To Min(rooms, old.GetUpperBound(0))
                    For c As Integer = 0 To 20
                        For s As Integer = 0 To oldSteps
                            table(r, c, s) = old(r, c, s)
                        Next s
                    Next c
                Next r
            End If
        End If
        If counts Is Nothing OrElse counts.GetUpperBound(1) < rooms Then ReDim Preserve counts(20, rooms)
        If CurveNumber_W Is Nothing OrElse CurveNumber_W.GetUpperBound(0) < rooms Then ReDim Preserve CurveNumber_W(rooms)

        For c As Integer = 1 To tests.Count
            Dim t As ConeTest = tests(c - 1)
            Dim n As Integer = If(t.Times.Count = 0, 1, CInt(Ceiling(t.Times(t.Times.Count - 1))) + 1)
            For s As Integer = 1 To n
                table(room, c, s) = Curve_Value(t, s - 1)
            Next s
            counts(c, room) = n
        Next c
        CurveNumber_W(room) = tests.Count
        If id = 1 Then
            ConeXW = table : ConeNumber_W = counts
        Else
            ConeXC = table : ConeNumber_C = counts
        End If
    End Sub

    ''' <summary>HRR (kW/m2) of a test curve at time t after ignition, linear between points.</summary>
    Private Function Curve_Value(ByVal t As ConeTest, ByVal tt As Double) As Double
        If t.Times.Count = 0 Then Return 0
        If tt <= t.Times(0) Then Return t.HRR(0)
        For i As Integer = 1 To t.Times.Count - 1
            If tt <= t.Times(i) Then
                Return t.HRR(i - 1) + (tt - t.Times(i - 1)) * (t.HRR(i) - t.HRR(i - 1)) / (t.Times(i) - t.Times(i - 1))
            End If
        Next i
        Return 0
    End Function

    ''' <summary>The test of (room, id) whose flux is nearest to flux; the highest when flux is 0.</summary>
    Private Function Cone_Test_Near(ByVal room As Integer, ByVal id As Integer, ByVal flux As Double) As ConeTest
        Dim tests As List(Of ConeTest) = Nothing
        If Not ConeTests.TryGetValue(ConeKey(room, id), tests) OrElse tests.Count = 0 Then Return Nothing
        If flux <= 0 Then Return tests(tests.Count - 1)
        Dim best As ConeTest = tests(0)
        For Each t As ConeTest In tests
            If Abs(t.Flux - flux) < Abs(best.Flux - flux) Then best = t
        Next t
        Return best
    End Function

    ''' <summary>
    ''' One-curve option: every test curve of (room, id) is replaced by the highest-flux curve
    ''' scaled by the ratio of the fluxes, the burning rate being taken as proportional to the
    ''' external heat flux.
    ''' </summary>
    Public Sub Normalise_Data(ByVal id As Integer, ByVal room As Integer)
        Dim tests As List(Of ConeTest) = Nothing
        If Not ConeTests.TryGetValue(ConeKey(room, id), tests) OrElse tests.Count < 2 Then Exit Sub
        Dim reference As ConeTest = tests(tests.Count - 1)
        If reference.Flux <= 0 Then Exit Sub
        For Each t As ConeTest In tests
            If t IsNot reference Then
                Dim ratio As Double = t.Flux / reference.Flux
                t.Times = New List(Of Double)(reference.Times)
                t.HRR = reference.HRR.Select(Function(q) q * ratio).ToList()
            End If
        Next t
        If id = 1 Or id = 2 Then Store_Cone_Curves(room, id, tests)
    End Sub

    ''' <summary>
    ''' Energy released per unit area (MJ/m2) by the cone curve of (room, id) nearest to the flux
    ''' high (the highest-flux curve when high is 0), from t0 s after ignition to its end
    ''' (trapezoidal rule). 0 when there is no curve.
    ''' </summary>
    Public Sub Integrate_HRR(ByVal room As Integer, ByVal id As Integer, ByVal t0 As Double, ByVal high As Single, ByRef area As Double)
        area = 0
        Dim t As ConeTest = Cone_Test_Near(room, id, high)
        If t Is Nothing Then Exit Sub
        For i As Integer = 1 To t.Times.Count - 1
            Dim a As Double = Max(t0, t.Times(i - 1)), b As Double = t.Times(i)
            If b > a Then area += (Curve_Value(t, a) + Curve_Value(t, b)) / 2 * (b - a)
        Next i
        area /= 1000
    End Sub

    ''' <summary>
    ''' Least-squares line Y = b + m X through points 1 to n, with r the correlation coefficient.
    ''' With no spread in X the slope and r are 0 and b is the mean of Y.
    ''' </summary>
    Public Sub RegressionL(ByRef X() As Double, ByRef Y() As Double, ByVal n As Short, ByRef b As Double, ByRef m As Double, ByRef r As Double)
        Dim sx, sy, sxx, syy, sxy, dx, dy As Double
        Dim i As Integer
        b = 0 : m = 0 : r = 0
        If n < 1 Then Exit Sub
        For i = 1 To n
            sx += X(i) : sy += Y(i)
        Next i
        sx /= n : sy /= n
        For i = 1 To n
            dx = X(i) - sx : dy = Y(i) - sy
            sxx += dx * dx : syy += dy * dy : sxy += dx * dy
        Next i
        If sxx > 0 Then m = sxy / sxx
        b = sy - m * sx
        If sxx > 0 And syy > 0 Then r = sxy / Sqrt(sxx * syy)
    End Sub

    ''' <summary>
    ''' Ignition temperature (°C) at which a surface of this emissivity loses the critical flux
    ''' qcrit (kW/m2) by re-radiation and convection (h 0.015 kW/m2 K) from InteriorTemp.
    ''' </summary>
    Private Function Ignition_Temperature(ByVal qcrit As Double, ByVal emissivity As Double) As Double
        Const h As Double = 0.015
        Dim T0 As Double = If(InteriorTemp > 0, InteriorTemp, 293)
        Dim T As Double = T0 + qcrit / h
        If emissivity <= 0 Then emissivity = 1
        ' Newton's method on emissivity (q - sigma (T^4 - T0^4)) - h (T - T0) = 0, from the
        ' convection-only estimate, which lies above the root.
        For i As Integer = 1 To 50
            Dim f As Double = emissivity * (qcrit - StefanBoltzmann / 1000 * (T ^ 4 - T0 ^ 4)) - h * (T - T0)
            Dim df As Double = -emissivity * 4 * StefanBoltzmann / 1000 * T ^ 3 - h
            Dim dT As Double = f / df
            T -= dT
            If Abs(dT) < 0.001 Then Exit For
        Next i
        Return T - 273
    End Function

    ''' <summary>
    ''' Janssens' ignition correlation: (1/tig)^n (lnN) is linear in the flux; where it reaches
    ''' zero is the critical flux. With the ignition temperature from the critical flux (or as
    ''' read), h_ig = qcrit / (Tig - T0) and the slope m give the thermal inertia
    ''' k rho c = h_ig^2 (0.73 qcrit m)^(-1/n) in kW2 s/m4 K2.
    ''' </summary>
    Public Sub Ignition_Correlation(ByRef hrrq() As Double, ByRef lnN() As Double, ByRef time() As Double, ByVal tablelength As Short, ByVal emissivity As Double, ByRef ThermalInertia As Double, ByRef IgnitionTemp As Double, ByRef QCritical As Double)
        Dim b, m, r, exponent, hig, T0 As Double
        RegressionL(hrrq, lnN, tablelength, b, m, r)
        If m <= 0 Then Exit Sub
        QCritical = -b / m
        If QCritical <= 0 Then QCritical = hrrq(1)
        exponent = 0.547
        For i As Integer = 1 To tablelength
            If time(i) > 1 And lnN(i) > 0 Then exponent = Log(lnN(i)) / Log(1 / time(i)) : Exit For
        Next i
        If IgnitionTemp <= 0 Then IgnitionTemp = Ignition_Temperature(QCritical, emissivity)
        T0 = If(InteriorTemp > 0, InteriorTemp, 293)
        hig = QCritical / (IgnitionTemp + 273 - T0)
        If ThermalInertia <= 0 And hig > 0 Then ThermalInertia = hig ^ 2 * (0.73 * QCritical * m) ^ (-1 / exponent)
    End Sub

    ''' <summary>
    ''' Thermally thick ignition with the flux regressed on t^(-1/n) (lnN): q = qcrit + m t^(-1/2)
    ''' for n = 2, and tig = (pi/4) k rho c ((Tig - T0) / q)^2 gives
    ''' k rho c = (2 m / (sqrt(pi) (Tig - T0)))^2. QCritical is the caller's intercept when set.
    ''' </summary>
    Public Sub Ignition_Correlation2(ByRef hrrq() As Double, ByRef lnN() As Double, ByRef time() As Double, ByVal tablelength As Short, ByVal emissivity As Double, ByRef ThermalInertia As Double, ByRef IgnitionTemp As Double, ByRef QCritical As Double)
        Dim b, m, r, T0 As Double
        RegressionL(lnN, hrrq, tablelength, b, m, r)
        If QCritical <= 0 Then QCritical = b
        If QCritical <= 0 Then QCritical = hrrq(1)
        If IgnitionTemp <= 0 Then IgnitionTemp = Ignition_Temperature(QCritical, emissivity)
        T0 = If(InteriorTemp > 0, InteriorTemp, 293)
        If ThermalInertia <= 0 And m > 0 Then ThermalInertia = (2 * m / (Sqrt(PI) * (IgnitionTemp + 273 - T0))) ^ 2
    End Sub

    ''' <summary>
    ''' Effective heat of combustion (MJ/kg), the mean over the tests that give one, and heat of
    ''' gasification (MJ/kg): the peak HRR of the last file's tests rises with the external flux
    ''' by the ratio heat of combustion / heat of gasification.
    ''' </summary>
    Public Sub EHoG_Correlation(ByRef hrrq() As Double, ByRef HoC() As Double, ByVal tablelength As Short, ByRef EffectiveHeatofCombustion As Double, ByRef HeatofGasification As Double)
        Dim sum As Double = 0, count As Integer = 0
        For i As Integer = 1 To tablelength
            If HoC(i) > 0 Then sum += HoC(i) : count += 1
        Next i
        If count > 0 Then EffectiveHeatofCombustion = sum / count
        If tablelength < 2 Or LastConeTests.Count < tablelength Then Exit Sub
        Dim peak(tablelength) As Double
        For i As Integer = 1 To tablelength
            If LastConeTests(i - 1).HRR.Count > 0 Then peak(i) = LastConeTests(i - 1).HRR.Max()
        Next i
        Dim b, m, r As Double
        RegressionL(hrrq, peak, tablelength, b, m, r)
        If m > 0 And EffectiveHeatofCombustion > 0 Then HeatofGasification = EffectiveHeatofCombustion / m
    End Sub

    ''' <summary>
    ''' Linear interpolation of Y at Xint through points 1 to n of X (rising). Below X(1) it gives
    ''' Y(1) and above X(n) it gives Y(n); the first pair that brackets Xint is used.
    ''' </summary>
    Public Sub Interpolate_D(ByRef X() As Double, ByRef Y() As Double, ByVal n As Integer, ByVal Xint As Double, ByRef yinterp As Double)
        If n < 1 Then yinterp = 0 : Exit Sub
        If Xint <= X(1) Then yinterp = Y(1) : Exit Sub
        If Xint >= X(n) Then yinterp = Y(n) : Exit Sub
        For i As Integer = 1 To n - 1
            If X(i) <= Xint And X(i + 1) >= Xint Then
                If X(i + 1) = X(i) Then
                    yinterp = Y(i)
                Else
                    yinterp = Y(i) + (Xint - X(i)) * (Y(i + 1) - Y(i)) / (X(i + 1) - X(i))
                End If
                Exit Sub
            End If
        Next i
        yinterp = Y(n)
    End Sub

End Module
