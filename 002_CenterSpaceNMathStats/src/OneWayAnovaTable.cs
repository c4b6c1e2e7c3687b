using System;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Summary table of a one-way analysis of variance.
  /// </summary>
  /// <remarks>
  /// The table has the layout of the <see cref="KruskalWallisTable"/>: rows Between Groups,
  /// Within Groups and Total; columns df, sum of squares, mean square, statistic and p value.
  /// The statistic column holds the F statistic, which only the Between Groups row has.
  /// To obtain a table, create a <see cref="OneWayAnova"/> and read its <c>AnovaTable</c>.
  /// </remarks>
  [Serializable]
  public class OneWayAnovaTable : KruskalWallisTable, ICloneable
  {
    /// <summary>
    /// Name of the F statistic column in the summary table.
    /// </summary>
    public static readonly string FstatisticColName = StatisticColName;

    /// <summary>
    /// Creates a table with all cells missing; <see cref="OneWayAnova"/> fills it.
    /// </summary>
    internal OneWayAnovaTable()
    {
    }

    /// <summary>
    /// The F statistic: mean square between groups over mean square within groups.
    /// </summary>
    public double FStatistic
    {
      get { return Statistic; }
    }

    /// <summary>
    /// Clones the <c>OneWayAnovaTable</c>.
    /// </summary>
    /// <returns>A duplicate <c>OneWayAnovaTable</c>.</returns>
    public new object Clone()
    {
      OneWayAnovaTable clone = new OneWayAnovaTable();
      for ( int row = 0; row < clone.Rows; row++ )
      {
        for ( int col = 0; col < clone.Cols; col++ )
        {
          clone[row, col] = this[row, col];
        }
      }
      return clone;
    }
  }
}
