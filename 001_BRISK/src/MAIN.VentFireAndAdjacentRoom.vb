Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms.DataVisualization.Charting
Partial Module MAIN
    Sub Graph_data_ventfire(ByRef room As Short, ByRef Title As String, ByRef datatobeplotted(,) As Double, ByRef DataShift As Double, ByRef DataMultiplier As Double, ByRef GraphSty As Short, ByRef MaxYValue As Double)
        'this function is designed to graph two variables from the room that has fire
        'title is the title for the y-axis
        'GraphSty is not used
        'MaxYValue is the maximum number from datatobeplotted
        Dim j As Integer, i As Integer

        If GLOBAL_Renamed.NumberTimeSteps < 1 Then
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim graphdata(GLOBAL_Renamed.NumberTimeSteps, 2 * GLOBAL_Renamed.NumberRooms + 1) As Object

        ' The caller's room is overwritten and comes back as NumberRooms + 2.
        room = 1
        ' Each pass fills a column pair, time then value; the pass after the last room plots the
        ' outside, so datatobeplotted needs a row NumberRooms + 1.
        For j = 0 To (2 * GLOBAL_Renamed.NumberRooms) + (2 - 1) Step 2
            If room = GLOBAL_Renamed.NumberRooms + 1 Then
                'graph the outside condition
                graphdata(0, j) = "Outside"
            Else
                'graph the data for each room
                graphdata(0, j) = "Room " & room
            End If
            For i = 1 To GLOBAL_Renamed.NumberTimeSteps
                graphdata(i, j) = GLOBAL_Renamed.tim(i, 1)
                graphdata(i, j + 1) = datatobeplotted(room, i) * DataMultiplier + DataShift
            Next i
            If room = GLOBAL_Renamed.NumberRooms + 1 Then graphdata(0, j) = "Outside"
            room = room + 1
        Next j

        frmGraph.Show_Data(graphdata)
        frmGraph.Text = Title
        frmGraph.Show()
    End Sub






    Sub AdjacentRoom_Ignition(ByRef qrad As Double, ByRef ventfire As Double, ByRef vwidth As Single, ByRef layer1 As Double, ByRef ceilingheight2 As Double, ByRef flameheight As Double, ByRef projection As Double)
        'this function is called from fires0 if "Energy_Source = 0"
        'variable names are mostly the same as in the paper (Annex B) meaning 
        'the temperature increase is 200 C degree or 200 K degree
        'to calculate lamda and temperature distribution,


        'qrad is the total radiative heat flux from fire column for unit area
        'ventfire, vwidth, layer1, ceilingheight2 are positive number
        'vwidth is the width of vent
        'layer1 is the irtemp_layer1_current height
        'ceilingheight2 is the ceiling height
        Dim radiantfactor As Double, SB As Double, Qop As Double, WW As Double

        SB = ventfire / (1110 * vwidth ^ 2.5)
        ' After the first step, the heat carried into the upper layer in the previous step is
        ' taken out of the vent fire before scaling.
        If GLOBAL_Renamed.stepcount > 1 Then SB = (ventfire - GLOBAL_Renamed.SpecificHeat_air * GLOBAL_Renamed.uppertemp(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount - 1) * GLOBAL_Renamed.FlowToUpper(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount - 1)) / (1110 * vwidth ^ 2.5)

        ' Example: ventfire 1110 with vwidth 1 and step 1 gives SB 1, so flameheight is 2.8.
        flameheight = 2.8 * vwidth * (SB / vwidth) ^ (2 / 3)


        ' With no positive flame height, qrad is left as the caller passed it.
        If Not (flameheight > 0) Then Exit Sub
        radiantfactor = GLOBAL_Renamed.ObjectRLF(1) 'assume that wall emissivity is already 1
        ' Qop is the surface area of a box with faces vwidth by flameheight, projection by
        ' flameheight and projection by vwidth, counting each face twice.
        Qop = 2 * (vwidth * flameheight + projection * flameheight + projection * vwidth)
        qrad = radiantfactor * ventfire / Qop

        ' This reads index stepcount - 1 even on step 1, so those arrays must hold an entry at
        ' step 0.
        WW = ventfire - GLOBAL_Renamed.SpecificHeat_air * GLOBAL_Renamed.uppertemp(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount - 1) * GLOBAL_Renamed.FlowToUpper(GLOBAL_Renamed.fireroom, GLOBAL_Renamed.stepcount - 1)
        ' Example: ObjectRLF(1) 0.3, WW 1000 and Qop 10 give qrad 30.
        qrad = radiantfactor * WW / Qop



    End Sub

    Function CeilingJet_MaxTemp_Adj(ByVal Q As Double, ByVal room As Integer, ByVal layer1 As Double) As Double
        Dim xc As Single
      
        xc = CType((RoomHeight(room) - layer1), Single)


        If xc > 0 Then
            'the distance between the tip of flame and ceiling jet is vary small
            'if xc is positive, then, the irtemp_layer1_current is higher than the tip of flame
            CeilingJet_MaxTemp_Adj = (16.9) * (2 * Q) ^ (2 / 3) * xc ^ (-5 / 3) + uppertemp(room, stepcount)
        Else
            CeilingJet_MaxTemp_Adj = uppertemp(room, stepcount)
        End If


    End Function

    Function Graph_Data_2D_reverse(ByVal thisroom As Short, ByVal Title As String, ByVal datatobeplotted(,) As Double, ByVal DataShift As Double, ByVal DataMultiplier As Double, ByVal timeunit As Integer) As Double
        'this function is designed to graph a single variable history for each room
        'Title is the title for the y-axis
        Dim tempx(NumberTimeSteps) As Double
        'tempx is used for Y-axis data in graph, it ranges between 0 to NumberTimeSteps
        Dim j As Integer, ii As Integer
        If NumberTimeSteps >= 1 Then
            Try
                With frmPlot.Chart1.Series
                    ' Clearing first lets the same "Room n" series names be added again on a later
                    ' call.
                    .Clear()
                End With

                For j = 1 To NumberRooms
                    With frmPlot.Chart1.Series
                        .Add("Room " & j)
                    End With
                    With frmPlot.Chart1.Series("Room " & j)
                        .ChartType = SeriesChartType.FastLine
                    End With

                    ' roomcolor is zero-based; an empty colour keeps the chart's default.
                    If roomcolor(j - 1).IsEmpty = False Then
                        With frmPlot.Chart1.Series("Room " & j)
                            .Color = roomcolor(j - 1)
                        End With
                    End If

                    For ii = 1 To NumberTimeSteps
                        ' Here datatobeplotted is indexed (time step, room), the reverse of
                        ' Graph_data_ventfire.
                        tempx(ii) = datatobeplotted(ii, j) * DataMultiplier + DataShift
                        With frmPlot.Chart1.Series("Room " & j)
                            ' Only a timeunit of 60 is labelled minutes; any other value divides
                            ' the time but is labelled seconds.
                            .Points.AddXY(tim(ii, 1) / timeunit, tempx(ii))
                        End With
                    Next
                Next j


                With frmPlot.Chart1
                    .BackColor = Color.AliceBlue
                End With

                Reset_Plot_Axes()
                With frmPlot.Chart1.ChartAreas("ChartArea1")
                    .BorderWidth = 1
                    .BorderDashStyle = ChartDashStyle.Solid
                    .AxisY.Title = Title
    
                    If timeunit = 60 Then
                        .AxisX.Title = "Time (min)"
                    Else
                        .AxisX.Title = "Time (sec)"
                    End If

                    .AxisX.IsMarginVisible = False
                End With

                With frmPlot.Chart1.Legends("Legend1")
                    .BorderWidth = 1
                    .BackColor = Color.White
                    .BorderDashStyle = ChartDashStyle.Solid
                    .Docking = Docking.Right
                End With
                frmPlot.BringToFront()
                frmPlot.Show()
            Catch ex As Exception
                MsgBox(Err.Description, , "Exception in Graph_Data_2D_reverse")
            End Try
        Else
            MsgBox("There is no data to plot, please run the simulation first.", MsgBoxStyle.Exclamation)
        End If

    End Function

End Module
