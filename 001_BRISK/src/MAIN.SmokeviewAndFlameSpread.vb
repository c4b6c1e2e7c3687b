' Writes a zone-model scene as a Smokeview .smv text file and opens it in Smokeview, and derives
' flame-spread properties from cone data tables. Save_Smokeview2022 reads room, vent, object and
' sprinkler data from GLOBAL_Renamed, DFG and SprinklerDB and writes sections in a fixed order,
' because the device count kept along the way is referenced by the sprinkler activation lines.
' Both Flame_Spread_Props routines follow one path: Read_Cone_Data fills 20-row tables, the curve
' area is integrated if it was not supplied, an exponent is searched for the best regression fit,
' and an ignition correlation fills the IgnitionTemp, ThermalInertia and QCritical outputs.
' Results return through ByRef parameters, and errors are shown in message boxes rather than
' rethrown.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

Partial Module MAIN
   Public Sub Save_plt()
      Dim s1 As String

   End Sub
   Public Sub Save_Smokeview2022(ByVal filename As String)
      Dim i, j, k As Integer
      Dim scriptfile, s1 As String
      Dim cc, cr, wx, wy, wz, sx, sy, sz, t1, t2, t3, t4, t5, t6, t7, t8 As String
      Dim tq As String
      Dim m1 As String = ""

      Dim streamW As StreamWriter
      Dim maintainerr As String = ""
      Dim tmp1 As String
      ' Created before the Try, so an error opening the file reaches the caller rather than the
      ' message box in the Catch.
      streamW = New StreamWriter(filename)
      Try
         Dim f1 As String
         f1 = Path.GetFileName(filename)
         ' Only the file name without its directory is written, so the results file is referenced
         ' by name alone. For example, C:\run\model.smv gives model_zone.csv.
         f1 = f1.Replace(".smv", "_zone.csv")

         streamW.WriteLine("{0,1}", "ZONE")
         streamW.WriteLine("{0,1}", f1)

         streamW.WriteLine("{0,1}", "P")
         streamW.WriteLine("{0,1}", "Pa")
         streamW.WriteLine("{0,1}", "Layer Height")
         streamW.WriteLine("{0,1}", "zlay")
         streamW.WriteLine("{0,1}", "m")

         streamW.WriteLine("{0,1}", "TEMPERATURE")
         streamW.WriteLine("{0,1}", "TEMP")
         streamW.WriteLine("{0,1}", "C")
         streamW.WriteLine("{0,1}", "TEMPERATURE")
         streamW.WriteLine("{0,1}", "TEMP")
         streamW.WriteLine("{0,1}", "C")
         streamW.WriteLine("{0,1}", "AMBIENT")
         ' The AMBIENT line holds 101325 Pa, a zero and the interior temperature, each in default
         ' scientific format, right-aligned in 15 characters.
         cc = String.Format("{0:E}", 101325.0)
         cr = String.Format("{0:E}", 0)
         wx = String.Format("{0:E}", GLOBAL_Renamed.InteriorTemp)
         streamW.WriteLine("{0,15}{1,15}{2,15}", cc, cr, wx)

         For i = 1 To GLOBAL_Renamed.NumberRooms
            'Size
            cc = String.Format("{0:d}", i)
            cr = String.Format("{0}", "ROOM")
            ' The arguments are swapped in the format, so the keyword comes first: room 3 gives
            ' "ROOM   3".
            streamW.WriteLine("{1,4}{0,4}", cc, cr)
            ' E4 gives four decimals in the mantissa, so a 5 m length is written as 5.0000E+000 in
            ' a 12-character field.
            cc = String.Format("{0:E4}", GLOBAL_Renamed.RoomLength(i))
            cr = String.Format("{0:E4}", GLOBAL_Renamed.RoomWidth(i))
            wx = String.Format("{0:E4}", GLOBAL_Renamed.RoomHeight(i))
            streamW.WriteLine("{0,12}{1,12}{2,12}", cc, cr, wx)

            'Location**
            cc = String.Format("{0:E4}", GLOBAL_Renamed.RoomAbsX(i))
            cr = String.Format("{0:E4}", GLOBAL_Renamed.RoomAbsY(i))
            wx = String.Format("{0:E4}", GLOBAL_Renamed.FloorElevation(i))
            streamW.WriteLine("{0,12}{1,12}{2,12}", cc, cr, wx)
         Next i

         'Room labels
         For i = 1 To GLOBAL_Renamed.NumberRooms
            cr = String.Format("{0}", "LABEL")
            streamW.WriteLine("{0,4}", cr)
            ' Places the label a quarter of the way into the room from its corner: RoomAbsX 2 and
            ' RoomLength 8 give x = 4. Only the first three arguments are written, because the
            ' format ignores surplus arguments; the values use default number formatting, not E4.
            streamW.WriteLine("{0,12}{1,12}{2,12}", GLOBAL_Renamed.RoomAbsX(i) + GLOBAL_Renamed.RoomLength(i) / 4, GLOBAL_Renamed.RoomAbsY(i) + GLOBAL_Renamed.RoomWidth(i) / 4, GLOBAL_Renamed.FloorElevation(i), 0, 0, 0, 0, GLOBAL_Renamed.SimTime)
            cc = String.Format("{0:d}", GLOBAL_Renamed.RoomDescription(i))
            streamW.WriteLine("{0,4}", cc)
         Next i

         'Openings to exterior...
         For i = 1 To GLOBAL_Renamed.NumberRooms
            ' j starts at 2 and must exceed i, so each unordered room pair is visited once, and j
            ' may reach NumberRooms + 1.
            For j = 2 To GLOBAL_Renamed.NumberRooms + 1
               If i < j Then
                  If GLOBAL_Renamed.NumberVents(i, j) > 0 Then
                     For k = 1 To GLOBAL_Renamed.NumberVents(i, j)
                        streamW.WriteLine("{0,1}", "VENTGEOM")
                        cc = String.Format("{0:d}", i)
                        cr = String.Format("{0:d}", j)
                        ' The face index is written as the stored VentFace value plus one.
                        wx = String.Format("{0:d}", GLOBAL_Renamed.VentFace(i, j, k) + 1)
                        wy = String.Format("{0:E4}", GLOBAL_Renamed.VentWidth(i, j, k))
                        wz = String.Format("{0:E4}", GLOBAL_Renamed.VentOffset(i, j, k))
                        sx = String.Format("{0:E4}", GLOBAL_Renamed.VentSillHeight(i, j, k))
                        ' The fourth and fifth numbers are the sill height and the vent top; a
                        ' sill of 0 and a height of 2.1 give 0.0000E+000 and 2.1000E+000.
                        sy = String.Format("{0:E4}", GLOBAL_Renamed.VentSillHeight(i, j, k) + GLOBAL_Renamed.VentHeight(i, j, k))
                        streamW.WriteLine("{0,4}{1,4}{2,4}{3,12}{4,12}{5,12}{6,12}", cc, cr, wx, wy, wz, sx, sy)
                     Next
                  End If
               End If
            Next
         Next

         'Fire 
         'Resize if number objects too large
         If GLOBAL_Renamed.FireHeight.GetUpperBound(0) < GLOBAL_Renamed.NumberObjects Then
            ' Grows the object arrays so that the index i, which runs up to NumberObjects, stays
            ' within the bounds of FireHeight and the related arrays.
            Resize_Objects()
         End If
         For i = 1 To GLOBAL_Renamed.NumberObjects
            streamW.WriteLine("{0,1}", "FIRE")
            ' Every fire is placed in the single GLOBAL_Renamed.fireroom, whatever the object
            ' index.
            cc = String.Format("{0:d}", GLOBAL_Renamed.fireroom)
            ' Fire x and y are the centre of the object's footprint relative to its room: ObjDimX
            ' 1 and ObjLength 0.6 give 1.3. RoomAbsX is not added here, unlike the THCP block
            ' below.
            cr = String.Format("{0:E4}", GLOBAL_Renamed.ObjDimX(i) + GLOBAL_Renamed.ObjLength(i) / 2)
            wx = String.Format("{0:E4}", GLOBAL_Renamed.ObjDimY(i) + GLOBAL_Renamed.ObjWidth(i) / 2)
            wy = String.Format("{0:E4}", GLOBAL_Renamed.FireHeight(i))
            streamW.WriteLine("{0,4}{1,12}{2,12}{3,12}", cc, cr, wx, wy)
         Next

         'Openings between rooms...
         For i = 1 To GLOBAL_Renamed.NumberRooms + 1
            For j = 1 To GLOBAL_Renamed.NumberRooms + 1
               ' NumberCVents is indexed (j, i) while the line writes i before j. This traversal
               ' order also numbers the VVENT devices below.
               If GLOBAL_Renamed.NumberCVents(j, i) > 0 Then
                  ' The third field is 6 for every i except the last index, NumberRooms + 1, where
                  ' it becomes 1. Every other field is built the same way in both branches.
                  If i < GLOBAL_Renamed.NumberRooms + 1 Then
                     For k = 1 To GLOBAL_Renamed.NumberCVents(j, i)
                        streamW.WriteLine("{0,1}", "VFLOWGEOM")
                        cc = String.Format("{0:d}", i)
                        cr = String.Format("{0:d}", j)
                        wx = String.Format("{0:d}", 6)
                        wy = String.Format("{0:E4}", GLOBAL_Renamed.CVentArea(j, i, k))
                        wz = String.Format("{0:d}", 1)
                        streamW.WriteLine("{0,4}{1,4}{2,4}{3,12}{4,4}", cc, cr, wx, wy, wz)
                     Next
                  Else

                     For k = 1 To GLOBAL_Renamed.NumberCVents(j, i)
                        streamW.WriteLine("{0,1}", "VFLOWGEOM")
                        cc = String.Format("{0:d}", i)
                        cr = String.Format("{0:d}", j)
                        wx = String.Format("{0:d}", 1)
                        wy = String.Format("{0:E4}", GLOBAL_Renamed.CVentArea(j, i, k))
                        wz = String.Format("{0:d}", 1)
                        streamW.WriteLine("{0,4}{1,4}{2,4}{3,12}{4,4}", cc, cr, wx, wy, wz)
                     Next
                  End If
               End If
            Next
         Next

         'Plume and entrainment
         If GLOBAL_Renamed.NumberObjects > 0 Then
            streamW.WriteLine("{0,1}", "THCP")
            cc = String.Format("{0:d}", GLOBAL_Renamed.NumberObjects)
            streamW.WriteLine("{0,4}", cc)
            For i = 1 To GLOBAL_Renamed.NumberObjects
               ' Unlike the FIRE entries, these positions add the fire room's absolute offset and
               ' use fixed three-decimal format; RoomAbsX 10 and an object centre at 1.3 give
               ' 11.300.
               cr = String.Format("{0:F3}", GLOBAL_Renamed.RoomAbsX(GLOBAL_Renamed.fireroom) + GLOBAL_Renamed.ObjDimX(i) + GLOBAL_Renamed.ObjLength(i) / 2)
               wx = String.Format("{0:F3}", GLOBAL_Renamed.RoomAbsY(GLOBAL_Renamed.fireroom) + GLOBAL_Renamed.ObjDimY(i) + GLOBAL_Renamed.ObjWidth(i) / 2)
               wy = String.Format("{0:F1}", 0)
               wz = String.Format("{0:F1}", 0)
               sx = String.Format("{0:F1}", 0)
               sy = String.Format("{0:F1}", 1)
               streamW.WriteLine("{0,7}{1,10}{2,10}{3,10}{4,10}{5,10}", cr, wx, wy, wz, sx, sy)
            Next
         End If

         'TIME STUFF
         streamW.WriteLine("{0,1}", "TIME")
         ' A literal "." is appended after the formatted SimTime.
         t2 = String.Format("{0:d0}", GLOBAL_Renamed.SimTime) & "."
         streamW.WriteLine("{0,7}{1,11}", GLOBAL_Renamed.NumberTimeSteps, t2)

         ' Counts every DEVICE block as it is written, so each sprinkler's DEVICE_ACT line can
         ' cite its own device number. The number therefore depends on how many devices come
         ' before it: 1 TIME, 6 per room, 4 per object, 1 per DFG vent, then 1 per ceiling vent.
         Dim devicenum As Integer = 0
         streamW.WriteLine("{0,1}", "DEVICE")
         devicenum += 1
         streamW.WriteLine("{0,7}", "TIME")
         tq = String.Format("{0:F1}", 0)
         streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
         'ULT
         For i = 1 To GLOBAL_Renamed.NumberRooms
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "ULT_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
            'LLT_
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "LLT_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
            'HGT_
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "HGT_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
            'PRS_
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "PRS_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
            'ULOD_
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "ULOD_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
            'LLOD_
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "LLOD_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
         Next
         'HRR_ FLHGT_ FBASE_ FAREA_
         If GLOBAL_Renamed.NumberObjects > 0 Then
            ' Each object adds four devices. For example, 2 rooms, 1 object and no vents give 1 +
            ' 12 + 4 = 17 devices, so the first sprinkler becomes device 18.
            For i = 1 To GLOBAL_Renamed.NumberObjects
               'HRR_
               streamW.WriteLine("{0,1}", "DEVICE")
               devicenum += 1
               s1 = "HRR_" & i.ToString
               streamW.WriteLine("{0,7}", s1)
               tq = String.Format("{0:F1}", 0)
               streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
               'FLHGT_
               streamW.WriteLine("{0,1}", "DEVICE")
               devicenum += 1
               s1 = "FLHGT_" & i.ToString
               streamW.WriteLine("{0,7}", s1)
               tq = String.Format("{0:F1}", 0)
               streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
               'FBAE_
               streamW.WriteLine("{0,1}", "DEVICE")
               devicenum += 1
               s1 = "FBASE_" & i.ToString
               streamW.WriteLine("{0,7}", s1)
               tq = String.Format("{0:F1}", 0)
               streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
               'FAREA_
               streamW.WriteLine("{0,1}", "DEVICE")
               devicenum += 1
               s1 = "FAREA_" & i.ToString
               streamW.WriteLine("{0,7}", s1)
               tq = String.Format("{0:F1}", 0)
               streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
            Next
         End If
         'HVENT_
         For i = 1 To DFG.number_vents
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "HVENT_" & i.ToString
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F1}", 0)
            streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
         Next
         'VVENT_
         'Do not change j, it is needed for arrays!
         Dim h As Integer = 0
         ' h is not reset between pairs, so VVENT_1 to VVENT_n are numbered in the same i, j, k
         ' order that the VFLOWGEOM entries above were written in.
         For i = 1 To GLOBAL_Renamed.NumberRooms + 1
            For j = 1 To GLOBAL_Renamed.NumberRooms + 1
               If GLOBAL_Renamed.NumberCVents(j, i) > 0 Then
                  For k = 1 To GLOBAL_Renamed.NumberCVents(j, i)
                     h += 1
                     streamW.WriteLine("{0,1}", "DEVICE")
                     devicenum += 1
                     s1 = "VVENT_" & h.ToString
                     streamW.WriteLine("{0,7}", s1)
                     tq = String.Format("{0:F1}", 0)
                     streamW.WriteLine("{0,6}{1,6}{2,6}", tq, tq, tq)
                  Next
               End If
            Next
         Next
         'Sprinklers
         Dim sprk As List(Of oSprinkler) = New List(Of oSprinkler)
         ' The sprinkler list is replaced by the database result, so the empty list created on the
         ' previous line is discarded.
         sprk = SprinklerDB.GetSprinklers2
         Dim lstD As List(Of oDistribution) = New List(Of oDistribution)
         lstD = SprinklerDB.GetSprDistributions
         For Each rec1 As oSprinkler In sprk
            ' The first distribution record for this sprinkler's sprid with varname "sprz" sets
            ' sprz on the sprinkler object; if none matches, sprz keeps the value it came with.
            For Each rec2 As oDistribution In lstD
               If rec2.id = rec1.sprid Then
                  If rec2.varname = "sprz" Then
                     rec1.sprz = CSng(rec2.varvalue)
                     Exit For
                  End If
               End If
            Next
            streamW.WriteLine("{0,1}", "DEVICE")
            devicenum += 1
            s1 = "sprinkler_upright"
            streamW.WriteLine("{0,7}", s1)
            tq = String.Format("{0:F5}", 0)
            m1 = String.Format("{0:F5}", 1)
            t1 = String.Format("{0:F5}", GLOBAL_Renamed.RoomAbsX(rec1.room) + rec1.sprx)
            t2 = String.Format("{0:F5}", GLOBAL_Renamed.RoomAbsY(rec1.room) + rec1.spry)
            ' sprz is subtracted from the ceiling height: floor 0, room height 3 and sprz 0.1 give
            ' z = 2.90000.
            t3 = String.Format("{0:F5}", GLOBAL_Renamed.FloorElevation(rec1.room) + GLOBAL_Renamed.RoomHeight(rec1.room) - rec1.sprz)
            ' The trailing text is longer than its 6-character field, so it is written without
            ' padding.
            streamW.WriteLine("{0,12}{1,12}{2,12}{3,12}{4,12}{5,12}{6,6}", t1, t2, t3, tq, tq, m1, "  0  0 % null")
            streamW.WriteLine("{0,1}", "DEVICE_ACT")
            ' devicenum was already incremented for this sprinkler's DEVICE block, so the
            ' activation line cites that same device.
            t1 = String.Format("{0:F0}", devicenum)
            t2 = String.Format("{0:F1}", rec1.responsetime)
            t3 = String.Format("{0:F0}", 1)
            ' Only the three formatted fields are written, because the format references no fourth
            ' argument.
            streamW.WriteLine("{0,12}{1,12}{2,12}", t1, t2, t3, "  0  0 % null")
         Next

         ' Closed before Smokeview is started, so the file is flushed and complete when the viewer
         ' reads it.
         streamW.Close()

         If filename.Length > 4 Then

            Dim myprocess As New Process
            myprocess.StartInfo.WorkingDirectory = GLOBAL_Renamed.RiskDataDirectory
            myprocess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            myprocess.StartInfo.Arguments = filename
            ' InStr returns 0 when the path has no space, so the file is opened where it was
            ' written.
            If InStr(filename, " ") = 0 Then
               Process.Start(GLOBAL_Renamed.ApplicationPath & "\smokeview.exe", filename)
            Else
               Dim zsmvfile As String = FileIO.SpecialDirectories.Temp & "\tmpfile.smv"
               ' Deleting first lets File.Copy, which does not overwrite, succeed on repeated
               ' runs; File.Delete does nothing when the file is missing.
               File.Delete(zsmvfile)
               File.Copy(filename, zsmvfile)

               MsgBox("Smokeview 6.8.1 will only your load simulation results if there is no space in the pathname of your basemodel file. There is a space in your pathname. Save your project to a new path that does not contain a space in order to be able to load the zone model results.")
               Process.Start(GLOBAL_Renamed.ApplicationPath & "\smokeview.exe", zsmvfile)
            End If
            myprocess.Close()
         End If
         ' Leaves on success, so the Close below runs only after an exception.
         Exit Sub
      Catch ex As Exception
         MsgBox(ex.Message & " This feature requires Smokeview 6.0 or later to be installed. You can download this program from http://fire.nist.gov/fds/downloads.html", MsgBoxStyle.Critical)
      End Try

      ' Reached only from the Catch; if the writer was already closed above, a second Close has no
      ' effect.
      streamW.Close()


   End Sub
   ''' <summary>
   ''' All result parameters are ByRef outputs. The tables are declared with 21 slots but used from
   ''' row 1 to tablelength, so Read_Cone_Data must not return more than 20 rows.
   ''' </summary>
   Public Sub Flame_Spread_Props(ByRef room As Integer, ByRef id As Integer, ByRef high As Single, ByRef ConeDataFile As Object, ByRef emissivity As Double, ByRef ThermalInertia As Double, ByRef IgnitionTemp As Double,
                  ByRef EffectiveHeatofCombustion As Double, ByRef HeatofGasification As Double, ByRef AreaUnderCurve As Double, ByRef FTP As Double, ByRef QCritical As Double, ByRef Nmax As Single)
      Dim hrrq(20) As Double, time(20) As Double, HoC(20) As Double
      Dim tablelength As Short, Qchar As Double, Qmax As Double, QULT As Double, burntime As Double, totalmass As Double, firstArea As Double, secondArea As Double
      Dim StandardCone(20) As Double
      Dim TFdelta As Double, CCF As Single
      Dim b, m, R2max, TFNmax, varx As Double
      Dim lnN(20) As Double
      Dim correlation As Double
      Dim row As Short
      ' Reset before the null check, so a "null.txt" cone file returns these four outputs as zero,
      ' with FTP and Nmax untouched.
      AreaUnderCurve = 0
      IgnitionTemp = 0
      ThermalInertia = 0
      QCritical = 0

      'Determines the Time Corrected Flux Function Type characterized by D and cf coefficients.  Also calculates Ignition temperatures and inertias
      ' for each curve.  Calls the regression algorithms.  Finally it sets the Effective Heat
      ' of Combustions and Heat of Gasification if there is only one cone curve.
      If ConeDataFile = "null.txt" Then Exit Sub
      Try
         ' Fills the hrrq, time and HoC tables and tablelength, and may set IgnitionTemp,
         ' ThermalInertia, HeatofGasification, AreaUnderCurve and QCritical.
         Read_Cone_Data(room, id, high, ConeDataFile, hrrq, time, tablelength, HoC, IgnitionTemp, ThermalInertia, HeatofGasification, AreaUnderCurve, QCritical)
         If My.Forms.frmQuintiere.optUseOneCurve.Checked Then Normalise_Data(id, room)

         'Integrate curve (0-high) in Kw-min. Important for the HRRPUL calculation.
         If AreaUnderCurve <= 0 Then
            ' Runs only when Read_Cone_Data left no positive area; it integrates the curve from 0
            ' to high into firstArea.
            Call Integrate_HRR(room, id, 0, high, firstArea)
            AreaUnderCurve = firstArea
            If AreaUnderCurve = 0 Then MsgBox("Problem integrating the area under the cone data curve.")
         End If

         ' At least two rows are needed for a regression; with fewer, FTP is set to 0 and no
         ' exponent is searched.
         If tablelength > 1 Then
            R2max = 0 : Nmax = 0

            ' The exponent is searched upward from 0.547 to 1 in steps of 0.001. The CCF kept is
            ' the one with the largest squared correlation, and its slope m goes to
            ' TFNmax. Strict ">" keeps the first of equal values.
            If IgnCorrelation = 0 Then
               CCF = 0.547
               Do
                  For row = 1 To tablelength
                     ' Rows with zero or negative time are skipped, which avoids dividing by zero.
                     If time(row) > 0 Then
                        lnN(row) = (1 / time(row)) ^ (CCF)
                     End If
                  Next row

                  Call RegressionL(hrrq, lnN, tablelength, varx, m, correlation)
                  If correlation * correlation > R2max Then
                     R2max = correlation * correlation
                     Nmax = CCF : TFNmax = m
                  End If
                  ' CCF is a Single, so adding 0.001 about 450 times lets rounding drift build up;
                  ' the exact last exponent tried can differ slightly from 1.
                  CCF += 0.001!
               Loop Until CCF > 1
            Else
               CCF = 1.0
               Do
                  For row = 1 To tablelength
                     If time(row) > 0 Then
                        lnN(row) = (1 / time(row)) ^ (CCF)
                     End If
                  Next row

                  Call RegressionL(hrrq, lnN, tablelength, varx, m, correlation)
                  ' R squared is rounded to two decimals before the comparison, so near-equal fits
                  ' tie. With the search running downward from 1.0, an R squared of 0.951 at a
                  ' higher CCF is kept over 0.954 found later, because both round to 0.95.
                  If VB6.Format(correlation * correlation, "0.00") > R2max Then
                     R2max = VB6.Format(correlation * correlation, "0.00")
                     Nmax = CCF : TFNmax = m
                  End If
                  CCF += -0.01
               Loop Until CCF < 0.5
            End If
            ' Example: a slope TFNmax of 0.5 and an Nmax of 0.5 give FTP = (1 / 0.5) ^ 2 = 4.
            FTP = (1 / TFNmax) ^ (1 / Nmax)
            ' lnN still holds the values for the last CCF tried, so it is rebuilt with the winning
            ' Nmax before the ignition correlation uses it.
            For row = 1 To tablelength
               If time(row) > 0 Then
                  lnN(row) = (1 / time(row)) ^ (Nmax)
               End If
            Next row

            'Calculates the Ignition Correlation and Thermal Inertia, taking into account sample orientation. But this procedure does not adjust
            'the time delay for the standard geometry. That is fialled in the Time2Ingnition function.
            Call Ignition_Correlation(hrrq, lnN, time, tablelength, emissivity, ThermalInertia, IgnitionTemp, QCritical)
            'Displays the Time correct flame spread parameters and adjusts the effective heat of combustion and the heat of gasification
            ' based on one set of cone data.
            If My.Forms.frmQuintiere.optUseOneCurve.Checked Then
               Call EHoG_Correlation(hrrq, HoC, tablelength, EffectiveHeatofCombustion, HeatofGasification)
            End If
            ' The caller receives the reciprocal of the chosen exponent: 0.547 is returned as
            ' about 1.828.
            Nmax = 1 / Nmax

         Else
            FTP = 0
         End If


      Catch ex As Exception
         ' Err.Description carries the same exception text as ex, so any failure in reading,
         ' integrating or regression ends here with partial outputs kept.
         MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in Flame_Spread_Props")
      End Try

   End Sub
   ''' <summary>
   ''' Follows the same flow as Flame_Spread_Props, but fits hrrq against 1 / time ^ (1 / CCF),
   ''' keeps the fit's b as the QCritical output, and returns Nmax without inverting it.
   ''' </summary>
   Public Sub Flame_Spread_Props2(ByRef room As Integer, ByRef id As Integer, ByRef high As Single, ByRef ConeDataFile As Object, ByRef emissivity As Double, ByRef ThermalInertia As Double, ByRef IgnitionTemp As Double,
                ByRef EffectiveHeatofCombustion As Double, ByRef HeatofGasification As Double, ByRef AreaUnderCurve As Double, ByRef FTP As Double, ByRef QCritical As Double, ByRef Nmax As Single)
      Dim t(20) As Double, hrrq(20) As Double, time(20) As Double, HoC(20) As Double
      Dim tablelength As Short, Qchar As Double, Qmax As Double, QULT As Double, burntime As Double, totalmass As Double, firstArea As Double, secondArea As Double
      Dim StandardCone(20) As Double
      Dim TFdelta As Double, CCF As Single
      Dim b, m, R2max, TFNmax, varx As Double
      Dim lnN(20) As Double
      Dim correlation As Double
      Dim row As Short
      Dim Q1stMinimum As Double
      AreaUnderCurve = 0
      IgnitionTemp = 0
      ThermalInertia = 0
      QCritical = 0

      'Determines the Time Corrected Flux Function Type characterized by D and cf coefficients.  Also calculates Ignition temperatures and inertias
      ' for each curve.  Calls the regression algorithms.  Finally it sets the Effective Heat
      ' of Combustions and Heat of Gasification if there is only one cone curve.
      If ConeDataFile = "null.txt" Then Exit Sub
      Try
         Read_Cone_Data(room, id, high, ConeDataFile, hrrq, time, tablelength, HoC, IgnitionTemp, ThermalInertia, HeatofGasification, AreaUnderCurve, QCritical)
         ' Saves the first table value before normalisation, as the upper limit for b in the
         ' search below.
         Q1stMinimum = hrrq(1)
         If My.Forms.frmQuintiere.optUseOneCurve.Checked Then Normalise_Data(id, room)

         'Integrate curve (0-high)
         If AreaUnderCurve <= 0 Then
            Call Integrate_HRR(room, id, 0, high, firstArea)
            AreaUnderCurve = firstArea
            If AreaUnderCurve = 0 Then MsgBox("Problem integrating the area under the cone data curve.")
         End If

         If tablelength > 1 Then
            R2max = 0 : Nmax = 0
            ' When IgnCorrelation is 0, no search runs, so Nmax, TFNmax and Qchar keep their
            ' initial value of 0.
            If IgnCorrelation = 0 Then
            Else
               CCF = 0.5
               Do
                  ' CDec rounds the Single to about seven significant digits, so the drift from
                  ' repeatedly adding 0.1 is trimmed on each pass.
                  CCF = CDec(CCF)
                  For row = 1 To tablelength
                     If time(row) > 0 Then
                        lnN(row) = 1 / ((time(row)) ^ (1 / CCF))
                     End If
                  Next row

                  ' The argument order is reversed from Flame_Spread_Props, so here lnN is passed
                  ' first and hrrq second; the fit's b and m are what the search keeps.
                  Call RegressionL(lnN, hrrq, tablelength, b, m, correlation)

                  ' A fit is considered only when b does not exceed the first table value;
                  ' otherwise this CCF is rejected, however good its correlation.
                  If Q1stMinimum < b Then
                     'Do nothing
                  Else
                     If VB6.Format(correlation * correlation, "0.00") > R2max Then
                        ' The rounded R squared, CCF, slope and b are kept together, so Nmax,
                        ' TFNmax and Qchar always come from the same accepted fit.
                        R2max = VB6.Format(correlation * correlation, "0.00") : Nmax = CCF : TFNmax = m : Qchar = b
                     End If
                  End If
                  CCF += 0.1!
               Loop Until CCF > 3
            End If

            ' Example: a slope of 2 and an Nmax of 1.5 give FTP = 2 ^ 1.5, about 2.83.
            FTP = (TFNmax) ^ (Nmax)
            ' This replaces any QCritical set by Read_Cone_Data with the b of the accepted fit
            ' before the correlation below receives it.
            QCritical = Qchar
            ' lnN still holds the values for the last CCF tried, so it is rebuilt with the winning
            ' Nmax before Ignition_Correlation2 uses it.
            For row = 1 To tablelength
               If time(row) > 0 Then
                  lnN(row) = 1 / ((time(row)) ^ (1 / Nmax))
               End If
            Next row

            'Calculates the Ignition Correlation and Thermal Inertia, taking into account sample orientation. But this procedure does not adjust
            'the time delay for the standard geometry. That is fialled in the Time2Ingnition function.
            Call Ignition_Correlation2(hrrq, lnN, time, tablelength, emissivity, ThermalInertia, IgnitionTemp, QCritical)
            'Displays the Time correct flame spread parameters and adjusts the effective heat of combustion and the heat of gasification
            ' based on one set of cone data.
            If My.Forms.frmQuintiere.optUseOneCurve.Checked Then
               Call EHoG_Correlation(hrrq, HoC, tablelength, EffectiveHeatofCombustion, HeatofGasification)
            End If
         Else
            FTP = 0
         End If

      Catch ex As Exception
         ' Shows the same title as Flame_Spread_Props, so the message box alone does not tell
         ' which routine failed.
         MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in Flame_Spread_Props")
      End Try

   End Sub

End Module
