Option Strict Off
Option Explicit On
Imports CenterSpace.NMath.Core
Imports CenterSpace.NMath.Analysis
Partial Module STIFFsolv

    ''' <summary>
    ''' Indexed (room, variable) from 1. Rigid unpacks the solver's state vector into it before
    ''' evaluating the derivatives.
    ''' </summary>
    Dim Y_stiff(,) As Double
    Dim DYDX_stiff(,) As Double

    Public Function Rigid(ByVal T As Double, ByVal Y As DoubleVector) As DoubleVector
        Dim nvar, i, j, k, balt As Integer
        Dim work1 As New DoubleVector
        nvar = 19
        j = nvar * NumberRooms
        work1.Resize(j)

        k = 0
        For i = 1 To NumberRooms
            For balt = 1 To nvar
                Y_stiff(i, balt) = Y.Item(k)
                k = k + 1
            Next balt
        Next i

        'first do the original method
        diff_eqns(T, Y_stiff, DYDX_stiff)
        k = 0
        For i = 1 To NumberRooms
            For balt = 1 To nvar
                ' The state is flattened room by room, 19 values per room. Room r, variable v goes
                ' to index (r - 1) * 19 + (v - 1), so room 2, variable 3 is index 21.
                ' ODE_Solver_NMath packs and unpacks in this same order.
                work1.Item(k) = DYDX_stiff(i, balt)
                k = k + 1
            Next balt
        Next i

        Return (work1)

    End Function

    Public Sub ODE_Solver_NMath(ByRef Ystart(,) As Double)
        Try
            Dim room, sol_number, COUNT As Integer
            Dim x1, x2 As Double
            Dim nvar As Integer
            nvar = 19 ' Number of smokeview outputs per room

            ReDim Y_stiff(NumberRooms + 1, nvar)
            ReDim DYDX_stiff(NumberRooms + 1, nvar)

            Y_stiff = CType(Ystart.Clone(), Double(,))

            ' The integration runs from the current recorded time for one Timestep.
            x1 = tim(stepcount, 1)
            x2 = x1 + Timestep

            '  Load the range for integration.
            Dim th As New DoubleVector(New Double() {x1, x2})
            Dim Y0 As DoubleVector
            Dim work1 As New DoubleVector
            COUNT = nvar * NumberRooms
            work1.Resize(COUNT)
            Dim solver As New VariableOrderOdeSolver()
            Dim options As New VariableOrderOdeSolver.Options()
            Dim solution As VariableOrderOdeSolver.Solution(Of DoubleMatrix)

            ' set up interal energy and mass fractions
            COUNT = 0
            For room = 1 To NumberRooms
                For sol_number = 1 To nvar
                    work1.Item(COUNT) = Y_stiff(room, sol_number)
                    COUNT = COUNT + 1
                Next sol_number
            Next room
            Y0 = work1

            ' One tolerance for each of the nvar values of every room.
            options.AbsoluteTolerance = New DoubleVector(nvar * NumberRooms, 0.0001)
            options.RelativeTolerance = 0.001
            options.Refine = 1
            ' A maximum step of 0.0001 forces at least Timestep / 0.0001 internal steps. A
            ' Timestep of 1 means at least 10,000 steps.
            options.MaxStepSize = 0.0001
            options.UseBackwardDifferention = True

            ' Solve.
            Dim ppp As New Func(Of Double, DoubleVector, DoubleVector)(AddressOf Rigid)
            solution = solver.Solve(ppp, th, Y0, options)

            COUNT = 0.0
            For room = 1 To NumberRooms
                For sol_number = 1 To nvar
                    ' The last entry of each column is that variable's value at x2, the end of
                    ' this time step.
                    Y_stiff(room, sol_number) = solution.Y.Col(COUNT).Last
                    COUNT = COUNT + 1
                Next sol_number
            Next room
            ' Ystart is written only after a successful solve. If an exception is thrown, Ystart
            ' keeps its input values and flagstop is set to 1.
            Ystart = CType(Y_stiff.Clone(), Double(,))

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, "Exception")
            flagstop = 1
        End Try

    End Sub

    Public Sub ODE_Solver3(ByRef Ystart(,) As Double)
        ' THIS ROUTINE SOLVES AN ORDINARY DIFFERENTIAL EQUATION
        Dim nvar As Short
        Dim x1, x2, errcontrol, maxstep, minsize, incr As Double

        nvar = 19 'Number of smokeview outputs per room
        x1 = tim(stepcount, 1)
        x2 = x1 + Timestep
        errcontrol = Error_Control
        maxstep = 1.0 * Timestep
        minsize = 0.000000001
        incr = Timestep

        Call STIFF3(nvar, Ystart, x1, x2, errcontrol, maxstep, minsize)

    End Sub


    Public Sub StiffSolve()
        '--- Simple setup example of an ODE.  Use a stiff solver.

        ' Create a VariableOrderOdeSolver object that knows how to integrate
        ' ODEs.
        Dim solver As New VariableOrderOdeSolver()

        ' Load the range for integration.
        Dim x As New DoubleVector(New Double() {0.0, 12.0})

        ' Load initial guess/value.
        Dim Y0 As New DoubleVector(New Double() {0.0, 1.0, 1.0})

        ' Some of the problem setup goes in options.
        Dim options As New VariableOrderOdeSolver.Options()
        options.AbsoluteTolerance = _
         New DoubleVector(New Double() {0.0001, 0.0001, 0.00001})
        options.RelativeTolerance = 0.0001
        options.Refine = 1
        options.UseBackwardDifferention = True

        ' Solve.
        Dim ppp As New Func(Of Double, DoubleVector, DoubleVector)(AddressOf Rigid)
        Dim solution As VariableOrderOdeSolver.Solution(Of DoubleMatrix)
        solution = solver.Solve(ppp, x, Y0, options)

        ' Display solution.
        Console.WriteLine("T = " + solution.T.ToString("G5"))
        Console.WriteLine("Y = ")
        Console.WriteLine(solution.Y.ToTabDelimited("G5"))

    End Sub


    Public Function soot_mass_rate(ByVal room As Integer, ByVal GER As Double, ByRef Yield() As Single, ByRef WallYield() As Double, ByRef CeilingYield() As Double, ByRef FloorYield() As Double, ByRef T As Double, ByRef mrate() As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double, ByRef mrate_floor As Double) As Double

        Dim dep_fuel As Double
        Dim i As Integer
        Dim Soot_index(NumberObjects) As Single


        If frmOptions1.optSootman.Checked Then
            For i = 1 To NumberObjects
                If Flashover Then
                    Soot_index(i) = postSoot
                Else
                    If VentilationLimitFlag And VM2 Then
                        Soot_index(i) = postSoot
                    Else
                        Soot_index(i) = preSoot
                    End If
                End If
            Next i
        Else
            'Soot yield factor from McGrattan 
            If GER >= 0.1 Then
                ' With GER = 1 the power term is 1 whatever SootEpsilon is, so SootFactor = 1 +
                ' SootAlpha / e^2.5, about 1 + 0.082 * SootAlpha. Below a GER of 0.1 the factor
                ' stays at 1.
                SootFactor = 1.0 + SootAlpha / System.Math.Exp(2.5 * GER ^ -SootEpsilon)
            Else
                SootFactor = 1.0
            End If
        End If

        '  Calculate soot depletion in the fire room only
        If room = fireroom Then
            For i = 1 To NumberObjects
                If sootmode Then
                    dep_fuel = mrate(i) * Soot_index(i)
                    If useCLTmodel And Not KineticModel Then 'need different soot yield values for smoldering combsution from charring object
                        dep_fuel = (mrate(1) - mrate_wall - mrate_ceiling - mrate_floor) * Soot_index(i)
                    End If
                Else
                    dep_fuel = mrate(i) * Yield(i) * SootFactor
                    If useCLTmodel And Not KineticModel Then 'need different soot yield values for smoldering combsution from charring object
                        dep_fuel = (mrate(1) - mrate_wall - mrate_ceiling - mrate_floor) * Yield(i) * SootFactor
                    End If
                End If
                If i = 1 Then
                    dep_fuel = dep_fuel + mrate_wall * WallYield(room) * SootFactor + mrate_ceiling * CeilingYield(room) * SootFactor + mrate_floor * FloorYield(room) * SootFactor
                End If
                soot_mass_rate = soot_mass_rate + dep_fuel
            Next i
        Else
            soot_mass_rate = mrate_ceiling * CeilingYield(room) * SootFactor
        End If

    End Function

    Public Function get_soot_yield(ByVal room As Integer, ByVal GER As Double, ByRef Yield() As Single, ByRef WallYield() As Double, ByRef CeilingYield() As Double, ByRef FloorYield() As Double, ByRef T As Double, ByRef mrate() As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double, ByRef mrate_floor As Double) As Double

    End Function

    Public Sub NUMJAC(ByVal n As Integer, ByRef X(,) As Double, ByRef XJAC(,,) As Double, ByVal tim As Double)
        Static ii, j, k As Integer
        Static ds(,), dt(,), xs, ax, eps_stiff, temp As Double

        ReDim ds(NumberRooms + 1, n)
        ReDim dt(NumberRooms + 1, n)

        eps_stiff = 2.22E-16 'Could be fortran sized
        ax = System.Math.Sqrt(eps_stiff)

        '  Determine the derivative at the current point
        diff_eqns(tim, X, ds)

        For ii = 1 To NumberRooms
            '   Compute derivative for small changes in each variable
            For j = 1 To n
                xs = X(ii, j)
                ' The forward-difference step is sqrt(2.22E-16), about 1.49E-8, times the size of
                ' the variable. For example, a temperature of 300 gives a step of about 4.5E-6. A
                ' variable of exactly zero uses 1.49E-8 so the divisor below is never zero.
                temp = ax * System.Math.Abs(xs)
                If temp = 0.0 Then
                    temp = ax
                End If

                '   Change the perturbation. (NOTE: X is unchanged on exit (i.e., return statement))
                X(ii, j) = xs + temp

                diff_eqns(tim, X, dt)
                'If equations get all wacko then skip calculation of gradient  to prevent excessinve memory increment
                If flagstop = 1 Then
                    GoTo Finish
                End If

                'reset the unchanged value to the next loop
                X(ii, j) = xs

                '   Compute the change in derivative from the perturbation
                For k = 1 To n
                    ' Column j of room ii's block holds the change in each of its derivatives per
                    ' unit change in variable j. Only row ii of dt is read, so the Jacobian is
                    ' built room by room and terms linking rooms are dropped.
                    XJAC(ii, k, j) = (dt(ii, k) - ds(ii, k)) / temp
                Next k
            Next j

        Next ii

