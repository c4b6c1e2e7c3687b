using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Performs the Kruskal-Wallis test comparing the distribution of two or
  /// more samples.
  /// </summary>
  /// <remarks>
  /// The Kruskal-Wallis test is the nonparameteric extension of the one-way
  /// analysis of variance to k (&gt;= 2) groups.  It tests whether the median
  /// of <c>k</c> samples are the same, based on a rank transformation of the
  /// data.
  ///
  /// <para>In more detail, the Kruskal-Wallis test statistic is computed as
  /// follows:</para>
  /// <ol>
  ///   <li> Assume we have <c>N</c> observations separated into <c>k</c>
  ///   groups.  Denote <c>n1,...,nk</c> the size of each group.</li>
  ///   <li> Rank the observations from 1 to <c>N</c>.  Let
  ///   <c>rbar1,...,rbark</c> denote the average rank within each group and
  ///   let <c>rbar</c> denote the mean rank across all observations.</li>
  ///   <li> The Kruskal-Wallis statistic is:
  ///   <c>(12/(N*(N+1))) * sum_{i=1..k}(nk * (rbark - rbar)^2) - 3*(N+1)</c>
  ///   </li>
  ///   <li> The p-value is determined by comparing the statistic to a
  ///   chi-squared distribution with <c>k-1</c> degrees of freedom.</li>
  /// </ol>
  /// <para>If there are any ties, then an adjustment is made to the
  /// Kruskal-Wallis statistic.</para>
  ///
  /// <para>The p-values reported should yield the same conclusions as in the
  /// examples in Siegel <b><i>&</i></b> Castellan, however there are slight
  /// differences.  This is because NMath uses quantiles of the corrected
  /// statistic to determine the p-values.  If you wish to reproduce the
  /// p-values in the textbook, supply the optional constructor or
  /// <c>SetData</c> argument "correct_for_ties" as false.</para>
  /// </remarks>
  [Serializable]
  public class KruskalWallisTest : ICloneable
  {
    // group ranks
    private DoubleVector[] ranks_;

    // grand mean and group mean ranks
    private double grandMeanRank_;
    /// <summary>
    /// This holds one mean rank for each group, in the same order as ranks_ and groupSizes_.
    /// </summary>
    private DoubleVector groupMeanRanks_;

    // group sizes
    private int[] groupSizes_;

    // number of observations
    private int n_;

    // group names
    private object[] groupNames_;

    // whether or not test statistic is corrected for ties
    private bool correct_for_ties_;

    // ANOVA table
    private KruskalWallisTable table_;

    /// <summary>
    /// Default constructor. 
    /// </summary>
    public KruskalWallisTest()
    {
      // The table is built up front, so Table is never null even before SetData is called.
      table_ = new KruskalWallisTable();
    }

    /// <summary>
    /// Constructs a Kruskal-Wallis test object retaining a copy of
    /// <c>data</c>, with the p-value calculated based on the tie-corrected
    /// version of the test statistic.
    /// </summary>
    /// <param name="data">Vector of data to be tested, one vector per group.</param>
    /// <see cref="SetData(DoubleVector[])"/>
    public KruskalWallisTest(DoubleVector[] data)
      : this()
    {
      // The overloads that take no correct_for_ties flag always turn on the tie correction.
      SetData(data, true);
    }

    /// <summary>
    /// Constructs a Kruskal-Wallis test object retaining a copy of
    /// <c>data</c>, with the p-value calculated using either the tie-corrected
    /// (<paramref name="correct_for_ties"/>=<i>true</i>)  or uncorrected
    /// (<paramref name="correct_for_ties"/>=<i>false</i>) version of the test
    /// statistic.
    /// </summary>
    /// <param name="data">Vector of data to be tested, one vector per group.</param>
    /// <param name="correct_for_ties">If true, p-values are calculated using
    /// the tie-corrected version of the test statistic; otherwise, p-values are
    /// calculated using the test statistic uncorrected for ties.</param>
    /// <see cref="SetData(DoubleVector[], bool)"/>
    public KruskalWallisTest(DoubleVector[] data,
      bool correct_for_ties) : this()
    {
      SetData(data, correct_for_ties);
    }

    /// <summary>
    /// Constructs a Kruskal-Wallis test object retaining a copy of
    /// <c>data</c>, with the p-value calculated based on the tie-corrected
    /// version of the test statistic.
    /// </summary>
    /// <param name="data">Matrix of data to be tested, one column per
    /// group.</param>
    /// <see cref="SetData(DoubleMatrix)"/>
    public KruskalWallisTest(DoubleMatrix data)
      : this()
    {
      SetData(data, true);
    }

    /// <summary>
    /// Constructs a Kruskal-Wallis test object retaining a copy of
    /// <c>data</c>, with the p-value calculated using either the tie-corrected
    /// (<paramref name="correct_for_ties"/>=<i>true</i>)  or uncorrected
    /// (<paramref name="correct_for_ties"/>=<i>false</i>) version of the test
    /// statistic.
    /// </summary>
    /// <param name="data">Matrix of data to be tested, one column per
    /// group.</param>
    /// <param name="correct_for_ties">If <i>true</i>, p-values are calculated
    /// using the tie-corrected version of the test statistic; otherwise,
    /// p-values are calculated using the test statistic uncorrected for ties.
    /// </param>
    /// <see cref="SetData(DoubleMatrix, bool)"/>
    public KruskalWallisTest(DoubleMatrix data,
      bool correct_for_ties) : this()
    {
      SetData(data, correct_for_ties);
    }

    /// <summary>
    /// Constructs a Kruskal-Wallis test object retaining a copy of
    /// <c>data</c>, with the p-value calculated based on the tie-corrected
    /// version of the test statistic.
    /// </summary>
    /// <param name="data">DataFrame containing the responses.</param>
    /// <param name="groupColumn">Integer index of the column in
    /// <c>data</c> containing the group identification labels.</param>
    /// <param name="dataColumn">Integer index of the column in
    /// <c>data</c> containing the response data.</param>
    /// <see cref="SetData(DataFrame, int, int)"/>
    public KruskalWallisTest(DataFrame data, int groupColumn, int dataColumn)
      : this()
    {
      SetData(data, groupColumn, dataColumn, true);
    }

    /// <summary>
    /// Constructs a Kruskal-Wallis test object retaining a copy of
    /// <c>data</c>, with the p-value calculated using either the tie-corrected
    /// (<c>correct_for_ties</c>=<i>true</i>)  or uncorrected
    /// (<c>correct_for_ties</c>=<i>false</i>) version of the test statistic.
    /// </summary>
    /// <param name="data">DataFrame containing the responses.</param>
    /// <param name="groupColumn">Integer index of the column in
    /// <c>data</c> containing the group identification labels.</param>
    /// <param name="dataColumn">Integer index of the column in
    /// <c>data</c> containing the response data.</param>
    /// <param name="correct_for_ties">If <i>true</i>, p-values are calculated
    /// using the tie-corrected version of the test statistic; otherwise,
    /// p-values are calculated using the test statistic uncorrected for ties.
    /// </param>
    /// <see cref="SetData(DataFrame, int, int, bool)"/>
    public KruskalWallisTest(DataFrame data, int groupColumn, int dataColumn,
      bool correct_for_ties) : this()
    {
      SetData(data, groupColumn, dataColumn, correct_for_ties);
    }

    /// <summary>
    /// Default names are this prefix followed by the group index counted from zero, e.g. "Group 0",
    /// "Group 1".
    /// </summary>
    private static readonly string GROUP_PRECURSOR = "Group ";

    /// <summary>
    /// Table detailing the test results. 
    /// </summary>
    public KruskalWallisTable Table
    {
      get { return table_; }
    }

    /// <summary>
    /// Ranks of the data. 
    /// </summary>
    public DoubleVector[] Ranks
    {
      get { return ranks_; }
    }

    /// <summary>
    /// Grand mean rank.
    /// </summary>
    public double GrandMeanRank
    {
      get { return grandMeanRank_; }
    }

    /// <summary>
    /// Mean rank of each group.
    /// </summary>
    public DoubleVector GroupMeanRanks
    {
      get { return groupMeanRanks_; }
    }

    /// <summary>
    /// The number of observations.
    /// </summary>
    public int SampleCount
    {
      get { return n_; }
    }

    /// <summary>
    /// The size of each group.
    /// </summary>
    public int[] GroupSizes
    {
      get { return groupSizes_; }
    }

    /// <summary>
    /// The label for each group.
    /// </summary>
    public object[] GroupNames
    {
      get { return groupNames_; }
    }

    /// <summary>
    /// Kruskal-Wallis test statistic. 
    /// </summary>
    public double Statistic
    {
      get { return Table.Statistic; }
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
      get
      {
        // Note - to reproduce the p-values in the examples of Siegel <b>&</b>
        // Castellan (1988), you should use quantiles of the chi-square
        // distribution. This is accomplished by passing 'false' for
        // 'correct_for_ties' in the constructor. The examples then produce
        // results that agree to 5 decimals. 
        return Table.PValue;
      }
    }

    /// <summary>
    /// True if the test statistic is corrected for ties.
    /// </summary>
    /// <remarks>
    /// If <c>IsTieCorrected</c> is <c>true</c>, then the p-value is adjusted
    /// to account for the presence of ties in the data.  If you want to
    /// reproduce results shown in Siegel <b>&</b> Castellan and the data
    /// contains ties, you should pass in a false value for
    /// <c>correct for ties</c> in the constructor.
    /// <c>KruskalWallisTest</c>.</remarks>
    public bool IsTieCorrected
    {
      get { return correct_for_ties_; }
    }

    /// <summary>
    /// Sets the data to be tested with each vector representing a different
    /// group.
    /// </summary>
    /// <param name="data">Vector of data to be tested, one vector per group.</param>
    public void SetData(DoubleVector[] data)
    {
      SetData(data, true);
    }

    /// <summary>
    /// Sets the data to be tested with each vector representing a different
    /// group using either the tie-corrected
    /// (<paramref name="correct_for_ties"/>=<i>true</i>)  or uncorrected
    /// (<paramref name="correct_for_ties"/>=<i>false</i>) version of the test
    /// statistic.
    /// </summary>
    /// <param name="data">Vector of data to be tested, one vector per group.</param>
    /// <param name="correct_for_ties">If <i>true</i>, p-values are calculated
    /// using the tie-corrected version of the test statistic; otherwise,
    /// p-values are calculated using the test statistic uncorrected for ties.
    /// </param>
    public void SetData(DoubleVector[] data, bool correct_for_ties)
    {
      // init group names
      InitGroupNames(data.Length);
      // do test
      DoDataSet(data, correct_for_ties);
    }

    /// <summary>
    /// Sets the data to be tested with each column representing a different
    /// group.
    /// </summary>
    /// <param name="data">Matrix of data to be tested, one column per
    /// group.</param>
    public void SetData(DoubleMatrix data)
    {
      SetData(data, true);
    }

    /// <summary>
    /// Sets the data to be tested with each column representing a different
    /// group using either the tie-corrected
    /// (<c>correct_for_ties</c>=<i>true</i>)  or uncorrected
    /// (<c>correct_for_ties</c>=<i>false</i>) version of the test statistic.
    ///</summary>
    /// <param name="data">Matrix of data to be tested, one column per
    /// group.</param>
    /// <param name="correct_for_ties">If <i>true</i>, p-values are calculated
    /// using the tie-corrected version of the test statistic; otherwise,
    /// p-values are calculated using the test statistic uncorrected for ties.
    /// </param>
    public void SetData(DoubleMatrix data, bool correct_for_ties)
    {
      // Each matrix column becomes one group, so every group has the matrix row count, with NaN
      // cells left out later.
      DoubleVector[] alldata = StackColumns(data);

      // init group names
      InitGroupNames(alldata.Length);

      // do test
      DoDataSet(alldata, correct_for_ties);
    }

    /// <summary>
    /// Sets the data to be tested to the response data, separated based on the
    /// group labels.
    /// </summary>
    /// <param name="data">DataFrame containing the responses.</param>
    /// <param name="groupColumn">Integer index of the column in
    /// <c>data</c> containing the group identification labels.</param>
    /// <param name="dataColumn">Integer index of the column in
    /// <c>data</c> containing the response data.</param>
    public void SetData(DataFrame data, int groupColumn, int dataColumn)
    {
      SetData(data, groupColumn, dataColumn, true);
    }

    /// <summary>
    /// Sets the data to be tested to the response data, separated based on the
    /// group labels using either the tie-corrected
    /// (<c>correct_for_ties</c>=<i>true</i>)  or uncorrected
    /// (<c>correct_for_ties</c>=<i>false</i>) version of the test statistic.
    /// </summary>
    /// <param name="data">DataFrame containing the responses.</param>
    /// <param name="groupColumn">Integer index of the column in
    /// <c>data</c> containing the group identification labels.</param>
    /// <param name="dataColumn">Integer index of the column in
    /// <c>data</c> containing the response data.</param>
    /// <param name="correct_for_ties">If <i>true</i>, p-values are calculated
    /// using the tie-corrected version of the test statistic; otherwise,
    /// p-values are calculated using the test statistic uncorrected for ties.
    /// </param>
    public void SetData(DataFrame data, int groupColumn, int dataColumn,
      bool correct_for_ties)
    {
      // stack response data appropriately
      DoubleVector[] values = GetValues(data, groupColumn, dataColumn);

      // init group names
      InitGroupNames(data, groupColumn);

      // do test
      DoDataSet(values, correct_for_ties);
    }

    /// <summary>
    /// Return the ranks of the data for a corresponding group. 
    /// </summary>
    /// <param name="groupNum">Array index of the group. </param>
    /// <returns>
    /// The ranks of the data for a corresponding group.
    /// </returns>
    public DoubleVector GetGroupRanks(int groupNum)
    {
      return ranks_[groupNum];
    }

    /// <summary>
    /// Return the ranks of the data for a corresponding group. 
    /// </summary>
    /// <param name="groupName"> Identification label for the group. If
    /// <c>groupName</c> is an empty string, then you are requesting the ranks
    /// for the group w/o a group label.</param>
    /// <returns>
    /// The ranks of the data for a corresponding group.
    /// </returns>
    public DoubleVector GetGroupRanks(object groupName)
    {
      // Array.IndexOf compares with Equals, so the label must match a stored group name and not
      // just print the same way.
      int grp_num = Array.IndexOf(groupNames_, groupName);
      if (grp_num < 0)
      {
        // An unknown label throws here, where a bad index in the int overload would throw from the
        // array instead.
        throw new InvalidArgumentException("No group with group name: \"" +
          groupName + "\" exists.");
      }

      return ranks_[grp_num];
    }

    /// <summary>
    /// Return the mean rank for a corresponding group.
    /// </summary>
    /// <param name="groupNum">Array index of the group. </param>
    /// <returns>
    /// The mean rank for a corresponding group.
    /// </returns>
    public double GetGroupMeanRank(int groupNum)
    {
      return groupMeanRanks_[groupNum];
    }

    /// <summary>
    /// Return the mean rank for a corresponding group.
    /// </summary>
    /// <param name="groupName"> Identification label for the group. If
    /// <c>groupName</c> is an empty string, then you are requesting the mean
    /// rank for the group w/o a group label.</param>
    /// <returns>
    /// The mean rank for a corresponding group.
    /// </returns>
    public double GetGroupMeanRank(object groupName)
    {
      int grp_num = Array.IndexOf(groupNames_, groupName);
      if (grp_num < 0)
      {
        throw new InvalidArgumentException("No group with group name: \"" +
          groupName + "\" exists.");
      }

      return groupMeanRanks_[grp_num];
    }

    /// <summary>
    /// Return the size of the corresponding group.
    /// </summary>
    /// <param name="groupNum">Array index of the group. </param>
    /// <returns>
    /// The size of the corresponding group.
    /// </returns>
    public int GetGroupSize(int groupNum)
    {
      return groupSizes_[groupNum];
    }

    /// <summary>
    /// Return the size of the corresponding group.
    /// </summary>
    /// <param name="groupName"> Identification label for the group. If
    /// <c>groupName</c> is an empty string, then you are requesting the group
    /// size for the group w/o a group label.</param>
    /// <returns>
    /// The size of the corresponding group.
    /// </returns>
    public int GetGroupSize(object groupName)
    {
      int grp_num = Array.IndexOf(groupNames_, groupName);
      if (grp_num < 0)
      {
        throw new InvalidArgumentException("No group with group name: \"" +
          groupName + "\" exists.");
      }

      return (groupSizes_[grp_num]);
    }

    /// <summary>
    /// Returns the inverse cumulative chi-square distribution with degrees 
    /// of freedom equal to <c>Table.DegreesOfFreedomBetween</c>.
    /// </summary>
    /// <param name="alpha">Probability value.</param>
    ///
    /// <returns>
    /// The critical value of the Kruskal-Wallis statistic, for which the
    /// associated probability associated is <c>1-alpha</c>, based on a
    /// chi-square distribution with degrees of freedom equal to
    /// <c>Table.DegreesOfFreedomBetween</c>.
    /// </returns>
    public double StatisticCriticalValue(double alpha)
    {
      // The df comes from the table, so this gives a meaningful value only after SetData has
      // filled it in.
      ChiSquareDistribution chi_square =
        new ChiSquareDistribution(table_.DegreesOfFreedomBetween);

      // The upper-tail critical value is wanted, so alpha = 0.05 asks for the 0.95 quantile.
      return chi_square.InverseCDF(1 - alpha);
    }

    /// <summary>
    /// Clones the <c>KruskalWallisTest</c>.
    /// </summary>
    /// <returns>A duplicate <c>KruskalWallisTest</c>.</returns>
    public object Clone()
    {
      // The default constructor builds a fresh table, which is replaced at once by a copy of this
      // one.
      KruskalWallisTest clone = new KruskalWallisTest();

      clone.table_ = (KruskalWallisTable)table_.Clone();

      // The rank vectors are shared, not copied, so a change to one object's Ranks shows up in the
      // clone too.
      clone.ranks_ = ranks_;
      clone.grandMeanRank_ = grandMeanRank_;
      // Clone is called with no null check, so cloning a test that never had data set throws here.
      clone.groupMeanRanks_ = (DoubleVector)groupMeanRanks_.Clone();

      if (groupSizes_ != null)
      {
        clone.groupSizes_ = new int[groupSizes_.Length];
        Array.Copy(groupSizes_, clone.groupSizes_, groupSizes_.Length);
      }

      clone.n_ = n_;

      if (groupNames_ != null)
      {
        clone.groupNames_ = new object[groupNames_.Length];
        Array.Copy(groupNames_, clone.groupNames_, groupNames_.Length);
      }
      clone.correct_for_ties_ = correct_for_ties_;

      return clone;
    }

    /// <summary>
    /// Summary information in tabular form. 
    /// </summary>
    /// <remarks>
    /// The summary is the string version of the Kruskal-Wallis table.
    /// </remarks>
    ///
    /// <returns>
    /// String representing summary of test results.
    /// </returns>
    public override string ToString()
    {
      return table_.ToString();
    }

    // calculate the p-value
    private void DoDataSet(DoubleVector[] values, bool correct_for_ties)
    {
      // record test options
      correct_for_ties_ = correct_for_ties;

      // need at least 2 groups
      if (values.Length < 2)
      {
        // Fewer than two groups leaves no between-groups df, so the chi-square reference would
        // have zero degrees of freedom.
        throw new InvalidArgumentException(
          "KruskalWallis requires two or more groups.");
      }

      // The group sizes count only the values that are not NaN, so a NaN cell is not an
      // observation.
      groupSizes_ = new int[values.Length];
      n_ = 0;
      for (int i = 0; i < values.Length; i++)
      {
        // A group made only of NaN counts as empty and is turned away below.
        groupSizes_[i] = StatsFunctions.NaNCount(values[i]);

        if (groupSizes_[i] == 0)
          throw new InvalidArgumentException(
            "KruskalWallis requires each group to have at least one observation");

        // n_ must be the count without NaN before RankAllValues runs, because it sizes the flat
        // array that gets ranked.
        n_ += groupSizes_[i];
      }

      // rank the data
      double correction = RankAllValues(values);

      // calculate the mean group ranks
      groupMeanRanks_ = new DoubleVector(ranks_.Length);
      // The grand mean adds up all ranks without NaN; with no ties it equals (n_+1)/2, e.g. 3 for
      // n_ = 5.
      grandMeanRank_ = 0.0;
      for (int i = 0; i < ranks_.Length; i++)
      {
        // NaN ranks mark the missing cells in each group, so the mean skips them.
        groupMeanRanks_[i] = NMathFunctions.NaNMean(ranks_[i]);

        // cumulate towards the grand mean
        for (int j = 0; j < ranks_[i].Length; j++)
        {
          if (!Double.IsNaN(ranks_[i][j]))
          {
            grandMeanRank_ += ranks_[i][j];
          }
        }
      }
      // The sum of ranks from 1 to n_ is n_(n_+1)/2 even with average ranks for ties, so dividing
      // by n_ gives (n_+1)/2.
      grandMeanRank_ /= n_;

      // calculate the Between Groups sum of squares
      CalcSumOfSquaresBetween();

      // calculate the Within Groups sum of squares
      CalcSumOfSquaresWithin(ranks_);

      // fill in the degrees of freedom
      table_[table_.IndexOfKey(KruskalWallisTable.BetweenGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.DegressOfFreedomColName)] = ranks_.Length - 1;
      // Within df is n_ minus k; with one observation in every group it is 0, and the within mean
      // square becomes a division by zero.
      table_[table_.IndexOfKey(KruskalWallisTable.WithinGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.DegressOfFreedomColName)] =
        n_ - ranks_.Length;

      // calculate the mean squares

      table_[table_.IndexOfKey(KruskalWallisTable.BetweenGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.MeanSquareColName)] =
        table_.SumOfSquaresBetween / table_.DegreesOfFreedomBetween;
      // A zero within df gives NaN or infinity here instead of throwing, because this is floating
      // point division.
      table_[table_.IndexOfKey(KruskalWallisTable.WithinGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.MeanSquareColName)] =
        table_.SumOfSquaresWithin / table_.DegreesOfFreedomWithin;

      // calculate the total df and sum of squares
      table_[table_.IndexOfKey(KruskalWallisTable.TotalRowKey),
        table_.IndexOfColumn(KruskalWallisTable.DegressOfFreedomColName)] =
        table_.DegreesOfFreedomBetween + table_.DegreesOfFreedomWithin;
      // Total is set from Between and Within after both are stored, so these two assignments must
      // stay after the sums of squares are worked out.
      table_[table_.IndexOfKey(KruskalWallisTable.TotalRowKey),
        table_.IndexOfColumn(KruskalWallisTable.SumOfSquaresColName)] =
        table_.SumOfSquaresBetween + table_.SumOfSquaresWithin;

      // calculate total mean square
      table_[table_.IndexOfKey(KruskalWallisTable.TotalRowKey),
        table_.IndexOfColumn(KruskalWallisTable.MeanSquareColName)] =
        table_.SumOfSquaresTotal / table_.DegreesOfFreedomTotal;

      // calculate statistic
      double statistic = 0.0;
      // This adds up n_i times the mean rank squared over the groups. It is the sum of squares
      // form of the statistic and not the deviation form.
      for (int i = 0; i < groupMeanRanks_.Length; i++)
      {
        statistic += groupMeanRanks_[i] * groupMeanRanks_[i] * groupSizes_[i];
      }
      // Example: n_ = 6 with two groups of 3 whose mean ranks are 2 and 5 gives 12*(3*4+3*25)/42 -
      // 21 = 3.857.
      statistic = ((12.0 * statistic) / (n_ * (n_ + 1))) - (3 * (n_ + 1));

      // The correction is always worked out, but it is applied only when the flag is set, so the
      // stored statistic changes with that flag.
      if (correct_for_ties_)
      {
        // With no ties the correction is 1 and the statistic stays the same; more ties make the
        // divisor smaller and the statistic larger.
        statistic /= correction;
      }

      table_[table_.IndexOfKey(KruskalWallisTable.BetweenGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.StatisticColName)] = statistic;

      // calculate p-value
      ChiSquareDistribution chi_square_dist =
        new ChiSquareDistribution(table_.DegreesOfFreedomBetween);

      // This is the upper tail probability of the chi-square distribution with k - 1 degrees of
      // freedom at the stored statistic.
      table_[table_.IndexOfKey(KruskalWallisTable.BetweenGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.PvalueColName)] =
        1.0 - chi_square_dist.CDF(statistic);
    }

    // get the values from a data frame
    private DoubleVector[] GetValues(DataFrame data, int groupColumn,
      int dataColumn)
    {
      // Each factor level becomes one group, in level order, which matches the group names taken
      // from the same factor.
      Factor f = data.GetFactor(groupColumn);
      Subset[] groupings = Subset.GetGroupings(f);

      // groupings[i] is taken to line up with level i of the factor.
      DoubleVector[] values = new DoubleVector[f.NumberOfLevels];
      for (int i = 0; i < f.NumberOfLevels; i++)
      {
        values[i] = data[dataColumn, groupings[i]].ToDoubleVector();
      }
      return values;
    }

    // transform the values of a matrix into a jagged array
    private DoubleVector[] StackColumns(DoubleMatrix data)
    {
      // The result holds one vector for each column, taken with Col(i).
      DoubleVector[] alldata = new DoubleVector[data.Cols];

      for (int i = 0; i < data.Cols; i++)
      {
        alldata[i] = data.Col(i);
      }

      return alldata;
    }

    // initialize the group names to default values
    private void InitGroupNames(int numGroups)
    {
      // The array is made as string[] but stored as object[], so later lookups by label compare
      // strings.
      groupNames_ = new string[numGroups];

      for (int i = 0; i < numGroups; i++)
      {
        groupNames_[i] = GROUP_PRECURSOR + i;
      }
    }

    // initialize the group names from a data frame
    private void InitGroupNames(DataFrame df, int groupColumn)
    {
      // Names come from the factor levels in the same order that GetValues uses to split the data,
      // so names and groups line up.
      Factor lvls = df.GetFactor(groupColumn);

      groupNames_ = new object[lvls.Levels.Length];
      Array.Copy(lvls.Levels, groupNames_, lvls.Levels.Length);
    }

    // calculated the Between Groups sum of squares
    private void CalcSumOfSquaresBetween()
    {
      double val = 0.0;
      for (int i = 0; i < groupMeanRanks_.Length; i++)
      {
        // NMathFunctions.NaNMean is used for the group mean ranks, so groups that have NaN entries
        // still give valid means here.
        double diff = groupMeanRanks_[i] - grandMeanRank_;
        double sq_diff = diff * diff;
        val += groupSizes_[i] * sq_diff;
      }
      table_[table_.IndexOfKey(KruskalWallisTable.BetweenGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.SumOfSquaresColName)] = val;
    }

    // calculated the Within Groups sum of squares
    private void CalcSumOfSquaresWithin(DoubleVector[] ranks)
    {
      double sum_sq_within = 0.0;

      for (int i = 0; i < ranks.Length; i++)
      {
        double val = 0.0;
        for (int j = 0; j < ranks[i].Length; j++)
        {
          // NaN marks a cell with no value; it must be skipped here or one missing value would
          // make the whole sum NaN.
          if (!Double.IsNaN(ranks[i][j]))
          {
            double diff = ranks[i][j] - groupMeanRanks_[i];
            val += diff * diff;
          }
        }
        sum_sq_within += val;
      }

      table_[table_.IndexOfKey(KruskalWallisTable.WithinGroupsRowKey),
        table_.IndexOfColumn(KruskalWallisTable.SumOfSquaresColName)] =
        sum_sq_within;
    }

    // rank the values and return the adjustment factor due to ties
    private double RankAllValues(DoubleVector[] data)
    {
      // transfer to one dimension and rank
      DoubleVector data1d = new DoubleVector(n_);

      // The values are flattened group after group with NaN skipped; the same order is walked
      // again at the end to give each rank back.
      int k = 0;
      foreach (DoubleVector grp in data)
      {
        for (int j = 0; j < grp.Length; j++)
        {
          if (!Double.IsNaN(grp[j]))
            data1d[k++] = grp[j];
        }
      }
      // Tied values are taken to share the lowest rank of their run, which is what the counting
      // and averaging below depend on.
      int[] ranks = StatsFunctions.Ranks(data1d);

      // calculate ties adjustment factor
      int[] grp_cnts = new int[ranks.Length];
      for (int i = 0; i < ranks.Length; i++)
      {
        // The count goes under the shared rank, so a tie of 3 values at rank 4 gives grp_cnts[3] =
        // 3.
        grp_cnts[ranks[i] - 1]++;
      }

      double correction = 0.0;
      for (int i = 0; i < grp_cnts.Length; i++)
      {
        // Each tie group adds t^3 - t; a group of one adds 0, so untied data leave the sum at 0.
        correction += Math.Pow(grp_cnts[i], 3.0) - grp_cnts[i];
      }
      // Example: n_ = 5 with one pair tied gives 1 - 6/120 = 0.95.
      correction = 1.0 - correction / (Math.Pow(n_, 3.0) - n_);

      // calculate average ranks based on position of the values
      DoubleVector rank_values = new DoubleVector(ranks.Length);
      for (int i = 0; i < rank_values.Length; i++)
      {
        int grp_cnt = grp_cnts[ranks[i] - 1];
        // The shared lowest rank moves up to the middle of its run, e.g. a tie of 3 at rank 4 gets
        // rank 5.
        rank_values[i] = ranks[i] + (grp_cnt - 1) / 2.0;
      }

      // divvy ranks into the right positions
      ranks_ = new DoubleVector[data.Length];

      k = 0;
      for (int i = 0; i < ranks_.Length; i++)
      {
        // Each group keeps its full length, so NaN cells stay as NaN ranks at the same positions.
        ranks_[i] = new DoubleVector(data[i].Length, Double.NaN);
        for (int j = 0; j < data[i].Length; j++)
        {
          // k steps forward in the same order as the flattening loop, so each rank goes back to
          // the value it came from.
          if (!Double.IsNaN(data[i][j]))
            ranks_[i][j] = rank_values[k++];
        }
      }

      return correction;
    }
  }
}
