' Exports one room's time-series results from the binary dump file into a new Excel workbook, with
' one worksheet per iteration in a range the user picks. The menu handler asks for a room number
' and for start and end iterations through three InputBox prompts, then builds a default output
' name. It then opens dumpdata.dat in RiskDataDirectory and reads it strictly in order, iteration
' by iteration and room by room. Values for other rooms and iterations outside the range are still
' read and then dropped, because the reader can only advance by reading. Excel is driven through
' late-bound COM calls, then saved and quit, and any exception ends the handler with a message
' box.
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports BRISK.clsGeneral

#If DEMO = "1" Then
Imports Microsoft.Win32
#End If

Partial Public Class frmInputs
	Inherits System.Windows.Forms.Form

	Private Sub ExportFromDump() Handles ExportFromDumpFileToolStripMenuItem.Click

		Try

			Dim sResponse As String
			Dim sPrompt As String
			Dim sTitle As String
			Dim sDefault As String

			Dim iFromIter As Integer
			Dim iToIter As Integer
			Dim iRoomNo As Integer

            'Get room number
            sPrompt = "Select Room" 'Set prompt.
			sTitle = "Enter room number" 'Set title.
			' The room prompt defaults to the fire room held in GLOBAL_Renamed.fireroom.
			sDefault = System.Convert.ToString(GLOBAL_Renamed.fireroom) ' Set default value.

			' Display message, title, and default value.
			sResponse = InputBox(sTitle, sPrompt, sDefault)

			' Cancel returns an empty string, which fails IsNumeric and ends the export before
			' anything is opened.
			If IsNumeric(sResponse) = False Then
				MsgBox("You have not entered a valid room number.", MsgBoxStyle.Exclamation)
				Exit Sub
			Else
				' CInt rounds rather than truncates, so "2.6" gives room 3. The only upper check
				' is against the room count read later from the dump.
				iRoomNo = CInt(sResponse)
			End If

			'Get iteration numbers
			sPrompt = "Export Data from Iteration?" 'Set prompt.
			sTitle = "Enter start iteration" 'Set title.
			sDefault = System.Convert.ToString(1) ' Set default value.

			' Display message, title, and default value.
			sResponse = InputBox(sTitle, sPrompt, sDefault)

			If IsNumeric(sResponse) = False Then
				MsgBox("You have not entered a valid iteration number.", MsgBoxStyle.Exclamation)
				Exit Sub
			Else
				iFromIter = CInt(sResponse)
			End If

			sPrompt = "Export Data to Iteration?" 'Set prompt.
			sTitle = "Enter end iteration" 'Set title.
			' The end prompt defaults to the number of iterations already completed.
			sDefault = System.Convert.ToString(IterationsCompleted) ' Set default value.

			' Display message, title, and default value.
			sResponse = InputBox(sTitle, sPrompt, sDefault)

			If IsNumeric(sResponse) = False Then
				MsgBox("You have not entered a valid iteration number.", MsgBoxStyle.Exclamation)
				Exit Sub
			Else
				iToIter = CInt(sResponse)
			End If

			Dim saveFileDialog1 As SaveFileDialog = New SaveFileDialog()

			saveFileDialog1.Title = "Export Data to Excel File"
			saveFileDialog1.Filter = "All Files (*.*)|*.*|xlsx Files (*.xlsx)|*.xlsx|xls Files (*.xls)|*.xls"
			' FilterIndex is 1-based, so 2 preselects the xlsx entry of the filter string.
			saveFileDialog1.FilterIndex = 2
			saveFileDialog1.RestoreDirectory = True

            ' An empty project directory falls back to the risk data directory, which is also
            ' where the dump file is read from.
            If ProjectDirectory = "" Then ProjectDirectory = RiskDataDirectory
            saveFileDialog1.InitialDirectory = ProjectDirectory

            ' Room 2, iterations 1 to 5 and base name "run" give ProjectDirectory &
            ' "excel_dump_R2_1_5_run". The directory string is joined directly, so it must already
            ' end in a path separator.
            Dim OutFileName As String = ProjectDirectory & "excel_dump_R" + System.Convert.ToString(iRoomNo) + "_" +
                                        System.Convert.ToString(iFromIter) + "_" + System.Convert.ToString(iToIter) + "_" + txtBaseName.Text
			saveFileDialog1.FileName = OutFileName


			' The target path is checked before Excel is started or the dump is opened, so a
			' locked file costs no work.
			If myFileInUse((saveFileDialog1.FileName)) = True Then
				MsgBox("That file is in use. Please close it and try again.", MsgBoxStyle.Exclamation)
				ToolStripStatusLabel1.Text = "" '
				Exit Sub
			End If


			'Set number of timesteps from input file (step time)
			Dim iNumTimesteps As Integer
			iNumTimesteps = GLOBAL_Renamed.Timestep


            'Set dump file data path
            Dim DataFileDump As String = RiskDataDirectory & "dumpdata.dat"

            'Open dump file data path
            Dim file_dump As New BinaryReader(New FileStream(DataFileDump, FileMode.Open, FileAccess.Read))

            ' These are typed As Object so that every Excel member is resolved at run time through
            ' COM.
            Dim oXL As Object
            Dim oWBs As Object
            Dim oSheet As Object


            ' This starts a new Excel instance. If Excel cannot be created, the exception goes to
            ' the Catch block below.
            oXL = CreateObject("Excel.Application")


            oWBs = oXL.Workbooks.Add
            Dim old_sheet_count As Integer
            old_sheet_count = 0

            ' All but the first sheet of the new workbook are deleted, so exporting starts from a
            ' single sheet.
            For Each old_wb As Object In oWBs.Sheets
                old_sheet_count += 1
                If (old_sheet_count = 1) Then
                    'NOP
                Else
                    'Not sure if this is necessary but has to be done if several different worksheet requirement
                    old_wb.Delete()
                End If
            Next


            'Make a new worksheet in this workbook
            oSheet = oWBs.Worksheets(1)

            ' The first sheet receives the start iteration's number, because it will hold that
            ' iteration's data.
            oSheet.name = iFromIter.ToString

            ' The sheet is moved after the last worksheet. With only one sheet left, its position
            ' does not change.
            oSheet.Move(, oWBs.Worksheets(oWBs.Worksheets.Count))

            'Set default string number format - here comes lots of data
            Dim sFormat As String = "0.000E+00"
            Dim iRowNumber As Integer = 0
            ' The row count is an Int16, so a sheet can have at most 32767 rows before the
            ' assignment below throws.
            Dim row_nb As Int16

            ToolStripStatusLabel1.Text = "Saving to Excel ... Please Wait. "
            ' When no iterations are recorded as completed, the loop falls back to running up to
            ' the chosen end iteration.
            If GLOBAL_Renamed.IterationsCompleted = 0 Then GLOBAL_Renamed.IterationsCompleted = iToIter


            ' Every iteration from 1 is read, even below iFromIter, because each block has to be
            ' consumed to reach the next one in the stream.
            For iIterationNumber As Integer = 1 To (IterationsCompleted)
                'Dummy name of workbook reference file
                Dim sName As String = file_dump.ReadString

                'Workbook identifier - changes for different iteration results. 
                sName = file_dump.ReadString
                ' InStrRev returns 0 when "201" is absent. When the identifier contains it, one
                ' extra Int32 follows in the stream and is skipped.
                If VB.InStrRev(sName, "201") <> 0 Then
                    Dim this_random_number As Integer = file_dump.ReadInt32
                End If

                ' This integer is read only to keep the reader aligned.
                Dim DummyInteger = file_dump.ReadInt32()

                ' iNumber drives the rows per room, which is iNumber + 1. With iNumber = 10,
                ' strData has rows 0 to 12 and columns 0 to 53: row 0 holds headers and rows 1 to
                ' 11 hold the 11 timesteps.
                Dim iNumber As Integer = file_dump.ReadInt32

                'Don't forget that this dimenming used to be R1 to num rooms so you have to add an extra one in otherwise the last dimension gets chopped.
                Dim strData(iNumber + 2, 54 - 1) As Object

                Dim iNumRooms As Integer = file_dump.ReadInt32

                ' The room count is read again in every iteration block, so the room number is
                ' checked here before any values are read.
                If iRoomNo > iNumRooms Then file_dump.Close() : MsgBox("You have not entered a valid room number.", MsgBoxStyle.Exclamation) : ToolStripStatusLabel1.Text = "" : Exit Sub
                ' The FED room is the one room whose records carry seven extra values.
                Dim iFEDRoom As Integer = file_dump.ReadInt32

                'Column headers
                strData(0, 0) = "Time (sec)"
                ' Row 0 holds the headers. Column order differs from the order values are read, as
                ' with column 52 below.
                strData(0, 1) = "Layer (m)"
                strData(0, 2) = "Upper Layer Temp (C)"
                strData(0, 3) = "HRR (kW)"
                strData(0, 4) = "Mass (kg/s)"
                strData(0, 5) = "Plume (kg/s)"
                strData(0, 6) = "Vent Fire (kW)"

                strData(0, 7) = "CO2 Upper Mass Fraction"
                strData(0, 8) = "CO Upper Mass Fraction"
                strData(0, 9) = "O2 Upper Mass Fraction"

                strData(0, 10) = "CO2 Lower Mass Fraction"
                strData(0, 11) = "CO Lower Mass Fraction"
                strData(0, 12) = "O2 Lower Mass Fraction"

                ' Columns 13 and 30 stay blank unless the chosen room is the FED room, where they
                ' name the FED values read into them.
                strData(0, 13) = ""
                strData(0, 14) = "Upper Wall Temp (C)"
                strData(0, 15) = "Ceiling Temp (C)"
                strData(0, 16) = "Rad on Floor (kW/m2)"
                strData(0, 17) = "Lower Layer Temp (C)"
                strData(0, 18) = "Lower Wall Temp (C)"
                strData(0, 19) = "Floor Temp (C)"

                strData(0, 20) = "Y Pyrolysis Front (m)"
                strData(0, 21) = "X Pyrolysis Front (m)"
                strData(0, 22) = "Z Pyrolysis Front (m)"
                strData(0, 23) = "Upward Velocity (m/s)"
                strData(0, 24) = "Lateral Velocity (m/s)"
                strData(0, 25) = "Pressure (Pa)"
                strData(0, 26) = "Visibility (m)"
                strData(0, 27) = "Vent Flow to Upper Layer (kg/s)"
                strData(0, 28) = "Vent Flow to Lower Layer (kg/s)"
                strData(0, 29) = "Rad on Target (kW/m2)"

                strData(0, 30) = ""
                strData(0, 31) = "OD upper (1/m)"
                strData(0, 32) = "OD lower (1/m)"
                strData(0, 33) = "k upper (1/m)"
                strData(0, 34) = "k lower (1/m)"
                strData(0, 35) = "Vent Flow to Outside (m3/s)"
                strData(0, 36) = "HCN Upper Mass Fraction"
                strData(0, 37) = "HCN Lower Mass Fraction"
                strData(0, 38) = "SPR (m2/kg)"

                strData(0, 39) = "Unexposed Upper Wall Temp (C)"
                strData(0, 40) = "Unexposed Lower Wall Temp (C)"
                strData(0, 41) = "Unexposed Ceiling Temp (C)"
                strData(0, 42) = "Unexposed Floor Temp (C)"
                strData(0, 43) = "Upper Layer Emissivity (-)"

                strData(0, 53) = "Normalised Heat Load (s1/2K)"

                ' Columns 44 to 50 are labelled only for the FED room, matching the extra values
                ' read for it below.
                If iRoomNo = iFEDRoom Then
                    strData(0, 13) = "FED gases - for specified egress path"
                    strData(0, 30) = "FED thermal - for specified egress path"
                    strData(0, 44) = "Ceiling Jet Temp(C)"
                    strData(0, 45) = "Max Ceil Jet Temp(C)"
                    strData(0, 46) = "GER" 'EQ2 to 3 energy
                    strData(0, 47) = "Smoke Detect OD-out (1/m)"
                    strData(0, 48) = "Smoke Detect OD-in (1/m)"
                    strData(0, 49) = "Spr1 Link Temp (C)"
                    strData(0, 50) = "Ceiling Jet Velocity (m/s)"

                End If
                strData(0, 51) = "Vent Fire - Outside (kW)"
                strData(0, 52) = "Unconstrained HRR (kW)"


                ' When a block has no timesteps, no room data is read and row_nb keeps its value
                ' from the previous iteration.
                If iNumber > 0 Then
                    'For each runtype, file the first row with the column headers and subsequent worksheets to record the calls to TypeData

                    For jRoomNumber As Integer = 1 To iNumRooms
                        ' The row counter restarts for each room. Only the chosen room's values
                        ' are stored, so no other room overwrites them.
                        iRowNumber = 2

                        For iTimeStep As Integer = 1 To iNumber + 1
                            ' The largest iRowNumber reached is iNumber + 2, which is below the
                            ' array's iNumber + 3 rows, so this guard only stops writes outside
                            ' the array.
                            If iRowNumber > strData.GetLength(0) Then
                                Exit For ' Stop if we need more rows than we have
                            End If
                            ' Each room-timestep record holds 45 doubles, or 52 for the FED room.
                            ' Both the store branch and the skip branch consume exactly that many,
                            ' which keeps the reader aligned.
                            If jRoomNumber = iRoomNo Then

                                ' Time uses the general format. Every other value uses sFormat, so
                                ' 0.01234 is written as "1.234E-02".
                                strData(iRowNumber - 1, 0) = VB6.Format(file_dump.ReadDouble, "general number")
                                strData(iRowNumber - 1, 1) = VB6.Format(file_dump.ReadDouble, sFormat)
                                ' Subtracting 273 turns the stored temperature into the Celsius
                                ' value named in the header. For example, 573 becomes "3.000E+02".
                                strData(iRowNumber - 1, 2) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                ' The fourth value in the record is the unconstrained HRR, which
                                ' goes to column 52 before the HRR in column 3 is read.
                                strData(iRowNumber - 1, 52) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 3) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 4) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 5) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 6) = VB6.Format(file_dump.ReadDouble, sFormat)

                                strData(iRowNumber - 1, 7) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 8) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 9) = VB6.Format(file_dump.ReadDouble, sFormat)

                                strData(iRowNumber - 1, 10) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 11) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 12) = VB6.Format(file_dump.ReadDouble, sFormat)

                                strData(iRowNumber - 1, 13) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 14) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 15) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 16) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 17) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 18) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 19) = VB6.Format(file_dump.ReadDouble - 273, sFormat)

                                strData(iRowNumber - 1, 20) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 21) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 22) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 23) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 24) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 25) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 26) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 27) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 28) = VB6.Format(file_dump.ReadDouble, sFormat)

                                strData(iRowNumber - 1, 29) = VB6.Format(file_dump.ReadDouble, sFormat)

                                strData(iRowNumber - 1, 30) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 31) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 32) = VB6.Format(file_dump.ReadDouble, sFormat)
                                ' The k values are 2.3 times the optical densities, parsed back
                                ' from their formatted text. An OD of "1.000E-01" gives
                                ' "2.300E-01". No dump value is read for these two columns.
                                strData(iRowNumber - 1, 33) = VB6.Format(2.3 * CDbl(strData(iRowNumber - 1, 31)), sFormat)
                                strData(iRowNumber - 1, 34) = VB6.Format(2.3 * CDbl(strData(iRowNumber - 1, 32)), sFormat)

                                strData(iRowNumber - 1, 35) = VB6.Format(file_dump.ReadDouble, sFormat)
                                'CO2 lower was replaced with HCN lower, which had earlier been removed.
                                strData(iRowNumber - 1, 36) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 37) = VB6.Format(file_dump.ReadDouble, sFormat)
                                strData(iRowNumber - 1, 38) = VB6.Format(file_dump.ReadDouble, sFormat)

                                strData(iRowNumber - 1, 39) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 40) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 41) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 42) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                strData(iRowNumber - 1, 43) = VB6.Format(file_dump.ReadDouble, sFormat)


                                strData(iRowNumber - 1, 53) = VB6.Format(file_dump.ReadDouble, sFormat)

                                'If iFEDRoom=ithis room then read and store extra details
                                If jRoomNumber = iFEDRoom Then
                                    strData(iRowNumber - 1, 44) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                    strData(iRowNumber - 1, 45) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                    strData(iRowNumber - 1, 50) = VB6.Format(file_dump.ReadDouble, sFormat)

                                    strData(iRowNumber - 1, 46) = VB6.Format(file_dump.ReadDouble, sFormat)
                                    strData(iRowNumber - 1, 47) = VB6.Format(file_dump.ReadDouble, sFormat)
                                    strData(iRowNumber - 1, 48) = VB6.Format(file_dump.ReadDouble, sFormat)
                                    strData(iRowNumber - 1, 49) = VB6.Format(file_dump.ReadDouble - 273, sFormat)
                                End If

                                ' The outside vent fire value always ends the record, after any
                                ' FED extras.
                                strData(iRowNumber - 1, 51) = VB6.Format(file_dump.ReadDouble, sFormat)
                            Else
                                'Read data but don't write it to a file
                                For iWriteLoop As Integer = 0 To 44 - 1
                                    Dim throwaway As Double = file_dump.ReadDouble
                                Next

                                If jRoomNumber = iFEDRoom Then
                                    Dim throwaway1 As Double = file_dump.ReadDouble
                                    Dim throwaway2 As Double = file_dump.ReadDouble
                                    Dim throwaway3 As Double = file_dump.ReadDouble
                                    Dim throwaway4 As Double = file_dump.ReadDouble
                                    Dim throwaway5 As Double = file_dump.ReadDouble
                                    Dim throwaway6 As Double = file_dump.ReadDouble
                                    Dim throwaway7 As Double = file_dump.ReadDouble
                                End If

                                ' This drops the final outside vent fire value, mirroring the last
                                ' read of the store branch.
                                Dim throwaway8 As Double = file_dump.ReadDouble
                            End If

                            ' The row advances for every timestep in both branches, so the chosen
                            ' room's rows line up with the timesteps.
                            iRowNumber = iRowNumber + 1

                        Next


                    Next
                    ' After the last room, iRowNumber is iNumber + 2, which is the header row plus
                    ' iNumber + 1 data rows. For iNumber = 10, that gives 12 rows.
                    row_nb = iRowNumber
                End If

                ' Only iterations inside the chosen range are written out. The others have already
                ' been read past.
                If iIterationNumber >= iFromIter And iIterationNumber <= iToIter Then


                    'Fill worksheet
                    oSheet.Range("A1").Resize(row_nb, 54).Value = strData

                    strData.Initialize()

                    ' A sheet for the next iteration is added only before the last exported
                    ' iteration. Excel inserts it before the active sheet and activates it, so the
                    ' next write goes there. For example, exporting iterations 2 to 4 makes sheets
                    ' "2", "3" and "4".
                    If iIterationNumber < iToIter Then
                        oWBs.Worksheets.add()

                        oSheet = oWBs.ActiveSheet
                        oSheet.Name = CStr(iIterationNumber + 1)

                    End If
                End If
            Next
            ' The dump is closed only after every iteration has been read.
            file_dump.Close()

            ' The workbook is saved to the path assigned to the dialog's FileName, and then the
            ' Excel instance is closed.
            oWBs.SaveAs(saveFileDialog1.FileName)
            oXL.Quit()
            If Err.Number = 1004 Then
                MsgBox(saveFileDialog1.FileName & " is already Open. Please close and then try again.")
                Err.Clear()
            Else
                MsgBox("Data saved in " + saveFileDialog1.FileName, MsgBoxStyle.Information)
            End If

            ToolStripStatusLabel1.Text = ""

            ' The cursor is reset and the COM references are released, so the Excel objects are
            ' not kept alive by this form.
            System.Windows.Forms.Cursor.Current = Cursors.Arrow

            oXL = Nothing
            oWBs = Nothing
            oSheet = Nothing

        Catch ex As Exception

            ' Inside a Catch block, Err holds the caught exception, so its description is the one
            ' shown here.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Exception in frmInputs.vb ExportFromDumpFileToolMenuItem_Click")
            ToolStripStatusLabel1.Text = ""
            System.Windows.Forms.Cursor.Current = Cursors.Arrow

            Exit Sub

        End Try

    End Sub


End Class
