using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats {
  /// <summary>
  /// A nonparametric test with null hypothesis that the first data vector's
  /// distribution is shifted neither left nor right of the second.
  /// </summary>
  /// <remarks>
  /// <para>
  /// Given two data vectors, the Wilcoxon signed rank test uses a normal
  /// approximation to test whether the first sample, on average, has smaller
  /// values than the second sample. In <i>R</i>, you can specify whether
  /// or not to use normal approximation for computing p-values. The default
  /// is normal approximation; exact values can be computed for smaller samples
  /// by setting <see cref="ExactPValue"/>.
  /// </para>
  /// <para>
  /// Since this is a nonparametric test, the distribution of the data
  /// under the null hypothesis is arbitrary.
  /// </para>
  ///
  /// <para><b>See Also:</b></para>
  /// <list type="bullet">
  ///   <item><description><see cref="WilcoxonRankSumTest"/> for a nonparametric
  /// test for comparing means of data possibly having different numbers of
  /// elements. </description></item>
  ///   <item><description><see cref="StudentTTest"/> for a test comparing means
  /// of two data vectors using a parametric method. </description></item></list>
  ///
  /// <para><b>References:</b></para>
  /// <list type="bullet">
  ///   <item><description>
  /// D.J. Sheskin, <i>Handbook of Parametric and Nonparametric Statistical
  /// Procedures; 2nd ed.</i>, Chapman &amp; Hall/CRC, Boca Raton, FL,
  /// 2000.
  ///   </description></item></list>
  /// </remarks>
  [Serializable]
  public class WilcoxonSignedRankTest : ICloneable {

    #region Constructors

    /// <summary>
    /// Constructs a default test for the given data vectors.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    public WilcoxonSignedRankTest(DoubleVector data1, DoubleVector data2)
      : this(data1, data2, WilcoxonSignedRankTest.DefaultAlpha,
      WilcoxonSignedRankTest.DefaultType,
      WilcoxonSignedRankTest.DefaultExactPValue) {}

    /// <summary>
    /// Constructs a test for the given data vectors with given parameters.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    /// <param name="alpha">the given level of significance.</param>
    /// <param name="type">the alternative hypothesis type.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public WilcoxonSignedRankTest(DoubleVector data1, DoubleVector data2,
      double alpha, HypothesisType type, bool exactPValue) {
      // Alpha, Type and ExactPValue must all be set before Compute runs, because Compute reads
      // Type and ExactPValue. Alpha is read later through Reject.
      Alpha = alpha;
      Type = type;
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    /// <summary>
    /// Constructs a default test for the given data vectors.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    public WilcoxonSignedRankTest(double[] data1, double[] data2)
      : this(data1, data2, WilcoxonSignedRankTest.DefaultAlpha,
      WilcoxonSignedRankTest.DefaultType,
      WilcoxonSignedRankTest.DefaultExactPValue) {}

    /// <summary>
    /// Constructs a test for the given data vectors with given parameters.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    /// <param name="alpha">the given level of significance.</param>
    /// <param name="type">the alternative hypothesis type.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public WilcoxonSignedRankTest(double[] data1, double[] data2, double alpha,
      HypothesisType type, bool exactPValue) {
      Alpha = alpha;
      Type = type;
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    /// <summary>
    /// Constructs a default test for the given data vectors.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    public WilcoxonSignedRankTest(int[] data1, int[] data2)
      : this(data1, data2, WilcoxonSignedRankTest.DefaultAlpha,
      WilcoxonSignedRankTest.DefaultType,
      WilcoxonSignedRankTest.DefaultExactPValue) {}

    /// <summary>
    /// Constructs a test for the given data vectors with given parameters.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    /// <param name="alpha">the given level of significance.</param>
    /// <param name="type">the alternative hypothesis type.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public WilcoxonSignedRankTest(int[] data1, int[] data2, double alpha,
      HypothesisType type, bool exactPValue) {
      Alpha = alpha;
      Type = type;
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    /// <summary>
    /// Constructs a default test for the given data vectors.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    public WilcoxonSignedRankTest(IDFColumn data1, IDFColumn data2)
      : this(data1, data2, WilcoxonSignedRankTest.DefaultAlpha,
      WilcoxonSignedRankTest.DefaultType,
      WilcoxonSignedRankTest.DefaultExactPValue) {}

    /// <summary>
    /// Constructs a default test for the given data vectors with given
    /// parameters.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second date set.</param>
    /// <param name="alpha">the given level of significance.</param>
    /// <param name="type">the alternative hypothesis type.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public WilcoxonSignedRankTest(IDFColumn data1, IDFColumn data2,
      double alpha, HypothesisType type, bool exactPValue) {
      Alpha = alpha;
      Type = type;
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets and sets the significance level.
    /// </summary>
    /// <value>A value in the range (0, 1) indicating the significance level.
    /// </value>
    public double Alpha { get; set; }

    /// <summary>
    /// Gets and sets the alternative hypothesis type.
    /// </summary>
    /// <value>A <see cref="HypothesisType"/> value indicating the alternative
    /// hypothesis type.</value>
    public HypothesisType Type { get; set; }

    /// <summary>
    /// Gets and sets the type of p-value to compute.
    /// </summary>
    /// <value>A boolean: if true the exact p-value is computed (for small data
    /// vectors); otherwise the normal approximation is used.</value>
    public bool ExactPValue { get; set; }

    /// <summary>
    /// Gets the number of observations used in the test.
    /// </summary>
    /// <remarks>
    /// Observations for which either element in the corresponding pair of data
    /// was NaN are ignored. In addition, pairs for which the first element was
    /// equal to the second are omitted.
    /// </remarks>
    public int N { get; internal set; }

    /// <summary>
    /// Gets a vector with the signed ranks of the data.
    /// </summary>
    /// <value>A double vector of signed ranks used for the test statistic.
    /// </value>
    /// <remarks>
    /// The signed rank vector consists of the ranks of the absolute values of
    /// the observations in the first data vector, relative to the second. The
    /// ranks also have the same sign as the corresponding observations.
    /// </remarks>
    /// <seealso cref="Statistic"/>
    public DoubleVector SignedRanks { get; internal set;  }

    /// <summary>
    /// Gets the test statistic.
    /// </summary>
    /// <value>The double value of the test statistic.</value>
    /// <remarks>
    /// The test statistic is the sum of the <see cref="SignedRanks"/> that
    /// correspond with a positive difference between the observations in the
    /// first data vector and those in the second.
    /// </remarks>
    /// <seealso cref="SignedRanks"/>
    public double Statistic { get; internal set; }

    /// <summary>
    /// Gets the left hand side probability value. 
    /// </summary>
    /// <value>The double value <i>P(X &lt; x)</i> where <i>P</i> is the 
    /// cumulative probability distribution and <i>X</i> is the random variable
    /// for the distribution. Used for computing the p-value <see cref="P"/>.
    /// </value>
    /// <remarks>
    /// The <see cref="SignedRanks"/> test statistic <c>x</c> is compared
    /// to the distribution <c>P</c> to compute the p-value, based on the
    /// hypothesis <see cref="Type"/>.
    /// </remarks>
    public double LeftProbability { get; internal set; }

    /// <summary>
    /// Gets the right hand side probability value. 
    /// </summary>
    /// <value>The double value <i>1 - P(X &lt; x)</i> where <i>P</i> is the 
    /// cumulative probability distribution and <i>X</i> is the random variable
    /// for the distribution. Used for computing the p-value <see cref="P"/>.
    /// </value>
    /// <remarks>
    /// The <see cref="SignedRanks"/> test statistic <c>x</c> is compared
    /// to the distribution <c>P</c> to compute the p-value, based on the
    /// hypothesis <see cref="Type"/>.
    /// </remarks>
    public double RightProbability { get { return 1.0 - LeftProbability; } }

    /// <summary>
    /// Gets the p-value of the hypothesis.
    /// </summary>
    /// <value>The double probability value indicating the critical value at
    /// which point the hypothesis can be rejected with the confidence
    /// reflected by the <c>Alpha</c> property.</value>
    /// <seealso cref="LeftProbability"/>
    /// <seealso cref="RightProbability"/>
    public double P {
      get {
        switch (Type) {
          case HypothesisType.Left:
            return LeftProbability;
          case HypothesisType.Right:
            return RightProbability;
          case HypothesisType.TwoSided:
            // The two-sided p-value doubles the smaller tail. It can exceed 1 when both tails are
            // near 0.5, because it is not clamped.
            double tsp =
              (LeftProbability < RightProbability) ?
                LeftProbability : RightProbability;
            return 2.0 * tsp;
          default:
            throw new InvalidArgumentException(
              "Property Type has invalid value.");
        }
      }
    }

    /// <summary>
    /// Gets a value indicating whether the null hypothesis has been rejected at
    /// the given significance <c>Alpha</c>.
    /// </summary>
    /// <value>True if null hypothesis is rejected; otherwise false.</value>
    public bool Reject { get { return this.P < this.Alpha; } }

    #endregion

    #region Static Properties

    /// <summary>
    /// These static defaults are shared by every instance and read only by the short constructors.
    /// Changing them affects later constructions only.
    /// </summary>
    private static double s_DefaultAlpha = 1.0e-2;
    private static HypothesisType s_DefaultType = HypothesisType.TwoSided;
    private static bool s_DefaultExactPValue = false;

    /// <summary>
    /// Gets and sets the default alpha level.
    /// </summary>
    /// <value>A double significance value.</value>
    public static double DefaultAlpha {
      get { return s_DefaultAlpha; }
      set { s_DefaultAlpha = value; }
    }

    /// <summary>
    /// Gets and sets the default hypothesis type.
    /// </summary>
    /// <value>A <see cref="HypothesisType"/> value indicating the alternative
    /// hypothesis type.</value>
    public static HypothesisType DefaultType {
      get { return s_DefaultType; }
      set { s_DefaultType = value; }
    }

    /// <summary>
    /// Gets and sets the default p-value computation type.
    /// </summary>
    /// <value>A boolean: if true the exact p-value is computed (for small data
    /// vectors); otherwise the normal approximation is used.</value>
    public static bool DefaultExactPValue {
      get { return s_DefaultExactPValue; }
      set { s_DefaultExactPValue = value; }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Update the hypothesis test parameters according to new data.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second data set.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public void Update(DoubleVector data1, DoubleVector data2,
      bool exactPValue) {
      // Update changes only ExactPValue and keeps the current Alpha and Type. Every result
      // property is recomputed.
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    /// <summary>
    /// Update the hypothesis test parameters according to new data.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second data set.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public void Update(double[] data1, double[] data2, bool exactPValue) {
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    /// <summary>
    /// Update the hypothesis test parameters according to new data.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second data set.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public void Update(int[] data1, int[] data2, bool exactPValue) {
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    /// <summary>
    /// Update the hypothesis test parameters according to new data.
    /// </summary>
    /// <param name="data1">the first data set.</param>
    /// <param name="data2">the second data set.</param>
    /// <param name="exactPValue">if true the exact p-value is computed (for
    /// small data vectors); otherwise the normal approximation is used.</param>
    public void Update(IDFColumn data1, IDFColumn data2, bool exactPValue) {
      ExactPValue = exactPValue;
      Compute(ComputeDiff(data1, data2));
    }

    #region ICloneable Members

    /// <summary>
    /// Cloning is not supported for this test.
    /// </summary>
    /// <returns>Always null.</returns>
    public object Clone() {
      // Clone always returns null, so callers cannot rely on it for a copy.
      return null;
    }

    #endregion

    #region object overloads

    /// <summary>
    /// Returns a string representing the test parameters and result.
    /// </summary>
    /// <returns>A string representation of the test.</returns>
    public override string ToString() {
      string nl = Environment.NewLine;
      StringBuilder s = new StringBuilder();
      s.Append(nl);
      s.Append("Wilcoxon Signed Rank Test:");
      // This header text is fixed and does not change with Type. The alternative hypothesis line
      // below does reflect Type.
      s.Append(!ExactPValue ?
        "[Approximate, Two-sided, One-sample]" :
        "[Exact, Two-sided, One-sample]");
      s.Append(nl);
      s.Append("x = ref, y = treatment" + nl);
      s.Append("Statistic = " + Statistic + nl);
      switch (Type) {
        case HypothesisType.Left:
          s.Append("Alt Hypothesis: True Mean x-y is less than 0" + nl);
          break;
        case HypothesisType.Right:
          s.Append("Alt Hypothesis: True Mean x-y is greater than 0" + nl);
          break;
        case HypothesisType.TwoSided:
          s.Append("Alt Hypothesis: True Mean x-y is not equal to 0" + nl);
          break;
        default:
          throw new InvalidArgumentException(
            "Property Type has invalid value.");
      }
      s.Append("P-value: " + P + nl);
      s.Append((Reject ? "Null Hypothesis: Reject." : "Fail to reject.")
        + "   Significance Level: " + Alpha + nl);
      return s.ToString();
    }

    #endregion

    private void Compute(DoubleVector diff) {
      double sum = 0;
      // The ranks are taken on |diff|, and the sign is applied after ranking. The out value is the
      // tie correction that later reduces the variance. Zero differences never reach here because
      // ComputeDiff drops them, so Math.Sign below is always +1 or -1.
      DoubleVector data = ComputeRanks(NMathFunctions.Abs(diff), out sum);
      N = data.Length;
      SignedRanks = new DoubleVector(N);
      for (int i = 0; i < N; i++)
        SignedRanks[i] = data[i] * Math.Sign(diff[i]);
      Statistic = 0;
      foreach (double xk in SignedRanks)
        if (xk > 0)
          Statistic += xk;

      if (ExactPValue) {
        switch (Type) {
          case HypothesisType.Left:
            LeftProbability = ComputeExactPValue(Statistic, N);
            break;
          case HypothesisType.TwoSided:
            // Left passes Statistic, so P is P(W <= Statistic). Right and any other value fall to
            // the default case, which passes Statistic - 1, so P = 1 - P(W < Statistic) is
            // P(W >= Statistic). TwoSided picks between the two using the integer mean n(n+1)/4.
            // Because that division truncates, for n = 5 it yields 7, not 7.5.
            if (Statistic > (N * (N + 1)) / 4) // 1st & 4th quadrant
              LeftProbability = ComputeExactPValue(Statistic - 1.0, N);
            else
              LeftProbability = ComputeExactPValue(Statistic, N);
            break;
          default:
            LeftProbability = ComputeExactPValue(Statistic - 1.0, N);
            break;
        }
      } else {
        // The null mean of the positive-rank sum is n(n+1)/4. For n = 4 that is 5. Dividing by 4.0
        // keeps the .5 for n where n(n+1) is not a multiple of 4.
        double mus = N * (N + 1) / 4.0;
        double z = Statistic - mus;
        double correction = 0.0;
        switch (Type) {
          case HypothesisType.Left:
            correction = -0.5;
            break;
          case HypothesisType.Right:
            correction = 0.5;
            break;
          case HypothesisType.TwoSided:
            // The continuity correction moves the statistic half a unit toward the mean. A
            // statistic exactly at the mean gets a correction of 0.
            correction = Math.Sign(z) * 0.5;
            break;
          default:
            throw new InvalidArgumentException(
              "Property Type has invalid value.");
        }
        // The variance without ties is n(n+1)(2n+1)/24. The tie term computed by ComputeRanks is
        // subtracted from it. For n = 4 with no ties the variance is 4*5*9/24 = 7.5, so sigma is
        // about 2.74. The formula uses 1.0 and 24.0 so the product is evaluated in double.
        double sigma = Math.Sqrt((N * (N + 1.0) * (2 * N + 1)) / 24.0 - sum);
        // If every difference is tied, sigma can be 0 and z becomes infinite or NaN. For example,
        // n = 1 gives a variance of 0.25 - 0.25 = 0.
        z = (z - correction) / sigma;
        LeftProbability = distribution_.CDF(z);
      }
    }

    // This function is the equvilant of R's rank() function, with ties getting
    // the midpoint rank.  c is the sum over j of (t sub j ^3 - t sub j) / 48,
    // where t sub j is the number of observations tied at value j.
    private DoubleVector ComputeRanks(DoubleVector data, out double c) {
      // Ties share the lowest rank of their group. That is why rank[i] - 1 can index a tie-count
      // slot, and why midrank = rank + (t - 1)/2. For example, three values tied at rank 2 each
      // receive 3.
      int[] rank = StatsFunctions.Ranks(data);
      DoubleVector tj = new DoubleVector(rank.Length);
      for (int i = 0; i < rank.Length; i++)
        tj[rank[i] - 1] += 1;
      // Untied slots have t = 1 and empty slots have t = 0. Both give t^3 - t = 0, so only real
      // ties contribute. For two values tied, the contribution is (8 - 2)/48 = 0.125.
      c = NMathFunctions.Sum(NMathFunctions.Pow(tj, 3) - tj) / 48.0;
      DoubleVector midranks = new DoubleVector(rank.Length);
      for (int i = 0; i < midranks.Length; i++) {
        double numTies = tj[rank[i] - 1];
        midranks[i] = rank[i] + (numTies - 1) / 2.0;
      }
      return midranks;
    }

    /// <summary>
    /// This is a standard normal distribution, mean 0 and standard deviation 1, so z must be
    /// standardized before CDF is applied.
    /// </summary>
    private NormalDistribution distribution_ = new NormalDistribution(0, 1);

    private DoubleVector ComputeDiff(double[] data1, double[] data2) {
      // Unequal lengths are truncated to the shorter input, and the extra elements are silently
      // ignored.
      int len = data1.Length < data2.Length ? data1.Length : data2.Length;
      List<double> diffs = new List<double>();
      for (int i = 0; i < len; i++) {
        // Pairs are dropped if either side is NaN or if the two values are equal. N therefore
        // counts only non-zero, non-missing differences.
        if (!Double.IsNaN(data1[i]) && !Double.IsNaN(data2[i]) &&
            data1[i] != data2[i])
          diffs.Add(data1[i] - data2[i]);
      }
      // An input with no usable pairs throws here, before ranking. This happens for empty inputs
      // as well as for inputs that are all equal or all missing.
      if (diffs.Count == 0)
        throw new InvalidArgumentException(
          "Both data inputs were either equal or contained NaN or NA " +
          "missing elements in all observations.");
      return new DoubleVector(diffs.ToArray());
    }

    private DoubleVector ComputeDiff(int[] data1, int[] data2) {
      int len = data1.Length < data2.Length ? data1.Length : data2.Length;
      List<double> diffs = new List<double>();
      for (int i = 0; i < len; i++) {
        // No NaN check is needed for int inputs. The subtraction happens in int before the value
        // is widened to double, so it can overflow for extreme values.
        if (data1[i] != data2[i])
          diffs.Add(data1[i] - data2[i]);
      }
      if (diffs.Count == 0)
        throw new InvalidArgumentException(
          "Both data inputs were either equal or contained NaN or NA " +
          "missing elements in all observations.");
      return new DoubleVector(diffs.ToArray());
    }

    private DoubleVector ComputeDiff(DoubleVector data1, DoubleVector data2) {
      int len = data1.Length < data2.Length ? data1.Length : data2.Length;
      List<double> diffs = new List<double>();
      for (int i = 0; i < len; i++) {
        if (!Double.IsNaN(data1[i]) && !Double.IsNaN(data2[i]) &&
            data1[i] != data2[i])
          diffs.Add(data1[i] - data2[i]);
      }
      if (diffs.Count == 0)
        throw new InvalidArgumentException(
          "Both data inputs were either equal or contained NaN or NA " +
          "missing elements in all observations.");
      return new DoubleVector(diffs.ToArray());
    }

    private DoubleVector ComputeDiff(IDFColumn data1, IDFColumn data2) {
      int len = data1.Count < data2.Count ? data1.Count : data2.Count;
      List<double> diffs = new List<double>();
      for (int i = 0; i < len; i++) {
        // The raw elements are compared with != before any conversion. Values that differ only in
        // representation can pass that check but convert to equal doubles, and the diff != 0 test
        // then drops them.
        if (!data1.IsMissing(i) && !data2.IsMissing(i) &&
            data1[i] != data2[i]) {
          try {
            double diff = Convert.ToDouble(data1[i]) - Convert.ToDouble(data2[i]);
            if (diff != 0)
              diffs.Add(diff);
          }
          catch (FormatException) {
            throw new InvalidArgumentException(
              "Data inputs are not numeric.");
          }
        }
      }
      if (diffs.Count == 0)
        throw new InvalidArgumentException(
          "Both data inputs were either equal or contained NaN or NA " +
          "missing elements in all observations.");
      return new DoubleVector(diffs.ToArray());
    }

    // This method computes the exact p-value by brute force using
    // enumeration.  It is feasible in this case because all we need to do is
    // to simulate tossing a fair coin for each of the integers 1, 2, ..., n.
    // If heads come up we add the integer into the score, otherwise we
    // leave it out. The number of possible ways of having the score come out
    // at most "statistic" is a function of that statistic,
    // then we just need to divide by the total number of coin tosses in 2^n.
    /// <summary>
    /// Computes the exact p-value.
    /// </summary>
    /// <param name="statistic">the given statistic.</param>
    /// <param name="n">number of samples.</param>
    public static double ComputeExactPValue(double statistic, int n) {
      // The exact enumeration is capped at n <= 30. Larger samples throw, so callers with bigger
      // inputs must use the normal approximation.
      if (n > 30)
        throw new InvalidArgumentException("n is too big; n <= 30.");
      // The shift stays within int only because n <= 30, since 1 << 30 = 1073741824. The loop runs
      // 2^n times with n inner steps each. At n = 20 that is already about 2 * 10^7 inner
      // iterations.
      int possibleCombos = 1 << n; // 2^n
      int matchingCount = 0;
      for (int i = 0; i < possibleCombos; i++) {
        // Determine the score for a possible combination.  We shift i by j, and
        // take the ((i >> j) & 1) bit to determine if we were to add the integer
        // j + 1 to the score. If the bit equals 1, we add; 0, we skip it.
        int score = 0;
        for (int j = 0; j < n; j++)
          if (((i >> j) & 1) == 1)
            score += j + 1;
        // The count is cumulative, every subset with score <= statistic, so the result is a CDF
        // value and not a point probability. For n = 3 and statistic = 2, the subsets {}, {1} and
        // {2} match, giving 3/8.
        if (score <= statistic)
          matchingCount++;
      }
      return (double) matchingCount / possibleCombos;
    }

    #endregion
  }
}