Finish:
        ds = Nothing
        dt = Nothing

    End Sub

    Public Sub JACOBIAN(ByVal X As Double,
            ByRef Y(,) As Double,
            ByRef DFDX(,) As Double,
            ByRef DFDY(,,) As Double,
            ByVal n As Integer)

        'Calculation of the Jacobian
        '*********************************************************************************************
        ' Variables are as follows:
        'DFDX:      An N-dimensional vector containing derivatives of the variables (i.e., either
        '               temperature, CO, CO2 or O2, soot, H2CN, radiation) with respect to time.
        'DFDY:      An N-dimensional vector containing derivatives with respect to temperature
        'X & X1:    Time
        'Y:         An N-dimensional vector containing the temperature
        'N:         The number of equations in a layer.
        '********************************************************************************************

        Static i, j As Integer

        '  Calculate the Jacobian very crudely
        '  Initialize the common area
        For j = 1 To n
            For i = 1 To NumberRooms
                ' The time derivative of the equations is taken as zero, so only the state
                ' Jacobian is computed.
                DFDX(i, j) = 0.0
            Next i
        Next j

        NUMJAC(n, Y, DFDY, X)

    End Sub


    Public Sub LUB(ByVal n As Integer,
                    ByRef A(,,) As Double,
                    ByRef index(,) As Double,
                    ByRef X(,) As Double)

        '  THIS PROCEDURE INTERPRETS THE ARRAYS 'A' AND 'INDEX' AS
        'DECOMPOSITION OF AN ORIGINAL MATRIX AS CREATED BY 'LUD' AND SOLVES
        '      THE SYSTEM OF LINEAR EQUATIONS D1 * X = D2

        ' **************************************************************************************************
        'VARIABLES ARE AS FOLLOWS:

        '    A:         A TWO-DIMENSIONAL ARRAY. INITIALLY, IT CONTAINS THE NON-TRIVIAL ELEMENTS OF IT DECOMPOSITION..

        '    INDEX:     AN ONE-DIMENSIONAL ARRAY OF DIMENSION 'N' CONTAINING THE PERMUTATIONS DONE.

        'N:         THE NUMBER OF EQUATION
        'X:    AN N-DIMENSIONAL VECTOR. INITIALLY, IT CONTAINS THE RIGHT HAND
        '               SIDE VALUES. ON EXIT, IT CONTAINS THE SOLUTION VECTOR.
        ' *************************************************************************************************
        Static i, ii, ip, j, K As Integer
        Static sum As Double

        For K = 1 To NumberRooms
            ii = 0
            ' Forward substitution applies the row swaps recorded by LUD as it goes. ii marks the
            ' first nonzero right-hand entry, so leading zeros add no work.
            For i = 1 To n
                ip = index(K, i)
                sum = X(K, ip)
                X(K, ip) = X(K, i)
                If ii <> 0 Then
                    For j = ii To i - 1
                        sum = sum - A(K, i, j) * X(K, j)
                    Next j
                ElseIf sum <> 0.0 Then
                    ii = i
                End If
                X(K, i) = sum
            Next i

            For i = n To 1 Step -1
                sum = X(K, i)
                If i < n Then
                    For j = i + 1 To n
                        sum = sum - A(K, i, j) * X(K, j)
                    Next j
                End If
                ' This divides by the pivot that LUD checked for zero, so results are meaningful
                ' only when LUD returned ier = 0.
                X(K, i) = sum / A(K, i, i)
            Next i
        Next K

    End Sub

    Public Sub LUD(ByVal n As Integer, ByRef A(,,) As Double, ByRef index(,) As Double, ByRef ier As Integer)
        '   THIS PROCEDURE CALCULATES THE LU DECOMPOSITION OF A MATRIX 'A'
        'THE ROUTINE EXCHANGES THE ROWS OF THE MATRIX IF NECESSARY.
        ' BY MEANS OF ITERATIVE IMPROVEMENT THE PROGRAM DETERMINES THE 'BEST'
        'PIVOTING ELEMENT.
        Static L, i, j, K As Integer
        Static jmax As Integer
        Static change, amax, dum As Double
        Static VV() As Double

        ReDim VV(n)

        ' Each room's 19 by 19 block is factorised separately, in place.
        For L = 1 To NumberRooms
            ier = 0
            For i = 1 To n
                amax = 0.0
                For j = 1 To n
                    If System.Math.Abs(A(L, i, j)) > amax Then
                        amax = System.Math.Abs(A(L, i, j))
                    End If
                Next j

                '          TEST FOR SINGULARITY
                If amax = 0.0 Then
                    ' A row of all zeros stops the decomposition with ier = 1. Any later rooms are
                    ' left unfactored.
                    ier = 1
                    GoTo Finish
                End If

                VV(i) = 1.0 / amax
            Next i

            For j = 1 To n
                If j > 1 Then

                    For i = 1 To j - 1
                        change = A(L, i, j)
                        If i > 1 Then
                            For K = 1 To i - 1
                                change = change - A(L, i, K) * A(L, K, j)
                            Next K
                            A(L, i, j) = change
                        End If
                    Next i
                End If

                amax = 0.0

                For i = j To n
                    change = A(L, i, j)
                    If j > 1 Then
                        For K = 1 To j - 1
                            change = change - A(L, i, K) * A(L, K, j)
                        Next K
                        A(L, i, j) = change
                    End If

                    ' Pivots are compared after scaling by the reciprocal of each row's largest
                    ' element, so a row with large entries does not win on magnitude alone.
                    ' Because amax starts at zero and the test is >=, jmax is always set, and ties
                    ' go to the later row.
                    dum = VV(i) * System.Math.Abs(change)
                    If dum >= amax Then
                        jmax = i
                        amax = dum
                    End If
                Next i

                ' Swapping whole rows also moves the multipliers already stored left of the
                ' diagonal. VV is swapped with them so each row keeps its own scale.
                If j <> jmax Then
                    For K = 1 To n
                        dum = A(L, jmax, K)
                        A(L, jmax, K) = A(L, j, K)
                        A(L, j, K) = dum
                    Next K
                    VV(jmax) = VV(j)
                End If

                ' The row numbers are stored as Double and converted back to Integer when LUB
                ' reads them.
                index(L, j) = jmax
                If j <> n Then

                    If A(L, j, j) = 0.0 Then
                        ier = 1
                        GoTo Finish
                    End If

                    ' The multipliers of L are stored below the diagonal in place of A. L's unit
                    ' diagonal is not stored. The last column needs no division, and its pivot is
                    ' tested after the loop.
                    dum = 1.0 / A(L, j, j)
                    For i = j + 1 To n
                        A(L, i, j) = A(L, i, j) * dum
                    Next i
                End If
            Next j

            '   Test for singularity
            If A(L, n, n) = 0.0 Then
                ier = 1
            End If
        Next L

