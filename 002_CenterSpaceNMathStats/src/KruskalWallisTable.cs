using System;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Summary table for the Kruskal-Wallis test.
  /// </summary>
  /// <remarks>
  /// Summary table of the Kruskal-Wallis test details the test statistic,
  /// degrees of freedom, and relevant p-value.
  ///
  /// <para>To obtain a KruskalWallisTable, create a KruskalWallisTest and then
  /// call <c>KruskalWallisTest.Table</c>.</para>
  ///
  /// <para>The table has the following form:</para>
  /// <div>
  /// <table>
  ///   <tr>
  ///     <th></th>
  ///     <th>df</th>
  ///     <th>Sum of Sq.</th>
  ///     <th>Mean Sq.</th>
  ///     <th>Statistic</th>
  ///     <th>p value</th>
  ///   </tr>
  ///   <tr>
  ///     <td>Between Groups</td>
  ///     <td>b</td>
  ///     <td>s</td>
  ///     <td>m</td>
  ///     <td>t</td>
  ///     <td>p</td>
  ///   </tr>
  ///   <tr>
  ///     <td>Within Groups</td>
  ///     <td>b</td>
  ///     <td>s</td>
  ///     <td>m</td>
  ///     <td></td>
  ///     <td></td>
  ///   </tr>
  ///   <tr>
  ///     <td>Total</td>
  ///     <td>b</td>
  ///     <td>s</td>
  ///     <td>m</td>
  ///     <td></td>
  ///     <td></td>
  ///   </tr>
  /// </table>
  /// <para>The row headers and column headers are datalabels in the
  /// KruskalWallisTable.</para>
  /// </div>
  /// </remarks>
  [Serializable]
  public class KruskalWallisTable : DataFrame, ICloneable
  {
    // row keys
    /// <summary>
    /// Key of the Between-Groups row in the summary table.
    /// </summary>
    public static readonly string BetweenGroupsRowKey =
      "BetweenGroups";

    /// <summary>
    /// Key of the Within-Groups row in the summary table.
    /// </summary>
    public static readonly string WithinGroupsRowKey =
      "WithinGroups";

    /// <summary>
    /// Key of the Total row in the summary table.
    /// </summary>
    public static readonly string TotalRowKey =
      "Total";


    // col keys
    /// <summary>
    /// Name of the Degrees of Freedom column in the summary table.
    /// </summary>
    public static readonly string DegressOfFreedomColName =
      "df";

    /// <summary>
    /// Name of the Sum of Squares column in the summary table.
    /// </summary>
    public static readonly string SumOfSquaresColName =
      "Sum of Sq.";

    /// <summary>
    /// Name of the Mean Square column in the summary table.
    /// </summary>
    public static readonly string MeanSquareColName =
      "Mean Square";

    /// <summary>
    /// Name of the Statistic column in the summary table.
    /// </summary>
    public static readonly string StatisticColName =
      "Statistic";

    /// <summary>
    /// Name of the p-value column in the summary table.
    /// </summary>
    public static readonly string PvalueColName =
      "p value";

    /// <summary>
    /// Every row starts with the missing-value markers from StatsSettings, so a table read before
    /// any data is set shows missing cells, not zeros.
    /// </summary>
    internal KruskalWallisTable()
    {
      // This is the header shown over the row keys when the table is turned into text.
      RowKeyHeader = "Source";

      // The order of the columns here must match the order of the values passed to each AddRow
      // call below: df, then sum of squares, mean square, statistic and p value.
      AddColumn(new DFIntColumn(DegressOfFreedomColName));
      AddColumn(new DFNumericColumn(SumOfSquaresColName));
      AddColumn(new DFNumericColumn(MeanSquareColName));
      AddColumn(new DFNumericColumn(StatisticColName));
      AddColumn(new DFNumericColumn(PvalueColName));

      // add rows
      AddRow(BetweenGroupsRowKey,
        StatsSettings.IntegerMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue);

      // Within Groups and Total carry a df, sum of squares and mean square only; their statistic
      // and p value cells stay missing because only the Between Groups row gets those.
      AddRow(WithinGroupsRowKey,
        StatsSettings.IntegerMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue);

      // Total is filled from the other two rows, so it must exist in the table before the test
      // reads it back through the Total properties.
      AddRow(TotalRowKey,
        StatsSettings.IntegerMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue);

    }

    /// <summary>
    /// Sum of the squared deviations between group means. 
    /// </summary>
    public double SumOfSquaresBetween
    {
      get { return GetSumOfSquares(BetweenGroupsRowKey); }
    }

    /// <summary>
    /// Sum of the squared deviations within each group.
    /// </summary>
    public double SumOfSquaresWithin
    {
      get { return GetSumOfSquares(WithinGroupsRowKey); }
    }

    /// <summary>
    /// Total sum of squares.
    /// </summary>
    public double SumOfSquaresTotal
    {
      get { return GetSumOfSquares(TotalRowKey); }
    }

    /// <summary>
    /// Degrees of freedom between groups. 
    /// </summary>
    public int DegreesOfFreedomBetween
    {
      get { return GetDegreesOfFreedom(BetweenGroupsRowKey); }
    }

    /// <summary>
    /// Degrees of freedom within groups. 
    /// </summary>
    public int DegreesOfFreedomWithin
    {
      get { return GetDegreesOfFreedom(WithinGroupsRowKey); }
    }

    /// <summary>
    /// Total degrees of freedom. 
    /// </summary>
    public int DegreesOfFreedomTotal
    {
      get { return GetDegreesOfFreedom(TotalRowKey); }
    }

    /// <summary>
    /// Mean square between groups. 
    /// </summary>
    public double MeanSquareBetween
    {
      get { return GetMeanSquares(BetweenGroupsRowKey); }
    }

    /// <summary>
    /// Mean square within groups. 
    /// </summary>
    public double MeanSquareWithin
    {
      get { return GetMeanSquares(WithinGroupsRowKey); }
    }

    /// <summary>
    /// Mean square total. 
    /// </summary>
    public double MeanSquareTotal
    {
      get { return GetMeanSquares(TotalRowKey); }
    }

    /// <summary>
    /// Kruskal-Wallis test statistic. 
    /// </summary>
    public double Statistic
    {
      // The statistic is stored on the Between Groups row only; the other rows never hold it.
      get { return (double)this[IndexOfKey(BetweenGroupsRowKey), IndexOfColumn(StatisticColName)]; }
    }

    /// <summary>
    /// P-value of the Kruskal-Wallis test statistic. 
    /// </summary>
    /// <remarks>
    /// The p-value is determined by comparing the Statistic to a chi-square
    /// distribution with <c>DegreesOfFreedomBetween</c> degrees of freedom.
    /// <para>If <c>KruskalWallisTest.IsTieCorrected</c> is <c>true</c>, then
    /// the statistic is tie corrected and compared to a chi-square
    /// distribution.  If <c>KruskalWallisTest.IsTieCorrected</c> is
    /// <c>false</c>, then the test statistic uncorrected for ties is used
    /// with the corrected p-value.</para>
    /// </remarks>
    public double PValue
    {
      // This reads the p value stored by the test; it is not worked out again here.
      get
      {
        // Note - to reproduce the p-values in the examples of Siegel <b>&</b>
        // Castellan (1988), you should use quantiles of the chi-square
        // distribution. This is accomplished by passing 'false' for
        // 'correct_for_ties' in the constructor. The examples then produce
        // results that agree to 5 decimals. 
        return (double)this[IndexOfKey(BetweenGroupsRowKey), IndexOfColumn(PvalueColName)];
      }
    }

    /// <summary>
    /// Clones the <c>KruskalWallisTable</c>.
    /// </summary>
    /// <returns>A duplicate <c>KruskalWallisTable</c>.</returns>
    public object Clone()
    {
      // The new table already has the same three rows and five columns, so copying cell by cell by
      // position fills the same fields.
      KruskalWallisTable clone = new KruskalWallisTable();

      for (int row = 0; row < clone.Rows; row++)
      {
        for (int col = 0; col < clone.Cols; col++)
        {
          // Cells are copied one at a time through the indexer, so this depends on both tables
          // having the same shape, which the internal constructor makes sure of.
          clone[row, col] = this[row, col];
        }
      }
      return clone;
    }

    private double GetSumOfSquares(string rowKey)
    {
      // The cast expects a double in the cell, which is what the numeric columns hold.
      return (double)this[IndexOfKey(rowKey), IndexOfColumn(SumOfSquaresColName)];
    }

    private int GetDegreesOfFreedom(string rowKey)
    {
      // The df column is an integer column, so the cast to int matches how the column was made.
      return (int)this[IndexOfKey(rowKey), IndexOfColumn(DegressOfFreedomColName)];
    }

    private double GetMeanSquares(string rowKey)
    {
      return (double)this[IndexOfKey(rowKey), IndexOfColumn(MeanSquareColName)];
    }
  }
}
