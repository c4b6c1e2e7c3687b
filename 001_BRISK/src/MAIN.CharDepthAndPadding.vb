Partial Module MAIN

    ''' <summary>
    ''' Returns the depth where the node temperatures reach chartemp, and sets cFLED to the added
    ''' fuel load. After an exception a message box shows and cFLED keeps its incoming value.
    ''' </summary>
    Public Function Chardepth_ceil(ByVal idr As Integer, ByRef cFLED As Double)
        Try
            ' Converted to kelvin before matching against the node temperatures.
            Dim cCharTempK As Double = chartemp + 273.0
            Dim stepcount As Integer = GLOBAL_Renamed.stepcount
            Dim cDens As Double = CeilingDensity(idr)
            Dim cDeltaHc As Double = CeilingEffectiveHeatofCombustion(idr)
            Dim CLTaperc As Double = CLTceilingpercent / 100.0
            Dim cNodePos As Single = 0.0
            Dim cCumulativeThickness As Double = 0.0
            Dim node As Integer = UBound(CeilingNode, 2)

            Dim CeilingTemps(node) As Double
            Dim CeilingNodePositions(node) As Double
            Dim CeilingNodeTimes(node) As Double

            Dim idx As Integer
            For idx = 1 To node
                CeilingTemps(node - idx + 1) = CeilingNode(idr, idx, stepcount) 'Need to reverse order in array to pass to Interpolate
                If HaveCeilingSubstrate(idr) Then
                    cNodePos = (idx - 1) * CeilingThickness(idr) / (Ceilingnodes - 1)
                    If cNodePos > CeilingThickness(idr) Then
                        ' Nodes past Ceilingnodes lie in the substrate. With 5 nodes, lining
                        ' thickness 16 and substrate thickness 12, node 7 sits at 16 + 2 * 12 / 4
                        ' = 22.
                        cNodePos = CeilingThickness(idr) + (idx - Ceilingnodes) * CeilingSubThickness(idr) / (Ceilingnodes - 1)
                    End If
                Else
                    cNodePos = (idx - 1) * CeilingThickness(idr) / (node - 1)
                End If
                CeilingNodePositions(node - idx + 1) = cNodePos
                CeilingNodeTimes(node - idx + 1) = stepcount * Timestep
            Next idx

            'Calculate ceiling layer depth interpolating between node temperature values
            Dim cCharDepth As Double
            Interpolate_D(CeilingTemps, CeilingNodePositions, node, cCharTempK, cCharDepth)
            Chardepth_ceil = cCharDepth

            Dim CeilingLayerArea As Double = RoomLength(idr) * RoomWidth(idr) * CLTaperc
            ' With length 5, width 4, 50% and depth 12, the volume is 10 * 12 / 1000 = 0.12.
            Dim CeilingLayerVolume As Double = CeilingLayerArea * Chardepth_ceil / 1000
            Dim CeilingLayerMass As Double = CeilingLayerVolume * cDens
            ' At density 500 and heat of combustion 12 that gives 60 * 12 = 720, or 36 over a
            ' floor area of 20.
            cFLED = CeilingLayerMass * cDeltaHc / RoomFloorArea(idr)

        Catch ex As Exception
            MsgBox(Err.Description, , "Exception in chardepth_ceil()")
        End Try
    End Function

#Region "Padding Functions"

    Function RightJustified(ByVal ColumnValue As Object, ByVal ColumnWidth As Object)
        'Pads a value with spaces so that it is ColumnWidth characters long.  The value is justified to the right of the column.
        If ColumnWidth - Len(ColumnValue) >= 0 Then
            ' A value longer than the column is returned whole, not cut.
            RightJustified = Space(ColumnWidth - Len(ColumnValue)) & ColumnValue
        Else
            RightJustified = Space(0) & ColumnValue
        End If
    End Function

    Function LeftJustified(ByVal ColumnValue As Object, ByVal ColumnWidth As Object)
        'Pads a value with spaces so that it is ColumnWidth characters long.  The value is justified to the left of the column.
        If ColumnWidth - Len(ColumnValue) >= 0 Then
            LeftJustified = ColumnValue & Space(ColumnWidth - Len(ColumnValue))
        Else
            LeftJustified = ColumnValue & Space(0)
        End If
    End Function

#End Region

End Module
