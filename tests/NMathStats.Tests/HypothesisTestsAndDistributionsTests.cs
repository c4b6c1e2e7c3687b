/*
 * Checks the distribution classes' CDF and quantile values and the parametric and rank-based
 * hypothesis tests against independently computed statistics and p-values. Each test object is
 * built from raw samples or counts and its results are read through properties; a few constructors
 * also take a significance level, a hypothesis side and an exact flag.
 */
using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;
using Xunit;

namespace NMathStats.Tests
{
  // Expected values were worked out by hand or with an independent arbitrary-precision
  // computation.
  public class HypothesisTestsAndDistributionsTests
  {
    [Fact]
    public void Distributions()
    {
      // CDF(3) is Phi((3 - 1) / 2) = Phi(1), and the 0.975 quantile is 1 + 2 x 1.959964.
      var normal = new NormalDistribution(1, 4); // variance 4
      Assert.Equal(0.841344746068543, normal.CDF(3), 10);
      Assert.Equal(4.91992796908011, normal.InverseCDF(0.975), 9);
      var f = new FDistribution(3, 10);
      Assert.Equal(0.880960437341722, f.CDF(2.5), 10);
      Assert.Equal(3.70826481904684, f.InverseCDF(0.95), 9);
      var chi = new ChiSquareDistribution(4);
      // For four degrees of freedom the CDF has the closed form 1 - e^(-x/2)(1 + x/2): 1 - e^-1.5
      // x 2.5.
      Assert.Equal(0.442174599628925, chi.CDF(3), 10);
      Assert.Equal(9.48772903678116, chi.InverseCDF(0.95), 9);
      Assert.Equal(2.57058183563632, new TDistribution(5).InverseCDF(0.975), 9);
      var logn = new LognormalDistribution(0, 0.5);
      // Phi(ln 2 / 0.5) = Phi(1.386); the median is e^0 = 1.
      Assert.Equal(0.917171480998302, logn.CDF(2), 10);
      Assert.Equal(1.0, logn.InverseCDF(0.5), 12);
      // 2 + 0.25 x (6 - 2).
      Assert.Equal(3.0, new UniformDistribution(2, 6).InverseCDF(0.25), 12);

      // Empirical steps 1/3, 2/3, 1 against F(x) = x: the largest gap is 1 - 0.7.
      var ks = new OneSampleKSTest(new[] { 0.7, 0.1, 0.4 }, new UniformDistribution(0, 1));
      Assert.Equal(0.3, ks.Statistic, 12);
      // Alpha is read when Reject is evaluated, so it can be set after construction; 0.3 is well
      // below the critical value for three points.
      ks.Alpha = 0.05;
      Assert.False(ks.Reject);
    }

    [Fact]
    public void JohnsonUnboundedThirdMoment()
    {
      // E[(X - mean)^3] for X = 1 + 2 sinh((Z - gamma) / 1.5), integrated numerically over Z.
      Assert.Equal(11.6280214752562, new JohnsonDistribution(-0.8, 1.5, 1, 2, JohnsonTransformationType.SN).Skewness, 9);
      // sinh is odd, so negating the first parameter mirrors the distribution about its mean and
      // only the sign of the skewness changes.
      Assert.Equal(-11.6280214752562, new JohnsonDistribution(0.8, 1.5, 1, 2, JohnsonTransformationType.SN).Skewness, 9);
    }

    /// <summary>
    /// Mean 32.7 / 6 = 5.45, sample variance 0.895 / 5 = 0.179.
    /// </summary>
    static readonly double[] Sample = { 5.1, 4.9, 5.6, 5.8, 6.0, 5.3 };

    [Fact]
    public void OneSampleTAndZTests()
    {
      var t = new OneSampleTTest(Sample, 5.0);
      // 0.45 / (0.42308 / sqrt 6) on 5 degrees of freedom.
      Assert.Equal(2.60532329993932, t.Statistic, 10);
      Assert.Equal(0.0479399246663343, t.PValue, 10);
      var z = new OneSampleZTest(Sample, 5.0, 0.5);
      // 0.45 / (0.5 / sqrt 6), with 0.5 as the known standard deviation.
      Assert.Equal(2.20454076850486, z.Statistic, 10);
      Assert.Equal(0.0274863361115103, z.P, 10);
    }

