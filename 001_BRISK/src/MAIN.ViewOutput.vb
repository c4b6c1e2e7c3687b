' Writes the time-series results of a multi-room fire simulation to a plain-text report, appending
' them to the file that View_input has just been given. View_input runs first, and then the file
' is opened as file number 1. For each display interval a block is printed: the elapsed time, a
' heading with one column per room plus Outside, and then one row for each quantity whose box is
' ticked on frmprintvar. Column positions start at 40 and move right in steps of 10. All values
' come from module-level result arrays, read at the stored row out_ind. After the blocks come one
' exposure line when calcFRR is set, the event log text and the run time, and then the file is
' closed; any runtime error jumps to output_error, which only closes the file.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Partial Module MAIN
	
	''' <summary>
	''' Expects the result arrays, NumberRooms, Timestep, DisplayInterval and stepcount to describe
	''' a finished run. Rows are built with Print, which leaves the line open, and each row is ended
	''' with PrintLine only when its option is on. So an option that is off leaves no label, no
	''' values and no blank line in the report.
	''' </summary>
	Public Sub View_output(ByRef filename As String)
		
		' j counts sprinkler devices in the ceiling jet and link rows, and room walks the report
		' columns from 1 to NumberRooms.
		Dim j, room As Integer
		
		' te and FRR get values only from the FRating and ISO_energy calls near the end of each
		' time block; nothing else in this method assigns them.
		Dim te As Double
		
		Dim FRR As Double
		
		' coyield is worked out once per time block, only when the CO yield row is ticked, and is
		' then printed in the fire room's column.
		Dim coyield As Single
		
		
		' From here on, a runtime error, such as an index past the end of a result array, jumps to
		' output_error, which closes file 1 and returns without a message.
		On Error GoTo output_error
		
		' Resizes CeilingIgniteFlag so its upper bound equals NumberRooms, keeping the values
		' already in it, before View_input runs.
		ReDim Preserve CeilingIgniteFlag(NumberRooms)
		' View_input is given the same file name first. The results are then opened in Append
		' mode, so whatever View_input leaves in the file stays ahead of them.
		View_input(filename)
		
		' With no stored results the method returns before the file is opened, so there is nothing
		' to close.
		If IsNothing(tim) Then Exit Sub
		
		' Every write below goes to file number 1. If FileOpen fails, for example because that
		' number is already open, control goes to output_error.
		FileOpen(1, filename, OpenMode.Append)
		
	
		' With zero time steps the whole results table is skipped. The exposure line, event log
		' and run time after End If are still written.
		If NumberTimeSteps <> 0 Then
			PrintLine(1, "===================================================================="    ) 
			PrintLine(1, "Results from Fire Simulation"  ) 
			PrintLine(1, "===================================================================="  )
			PrintLine(1)
			
			' A display interval shorter than one time step would move out_ind by less than one
			' stored row per block. In that case the user is warned, the file that was just opened
			' is closed, and nothing else is written.
			If DisplayInterval < Timestep Then
				MsgBox("The specified display time interval must be equal or greater than " & Timestep & " seconds.")
				FileClose(1)
				Exit Sub
			End If
			
			' outpts is how many whole display intervals fit in the simulated time, with Int
			' dropping the remainder. Example: NumberTimeSteps 599, Timestep 1 s and
			' DisplayInterval 10 s give Int(600 * 1 / 10) = 60, so the loop below runs at most 61
			' times.
			Dim outpts As Integer = Int((NumberTimeSteps + 1) * Timestep / DisplayInterval)
			
			' out_ind is the row of the result arrays printed in the current block. It starts at
			' the first stored step and moves on by DisplayInterval / Timestep rows after each
			' block.
			Dim out_ind As Integer = 1
			
			Dim p, i_outer As Integer
			
			' The extra pass (outpts + 1) lets both the first stored row and the row at the last
			' whole interval print. In the example above, rows 1, 11, 21 ... 601 are tried, and
			' the stepcount test stops at the first row that was not stored.
			For i_outer = 1 To outpts + 1
				' out_ind indexes the time arrays, whose last valid row is stepcount, the last step
				' that ran. Leaving this check out would read past the stored results.
				If out_ind > stepcount Then
					Exit For
				End If
				
				
				
				' Splits tim(out_ind, 1), in seconds, into minutes and seconds. Example: 125.4 s
				' gives Int(125.4 / 60) = 2 for "2 min", 125.4 Mod 60 = 5.4 formatted "00" for "05
				' sec", and Int(125.4) for "(125 sec)".
				Print(1, VB6.Format(Int(tim(out_ind, 1) / 60), "0") & " min", TAB(10), VB6.Format(tim(out_ind, 1) Mod 60, "00") & " sec", TAB(10), "(" & VB6.Format(Int(tim(out_ind, 1)), "0") & " sec)")
				
				' Column 40 is where room 1's values start, and every later room sits 10
				' characters further right.
				p = 40 'starting position of printing
				
				
				
				'heading
				
				For room = 1 To NumberRooms
					
					' Heading columns land at 40, 50, 60, and so on, so room r sits at 40 + 10 *
					' (r - 1). Every data row below uses the same spacing so values line up under
					' their room.
					Print(1, TAB(p), "Room " & room)
					
					
					p += 10
					
				Next room
				
				' Outside takes the column after the last room, at 40 + 10 * NumberRooms; with
				' three rooms that is column 70. Of the rows below, only vent fire fills this
				' column.
				PrintLine(1, TAB(p), "Outside")
				PrintLine(1)
				
				'end of heading
				
				'data
				
				p = 40
				' p1 holds the first data column so that each row can reset p to it before walking
				' the rooms again.
				Dim p1 As Integer = 40
				
				
				'=============================================================================================================
				
				'Print layer height
				
				
				
				For room = 1 To 1
					
					' Every row below has the same shape. A one-pass loop for room 1 writes the
					' label at column 10 and room 1's value at column 40. A second loop moves p 10
					' further for each later room and writes that room's value. A final PrintLine
					' ends the line. Each piece tests the row's own box, so a row can be switched
					' on or off without disturbing the others.
					If frmprintvar.chkLH.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Layer (m)", TAB(p), VB6.Format(layerheight(room, out_ind), "0.000"))
					End If
					
				Next room
				
				
				' p still grows when the box is unticked, which is harmless because each following
				' row resets p to p1 first.
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkLH.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(layerheight(room, out_ind), "0.000"))
					End If
					
				Next room
				
				' Ending the line only when the box is ticked keeps an unticked row from adding an
				' empty line to the block.
				If frmprintvar.chkLH.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Upper temperatures
				
				
				p = p1
				For room = 1 To 1
					
					
					
					If frmprintvar.chkUT.CheckState = CheckState.Checked Then
						' Subtracting 273 turns the stored temperature into the degrees C named in
						' the label; a stored 573 prints as 300.0. The same offset is used for
						' every temperature row below.
						Print(1, TAB(10), "Upper Temp (C)", TAB(p), VB6.Format(uppertemp(room, out_ind) - 273, "0.0"))
					End If
					
					
				Next room
				
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkUT.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(uppertemp(room, out_ind) - 273, "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkUT.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'lower temp
				
				
				p = p1
				
				For room = 1 To 1
					
					
					If frmprintvar.chkLT.CheckState = CheckState.Checked Then
						' Room 1's lower temperature is printed without a TwoZones test; only the
						' later rooms are checked.
						Print(1, TAB(10), "Lower Temp (C)", TAB(p), VB6.Format(lowertemp(room, out_ind) - 273, "0.0"))
					End If
					
				Next room
				
				
				For room = 2 To NumberRooms
					
					' p moves for every room, but only rooms with TwoZones true get a value. A
					' room without it leaves its column blank.
					p += 10
					If TwoZones(room) = True Then
						If frmprintvar.chkLT.CheckState = CheckState.Checked Then
							
							Print(1, TAB(p), Format(lowertemp(room, out_ind) - 273, "0.0"))
						End If
					End If
				Next room
				
				If frmprintvar.chkLT.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				
				'=============================================================================================================
				
				'HRR input
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkHRR_input.CheckState = CheckState.Checked Then
						If room = fireroom Then
							' The unconstrained HRR is HeatRelease(fireroom, out_ind, 1). A room 1
							' that is not the fire room shows 0.0 in place of a stored value.
							Print(1, TAB(10), "Unconstrained HRR (kW)", TAB(p), Format(HeatRelease(fireroom, out_ind, 1), "0.0"))
						Else
							Print(1, TAB(10), "Unconstrained HRR (kW)", TAB(p), Format(0, "0.0"))
						End If
					End If
				Next room
				
				
				For room = 2 To NumberRooms
					p += 10
					
					' Only the fire room's column carries a heat release value, and every other
					' room is written as 0.0 so the columns stay filled.
					If room = fireroom Then
						If frmprintvar.chkHRR_input.CheckState = CheckState.Checked Then
							Print(1, TAB(p), Format(HeatRelease(fireroom, out_ind, 1), "0.0"))
						End If
					Else
						
						If frmprintvar.chkHRR_input.CheckState = CheckState.Checked Then
							Print(1, TAB(p), Format(0, "0.0"))
						End If
						
					End If
				Next room
				
				If frmprintvar.chkHRR_input.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'HRR
				
				
				
				p = p1
				For room = 1 To 1
					If frmprintvar.chkHRR.CheckState = CheckState.Checked Then
						If room = fireroom Then
							' This row reads index 2 in HeatRelease's last position, where the
							' unconstrained row above reads index 1.
							Print(1, TAB(10), "HRR (kW)", TAB(p), VB6.Format(HeatRelease(fireroom, out_ind, 2), "0.0"))
						Else
							Print(1, TAB(10), "HRR (kW)", TAB(p), VB6.Format(0, "0.0"))
						End If
					End If
				Next room
				
				
				
				
				
				For room = 2 To NumberRooms
					p += 10
					
					If room = fireroom Then
						If frmprintvar.chkHRR.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(HeatRelease(fireroom, out_ind, 2), "0.0"))
						End If
					Else
						
						If frmprintvar.chkHRR.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(0, "0.0"))
						End If
						
					End If
				Next room
				
				If frmprintvar.chkHRR.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Q star
				
				p = p1
				For room = 1 To 1
					' This row tests Checked rather than CheckState. Checked is also true when a
					' box is in the Indeterminate state, which the CheckState tests in the other
					' rows treat as not ticked.
					If frmprintvar.chkQstar.Checked Then
						If room = fireroom Then
							' Q* divides the fire room's HRR by 1110 times the mean of
							' MinStudHeight and RoomHeight raised to the power 2.5. Example: both
							' heights at 2.4 m give 2.4 ^ 2.5 ≈ 8.923 and a divisor of about 9904,
							' so 500 kW prints as 0.0505.
							Print(1, TAB(10), "Q* =", TAB(p), Format(HeatRelease(fireroom, out_ind, 2) / (1110 * (((MinStudHeight(room) / 2) + (RoomHeight(room) / 2)) ^ 2.5)), "0.0000"))
						Else
							
							' The format "-" has no digit placeholder, so a room that is not the
							' fire room shows a single dash.
							Print(1, TAB(10), "Q* =", TAB(p), Format(0, "-"))
						End If
					End If
				Next room
				
				
				' For rooms 2 onward the whole loop sits inside the box test, not inside each pass
				' as in the other rows; the written output is the same.
				If frmprintvar.chkQstar.Checked Then
					For room = 2 To NumberRooms
						p += 10
						
						If room = fireroom Then
							Print(1, TAB(p), Format(HeatRelease(fireroom, out_ind, 2) / (1110 * (((MinStudHeight(room) / 2) + (RoomHeight(room) / 2)) ^ 2.5)), "0.0000"))
						Else
							Print(1, TAB(p), VB6.Format(0, "-"))
						End If
					Next room
				End If
				
				If frmprintvar.chkQstar.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Mass loss
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkMassLoss.CheckState = CheckState.Checked Then
						If room = fireroom Then
							' Room 1 prints its own FuelMassLossRate entry in both branches, so
							' its value appears whether or not it is the fire room. Later rooms
							' print their stored rate only when they are the fire room and 0.000
							' otherwise. This array is indexed time row first, then room.
							Print(1, TAB(10), "Mass Loss (kg/s)", TAB(p), VB6.Format(FuelMassLossRate(out_ind, room), "0.000"))
						Else
							Print(1, TAB(10), "Mass Loss (kg/s)", TAB(p), VB6.Format(FuelMassLossRate(out_ind, room), "0.000"))
						End If
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					
					If room = fireroom Then
						If frmprintvar.chkMassLoss.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(FuelMassLossRate(out_ind, room), "0.000"))
						End If
					Else
						If frmprintvar.chkMassLoss.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(0, "0.000"))
						End If
						
					End If
				Next room
				
				If frmprintvar.chkMassLoss.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				' The fuel-remaining row is written only when the post-flashover option on
				' frmOptions1 is chosen, as well as its own box.
				If frmOptions1.optPostFlashover.Checked Then
					'=============================================================================================================
					'Mass fuel remaining
					
					p = p1
					For room = 1 To 1
						If frmprintvar.chkFuelMassRemaining.CheckState = CheckState.Checked Then
							If room = fireroom Then
								
								' Remaining fuel is InitialFuelMass less the running TotalFuel at
								' this row; 100 kg initially with 35 kg burnt prints 65.0. Rooms
								' other than the fire room show 0.0.
								Print(1, TAB(10), "Fuel Mass Remaining (kg)", TAB(p), VB6.Format(InitialFuelMass - TotalFuel(out_ind), "0.0"))
							Else
								Print(1, TAB(10), "Fuel Mass Remaining (kg)", TAB(p), VB6.Format(0, "0.0"))
							End If
						End If
					Next room
					
					For room = 2 To NumberRooms
						p += 10
						
						If room = fireroom Then
							If frmprintvar.chkFuelMassRemaining.CheckState = CheckState.Checked Then
								
								Print(1, TAB(p), VB6.Format(InitialFuelMass - TotalFuel(out_ind), "0.0"))
							End If
						Else
							If frmprintvar.chkFuelMassRemaining.CheckState = CheckState.Checked Then
								Print(1, TAB(p), VB6.Format(0, "0.0"))
							End If
						End If
					Next room
					
					If frmprintvar.chkFuelMassRemaining.CheckState = CheckState.Checked Then
						PrintLine(1)
					End If
				End If
				
				'=============================================================================================================
				'plume flow
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkPlume.CheckState = CheckState.Checked Then
						' massplumeflow is indexed time row first, then room, like
						' FuelMassLossRate, while most other arrays here take the room first.
						' Swapping the order would read the wrong cell or run past the array.
						Print(1, TAB(10), "Plume Flow (kg/s)", TAB(p), VB6.Format(massplumeflow(out_ind, room), "0.000"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					
					If frmprintvar.chkPlume.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(massplumeflow(out_ind, room), "0.000"))
					End If
				Next room
				
				If frmprintvar.chkPlume.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' Pressure
				
				p = p1
				For room = 1 To 1
					If frmprintvar.chkPressure.CheckState = CheckState.Checked Then
						' RoomPressure is read per room at this row and shown in Pa to two decimal
						' places.
						Print(1, TAB(10), "Pressure (Pa)", TAB(p), VB6.Format(RoomPressure(room, out_ind), "0.00"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					
					If frmprintvar.chkPressure.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(RoomPressure(room, out_ind), "0.00"))
					End If
				Next room
				
				If frmprintvar.chkPressure.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' lower CO
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLCO.CheckState = CheckState.Checked Then
						' The last index picks the layer, 2 for lower and 1 for upper, as the
						' labels show. Multiplying the volume fraction by 1,000,000 gives ppm, so
						' 0.0025 prints as 2500.
						Print(1, TAB(10), "CO Lower (ppm)", TAB(p), VB6.Format(COVolumeFraction(room, out_ind, 2) * 1000000.0#, "0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					' As with lower temperature, p moves for every room and rooms without TwoZones
					' are left blank.
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chkLCO.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(COVolumeFraction(room, out_ind, 2) * 1000000.0#, "0"))
						End If
					End If
					
				Next room
				
				
				If frmprintvar.chkLCO.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' upper CO
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUCO.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "CO Upper (ppm)", TAB(p), VB6.Format(COVolumeFraction(room, out_ind, 1) * 1000000.0#, "0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkUCO.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(COVolumeFraction(room, out_ind, 1) * 1000000.0#, "0"))
					End If
					
					
				Next room
				
				
				If frmprintvar.chkUCO.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				
				'lower HCN
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLhcn.CheckState = CheckState.Checked Then
						' HCN uses the same layer index and ppm scaling as CO but keeps one
						' decimal place, so 0.0000125 prints as 12.5.
						Print(1, TAB(10), "HCN Lower (ppm)", TAB(p), VB6.Format(HCNVolumeFraction(room, out_ind, 2) * 1000000.0#, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					' As with lower temperature, p moves for every room and rooms without TwoZones
					' are left blank.
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chkLhcn.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(HCNVolumeFraction(room, out_ind, 2) * 1000000.0#, "0.0"))
						End If
						
					End If
				Next room
				
				If frmprintvar.chkLhcn.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'UHCN
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUhcn.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "HCN Upper (ppm)", TAB(p), VB6.Format(HCNVolumeFraction(room, out_ind, 1) * 1000000.0#, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					
					If frmprintvar.chkUhcn.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(HCNVolumeFraction(room, out_ind, 1) * 1000000.0#, "0.0"))
					End If
					
					
				Next room
				
				If frmprintvar.chkUhcn.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'layer CO2
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLCO2.CheckState = CheckState.Checked Then
						' Percent rows multiply the volume fraction by 100, so a CO2 fraction of
						' 0.052 prints as 5.2.
						Print(1, TAB(10), "CO2 Lower (%)", TAB(p), VB6.Format(CO2VolumeFraction(room, out_ind, 2) * 100, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					' A room with TwoZones false gets no lower-layer CO2 value, and its column
					' stays blank while p still moves.
					If TwoZones(room) = True Then
						
						If frmprintvar.chkLCO2.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(CO2VolumeFraction(room, out_ind, 2) * 100, "0.0"))
						End If
						
					End If
				Next room
				
				If frmprintvar.chkLCO2.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'upper CO2
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUCO2.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "CO2 Upper (%)", TAB(p), VB6.Format(CO2VolumeFraction(room, out_ind, 1) * 100, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					
					If frmprintvar.chkUCO2.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(CO2VolumeFraction(room, out_ind, 1) * 100, "0.0"))
						
					End If
					
				Next room
				
				If frmprintvar.chkUCO2.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				
				'lower O2
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLO.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "O2 Lower (%)", TAB(p), VB6.Format(O2VolumeFraction(room, out_ind, 2) * 100, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chkLO.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(O2VolumeFraction(room, out_ind, 2) * 100, "0.0"))
						End If
					End If
				Next room
				
				If frmprintvar.chkLO.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'upper O2
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUO.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "O2 Upper (%)", TAB(p), VB6.Format(O2VolumeFraction(room, out_ind, 1) * 100, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					
					If frmprintvar.chkUO.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(O2VolumeFraction(room, out_ind, 1) * 100, "0.0"))
						
					End If
				Next room
				
				If frmprintvar.chkUO.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				
				' layer H2O
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLH2O.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "H2O Lower (%)", TAB(p), VB6.Format(H2OVolumeFraction(room, out_ind, 2) * 100, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chkLH2O.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(H2OVolumeFraction(room, out_ind, 2) * 100, "0.0"))
						End If
					End If
				Next room
				
				If frmprintvar.chkLH2O.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Upper H2O
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUH2O.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "H2O Upper (%)", TAB(p), VB6.Format(H2OVolumeFraction(room, out_ind, 1) * 100, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkUH2O.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(H2OVolumeFraction(room, out_ind, 1) * 100, "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkUH2O.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'target radiation
				
				p = p1
				
				For room = 1 To 1
					
					If frmprintvar.chkTar.CheckState = CheckState.Checked Then
						' Floor radiation reads Target(room, out_ind), and the next row reads
						' SurfaceRad; both are shown in kW/m2 to two decimals.
						Print(1, TAB(10), "Radiation on Floor (kW/m2)", TAB(p), VB6.Format(Target(room, out_ind), "0.00"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkTar.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(Target(room, out_ind), "0.00"))
					End If
				Next room
				
				If frmprintvar.chkTar.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				p = p1
				
				For room = 1 To 1
					
					If frmprintvar.chkTargetRad.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Radiation on Target (kW/m2)", TAB(p), VB6.Format(SurfaceRad(room, out_ind), "0.00"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkTargetRad.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(SurfaceRad(room, out_ind), "0.00"))
					End If
				Next room
				
				If frmprintvar.chkTargetRad.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' vent fire
				
				
				p = p1
				
				For room = 1 To 1 'print vent fire first
					
					If frmprintvar.chkVentFire.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Vent Fire (kW)", TAB(p), VB6.Format(ventfire(room, out_ind), "0.0"))
						
						
					End If
					
				Next room
				
				' This loop runs to NumberRooms + 1, so the extra ventfire entry fills the Outside
				' column set up in the heading. Every other row stops at NumberRooms and leaves
				' that column empty.
				For room = 2 To NumberRooms + 1
					
					p += 10
					
					If frmprintvar.chkVentFire.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(ventfire(room, out_ind), "0.0"))
					End If
					
					
				Next room
				
				If frmprintvar.chkVentFire.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' flow to lower layer
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkVentLL.CheckState = CheckState.Checked Then
						
						' The two layer-flow rows are in kg/s with three decimals; the
						' outside-flow row after them is labelled in m3/s.
						Print(1, TAB(10), "Vent Flow to Lower (kg/s)", TAB(p), VB6.Format(FlowToLower(room, out_ind), "0.000"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkVentLL.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(FlowToLower(room, out_ind), "0.000"))
					End If
					
					
				Next room
				
				If frmprintvar.chkVentLL.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' flow to upper layer
				
				p = p1
				
				For room = 1 To 1
					
					If frmprintvar.chkVentUL.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Vent Flow to Upper (kg/s)", TAB(p), VB6.Format(FlowToUpper(room, out_ind), "0.000"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkVentUL.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(FlowToUpper(room, out_ind), "0.000"))
					End If
					
				Next room
				
				If frmprintvar.chkVentUL.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' flow to outside
				
				p = p1
				
				For room = 1 To 1
					
					If frmprintvar.chkVentOut.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Vent Flow to Outside (m3/s)", TAB(p), VB6.Format(UFlowToOutside(room, out_ind), "0.000"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkVentOut.CheckState = CheckState.Checked Then
						
						Print(1, TAB(p), VB6.Format(UFlowToOutside(room, out_ind), "0.000"))
						
						
					End If
					
				Next room
				
				If frmprintvar.chkVentOut.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				
				p = p1 ' visibility
				
				
				For room = 1 To 1
					
					' Visibility under 20 m is shown to two decimals. At 20 m or more it is
					' rounded to whole metres and marked with "+", so 33.7 prints as "34+" and 20
					' as "20+". The label carries MonitorHeight as stored.
					If Visibility(room, out_ind) < 20 Then
						If frmprintvar.chkVisi.CheckState = CheckState.Checked Then
							
							Print(1, TAB(10), "Visibility (m) at " & MonitorHeight & "m", TAB(p), VB6.Format(Visibility(room, out_ind), "0.00"))
						End If
					Else
						If frmprintvar.chkVisi.CheckState = CheckState.Checked Then
							
							Print(1, TAB(10), "Visibility (m) at " & MonitorHeight & "m", TAB(p), VB6.Format(Visibility(room, out_ind), "0") & "+")
						End If
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					
					If Visibility(room, out_ind) < 20 Then
						If frmprintvar.chkVisi.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(Visibility(room, out_ind), "0.00"))
						End If
					Else
						If frmprintvar.chkVisi.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(Visibility(room, out_ind), "0") & "+")
						End If
					End If
				Next room
				
				If frmprintvar.chkVisi.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'SPR
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkSPR.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "SPR (m²/s)", TAB(p), VB6.Format(SPR(room, out_ind), "0.00"))
					End If
					
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					If frmprintvar.chkSPR.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(SPR(room, out_ind), "0.00"))
					End If
					
				Next room
				
				If frmprintvar.chkSPR.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'GER
				
				
				p = p1
				
				For room = 1 To 1
					' GER is one value per row, not per room, and is written only in the fire
					' room's column. Room 1 gets its label and value only when it is the fire
					' room, so with the fire elsewhere this row starts without a label.
					If frmprintvar.chkGER.CheckState = CheckState.Checked And fireroom = 1 Then
						Print(1, TAB(10), "GER", TAB(p), VB6.Format(GlobalER(out_ind), "0.0"))
					End If
					
				Next room
				
				
				
				
				
				For room = 2 To NumberRooms
					
					p += 10
					' GlobalER takes no room index, so the same value goes under whichever column
					' matches fireroom.
					If frmprintvar.chkGER.CheckState = CheckState.Checked And room = fireroom Then
						Print(1, TAB(p), VB6.Format(GlobalER(out_ind), "0.0"))
					ElseIf frmprintvar.chkGER.CheckState = CheckState.Checked Then
						' This branch moves the print position without writing any text.
						Print(1, TAB(p))
					End If
					
				Next room
				
				If frmprintvar.chkGER.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'CO yield
				If frmprintvar.chkCOYield.CheckState = CheckState.Checked Then
					
					' The last argument to Get_CO_yield is True from flashover_time onward. It is
					' also True earlier when VM2 is set and the time has reached alphaTfitted(4,
					' itcounter - 1); otherwise it is False. GlobalER at this row is passed in
					' each case.
					If tim(out_ind, 1) >= flashover_time Then
						coyield = Get_CO_yield(GlobalER(out_ind), comode, True)
					Else
						If tim(out_ind, 1) >= alphaTfitted(4, itcounter - 1) And VM2 = True Then
							coyield = Get_CO_yield(GlobalER(out_ind), comode, True)
						Else
							coyield = Get_CO_yield(GlobalER(out_ind), comode, False)
						End If
					End If
					
					
				End If
				
				
				p = p1
				
				For room = 1 To 1
					' As with GER, the yield appears only in the fire room's column, and room 1
					' writes the label only when it is the fire room.
					If frmprintvar.chkCOYield.CheckState = CheckState.Checked And fireroom = 1 Then
						Print(1, TAB(10), "CO Yield (g/g)", TAB(p), VB6.Format(coyield, "0.000"))
					End If
					
				Next room
				
				
				
				
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkCOYield.CheckState = CheckState.Checked And room = fireroom Then
						Print(1, TAB(p), VB6.Format(coyield, "0.000"))
					ElseIf frmprintvar.chkCOYield.CheckState = CheckState.Checked Then
						' As with GER, this branch moves the print position.
						Print(1, TAB(p))
					End If
					
				Next room
				
				If frmprintvar.chkCOYield.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' OD upper
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkODupper.CheckState = CheckState.Checked Then
						' Optical density rows show OD_upper and OD_lower per metre to three
						' decimals, and the next two rows reuse them.
						Print(1, TAB(10), "OD Upper (1/m)", TAB(p), VB6.Format(OD_upper(room, out_ind), "0.000"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkODupper.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(OD_upper(room, out_ind), "0.000"))
					End If
					
				Next room
				
				If frmprintvar.chkODupper.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'OD lower
				
				p = p1
				For room = 1 To 1
					If frmprintvar.chkODlower.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "OD Lower (1/m)", TAB(p), VB6.Format(OD_lower(room, out_ind), "0.000"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					' Single-zone rooms are left blank here too, while p still moves.
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chkODlower.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(OD_lower(room, out_ind), "0.000"))
						End If
					End If
				Next room
				
				If frmprintvar.chkODlower.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				
				'OD upper extinction coefficient
				
				
				p = p1
				For room = 1 To 1
					If frmprintvar.chkExtUpper.CheckState = CheckState.Checked Then
						' The extinction coefficient is the stored OD multiplied by 2.3, so an OD
						' of 0.100 /m prints as 0.230.
						Print(1, TAB(10), "Ext. Coef. Upper (1/m)", TAB(p), VB6.Format(OD_upper(room, out_ind) * 2.3, "0.000"))
						
					End If
				Next room
				
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkExtUpper.CheckState = CheckState.Checked Then
						
						Print(1, TAB(p), VB6.Format(OD_upper(room, out_ind) * 2.3, "0.000"))
						
					End If
					
				Next room
				
				If frmprintvar.chkExtUpper.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'OD lower extinction coefficient
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkExtLower.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Ext. Coef. Lower (1/m)", TAB(p), VB6.Format(OD_lower(room, out_ind) * 2.3, "0.000"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chkExtLower.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(OD_lower(room, out_ind) * 2.3, "0.000"))
						End If
					End If
				Next room
				
				If frmprintvar.chkExtLower.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				
				
				p = p1
				
				
				For room = 1 To 1
					If frmprintvar.chkCST.CheckState = CheckState.Checked Then
						' chkCST controls two rows: this exposed ceiling temperature row and the
						' unexposed ceiling row that follows it.
						Print(1, TAB(10), "Ceiling Temp (C)", TAB(p), VB6.Format(CeilingTemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkCST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(CeilingTemp(room, out_ind) - 273, "0.0"))
					End If
					
					
				Next room
				
				
				
				If frmprintvar.chkCST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkCST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Unexposed Ceiling Temp (C)", TAB(p), VB6.Format(UnexposedCeilingtemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkCST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(UnexposedCeilingtemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				If frmprintvar.chkCST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' Floor temperature
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkFST.CheckState = CheckState.Checked Then
						
						' chkFST likewise gives both the floor row and the unexposed floor row
						' after it.
						Print(1, TAB(10), "Floor Temp (C)", TAB(p), VB6.Format(FloorTemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkFST.CheckState = CheckState.Checked Then
						
						Print(1, TAB(p), VB6.Format(FloorTemp(room, out_ind) - 273, "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkFST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkFST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Unexposed Floor Temp (C)", TAB(p), VB6.Format(UnexposedFloortemp(room, out_ind) - 273, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkFST.CheckState = CheckState.Checked Then
						
						Print(1, TAB(p), VB6.Format(UnexposedFloortemp(room, out_ind) - 273, "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkFST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Upper wall temperatures
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUWST.CheckState = CheckState.Checked Then
						' chkUWST, and chkLWST further down, each give an exposed wall row
						' followed by an unexposed wall row.
						Print(1, TAB(10), "Upper Wall Temp (C)", TAB(p), VB6.Format(Upperwalltemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					
					If frmprintvar.chkUWST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(Upperwalltemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				If frmprintvar.chkUWST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkUWST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Unexposed U Wall Temp (C)", TAB(p), VB6.Format(UnexposedUpperwalltemp(room, out_ind) - 273, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					
					If frmprintvar.chkUWST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(UnexposedUpperwalltemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				If frmprintvar.chkUWST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Lower wall temperatures
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLWST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Lower Wall Temp (C)", TAB(p), VB6.Format(LowerWallTemp(room, out_ind) - 273, "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkLWST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(LowerWallTemp(room, out_ind) - 273, "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkLWST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkLWST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Unexposed L Wall Temp (C)", TAB(p), VB6.Format(UnexposedLowerwalltemp(room, out_ind) - 273, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkLWST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(UnexposedLowerwalltemp(room, out_ind) - 273, "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkLWST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' Total lost to bounding surfaces
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkTotalLosses.CheckState = CheckState.Checked Then
						' TotalLosses is shown per room in kW to one decimal place.
						Print(1, TAB(10), "Total heat loss to bound (kW)", TAB(p), VB6.Format(TotalLosses(room, out_ind), "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					p += 10
					If frmprintvar.chkTotalLosses.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(TotalLosses(room, out_ind), "0.0"))
					End If
					
				Next room
				
				If frmprintvar.chkTotalLosses.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'THIS IS OUTPUTTED ONLY IF THE ISO834 OPTION IS SELECTED
				
				p = p1
				
				
				For room = 1 To 1
					If calcFRR Then
						' The five NHL rows follow calcFRR rather than a box on frmprintvar. NHL's
						' first index picks the surface named in each label: 1 average, 3 ceiling,
						' 4 upper wall, 5 lower wall, 6 floor. Index 2 is read further down for a
						' furnace line.
						Print(1, TAB(10), "Normalised Heat Load, avg (s1/2 K)", TAB(p), VB6.Format(NHL(1, room, out_ind), "0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					If calcFRR Then
						Print(1, TAB(p), VB6.Format(NHL(1, room, out_ind), "0"))
					End If
				Next room
				
				If calcFRR Then
					PrintLine(1)
				End If
				
				p = p1
				
				
				For room = 1 To 1
					If calcFRR Then
						Print(1, TAB(10), "NHL, ceiling (s1/2 K)", TAB(p), VB6.Format(NHL(3, room, out_ind), "0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					If calcFRR Then
						Print(1, TAB(p), VB6.Format(NHL(3, room, out_ind), "0"))
					End If
				Next room
				
				If calcFRR Then
					PrintLine(1)
				End If
				
				p = p1
				
				
				For room = 1 To 1
					If calcFRR Then
						Print(1, TAB(10), "NHL, upper wall (s1/2 K)", TAB(p), VB6.Format(NHL(4, room, out_ind), "0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					If calcFRR Then
						Print(1, TAB(p), VB6.Format(NHL(4, room, out_ind), "0"))
					End If
				Next room
				
				If calcFRR Then
					PrintLine(1)
				End If
				
				p = p1
				
				
				For room = 1 To 1
					If calcFRR Then
						Print(1, TAB(10), "NHL, lower wall (s1/2 K)", TAB(p), VB6.Format(NHL(5, room, out_ind), "0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					If calcFRR Then
						Print(1, TAB(p), VB6.Format(NHL(5, room, out_ind), "0"))
					End If
				Next room
				
				If calcFRR Then
					PrintLine(1)
				End If
				
				p = p1
				
				
				For room = 1 To 1
					If calcFRR Then
						Print(1, TAB(10), "NHL, floor (s1/2 K)", TAB(p), VB6.Format(NHL(6, room, out_ind), "0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					p += 10
					If calcFRR Then
						Print(1, TAB(p), VB6.Format(NHL(6, room, out_ind), "0"))
					End If
				Next room
				
				If calcFRR Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'AST
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						' The four AST rows all read index 2 in the middle position of their
						' QxxxAST array for this room and row, and all share chkAST.
						Print(1, TAB(10), "Ceiling AST (C)", TAB(p), Format(QCeilingAST(room, 2, out_ind) - 273, "0.0"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), Format(QCeilingAST(room, 2, out_ind) - 273, "0.0"))
						
					End If
				Next room
				
				
				If frmprintvar.chkAST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Upper Wall AST (C)", TAB(p), Format(QUpperWallAST(room, 2, out_ind) - 273, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), Format(QUpperWallAST(room, 2, out_ind) - 273, "0.0"))
					End If
				Next room
				
				If frmprintvar.chkAST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Lower Wall AST (C)", TAB(p), Format(QLowerWallAST(room, 2, out_ind) - 273, "0.0"))
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), Format(QLowerWallAST(room, 2, out_ind) - 273, "0.0"))
					End If
				Next room
				
				If frmprintvar.chkAST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				p = p1
				
				For room = 1 To 1
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						
						Print(1, TAB(10), "Floor AST (C)", TAB(p), Format(QFloorAST(room, 2, out_ind) - 273, "0.0"))
						
						
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chkAST.CheckState = CheckState.Checked Then
						Print(1, TAB(p), Format(QFloorAST(room, 2, out_ind) - 273, "0.0"))
					End If
				Next room
				
				If frmprintvar.chkAST.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Unburned UHC
				
				
				p = p1
				For room = 1 To 1
					If frmprintvar.chk_U_tuhc.CheckState = CheckState.Checked Then
						' TUHC's last index follows the layer rule used above: 1 upper, 2 lower.
						Print(1, TAB(10), "Unburned Fuel Upper (g/g)", TAB(p), VB6.Format(TUHC(room, out_ind, 1), "0.000"))
					End If
				Next room
				
				For room = 2 To NumberRooms
					
					
					p += 10
					If frmprintvar.chk_U_tuhc.CheckState = CheckState.Checked Then
						Print(1, TAB(p), VB6.Format(TUHC(room, out_ind, 1), "0.000"))
					End If
				Next room
				
				
				If frmprintvar.chk_U_tuhc.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'lower UHC
				
				p = p1
				For room = 1 To 1
					If frmprintvar.chk_L_tuhc.CheckState = CheckState.Checked Then
						Print(1, TAB(10), "Unburned Fuel Lower (g/g)", TAB(p), VB6.Format(TUHC(room, out_ind, 2), "0.000"))
					End If
				Next room
				
				
				For room = 2 To NumberRooms
					
					' Lower unburned fuel also leaves single-zone rooms blank, while p still moves.
					p += 10
					If TwoZones(room) = True Then
						
						If frmprintvar.chk_L_tuhc.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(TUHC(room, out_ind, 2), "0.000"))
						End If
					End If
				Next room
				
				
				If frmprintvar.chk_L_tuhc.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Ceiling jet temperature
				
				p = p1
				
				
				If frmprintvar.ChkCJtemp.CheckState = CheckState.Checked Then
					For j = 1 To NumSprinklers 'check number of sprinklers
						' CJetTemp counts devices from 0, so device j reads slot j - 1. Its middle
						' index picks the quantity the labels name: 1 jet temperature, 0 velocity,
						' 2 maximum temperature. A value of 0 or less skips the device.
						If CJetTemp(out_ind, 1, j - 1) > 0 Then
							' Device rows are not laid out by room. The label runs past column 40:
							' "Max Ceiling Jet Temp at device 1 (C)" ends at column 45. TAB(p +
							' 10), which is column 50, therefore keeps the value on the same line.
							' The next device's TAB(10) starts a new line because the print
							' position is already past column 10.
							Print(1, TAB(10), "Ceiling jet temp at device " & j.ToString & " (C)", TAB(p + 10), Format(CJetTemp(out_ind, 1, j - 1) - 273, "0.0"))
						End If
					Next j
				End If
				
				' The line break is written even if no device had a positive value, which leaves
				' an empty line in the block.
				If frmprintvar.ChkCJtemp.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				' ceiling jet velocity
				p = p1
				
				
				If frmprintvar.chkCJVel.CheckState = CheckState.Checked Then
					For j = 1 To NumSprinklers 'check number of sprinklers
						If CJetTemp(out_ind, 0, j - 1) > 0 Then
							Print(1, TAB(10), "Ceiling Jet Vel at device " & j.ToString & " (m/s)", TAB(p + 10), Format(CJetTemp(out_ind, 0, j - 1), "0.000"))
						End If
					Next j
				End If
				
				If frmprintvar.chkCJVel.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'Max ceiling jet temperature
				
				p = p1
				
				If frmprintvar.chkCJmax.CheckState = CheckState.Checked Then
					For j = 1 To NumSprinklers 'check number of sprinklers
						If CJetTemp(out_ind, 2, j - 1) > 0 Then
							Print(1, TAB(10), "Max Ceiling Jet Temp at device " & j.ToString & " (C)", TAB(p + 10), Format(CJetTemp(out_ind, 2, j - 1) - 273, "0.0"))
						End If
					Next j
				End If
				
				If frmprintvar.chkCJmax.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				
				'=============================================================================================================
				'sprinker link temperature
				p = p1
				
				
				If frmprintvar.chkLink.CheckState = CheckState.Checked Then
					For j = 1 To NumSprinklers 'check number of sprinklers
						' SprinkTemp takes the device first and counts it from 1, unlike CJetTemp.
						If SprinkTemp(j, out_ind) > 0 Then
							Print(1, TAB(10), "Link Temp at device " & j.ToString & " (C)", TAB(p + 10), Format(SprinkTemp(j, out_ind) - 273, "0.0"))
						End If
					Next j
				End If
				
				If frmprintvar.chkLink.CheckState = CheckState.Checked Then
					PrintLine(1)
				End If
				'=============================================================================================================
				' THIS IS OUTPUTTED ONLY IF THE QUINTIERE CHOICE IS MADE _____________________
				If frmOptions1.optQuintiere.Checked Then 'print output only if Q-model is being run
					'x pyrolysis
					
					p = p1
					For room = 1 To 1
						If frmprintvar.chkXPyrol.CheckState = CheckState.Checked Then
							' The three pyrolysis rows need the Quintiere option on frmOptions1 as
							' well as their own box.
							Print(1, TAB(10), "X Pyrolysis (m)", TAB(p), VB6.Format(X_pyrolysis(room, out_ind), "0.000"))
							
						End If
					Next room
					
					For room = 2 To NumberRooms
						
						
						p += 10
						If frmprintvar.chkXPyrol.CheckState = CheckState.Checked Then
							
							Print(1, TAB(p), VB6.Format(X_pyrolysis(room, out_ind), "0.000"))
						End If
						
					Next room
					
					If frmprintvar.chkXPyrol.CheckState = CheckState.Checked Then
						PrintLine(1)
					End If
					
					'=============================================================================================================
					'y pyrolysis
					
					p = p1
					For room = 1 To 1
						If frmprintvar.chkYPyrol.CheckState = CheckState.Checked Then
							Print(1, TAB(10), "Y Pyrolysis (m)", TAB(p), VB6.Format(Y_pyrolysis(room, out_ind), "0.000"))
							
						End If
					Next room
					
					For room = 2 To NumberRooms
						
						
						p += 10
						If frmprintvar.chkYPyrol.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(Y_pyrolysis(room, out_ind), "0.000"))
							
						End If
					Next room
					
					If frmprintvar.chkYPyrol.CheckState = CheckState.Checked Then
						PrintLine(1)
					End If
					
					'=============================================================================================================
					
					'z pyrolysis
					p = p1
					For room = 1 To 1
						If frmprintvar.chkZPyrol.CheckState = CheckState.Checked Then
							Print(1, TAB(10), "Z Pyrolysis (m)", TAB(p), VB6.Format(Z_pyrolysis(room, out_ind), "0.000"))
							
						End If
					Next room
					
					For room = 2 To NumberRooms
						
						p += 10
						If frmprintvar.chkZPyrol.CheckState = CheckState.Checked Then
							Print(1, TAB(p), VB6.Format(Z_pyrolysis(room, out_ind), "0.000"))
						End If
						
					Next room
					
					If frmprintvar.chkZPyrol.CheckState = CheckState.Checked Then
						PrintLine(1)
					End If
				End If
				
				If frmprintvar.chkFED.CheckState = CheckState.Checked Then
					' The FED totals are single values taken at the fire room's entry in FEDSum
					' and FEDRadSum. Each is written as a whole line at column 10 rather than in
					' the room columns.
					PrintLine(1, TAB(10), "FED gases on egress path = " & VB6.Format(FEDSum(fireroom, out_ind), "0.000"))
				End If
				If frmprintvar.chkFED.CheckState = CheckState.Checked Then
					PrintLine(1, TAB(10), "FED thermal on egress path = " & VB6.Format(FEDRadSum(fireroom, out_ind), "0.000"))
				End If
				
				If calcFRR Then
					' FRating is called with this row's time and fireroom, and then ISO_energy
					' with te; FRR is then printed as the emissive-power result. The four lines
					' after it read NHL index 2 for the fire room and NHLte indices 1, 2 and 4 at
					' this row, rounded to whole minutes.
					FRating(tim(out_ind, 1), te, fireroom)
					ISO_energy(te, FRR)
					PrintLine(1, TAB(10), "Equivalent thermal exposure in fire resistance test furnace based on emissive power = " & VB6.Format(FRR, "0") & " minutes.")
					PrintLine(1, TAB(10), "Equivalent thermal exposure in fire resistance test furnace based on NHL (Harmathy Furnace)= " & VB6.Format(NHL(2, fireroom, out_ind), "0") & " minutes.")
					PrintLine(1, TAB(10), "Equivalent thermal exposure in fire resistance test furnace based on ceiling NHL = " & VB6.Format(NHLte(1, out_ind), "0") & " minutes.")
					PrintLine(1, TAB(10), "Equivalent thermal exposure in fire resistance test furnace based on wall NHL = " & VB6.Format(NHLte(2, out_ind), "0") & " minutes.")
					PrintLine(1, TAB(10), "Equivalent thermal exposure in fire resistance test furnace based on floor NHL = " & VB6.Format(NHLte(4, out_ind), "0") & " minutes.")
				End If
				
				
				
				'=============================================================================================================
				'next print interval
				
				PrintLine(1)
				
				' Moves the next block DisplayInterval / Timestep rows on. With Option Strict Off
				' the Double sum is rounded back to Integer, with halves going to the even number.
				' So a ratio of 2.5 gives rows 1, 4, 6, 8, 10 and so on.
				out_ind = out_ind + DisplayInterval / Timestep
			Next i_outer
			
			
		End If
		' TEeurocode has no time index, and this line is written even when NumberTimeSteps is 0,
		' because it sits outside that test.
		If calcFRR Then
			PrintLine(1, TAB(10), "Equivalent thermal exposure in fire resistance test furnace based on NZBC C/VM2 2.4.4 (Km=1.0) = " & VB6.Format(TEeurocode, "0") & " minutes.") 'done here as it is only calculated once
		End If
		PrintLine(1)
		
		' This is to export any messages from the event log out to the output file
		
		PrintLine(1, "====================================================================")
		PrintLine(1, "Event Log")
		PrintLine(1, "====================================================================")
	    ' The event log is copied as one string from the rich text box on frmInputs, so its own
	    ' line breaks carry into the file.
	    PrintLine(1, frmInputs.rtb_log.Text)
		PrintLine(1)
		
		
		
		PrintLine(1, "====================================================================")
		' runtime is written in seconds to one decimal place.
		PrintLine(1, "Computer Run-Time = " & VB6.Format(runtime, "0.0") & " seconds.")
		PrintLine(1, "====================================================================")
		
		
		'=============================================================================================================
		' close file
		
		FileClose(1)
		' Exit Sub keeps the normal path from falling into the error label and closing the file a
		' second time.
		Exit Sub
		

		
		
' Any runtime error after On Error lands here. The file is closed and the method returns with no
' message, and rows already written stay in the file.
output_error: FileClose(1)
		
	End Sub
	
End Module