Finish:
        VV = Nothing

    End Sub


    Public Function derivs_UVol(ByVal dpdt As Double,
                ByVal pressure As Double,
                ByVal uvol As Double,
                ByVal Enthalpy As Double,
                ByVal gamma_u As Double) As Double

        Dim num, dnm As Double

        num = ((gamma_u - 1.0) * Enthalpy - uvol * dpdt / 1000.0)
        ' Pressure is taken as the difference from 101.325 kPa in Pa. Dividing by 1000 and adding
        ' 101.325 gives absolute kPa, so a value of 500 gives 101.825 kPa. dpdt is scaled by 1000
        ' to match.
        dnm = ((pressure / 1000.0 + 101.325) * gamma_u)
        derivs_UVol = num / dnm

    End Function

    Function derivs_Temp(ByVal SpecificHeat_layer As Double,
                ByVal MW_layer As Double,
                ByVal dpdt As Double, ByVal volume As Double, ByVal temp As Double, ByVal Enthalpy As Double, ByVal dmdt As Double, ByVal pressure As Double) As Double

        Dim num, dnm As Double

        ' 8.3145 is the universal gas constant. Dividing by MW_layer gives the gas constant of the
        ' layer. Pressure uses the same absolute-kPa form as derivs_UVol.
        num = 8.3145 / MW_layer * temp * (Enthalpy - SpecificHeat_layer * dmdt * temp + volume * dpdt / 1000.0)
        dnm = (SpecificHeat_layer * volume * (pressure / 1000.0 + 101.325))
        derivs_Temp = num / dnm

    End Function

    Function derivs_Pressure(ByVal room As Integer, ByVal EnthalpyU As Double, ByVal EnthalpyL As Double, ByVal gamma_u As Double) As Double

        ' For example, gamma 1.4, combined enthalpy 100 and volume 50 give 0.4 * 100 / 50 = 0.8.
        derivs_Pressure = (gamma_u - 1.0) * (EnthalpyU + EnthalpyL) / (RoomVolume(room))

    End Function

    Function derivs_species_U(ByVal mass As Double,
                ByVal dmdt As Double,
                ByVal rate_Renamed As Double,
                ByVal prod As Double,
                ByVal species_U As Double,
                ByVal species_L As Double,
                ByVal mplume As Double) As Double

        On Error GoTo errhandler
        ' The plume brings in gas at the lower-layer fraction, and the dmdt term dilutes by the
        ' change in layer mass. A zero mass gives Infinity or NaN, because Double division does
        ' not raise an error.
        derivs_species_U = (mplume * species_L + rate_Renamed + prod - species_U * dmdt) / mass
        Exit Function