    [Fact]
    public void TwoSampleTTestsAndFTest()
    {
      double[] a = { 20.1, 22.3, 19.8, 21.5, 23.0, 20.7 }, b = { 18.2, 19.9, 20.5, 17.8, 19.0 };
      var pooled = new TwoSampleUnpairedTTest(a, b);
      Assert.Equal(2.95190955127124, pooled.Statistic, 10);
      Assert.Equal(0.0161706751520449, pooled.P, 10);
      var welch = new TwoSampleUnpairedUnequalTTest(a, b);
      Assert.Equal(2.98466959180711, welch.Statistic, 10);
      // The Welch degrees of freedom are fractional, below the pooled 6 + 5 - 2 = 9.
      Assert.Equal(8.92277664314990, welch.DegreesOfFreedom, 8);
      Assert.Equal(0.0154778311851560, welch.PValue, 9);
      var ftest = new TwoSampleFTest(a, b);
      Assert.Equal(1.24562777342730, ftest.Statistic, 10);
      Assert.Equal(0.855558797066154, ftest.P, 9);

      // Differences 0.6, 0.5, -0.1, 0.9, 0.8, 0.5, mean 0.5333, tested on 5 degrees of freedom.
      double[] before = { 10.2, 11.5, 9.8, 12.1, 10.9, 11.3 }, after = { 9.6, 11.0, 9.9, 11.2, 10.1, 10.8 };
      var paired = new TwoSamplePairedTTest(before, after);
      Assert.Equal(3.73001923296126, paired.Statistic, 10);
      Assert.Equal(0.0135707248044809, paired.P, 10);
      Assert.Contains(paired.N.ToString(), paired.ToString());
    }

    [Fact]
    public void WilcoxonSignedRank()
    {
      double[] x = { 1.83, 0.50, 1.62, 2.48, 1.68, 1.88, 1.55, 3.06, 1.30 };
      double[] y = { 0.878, 0.647, 0.598, 2.05, 1.06, 1.29, 1.06, 3.14, 1.29 };
      var approx = new WilcoxonSignedRankTest(x, y);
      // Of the nine differences only -0.147 and -0.08 are negative, with ranks 3 and 2, so the
      // positive ranks sum to 45 - 5.
      Assert.Equal(40.0, approx.Statistic);
      // A normal approximation with mean 22.5, variance 9 x 10 x 19 / 24 = 71.25 and a continuity
      // correction of 0.5 gives z = 17 / 8.441 and this p-value.
      Assert.Equal(0.0440109840129514, approx.P, 10);
      // 10 of the 512 sign patterns reach 40 or more.
      var exact = new WilcoxonSignedRankTest(x, y, 0.05, HypothesisType.TwoSided, true);
      Assert.Equal(20.0 / 512, exact.P, 12);
      // One-sided tails include the statistic: P(W >= 40), and P(W <= 5) with the pairs swapped.
      Assert.Equal(10.0 / 512, new WilcoxonSignedRankTest(x, y, 0.05, HypothesisType.Right, true).P, 12);
      Assert.Equal(10.0 / 512, new WilcoxonSignedRankTest(y, x, 0.05, HypothesisType.Left, true).P, 12);
    }

    [Fact]
    public void KruskalWallis()
    {
      var groups = new[]
      {
        new DoubleVector(2.9, 3.0, 2.5, 2.6, 3.2),
        new DoubleVector(3.8, 2.7, 4.0, 2.4),
        new DoubleVector(2.8, 3.4, 3.7, 2.2, 2.0),
      };
      var kw = new KruskalWallisTest(groups);
      Assert.Equal(0.771428571428571, kw.Statistic, 10);
      // With three groups the statistic is chi-square on 2 degrees of freedom, so p = e^(-0.7714 /
      // 2).
      Assert.Equal(0.679964773578894, kw.PValue, 10);
    }

    [Fact]
    public void FishersExactTest()
    {
      // One-sided in the direction of the association (a*d > b*c: right tail), and two-sided.
      Assert.Equal(0.0244755244755245, StatsFunctions.FishersExactTest(8, 2, 1, 5), 12);
      // The two-sided sum adds a = 3 (120 tables), the only other table no more likely than the
      // observed 270: 400 / 11440.
      Assert.Equal(0.034965034965035, StatsFunctions.FishersExactTest(8, 2, 1, 5, HypothesisType.TwoSided), 12);
    }
  }
}
