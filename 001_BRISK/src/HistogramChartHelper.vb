Imports System.Windows.Forms.DataVisualization.Charting

Namespace Branzfire.System.Windows.Forms.DataVisualization.Charting.Utilities

    ''' <summary>
    ''' Builds a histogram of the Y values of one chart series: the values are counted into equal
    ''' intervals and drawn as a column series beside the data, which is hidden.
    ''' </summary>
    Public Class HistogramChartHelper

        ''' <summary>Number of intervals, used when SegmentIntervalWidth is NaN.</summary>
        Public SegmentIntervalNumber As Integer = 20

        ''' <summary>Width of each interval; NaN lets SegmentIntervalNumber set the intervals.</summary>
        Public SegmentIntervalWidth As Double = Double.NaN

        ''' <summary>When True the columns give the percentage of the samples instead of the count.</summary>
        Public ShowPercentOnSecondaryYAxis As Boolean = True

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Counts the Y values of dataSeriesName into intervals and puts one column per interval in
        ''' the series histogramSeriesName, made new each time. The data series is disabled.
        ''' </summary>
        Public Sub CreateHistogram(ByVal chartControl As Chart, ByVal dataSeriesName As String, ByVal histogramSeriesName As String)
            Dim data As Series = chartControl.Series(dataSeriesName)
            Dim values As New List(Of Double)
            For Each p As DataPoint In data.Points
                If p.YValues.Length > 0 AndAlso Not Double.IsNaN(p.YValues(0)) Then values.Add(p.YValues(0))
            Next

            If chartControl.Series.IndexOf(histogramSeriesName) >= 0 Then
                chartControl.Series.Remove(chartControl.Series(histogramSeriesName))
            End If
            Dim hist As Series = chartControl.Series.Add(histogramSeriesName)
            hist.ChartType = SeriesChartType.Column
            hist.ChartArea = data.ChartArea
            hist("PointWidth") = "1"
            data.Enabled = False
            If values.Count = 0 Then Exit Sub

            Dim minValue As Double = values.Min()
            Dim maxValue As Double = values.Max()
            Dim start As Double, width As Double, number As Integer
            If Double.IsNaN(SegmentIntervalWidth) OrElse SegmentIntervalWidth <= 0 Then
                ' The range is split into SegmentIntervalNumber equal intervals; the last one
                ' includes the largest value.
                number = Math.Max(1, SegmentIntervalNumber)
                start = minValue
                width = (maxValue - minValue) / number
                If width <= 0 Then width = 1 : start = minValue - 0.5 : number = 1
            Else
                ' Fixed width: intervals start on a multiple of the width, e.g. width 1 over the
                ' counts 0 to 3 gives the four intervals [0,1), [1,2), [2,3) and [3,4).
                width = SegmentIntervalWidth
                start = Math.Floor(minValue / width) * width
                number = CInt(Math.Floor((maxValue - start) / width)) + 1
            End If

            Dim counts(number - 1) As Integer
            For Each v As Double In values
                Dim k As Integer = CInt(Math.Floor((v - start) / width))
                If k >= number Then k = number - 1
                If k < 0 Then k = 0
                counts(k) += 1
            Next

            For k As Integer = 0 To number - 1
                Dim y As Double = counts(k)
                If ShowPercentOnSecondaryYAxis Then y = 100.0 * counts(k) / values.Count
                hist.Points.AddXY(start + (k + 0.5) * width, y)
            Next

            Dim area As ChartArea = If(String.IsNullOrEmpty(data.ChartArea), chartControl.ChartAreas(0), chartControl.ChartAreas(data.ChartArea))
            area.AxisX.Minimum = start
            area.AxisX.Maximum = start + number * width
            area.AxisY.Minimum = 0
            area.AxisY.Maximum = Double.NaN
            ' The chart has one Y axis, so it carries the percentage when that is asked for.
            area.AxisY.Title = If(ShowPercentOnSecondaryYAxis, "Percent of samples (%)", "Frequency")
        End Sub

    End Class

End Namespace