errhandler:
        MsgBox(Err.Description & " in derivs_species_U")
        ERRNO = Err.Number
        Exit Function
    End Function


    Sub mass_rate(ByVal T As Double, ByRef mrate() As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double, ByRef mrate_floor As Double)
        'get the total mass lost rate for all objects

        Dim i As Integer
        Dim SootTempWall As Single = 0.0
        Dim SootTempCeiling As Single = 0.0
        Dim SootTempFloor As Single = 0.0

        ' After flashover with g_post set, only object 1 is recomputed. The other entries of mrate
        ' keep their earlier values.
        If Flashover And g_post Then
            If useCLTmodel And IntegralModel Then

                mrate(1) = MassLoss_ObjectwithCLT(1, T, Qburner, mrate_floor, mrate_wall, mrate_ceiling)

            ElseIf useCLTmodel And KineticModel Then

                mrate(1) = MassLoss_ObjectwithCLT(1, T, Qburner, mrate_floor, mrate_wall, mrate_ceiling)

            Else

                mrate(1) = MassLoss_Object(1, T, Qburner, SootTempFloor, SootTempWall, SootTempCeiling)

            End If
        Else
            For i = 1 To NumberObjects

                mrate(i) = MassLoss_Object(i, T, Qburner, SootTempFloor, SootTempWall, SootTempCeiling)
                If i = burner_id And Not frmOptions1.optRCNone.Checked Then
                    If Qburner > 0.0 Then
                        ' With a burner under rate control, its rate follows Qburner. For example,
                        ' Qburner = 500 with NewEnergyYield = 20 gives 500 / 20000 = 0.025.
                        mrate(i) = Qburner / (NewEnergyYield(i) * 1000)
                    End If
                    ' When a heat of combustion is zero or negative, the division is skipped and
                    ' the ByRef lining rate keeps the value it came in with.
                    If WallEffectiveHeatofCombustion(fireroom) > 0.0 Then
                        mrate_wall = SootTempWall / (WallEffectiveHeatofCombustion(fireroom) * 1000)
                    End If
                    If CeilingEffectiveHeatofCombustion(fireroom) > 0.0 Then
                        mrate_ceiling = SootTempCeiling / (CeilingEffectiveHeatofCombustion(fireroom) * 1000)
                    End If
                    If FloorEffectiveHeatofCombustion(fireroom) > 0.0 Then
                        mrate_floor = SootTempFloor / (FloorEffectiveHeatofCombustion(fireroom) * 1000)
                    End If
                ElseIf i = 1 And useCLTmodel Then
                    If KineticModel Then
                        If CeilingEffectiveHeatofCombustion(fireroom) > 0.0 Then
                            ' For the kinetic model the ceiling rate comes from the stored total
                            ' for this step, not from a heat balance.
                            mrate_ceiling = CeilingWoodMLR_tot(stepcount)
                            SootTempCeiling = mrate_ceiling * CeilingEffectiveHeatofCombustion(fireroom) * 1000
                        End If

                        If WallEffectiveHeatofCombustion(fireroom) > 0.0 Then
                            ' wall loss from Kinetic Model no longer added here so should not the wall yield
                        End If
                    Else

                        If WallEffectiveHeatofCombustion(fireroom) > 0.0 Then
                            mrate_wall = SootTempWall / (WallEffectiveHeatofCombustion(fireroom) * 1000)
                        End If
                        If CeilingEffectiveHeatofCombustion(fireroom) > 0.0 Then
                            mrate_ceiling = SootTempCeiling / (CeilingEffectiveHeatofCombustion(fireroom) * 1000)
                        End If
                    End If
                End If
            Next i
        End If

    End Sub

    Sub mass_rate_withfuelresponse(ByVal T As Double, ByRef mrate() As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double, ByRef mrate_floor As Double, ByVal O2lower As Double, ByVal ltemp As Double, ByVal mplume As Double, ByVal incidentflux As Double, ByRef burningrate As Double)

        Dim i As Integer
        Dim mrate_base As Double

        If Flashover And g_post Then
            ' After flashover the lining rates are passed as zero.
            mrate(1) = MassLoss_ObjectwithFuelResponse(1, T, Qburner, O2lower, ltemp, mplume, incidentflux, burningrate, 0.0, 0.0)
        Else


            If useCLTmodel Then
                If useCLTmodel And IntegralModel Then
                    'loss from integral model for wall and ceiling added into object 1 mass loss rate


                ElseIf useCLTmodel And KineticModel Then
                    'loss from kinetic model for wall and ceiling added into object 1 mass loss rate
                    mrate_base = MassLoss_surfaceonly_Kinetic(T, mrate_wall, mrate_ceiling)

                Else

                End If
            End If

            For i = 1 To NumberObjects
                mrate(i) = MassLoss_ObjectwithFuelResponse(i, T, Qburner, O2lower, ltemp, mplume, incidentflux, burningrate, mrate_wall, mrate_ceiling)
            Next i

        End If

    End Sub

    Public Function species_mass_rate(ByVal room As Integer, ByRef Yield() As Single, ByRef WallYield() As Double, ByRef CeilingYield() As Double, ByRef FloorYield() As Double, ByRef T As Double, ByRef mrate() As Double, ByRef mrate_wall As Double, ByRef mrate_ceiling As Double, ByRef mrate_floor As Double) As Double
        '  Calculate mass depletion rate (dxdt) for species in the upper layer due to combustion in the fire room only

        Dim dep_fuel As Double
        Dim i As Integer

        If room = fireroom Then
            For i = 1 To NumberObjects
                dep_fuel = mrate(i) * Yield(i)

                If i = 1 Then
                    ' Here object 1's rate includes the wall, ceiling and floor losses. They are
                    ' taken out before applying the object yield and then added back with their
                    ' own yields, so they are not counted twice. For example, mrate(1) = 0.05 with
                    ' wall 0.01, ceiling 0.02 and floor 0 gives 0.02 * Yield(1) + 0.01 * WallYield
                    ' + 0.02 * CeilingYield.
                    If useCLTmodel And Not KineticModel Then 'need different soot yield values for smoldering combsution from charring object

                        dep_fuel = (mrate(i) - mrate_wall - mrate_ceiling - mrate_floor) * Yield(i)

                    End If
                    dep_fuel = dep_fuel + mrate_wall * WallYield(room) + mrate_ceiling * CeilingYield(room) + mrate_floor * FloorYield(room)
                End If
                ' The function result starts at zero, so the sum covers only the objects in this
                ' call.
                species_mass_rate = species_mass_rate + dep_fuel
            Next i
        Else
            species_mass_rate = mrate_ceiling * CeilingYield(room)
        End If
    End Function


    Public Function derivs_species_L(ByVal species_mass As Double, ByVal dmdt As Double, ByVal prod As Double, ByVal species_L As Double, ByVal species_U As Double, ByVal mplume As Double) As Double

        On Error GoTo errhandler
        ' The plume carries lower-layer gas out at its current fraction.
        derivs_species_L = (prod - mplume * species_L - species_L * dmdt) / species_mass
        Exit Function

errhandler:
        MsgBox(Err.Description & " in derivs_species_L")
        ERRNO = Err.Number
        Exit Function

    End Function
End Module
