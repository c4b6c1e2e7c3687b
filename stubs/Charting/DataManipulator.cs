// Stand-in for an outside library (the DataManipulator of System.Windows.Forms.DataVisualization.Charting),
// written from the program's one call: FinancialFormula(Forecasting, "linear,,true,true", "1:Y,Range",
// "2:Y,Range"), which adds a fitted line. Not the maker's code.
using System;
using System.Globalization;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
  /// <summary>The formulas that <see cref="DataManipulator.FinancialFormula"/> computes.</summary>
  public enum FinancialFormula
  {
    Forecasting
  }

  /// <summary>Computes new series from the chart's series.</summary>
  public class DataManipulator
  {
    private readonly Chart chart_;

    internal DataManipulator(Chart chart)
    {
      chart_ = chart;
    }

    /// <summary>
    /// Forecasting with a linear regression: fits y = a + b·x by least squares to the Y values of the
    /// first input series and writes the fitted values at the input's X values (plus, where the second
    /// parameter gives a forecasting period, that many further points at the mean X spacing) into the
    /// first output series, which is created when the chart has none of that name. Parameters are
    /// "regression type, period, ..."; only the linear type (or an empty one) is supported. Series are
    /// given as "name" or "name:Y"; only the first input and the first output are used.
    /// </summary>
    public void FinancialFormula(FinancialFormula formulaName, string parameters, string inputSeries, string outputSeries)
    {
      string[] args = (parameters ?? "").Split(',').Select(p => p.Trim()).ToArray();
      string regression = args[0];
      if (regression.Length > 0 && !regression.Equals("linear", StringComparison.OrdinalIgnoreCase))
        throw new NotSupportedException("Only linear forecasting is supported: '" + regression + "'.");
      int period = 0;
      if (args.Length > 1 && args[1].Length > 0)
        period = int.Parse(args[1], CultureInfo.InvariantCulture);

      Series input = chart_.Series[SeriesName(inputSeries)];
      string outputName = SeriesName(outputSeries);
      Series output = chart_.Series.FindByName(outputName) ?? chart_.Series.Add(outputName);
      if (output.ChartArea.Length == 0)
        output.ChartArea = input.ChartArea;

      bool indexed = input.Points.Count > 0 && input.Points.All(p => p.XValue == 0.0);
      double[] xs = input.Points.Select((p, i) => indexed ? i + 1.0 : p.XValue).ToArray();
      double[] ys = input.Points.Select(p => p.YValues[0]).ToArray();
      int[] used = Enumerable.Range(0, xs.Length)
        .Where(i => !double.IsNaN(xs[i]) && !double.IsNaN(ys[i])).OrderBy(i => xs[i]).ToArray();
      if (used.Length < 2)
        throw new InvalidOperationException("Forecasting needs at least two points in series '" + input.Name + "'.");

      double mx = used.Average(i => xs[i]), my = used.Average(i => ys[i]);
      double sxx = used.Sum(i => (xs[i] - mx) * (xs[i] - mx));
      double sxy = used.Sum(i => (xs[i] - mx) * (ys[i] - my));
      double slope = sxx > 0 ? sxy / sxx : 0.0;
      double intercept = my - slope * mx;

      output.Points.Clear();
      foreach (int i in used)
        output.Points.AddXY(xs[i], intercept + slope * xs[i]);
      double last = xs[used[used.Length - 1]];
      double step = (last - xs[used[0]]) / (used.Length - 1);
      for (int k = 1; k <= period; k++)
        output.Points.AddXY(last + k * step, intercept + slope * (last + k * step));
    }

    /// <summary>The series name of the first entry of "name:Y, other".</summary>
    private static string SeriesName(string list)
    {
      string first = (list ?? "").Split(',')[0].Trim();
      int colon = first.IndexOf(':');
      return colon >= 0 ? first.Substring(0, colon).Trim() : first;
    }
  }
}
