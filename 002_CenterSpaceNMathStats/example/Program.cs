using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;

// Runs a few of the statistics library's jobs on a small data set of its own.
class Program
{
  static void Main()
  {
    // Flashover times (s) of two room layouts.
    double[] a = { 312, 298, 335, 301, 322, 310, 289, 327 };
    double[] b = { 281, 295, 276, 302, 288, 270, 291, 284 };

    Console.WriteLine( "Layout A: mean {0:F2}, sd {1:F2}, median {2:F2}, 90th percentile {3:F2}",
      StatsFunctions.Mean( a ), StatsFunctions.StandardDeviation( a, BiasType.Unbiased ),
      StatsFunctions.Percentile( a, 0.5 ), StatsFunctions.Percentile( a, 0.9 ) );
    Console.WriteLine( "Correlation of A and B: {0:F4}", StatsFunctions.Correlation( a, b ) );

    var t = new TwoSampleUnpairedTTest( a, b );
    Console.WriteLine( "Two-sample t test: t = {0:F4}, p = {1:F5}, reject at alpha {2}: {3}",
      t.Statistic, t.P, t.Alpha, t.Reject );

    var normal = new NormalDistribution( 300, 225 );
    Console.WriteLine( "Normal(300, variance 225): 5% and 95% quantiles {0:F2} and {1:F2}",
      normal.InverseCDF( 0.05 ), normal.InverseCDF( 0.95 ) );
    var ks = new OneSampleKSTest( a, normal );
    Console.WriteLine( "Kolmogorov-Smirnov test of A against it: D = {0:F4}, p = {1:F4}",
      ks.Statistic, ks.PValue );

    // Latin-hypercube style inputs with a rank correlation of about 0.8.
    DoubleMatrix inputs = StatsFunctions.CorrelatedRandomInputs( 200, 0.8,
      new RandGenMTwist( 7 ), new RandGenMTwist( 8 ) );
    Console.WriteLine( "Correlated inputs: Spearman rank correlation {0:F3}",
      StatsFunctions.Spearmans( inputs.Col( 0 ).ToArray(), inputs.Col( 1 ).ToArray() ) );
  }
}
