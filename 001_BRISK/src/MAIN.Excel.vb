' Exports the stored simulation results to an Excel workbook through late-bound COM automation.
' Create_excel fills an in-memory two-dimensional array for each sheet: one header row, then one
' row per time step that On_Excel_Interval accepts. It writes each array to its sheet in a single
' range assignment. It makes one sheet per room, an Outside sheet of vent fire values and, when
' useCLTmodel is set, a Char depth sheet built from the fire room's wall and ceiling node
' temperatures. The module-level ExcelInterval is doubled in place when the output would be too
' large, so the new value persists after the call. The workbook is saved in RiskDataDirectory
' under the base file name plus "_results", and Excel is closed.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Math
Imports System.IO
Partial Module MAIN


    ''' <summary>
    ''' True when time t is a whole multiple of ExcelInterval, the rows every sheet keeps. The
    ''' distance to the nearest multiple is rounded to 4 decimals, which absorbs floating-point
    ''' error either side of it in the stored times.
    ''' </summary>
    Private Function On_Excel_Interval(ByVal t As Double) As Boolean
        ' Example with ExcelInterval = 10: t = 30.00001 gives 3.000001, and its distance to 3
        ' rounds to 0, so the result is True; t = 35 gives 3.5, which rounds to 4 with a distance
        ' of 0.5, so the result is False.
        Return Math.Round(Math.Round(t / ExcelInterval) - t / ExcelInterval, 4) = 0
    End Function

    ''' <summary>
    ''' Reads the module's result arrays directly, indexed by room and time step, with steps 1 to
    ''' stepcount paired with times in tim(Tstamp, 1). The whole body sits in one Try, so any
    ''' exception shows a message box and abandons the export.
    ''' </summary>
    Sub Create_excel()

        ' Counts time steps for the progress percentage; it is not reset between rooms, so the
        ' percentage runs across all rooms together.
        Dim tsamp As Integer
        Dim j As Integer
        Dim excellastrow As Short
        ' Scientific notation with three decimals, so 1234.6 becomes 1.235E+03; it is used for
        ' every value except the time column of the room sheets.
        Dim formatstr As String
        Dim room As Integer
        Dim Tstamp As Integer
        Dim nextRow As Integer
        ' Declared as Object so every Excel call is resolved at run time and no interop reference
        ' is needed.
        Dim ExcelObj, workbook, sheet As Object
        Dim ResFile As String
        Dim outtext As String
        Dim eQ As Double
        Dim x As Integer

        Try

            '-------------------Save results to excel------------------------

            tsamp = 0

            ' One row per sampled time plus the header row, and 74 columns (0 to 73). It is sized
            ' before ExcelInterval can be doubled; doubling only lowers the sample count, so the
            ' array stays large enough. The same array is reused for every sheet and cleared
            ' before each room, so a room's sheet holds only the cells that room writes.
            Dim excelresults(NumberTimeSteps * Timestep / ExcelInterval + 1, 73)


            ' The wait cursor stays until the export finishes.
            Cursor.Current = Cursors.WaitCursor

            ' Starts a new Excel instance, which is not shown; the first sheet of the new workbook
            ' becomes the Room 1 sheet.
            ExcelObj = CreateObject("Excel.Application")
            workbook = ExcelObj.Workbooks.Add
            sheet = workbook.Worksheets(1)
            sheet.name = "Room 1"

            formatstr = "0.000E+00"

            ' Each pass fills the array for one room and writes it to the sheet currently held in
            ' sheet, then adds the next room's sheet.
            For room = 1 To NumberRooms
                Array.Clear(excelresults, 0, excelresults.Length)

                'write table header
                excelresults(0, 0) = "Time (sec)"
                excelresults(0, 1) = "Layer (m)"
                excelresults(0, 2) = "Upper Layer Temp (C)"
                excelresults(0, 3) = "HRR (kW)"
                excelresults(0, 4) = "Mass Loss Rate (kg/s)"
                excelresults(0, 5) = "Plume (kg/s)"
                excelresults(0, 6) = "Vent Fire (kW)"
                excelresults(0, 7) = "CO2 Upper(%)"
                excelresults(0, 8) = "CO Upper (ppm)"
                excelresults(0, 9) = "O2 Upper (%)"
                excelresults(0, 10) = "CO2 Lower(%)"
                excelresults(0, 11) = "CO Lower(ppm)"
                excelresults(0, 12) = "O2 Lower (%)"
                excelresults(0, 13) = "FED gases(inc)"
                excelresults(0, 14) = "Upper Wall Temp (C)"
                excelresults(0, 15) = "Ceiling Temp (C)"
                excelresults(0, 16) = "Rad on Floor (kW/m2)"
                excelresults(0, 17) = "Lower Layer Temp (C)"
                excelresults(0, 18) = "Lower Wall Temp (C)"
                excelresults(0, 19) = "Floor Temp (C)"
                excelresults(0, 20) = "Y Pyrolysis Front (m)"
                excelresults(0, 21) = "X Pyrolysis Front (m)"
                excelresults(0, 22) = "Z Pyrolysis Front (m)"
                excelresults(0, 23) = "Upward Velocity (m/s)"
                excelresults(0, 24) = "Lateral Velocity (m/s)"
                excelresults(0, 25) = "Pressure (Pa)"
                excelresults(0, 26) = "Visibility (m)"
                excelresults(0, 27) = "Vent Flow to Upper Layer (kg/s)"
                excelresults(0, 28) = "Vent Flow to Lower Layer (kg/s)"
                excelresults(0, 29) = "Rad on Target (kW/m2)"
                excelresults(0, 30) = "FED thermal(inc)"
                excelresults(0, 31) = "OD upper (1/m)"
                excelresults(0, 32) = "OD lower (1/m)"
                excelresults(0, 33) = "k upper (1/m)"
                excelresults(0, 34) = "k lower (1/m)"
                excelresults(0, 35) = "Vent Flow to Outside (m3/s)"
                excelresults(0, 36) = "HCN Upper (ppm)"
                excelresults(0, 37) = "HCN Lower (ppm)"
                excelresults(0, 38) = "SPR (m2/kg)"
                excelresults(0, 39) = "Unexposed Upper Wall Temp (C)"
                excelresults(0, 40) = "Unexposed Lower Wall Temp (C)"
                excelresults(0, 41) = "Unexposed Ceiling Temp (C)"
                excelresults(0, 42) = "Unexposed Floor Temp (C)"
                ' These labels, and the data behind them, exist only on the fire room's sheet;
                ' other rooms leave columns 43-48 and 54-60 empty because the array is cleared for
                ' each room.
                If room = fireroom Then
                    excelresults(0, 43) = "Ceiling Jet Temp(C)"
                    excelresults(0, 44) = "Max Ceil Jet Temp(C)"
                    excelresults(0, 45) = "GER"
                    excelresults(0, 46) = "Smoke Detect OD-out (1/m)"
                    excelresults(0, 47) = "Smoke Detect OD-in (1/m)"
                    excelresults(0, 48) = "Link Temp (C)"
                    excelresults(0, 54) = "MLR free burn (kg/s)"
                    excelresults(0, 55) = "MLR ventilation effect (kg/s)"
                    excelresults(0, 56) = "MLR thermal effect (kg/s)"
                    excelresults(0, 57) = "MLR total (kg/s)"
                    excelresults(0, 58) = "Burning rate (kg/s)"
                    excelresults(0, 59) = "Fuel area shrinkage ratio (-)"
                    excelresults(0, 60) = "Unconstrained HRR (kW)"
                End If
                ' These labels are written for every room. Columns 49-53 get values in every room,
                ' but columns 61-73 are filled only inside the fire-room branch below.
                excelresults(0, 49) = "Normalised Heat Load (s1/2K)"

                excelresults(0, 50) = "Net ceiling flux (kW/m2)"
                excelresults(0, 51) = "Net upper wall flux (kW/m2)"
                excelresults(0, 52) = "Net lower Wall flux (kW/m2)"
                excelresults(0, 53) = "Net floor flux (kW/m2)"
                excelresults(0, 61) = "Incident ceiling radiant flux (kW/m2)"
                excelresults(0, 62) = "Incident upper wall radiant flux (kW/m2)"
                excelresults(0, 63) = "Incident lower Wall radiant flux (kW/m2)"
                excelresults(0, 64) = "Incident floor radiant flux (kW/m2)"
                excelresults(0, 66) = "Conv HT Coef Ceil (W/m2.K)"
                excelresults(0, 67) = "Conv HT Coef UWall (W/m2.K)"
                excelresults(0, 68) = "Conv HT Coef LWall (W/m2.K)"
                excelresults(0, 69) = "Conv HT Coef Floor (W/m2.K)"
                excelresults(0, 70) = "Ceiling Interface Temp (C)"
                excelresults(0, 71) = "Upper Wall Interface Temp (C)"
                excelresults(0, 72) = "Lower Wall Interface Temp (C)"
                excelresults(0, 73) = "Floor Interface Temp (C)"
                excelresults(0, 65) = "Total fuel mass loss (kg)"

                If NumberTimeSteps > 0 Then
                    ' Estimates the cell count as samples × rooms × 73 and doubles the interval
                    ' until it is at most 32000. Example: 1000 steps of 1 s, 2 rooms, interval 1
                    ' gives 146000, then 73000 and 36500, and it stops at interval 8 with 18250.
                    ' After the first room the condition already holds, so later rooms leave the
                    ' interval alone.
                    While (NumberTimeSteps * Timestep / ExcelInterval * NumberRooms * 73 > 32000)
                        ExcelInterval = ExcelInterval * 2
                    End While

                    ' Sampled rows start at index 1 (nextRow - 1) because row 0 holds the header.
                    nextRow = 2
                    ' Walks every stored step and keeps only those whose time falls on the
                    ' (possibly doubled) interval.
                    For Tstamp = 1 To stepcount

                        tsamp = tsamp + 1

                        If On_Excel_Interval(tim(Tstamp, 1)) Then
                            ' Example: with 2 rooms and 100 steps, step 50 of the second room has
                            ' tsamp = 150, so the label shows 75%.
                            MDIFrmMain.ToolStripStatusLabel3.Text = "Saving to Excel ... Please Wait - " & Format(tsamp / (NumberRooms * NumberTimeSteps) * 100, "0") & "%"
                            ' Time is written as a plain decimal instead of scientific notation,
                            ' like 120 rather than 1.200E+02.
                            excelresults(nextRow - 1, 0) = Format(tim(Tstamp, 1), "general number")
                            excelresults(nextRow - 1, 1) = Format(layerheight(room, Tstamp), formatstr)
                            ' Stored temperatures are in kelvin; subtracting 273 gives the Celsius
                            ' values the headers name.
                            excelresults(nextRow - 1, 2) = Format(uppertemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 3) = Format(HeatRelease(room, Tstamp, 2), formatstr)
                            excelresults(nextRow - 1, 4) = Format(FuelMassLossRate(Tstamp, 1), formatstr)
                            excelresults(nextRow - 1, 5) = Format(massplumeflow(Tstamp, room), formatstr)
                            excelresults(nextRow - 1, 6) = Format(ventfire(room, Tstamp), formatstr)
                            ' The last index selects the layer, 1 for upper and 2 for lower,
                            ' matching the header pairs; ×100 turns a volume fraction into
                            ' percent.
                            excelresults(nextRow - 1, 7) = Format(CO2VolumeFraction(room, Tstamp, 1) * 100, formatstr)
                            ' ×1,000,000 turns a volume fraction into ppm, so 0.0025 becomes 2500.
                            excelresults(nextRow - 1, 8) = Format(COVolumeFraction(room, Tstamp, 1) * 1000000, formatstr)
                            excelresults(nextRow - 1, 9) = Format(O2VolumeFraction(room, Tstamp, 1) * 100, formatstr)
                            excelresults(nextRow - 1, 10) = Format(CO2VolumeFraction(room, Tstamp, 2) * 100, formatstr)
                            excelresults(nextRow - 1, 11) = Format(COVolumeFraction(room, Tstamp, 2) * 1000000, formatstr)
                            excelresults(nextRow - 1, 12) = Format(O2VolumeFraction(room, Tstamp, 2) * 100, formatstr)
                            excelresults(nextRow - 1, 13) = Format(FEDSum(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 14) = Format(Upperwalltemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 15) = Format(CeilingTemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 16) = Format(Target(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 17) = Format(lowertemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 18) = Format(LowerWallTemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 19) = Format(FloorTemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 20) = Format(Y_pyrolysis(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 21) = Format(X_pyrolysis(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 22) = Format(Z_pyrolysis(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 23) = Format(FlameVelocity(room, 1, Tstamp), formatstr)
                            excelresults(nextRow - 1, 24) = Format(FlameVelocity(room, 2, Tstamp), formatstr)
                            excelresults(nextRow - 1, 25) = Format(RoomPressure(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 26) = Format(Visibility(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 27) = Format(FlowToUpper(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 28) = Format(FlowToLower(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 29) = Format(SurfaceRad(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 30) = Format(FEDRadSum(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 31) = Format(OD_upper(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 32) = Format(OD_lower(room, Tstamp), formatstr)
                            ' The k columns are the optical density scaled by 2.3, so an OD of 0.5
                            ' 1/m is written as 1.15.
                            excelresults(nextRow - 1, 33) = Format(2.3 * OD_upper(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 34) = Format(2.3 * OD_lower(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 35) = Format(UFlowToOutside(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 36) = Format(HCNVolumeFraction(room, Tstamp, 1) * 1000000, formatstr)
                            excelresults(nextRow - 1, 37) = Format(HCNVolumeFraction(room, Tstamp, 2) * 1000000, formatstr)
                            excelresults(nextRow - 1, 38) = Format(SPR(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 39) = Format(UnexposedUpperwalltemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 40) = Format(UnexposedLowerwalltemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 41) = Format(UnexposedCeilingtemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 42) = Format(UnexposedFloortemp(room, Tstamp) - 273, formatstr)
                            excelresults(nextRow - 1, 49) = Format(NHL(1, room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 50) = Format(QCeiling(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 51) = Format(QUpperWall(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 52) = Format(QLowerWall(room, Tstamp), formatstr)
                            excelresults(nextRow - 1, 53) = Format(QFloor(room, Tstamp), formatstr)
                            If room = fireroom Then
                                excelresults(nextRow - 1, 43) = Format(CJetTemp(Tstamp, 1, 0) - 273, formatstr)
                                excelresults(nextRow - 1, 44) = Format(CJetTemp(Tstamp, 2, 0) - 273, formatstr)
                                excelresults(nextRow - 1, 45) = Format(GlobalER(Tstamp), formatstr)
                                ' Only the first smoke detector is reported; without detectors
                                ' these cells stay empty.
                                If NumSmokeDetectors > 0 Then
                                    excelresults(nextRow - 1, 46) = Format(OD_outsideSD(1, Tstamp), formatstr)
                                    excelresults(nextRow - 1, 47) = Format(OD_insideSD(1, Tstamp), formatstr)
                                End If
                                excelresults(nextRow - 1, 48) = Format(LinkTemp(room, Tstamp) - 273, formatstr)
                                ' The first index of FuelBurningRate selects the component, with 0
                                ' to 5 going to columns 54 to 59 in order.
                                excelresults(nextRow - 1, 54) = Format(FuelBurningRate(0, room, Tstamp), formatstr)
                                excelresults(nextRow - 1, 55) = Format(FuelBurningRate(1, room, Tstamp), formatstr)
                                excelresults(nextRow - 1, 56) = Format(FuelBurningRate(2, room, Tstamp), formatstr)
                                excelresults(nextRow - 1, 57) = Format(FuelBurningRate(3, room, Tstamp), formatstr)
                                excelresults(nextRow - 1, 58) = Format(FuelBurningRate(4, room, Tstamp), formatstr)
                                excelresults(nextRow - 1, 59) = Format(FuelBurningRate(5, room, Tstamp), formatstr)
                                excelresults(nextRow - 1, 60) = Format(HeatRelease(room, Tstamp, 1), formatstr)
                                ' The middle index selects the quantity: 0 gives the incident
                                ' radiant fluxes in columns 61-64, and 1 gives the convective
                                ' coefficients in columns 66-69.
                                excelresults(nextRow - 1, 61) = Format(QCeilingAST(room, 0, Tstamp), formatstr)
                                excelresults(nextRow - 1, 62) = Format(QUpperWallAST(room, 0, Tstamp), formatstr)
                                excelresults(nextRow - 1, 63) = Format(QLowerWallAST(room, 0, Tstamp), formatstr)
                                excelresults(nextRow - 1, 64) = Format(QFloorAST(room, 0, Tstamp), formatstr)
                                excelresults(nextRow - 1, 66) = Format(QCeilingAST(room, 1, Tstamp), formatstr)
                                excelresults(nextRow - 1, 67) = Format(QUpperWallAST(room, 1, Tstamp), formatstr)
                                excelresults(nextRow - 1, 68) = Format(QLowerWallAST(room, 1, Tstamp), formatstr)
                                excelresults(nextRow - 1, 69) = Format(QFloorAST(room, 1, Tstamp), formatstr)
                                excelresults(nextRow - 1, 70) = Format(Ceilingtempi(room, Tstamp) - 273, formatstr)
                                excelresults(nextRow - 1, 71) = Format(Upperwalltempi(room, Tstamp) - 273, formatstr)
                                excelresults(nextRow - 1, 72) = Format(Lowerwalltempi(room, Tstamp) - 273, formatstr)
                                excelresults(nextRow - 1, 73) = Format(Floortempi(room, Tstamp) - 273, formatstr)
                                excelresults(nextRow - 1, 65) = Format(TotalFuel(Tstamp), formatstr)
                            End If
                            ' Lets the window process messages so the progress label repaints
                            ' during the long loop.
                            System.Windows.Forms.Application.DoEvents()


                            nextRow = nextRow + 1
                        End If
                    Next
                    ' nextRow ends two past the last filled index, so excellastrow - 1 rows
                    ' covers the header and all samples; with 3 samples it is 5 and 4 rows are
                    ' written. It is a Short, so it must stay below 32768.
                    excellastrow = nextRow
                End If

                ' One COM call writes the whole block. The array has more rows than the range, so
                ' only its first excellastrow - 1 rows and all 74 columns land on the sheet.
                sheet.Range("A1").Resize(excellastrow - 1, 74).Value = excelresults

                If room < NumberRooms Then
                    ' Worksheets.Add inserts the new sheet before the active one and activates it,
                    ' so the tabs run in reverse order with the newest leftmost.
                    workbook.Worksheets.add
                    sheet = workbook.ActiveSheet
                    sheet.Name = "Room " & room + 1
                End If
            Next

            workbook.Worksheets.add
            sheet = workbook.ActiveSheet
            sheet.Name = "Outside"

            ' The array is not cleared here. The same sampled rows are overwritten in columns 0-1,
            ' and the range below is only 2 columns wide, so the last room's other columns never
            ' reach this sheet.
            excelresults(0, 0) = "Time (sec)"
            excelresults(0, 1) = "Vent Fire (kW)"

            If NumberTimeSteps > 0 Then
                nextRow = 2
                For Tstamp = 1 To stepcount
                    If On_Excel_Interval(tim(Tstamp, 1)) Then
                        ' Unlike the room sheets, time here uses scientific notation, so 60
                        ' becomes 6.000E+01.
                        excelresults(nextRow - 1, 0) = Format(tim(Tstamp, 1), formatstr)
                        ' After the room loop ends, room holds NumberRooms + 1, so this reads the
                        ' ventfire entry one past the last room.
                        excelresults(nextRow - 1, 1) = Format(ventfire(room, Tstamp), formatstr)

                        nextRow = nextRow + 1
                    End If
                Next
            End If

            sheet.Range("A1").Resize(nextRow - 1, 2).Value = excelresults

            ' Releases the large results array before the optional char depth sheet is built.
            Erase excelresults

            '-------------------Save Char depth to excel-----------------

            If useCLTmodel = True Then

                workbook.Worksheets.add
                sheet = workbook.ActiveSheet
                sheet.name = "Char depth"

                Dim charTempK As Double
                Dim Cdepth As Double
                Dim upperwallmm As Double
                Dim ceilingmm As Double
                Dim fluxperp_UWCh As Double
                Dim kChar As Double
                Dim kinc As Double
                Dim fireroom0 As Integer
                Dim nodeNoUWall As Integer
                Dim nodeNoceiling As Integer
                Dim x1, xi1UWCh(), xi2UWCh(), xi1Ch(), xi2Ch(), xi3() As Double
                Dim excelresultschar(,) As Object
                Dim UWallCharDepth() As Double
                Dim CeilingCharDepth() As Double
                Dim ychar As Double

                'Calculate char depth for Upper Wall and Ceiling
                charTempK = chartemp + 273
                ' Sized NumberTimeSteps + 1 so indexes 0 to NumberTimeSteps, the steps the loops
                ' below cover, all fit.
                ReDim UWallCharDepth(NumberTimeSteps + 1)
                ReDim CeilingCharDepth(NumberTimeSteps + 1)
                fluxperp_UWCh = 0
                Cdepth = 0
                ychar = 0
                fireroom0 = fireroom
                ' The second dimension of the node arrays is the node index; nodes run from 1 to
                ' this bound, and index 0 of the work arrays stays unused.
                nodeNoUWall = UBound(UWallNode, 2)
                nodeNoceiling = UBound(CeilingNode, 2)
                ReDim xi1UWCh(nodeNoUWall)
                ReDim xi2UWCh(nodeNoUWall)
                ReDim xi3(nodeNoUWall)

                ' Every step from 0 is processed, one more than the sampled loop later reads.
                For Tstamp = 0 To NumberTimeSteps
                    'Calculate char depth for upper wall
                    For x = 1 To nodeNoUWall
                        ' Nodes are stored in reverse, so index 1 holds the deepest node and index
                        ' nodeNoUWall the surface. With 5 nodes and a thickness of 100, node 1
                        ' (depth 0) goes to index 5 and node 5 (depth 100) to index 1.
                        xi1UWCh(nodeNoUWall - x + 1) = UWallNode(fireroom0, x, Tstamp)
                        Cdepth = (x - 1) * WallThickness(fireroom0) / (nodeNoUWall - 1) 'in mm
                        xi2UWCh(nodeNoUWall - x + 1) = Cdepth
                        'print time and depth
                        xi3(nodeNoUWall - x + 1) = Tstamp * Timestep
                    Next
                    ' ychar receives the depth interpolated for the char temperature charTempK from
                    ' the temperature and depth tables.
                    Interpolate_D(xi1UWCh, xi2UWCh, nodeNoUWall, charTempK, ychar)
                    ' The same ychar variable is reused for every step and for the ceiling pass.
                    UWallCharDepth(Tstamp) = ychar
                    'Ensure depth continues to increase while temp decreases at UWall back
                    If Tstamp > 1 Then
                        ' Keeps the char depth from shrinking: depths 4.2 then 3.9 give 4.2 for
                        ' both. Step 1 is never compared with step 0, because the test starts at
                        ' Tstamp 2.
                        If UWallCharDepth(Tstamp) < UWallCharDepth(Tstamp - 1) Then
                            UWallCharDepth(Tstamp) = UWallCharDepth(Tstamp - 1)
                        End If
                    End If
                Next

                ReDim xi1Ch(nodeNoceiling)
                ReDim xi2Ch(nodeNoceiling)
                ReDim xi3(nodeNoceiling)

                For Tstamp = 0 To NumberTimeSteps
                    '-----Calculate char depth for ceiling soffit------
                    For x = 1 To nodeNoceiling
                        ' Same reversed layout as the upper wall: deepest ceiling node at index 1,
                        ' surface at index nodeNoceiling.
                        xi1Ch(nodeNoceiling - x + 1) = CeilingNode(fireroom0, x, Tstamp)
                        Cdepth = (x - 1) * CeilingThickness(fireroom0) / (nodeNoceiling - 1) 'in mm
                        xi2Ch(nodeNoceiling - x + 1) = Cdepth
                        'print time and depth
                        xi3(nodeNoceiling - x + 1) = Tstamp * Timestep
                    Next
                    Interpolate_D(xi1Ch, xi2Ch, nodeNoceiling, charTempK, ychar)
                    CeilingCharDepth(Tstamp) = ychar
                    'Ensure depth continues to increase while temp decreases at Ceiling Surface
                    If Tstamp > 1 Then
                        If CeilingCharDepth(Tstamp) < CeilingCharDepth(Tstamp - 1) Then
                            CeilingCharDepth(Tstamp) = CeilingCharDepth(Tstamp - 1)
                        End If
                    End If
                Next

                ' Sized with the current ExcelInterval, which the room loop may already have
                ' doubled, so it matches the rows sampled below.
                ReDim excelresultschar(NumberTimeSteps * Timestep / ExcelInterval + 1, 3)

                'write table header
                excelresultschar(0, 0) = "Time (min)"
                excelresultschar(0, 1) = "Upper Wall Char Depth (mm) - " & chartemp & "C"
                excelresultschar(0, 2) = "Ceiling Char Depth (mm) - " & chartemp & "C"

                If NumberTimeSteps > 0 Then
                    While (NumberTimeSteps * Timestep / ExcelInterval * NumberRooms * 3 > 32000)
                        ExcelInterval = ExcelInterval * 2
                    End While

                    tsamp = 0
                    nextRow = 2
                    For Tstamp = 1 To stepcount
                        tsamp = tsamp + 1
                        If On_Excel_Interval(tim(Tstamp, 1)) Then
                            MDIFrmMain.ToolStripStatusLabel3.Text = "Saving to Excel ... Please Wait"

                            ' Times are converted to minutes for this sheet, so 600 s is written
                            ' as 10.
                            excelresultschar(nextRow - 1, 0) = Format(tim(Tstamp, 1) / 60, "general number")
                            ' The depth arrays start at step 0 while tim starts at step 1, so the
                            ' row for step Tstamp takes depth entry Tstamp - 1. The depths are
                            ' stored as numbers, not formatted strings.
                            excelresultschar(nextRow - 1, 1) = UWallCharDepth(Tstamp - 1)
                            excelresultschar(nextRow - 1, 2) = CeilingCharDepth(Tstamp - 1)
                            nextRow = nextRow + 1
                        End If
                    Next
                End If

                ' Writes the header and the sampled rows in three columns in one call.
                sheet.Range("A1").Resize(nextRow - 1, 3).Value = excelresultschar
                Erase excelresultschar
                Erase UWallCharDepth
                Erase CeilingCharDepth

            End If

            ' Assigning the Boolean True sets the label text to "True".
            MDIFrmMain.ToolStripStatusLabel4.Text = True
            ResFile = Dir$(basefile)
            ' Dir$ returns only the file name of basefile. The last four characters are dropped
            ' and "_results" is appended, so model.dat becomes model_results.
            ResFile = Mid(ResFile, 1, Len(ResFile) - 4) & "_results"

            'open non-visible excel file to save results
            With ExcelObj
                ' With alerts off, SaveAs replaces an existing file of that name without asking.
                .DisplayAlerts = False
                workbook.SaveAs(RiskDataDirectory & ResFile) 'Do not put format type in SaveAs, it uses that of the original file!
                ' The workbook has just been saved, so it is closed without saving a second time.
                workbook.Close(SaveChanges:=False)
                .DisplayAlerts = True
                .Quit
            End With

            If Err.Number = 1004 Then
                Err.Clear()

            Else
            End If

            ExcelObj.Application.Quit()

            ' Drops the references to the Excel objects once Excel has been told to quit.
            ExcelObj = Nothing
            workbook = Nothing
            sheet = Nothing

            MDIFrmMain.ToolStripStatusLabel3.Text = ""

            Cursor.Current = Cursors.Arrow

        Catch ex As Exception
            ' Err.Description carries the message of the caught exception; after the message the
            ' routine returns without saving.
            MsgBox(Err.Description, vbExclamation, "Exception in module1.vb create_excel")

            ExcelObj = Nothing
            workbook = Nothing
            sheet = Nothing

            Exit Sub
        End Try
    End Sub

End Module
