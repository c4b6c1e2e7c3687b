Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MAIN

    ''' <summary>State of the lining flame spread model in the fire room during one run.</summary>
    Private Class SpreadState
        Public LastTime As Double
        Public Ignited(3) As Boolean          ' 1 wall, 2 ceiling, 3 floor
        Public IgnitionDose(3) As Double      ' time heated so far, s (wall, ceiling) / flux-time product (floor)
        Public Area(3) As Double              ' pyrolysing area, m2
        Public FloorRadius As Double          ' m
        Public Strips(3) As List(Of Double())  ' {time ignited, area} of each area increment
        Public Q(3) As Double                 ' kW of each surface at LastTime
        Public Sub New()
            For s As Integer = 1 To 3
                Strips(s) = New List(Of Double())
            Next s
        End Sub
    End Class

    Private Spread As SpreadState

    ''' <summary>
    ''' Flame spread heat release (kW) of the burner object with one lining material (Karlsson
    ''' type): the wall lining data are used for the walls and the ceiling, and the floor takes no
    ''' part. Q returns the same total.
    ''' </summary>
    Public Function HRR_ModelA(ByVal id As Integer, ByVal tim As Double, ByRef Q As Double) As Double
        Dim Qb, QF, QW, QC As Double
        Q = Spread_Model(id, tim, False, Qb, QF, QW, QC)
        Return Q
    End Function

    ''' <summary>
    ''' Quintiere's flame spread model for the burner object in the corner of the fire room: the
    ''' walls, the ceiling and the floor each burn with their own cone data. Returns the total
    ''' (also in Q) and its burner, floor, wall and ceiling parts (kW).
    ''' </summary>
    Public Function HRR_Quintiere2(ByVal id As Integer, ByVal tim As Double, ByRef Q As Double, ByRef Qburner As Double, ByRef QFloor As Double, ByRef QWall As Double, ByRef QCeiling As Double) As Double
        Q = Spread_Model(id, tim, True, Qburner, QFloor, QWall, QCeiling)
        Return Q
    End Function

    ''' <summary>Burner heat release (kW) of object id from its (time, HRR) table.</summary>
    Private Function Table_HRR(ByVal id As Integer, ByVal tim As Double) As Double
        Dim n As Integer = NumberDataPoints(id)
        If n < 1 Then Return 0
        Dim t As Double = tim - ObjectIgnTime(id)
        If t < HeatReleaseData(1, 1, id) Then Return 0
        For p As Integer = 1 To n - 1
            If t < HeatReleaseData(1, p + 1, id) Then
                Return HeatReleaseData(2, p, id) + (t - HeatReleaseData(1, p, id)) * (HeatReleaseData(2, p + 1, id) - HeatReleaseData(2, p, id)) / (HeatReleaseData(1, p + 1, id) - HeatReleaseData(1, p, id))
            End If
        Next p
        Return HeatReleaseData(2, n, id)
    End Function

    ''' <summary>
    ''' The flame spread engine (Quintiere 1993). The burner flame heats the wall (WallHeatFlux)
    ''' and, once it reaches the ceiling, the ceiling (CeilingHeatFlux); a surface ignites after
    ''' tig = (pi/4) k rho c ((Tig - T0)/q)^2. The flame covers A_f = FlameAreaConstant Q^FlameLengthPower
    ''' (m2, Q the total kW), first on the walls over twice the burner width up to the ceiling and
    ''' the rest on the ceiling; each burning area grows as dA/dt = (A_f - A)/tig. Every area
    ''' increment then burns along the surface's cone curve nearest to its heating flux, from its
    ''' own ignition time. The floor ignites when the flux-time product of the upper layer's
    ''' radiation above its critical flux reaches its FTP, and spreads as a circle at
    ''' V = Phi / (k rho c (Tig - Ts)^2). Surfaces without cone data do not burn.
    ''' </summary>
    Private Function Spread_Model(ByVal id As Integer, ByVal tim As Double, ByVal separate As Boolean, ByRef Qburner As Double, ByRef QFloor As Double, ByRef QWall As Double, ByRef QCeiling As Double) As Double
        Dim r As Integer = fireroom
        If Spread Is Nothing Or tim = 0 Or (Spread IsNot Nothing AndAlso tim < Spread.LastTime) Then Spread = New SpreadState With {.LastTime = tim}
        Dim st As SpreadState = Spread
        Dim T0 As Double = If(InteriorTemp > 0, InteriorTemp, 293)
        Dim Qb As Double = Table_HRR(id, tim)
        Dim dt As Double = tim - st.LastTime
        Dim C As Double = If(FlameAreaConstant > 0, FlameAreaConstant, 0.0065)

        If dt > 0 Then
            Dim Qtot As Double = Qb + st.Q(1) + st.Q(2) + st.Q(3)
            Dim p As Double = If(FlameLengthPower > 0, FlameLengthPower, 1.0)
            Dim width As Double = 2 * Max(BurnerWidth, 0.05)
            Dim height As Double = Max(0, RoomHeight(r) - FireHeight(id))
            Dim flameArea As Double = C * Qtot ^ p
            Dim wallFlame As Double = Min(flameArea, width * height)
            Dim ceilingFlame As Double = flameArea - wallFlame
            Dim wallArea As Double = 2 * (RoomLength(r) + RoomWidth(r)) * RoomHeight(r)
            Dim ceilingArea As Double = RoomLength(r) * RoomWidth(r)

            For s As Integer = 1 To 2
                Dim m As Integer = If(separate, s, 1)
                Dim flux As Double = If(s = 1, WallHeatFlux, CeilingHeatFlux)
                Dim heated As Boolean = If(s = 1, Qb > 0, ceilingFlame > 0)
                Dim target As Double = If(s = 1, wallFlame, ceilingFlame)
                Dim tig As Double = Ignition_Time(r, m, flux, T0)
                If tig <= 0 Then Continue For
                If Not st.Ignited(s) Then
                    If heated Then st.IgnitionDose(s) += dt
                    If st.IgnitionDose(s) >= tig Then
                        st.Ignited(s) = True
                        Record_Ignition(r, s, tim)
                    End If
                End If
                If st.Ignited(s) And target > st.Area(s) Then
                    Dim grow As Double = Min((target - st.Area(s)) * Min(1, dt / tig), If(s = 1, wallArea, ceilingArea) - st.Area(s))
                    If grow > 0 Then
                        st.Area(s) += grow
                        st.Strips(s).Add(New Double() {tim, grow})
                    End If
                End If
            Next s

            If separate Then Floor_Spread(r, st, dt, tim, T0)
        End If

        For s As Integer = 1 To 3
            Dim m As Integer = If(separate, s, 1)
            Dim flux As Double = If(s = 1, WallHeatFlux, If(s = 2, CeilingHeatFlux, 0))
            Dim test As ConeTest = Cone_Test_Near(r, m, flux)
            st.Q(s) = 0
            If test IsNot Nothing Then
                For Each strip As Double() In st.Strips(s)
                    st.Q(s) += strip(1) * Curve_Value(test, tim - strip(0))
                Next strip
            End If
        Next s
        st.LastTime = tim

        Record_Spread(r, st, Qb, C)
        Qburner = Qb : QWall = st.Q(1) : QCeiling = st.Q(2) : QFloor = st.Q(3)
        Return Qb + st.Q(1) + st.Q(2) + st.Q(3)
    End Function

    ''' <summary>
    ''' Time (s) for surface m (1 wall, 2 ceiling, 3 floor) of room to ignite under flux q (kW/m2),
    ''' tig = (pi/4) k rho c ((Tig - T0)/q)^2; 0 when the surface has no cone data or the flux is
    ''' below its critical flux.
    ''' </summary>
    Private Function Ignition_Time(ByVal room As Integer, ByVal m As Integer, ByVal q As Double, ByVal T0 As Double) As Double
        Dim TI, Tig, qcr As Double
        Select Case m
            Case 1 : TI = ThermalInertiaWall(room) : Tig = IgTempW(room) : qcr = WallQCrit(room)
            Case 2 : TI = ThermalInertiaCeiling(room) : Tig = IgTempC(room) : qcr = CeilingQCrit(room)
            Case Else : TI = ThermalInertiaFloor(room) : Tig = IgTempF(room) : qcr = FloorQCrit(room)
        End Select
        If Cone_Test_Near(room, m, q) Is Nothing Or q <= 0 Or q <= qcr Or TI <= 0 Then Return 0
        Return PI / 4 * TI * ((Tig + 273 - T0) / q) ^ 2
    End Function

    ''' <summary>
    ''' Floor ignition by the radiation of the upper layer (flux-time product above the critical
    ''' flux against FloorFTP with exponent Floorn), then circular spread at Quintiere's lateral
    ''' velocity V = Phi / (k rho c (Tig - Ts)^2).
    ''' </summary>
    Private Sub Floor_Spread(ByVal r As Integer, ByVal st As SpreadState, ByVal dt As Double, ByVal tim As Double, ByVal T0 As Double)
        If Cone_Test_Near(r, 3, 0) Is Nothing Or uppertemp Is Nothing Then Exit Sub
        Dim s As Integer = Max(1, Min(stepcount, uppertemp.GetUpperBound(1)))
        Dim Tu As Double = uppertemp(r, s)
        Dim emis As Double = If(Surface_Emissivity(4, r) > 0, Surface_Emissivity(4, r), 1)
        Dim q As Double = emis * StefanBoltzmann * (Tu ^ 4 - T0 ^ 4) / 1000
        If Not st.Ignited(3) Then
            If q > FloorQCrit(r) And FloorFTP(r) > 0 Then
                Dim n As Double = If(Floorn(r) > 0, Floorn(r), 1)
                st.IgnitionDose(3) += (q - FloorQCrit(r)) ^ n * dt
                If st.IgnitionDose(3) >= FloorFTP(r) Then
                    st.Ignited(3) = True
                    st.FloorRadius = Sqrt(Max(ObjLength(1) * ObjWidth(1), 0.01) / PI)
                    st.Area(3) = PI * st.FloorRadius ^ 2
                    st.Strips(3).Add(New Double() {tim, st.Area(3)})
                    Record_Ignition(r, 3, tim)
                End If
            End If
        ElseIf ThermalInertiaFloor(r) > 0 And FloorFlameSpreadParameter(r) > 0 Then
            Dim Ts As Double = Max(T0 + FloorTSMin(r), T0)
            Dim Tig As Double = IgTempF(r) + 273
            If Tig > Ts Then
                Dim V As Double = FloorFlameSpreadParameter(r) / (ThermalInertiaFloor(r) * (Tig - Ts) ^ 2)
                Dim maxArea As Double = RoomLength(r) * RoomWidth(r)
                st.FloorRadius += V * dt
                Dim newArea As Double = Min(maxArea, PI * st.FloorRadius ^ 2)
                If newArea > st.Area(3) Then
                    st.Strips(3).Add(New Double() {tim, newArea - st.Area(3)})
                    st.Area(3) = newArea
                End If
            End If
        End If
    End Sub

    Private Sub Record_Ignition(ByVal r As Integer, ByVal surface As Integer, ByVal tim As Double)
        Select Case surface
            Case 1
                If WallIgniteFlag IsNot Nothing AndAlso r <= WallIgniteFlag.GetUpperBound(0) Then WallIgniteFlag(r) = True : WallIgniteTime(r) = tim : WallIgniteStep(r) = stepcount
            Case 2
                If CeilingIgniteFlag IsNot Nothing AndAlso r <= CeilingIgniteFlag.GetUpperBound(0) Then CeilingIgniteFlag(r) = True : CeilingIgniteTime(r) = tim : CeilingIgniteStep(r) = stepcount
            Case 3
                If FloorIgniteFlag IsNot Nothing AndAlso r <= FloorIgniteFlag.GetUpperBound(0) Then FloorIgniteFlag(r) = True : FloorIgniteTime(r) = tim : FloorIgniteStep(r) = stepcount
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the spread results of the step: pyrolysis heights of the wall (Y) and of the flame
    ''' (Yf), the ceiling pyrolysis radius (X) and floor radius (Z), the upward speed, and the
    ''' burning areas of wall, ceiling and floor.
    ''' </summary>
    Private Sub Record_Spread(ByVal r As Integer, ByVal st As SpreadState, ByVal Qb As Double, ByVal C As Double)
        If Y_pyrolysis Is Nothing OrElse stepcount < 0 OrElse stepcount > Y_pyrolysis.GetUpperBound(1) OrElse r > Y_pyrolysis.GetUpperBound(0) Then Exit Sub
        Dim s As Integer = stepcount
        Dim width As Double = 2 * Max(BurnerWidth, 0.05)
        Dim Qtot As Double = Qb + st.Q(1) + st.Q(2) + st.Q(3)
        Dim p As Double = If(FlameLengthPower > 0, FlameLengthPower, 1.0)
        Y_pyrolysis(r, s) = Min(RoomHeight(r), st.Area(1) / width)
        Yf_pyrolysis(r, s) = C * Qtot ^ p / width
        X_pyrolysis(r, s) = Sqrt(st.Area(2) / PI)
        Z_pyrolysis(r, s) = st.FloorRadius
        If s > 0 And Timestep > 0 Then FlameVelocity(r, 1, s) = (Y_pyrolysis(r, s) - Y_pyrolysis(r, s - 1)) / Timestep
        If s > 0 And Timestep > 0 Then FlameVelocity(r, 2, s) = (X_pyrolysis(r, s) - X_pyrolysis(r, s - 1)) / Timestep
        For k As Integer = 1 To 3
            pyrolarea(r, k, s) = st.Area(k)
        Next k
    End Sub

End Module
