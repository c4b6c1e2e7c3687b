Public Class frmGraph

    ''' <summary>
    ''' Draws graph data laid out as Graph_data_ventfire fills it: row 0 holds each series' name
    ''' in its first column, and each series is a pair of columns, x then y, in rows 1 on.
    ''' </summary>
    Friend Sub Show_Data(ByVal graphdata(,) As Object)
        Chart1.Series.Clear()
        For j As Integer = 0 To UBound(graphdata, 2) - 1 Step 2
            Dim series = Chart1.Series.Add(CStr(graphdata(0, j)))
            series.ChartType = DataVisualization.Charting.SeriesChartType.FastLine
            For i As Integer = 1 To UBound(graphdata, 1)
                series.Points.AddXY(graphdata(i, j), graphdata(i, j + 1))
            Next i
        Next j
    End Sub

End Class
