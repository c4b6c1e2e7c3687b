#pragma warning disable 618 // the obsolete special-function wrappers are a job of their own
using System;
using System.Linq;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;
using CenterSpace.NMath.Stats;
using Xunit;

namespace NMathStats.Tests
{
  // Expected values were worked out by hand or with an independent arbitrary-precision
  // computation.
  public class StatsFunctionsTests
  {
    static readonly double[] X = { 9, 2, 5, 4, 7, 4, 5, 4 };

    [Fact]
    public void DescriptiveStatistics()
    {
      Assert.Equal(5.0, StatsFunctions.Mean(X), 12);
      Assert.Equal(4.0, StatsFunctions.Variance(X, BiasType.Biased), 12);
      Assert.Equal(32.0 / 7, StatsFunctions.Variance(X, BiasType.Unbiased), 12);
      // Sorted: 2 4 4 4 5 5 7 9; 0.9 falls at position 6.3, between 7 and 9.
      double[] copy = (double[])X.Clone();
      Assert.Equal(7.6, StatsFunctions.Percentile(copy, 0.9), 12);
      Assert.Equal(4.5, StatsFunctions.Percentile(copy, 0.5), 12);
      // One value has no spread to rank in: 0/0, returned without endless recursion.
      Assert.True(double.IsNaN(StatsFunctions.PercentileRank(new double[] { 3 }, 3)));
      // The program reads its sorted array again after asking for percentiles.
      Assert.Equal(X, copy);
    }

    [Fact]
    public void ConditionalAggregates()
    {
      Assert.Equal(4, StatsFunctions.CountIf(new DoubleVector(X), x => x > 4));
      Assert.Equal(26.0, StatsFunctions.SumIf(X, x => x > 4), 12);
      double[] weights = { 1, 1, 1, 1, 1, 1, 1, 10 };
      Assert.Equal(13.0, StatsFunctions.SumIf(X, x => x < 5, weights), 12);
      // Half of the weight 6 is reached just before the last value, so the median lies midway
      // between 3 and 4.
      Assert.Equal(3.5, StatsFunctions.WeightedMedian(new double[] { 4, 1, 3, 2 }, new double[] { 3, 1, 1, 1 }), 12);
    }

    [Fact]
    public void CorrelationAndCovariance()
    {
      double[] x = { 1, 2, 3, 4, 5 }, y = { 2, 4, 5, 4, 5 };
      Assert.Equal(0.774596669241483, StatsFunctions.Correlation(x, y), 12);
      Assert.Equal(1.5, StatsFunctions.Covariance(x, y, BiasType.Unbiased), 12);
      Assert.Equal(1.2, StatsFunctions.Covariance(x, y, BiasType.Biased), 12);

      var m = new DoubleMatrix(5, 3);
      for (int i = 0; i < 5; i++) { m[i, 0] = x[i]; m[i, 1] = y[i]; m[i, 2] = 3.0; }
      DoubleSymmetricMatrix c = StatsFunctions.CorrelationMatrix(m);
      Assert.Equal(1.0, c[0, 0], 12);
      Assert.Equal(0.774596669241483, c[1, 0], 12);
      // A constant column has no correlation with anything.
      Assert.True(double.IsNaN(c[0, 2]) && double.IsNaN(c[2, 2]));
    }

    [Fact]
    public void SpearmanMatrix()
    {
      double[,] data = { { 3.1, 10.2, 7.7 }, { 1.4, 12.9, 2.2 }, { 5.9, 11.1, 9.0 }, { 2.6, 15.3, 4.1 },
                         { 7.5, 9.8, 8.4 }, { 4.2, 14.0, 3.3 }, { 6.8, 8.1, 6.6 }, { 0.9, 13.6, 1.5 } };
      var m = new DoubleMatrix(8, 3);
      for (int i = 0; i < 8; i++) for (int j = 0; j < 3; j++) m[i, j] = data[i, j];
      DoubleMatrix r = StatsFunctions.Spearmans(m);
      // 1 - 6 sum(d^2) / (8 (8^2 - 1)) with sum(d^2) = 140, 18 and 132.
      double[] expected = { -2.0 / 3, 11.0 / 14, -4.0 / 7 };
      int k = 0;
      for (int i = 0; i < 3; i++)
        for (int j = i + 1; j < 3; j++, k++)
        {
          Assert.Equal(expected[k], r[i, j], 12);
          Assert.Equal(StatsFunctions.Spearmans(m.Col(i), m.Col(j)), r[i, j], 12);
          Assert.Equal(r[i, j], r[j, i], 12);
        }
    }

    [Fact]
    public void RanksAndSorting()
    {
      Assert.Equal(new[] { 9.0, 7, 5, 5, 4, 4, 4, 2 }, StatsFunctions.Sort(X, SortingType.Descending));
      // Ties share the rank of the first of them.
      Assert.Equal(new[] { 8, 1, 5, 2, 7, 2, 5, 2 }, StatsFunctions.Ranks(X, SortingType.Ascending));
    }

    [Fact]
    public void SpecialFunctions()
    {
      Assert.Equal(0.5248, StatsFunctions.IncompleteBeta(2, 3, 0.4), 10);
      // P(2, x) = 1 - e^-x (1 + x)
      Assert.Equal(0.442174599628925, StatsFunctions.IncompleteGamma(2, 1.5), 10);
      Assert.Equal(1 - 0.442174599628925, StatsFunctions.IncompleteGammaComplement(2, 1.5), 10);
      Assert.Equal(10.0, StatsFunctions.Binomial(5, 2), 10);
    }

    [Fact]
    public void CorrelatedRandomInputs()
    {
      const int n = 300;
      DoubleMatrix r = StatsFunctions.CorrelatedRandomInputs(n, 0.7, new RandGenMTwist(1), new RandGenMTwist(2));
      double[] a = r.Col(0).ToArray(), b = r.Col(1).ToArray();
      Assert.InRange(StatsFunctions.Spearmans(a, b), 0.65, 0.75);

      // Only the pairing changes: each column keeps the values drawn for it.
      var rng = new RandGenMTwist(1);
      double[] drawn = Enumerable.Range(0, n).Select(i => rng.NextDouble()).OrderBy(v => v).ToArray();
      Assert.Equal(drawn, a.OrderBy(v => v).ToArray());

      // A correlation of one (not positive definite) pairs the values in the same rank order.
      r = StatsFunctions.CorrelatedRandomInputs(n, 1.0, new RandGenMTwist(1), new RandGenMTwist(2));
      Assert.Equal(1.0, StatsFunctions.Spearmans(r.Col(0).ToArray(), r.Col(1).ToArray()), 10);
    }

    [Fact]
    public void ErrorPaths()
    {
      Assert.Throws<InvalidArgumentException>(() => StatsFunctions.Percentile(X, 1.5));
      var e = Assert.Throws<InvalidArgumentException>(() =>
        StatsFunctions.CorrelatedRandomInputs(10, 2.0, new RandGenMTwist(1), new RandGenMTwist(2)));
      Assert.Contains("2", e.Message);
      Assert.Throws<InvalidArgumentException>(() => StatsFunctions.FishersExactTest(new int[3, 2]));
      Assert.Throws<InvalidArgumentException>(() => new OneSampleTTest(new[] { 1.0 }, 0));
    }
  }
}
