using System;
using System.Collections.Generic;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats {

  /// <summary>
  /// One-sample Kolmogorov-Smirnov test: does a sample come from a given
  /// continuous distribution?
  /// </summary>
  /// <remarks>
  /// The statistic is the largest distance between the sample's empirical
  /// distribution function and the hypothesized CDF. The p-value uses the
  /// asymptotic Kolmogorov distribution with Stephens' small-sample
  /// correction of the scale.
  /// </remarks>
  [Serializable]
  public class OneSampleKSTest {

    private double alpha_ = 0.01;
    private int n_;
    private double statistic_;
    private double pValue_;

    #region Constructors

    /// <summary>
    /// Performs the test of the data against the distribution. NaN values are ignored.
    /// </summary>
    /// <param name="data">The sample.</param>
    /// <param name="distribution">The hypothesized distribution.</param>
    public OneSampleKSTest( double[] data, ProbabilityDistribution distribution ) {
      List<double> sorted = new List<double>();
      foreach( double x in data ) {
        if( !Double.IsNaN( x ) ) {
          sorted.Add( x );
        }
      }
      n_ = sorted.Count;
      // An empty sample has no empirical distribution to compare.
      if( n_ < 1 ) {
        throw new InvalidArgumentException( "The sample must hold at least one value that is not NaN." );
      }
      sorted.Sort();

      // The empirical CDF jumps from i/n to (i+1)/n at the i-th smallest value, so the largest
      // distance is found at one side of a jump.
      statistic_ = 0.0;
      for( int i = 0; i < n_; i++ ) {
        double f = distribution.CDF( sorted[i] );
        statistic_ = Math.Max( statistic_, Math.Max( (i + 1.0) / n_ - f, f - (double)i / n_ ) );
      }

      double sqrtN = Math.Sqrt( n_ );
      pValue_ = KolmogorovComplement( (sqrtN + 0.12 + 0.11 / sqrtN) * statistic_ );
    }

    #endregion  // Constructors

    #region Public Properties

    public double Alpha {
      set { alpha_ = value; }
      get { return alpha_; }
    }

    /// <summary>
    /// The Kolmogorov-Smirnov statistic D = sup |Fn(x) - F(x)|.
    /// </summary>
    public double Statistic {
      get { return statistic_; }
    }

    public double PValue {
      get { return pValue_; }
    }

    public bool Reject {
      // The comparison is strict, as in the other tests.
      get { return pValue_ < alpha_; }
    }

    #endregion  // Public Properties

    #region Private Methods

    /// <summary>
    /// Q(lambda) = 2 sum_{j>=1} (-1)^(j-1) exp(-2 j^2 lambda^2), the probability that the
    /// scaled statistic exceeds lambda.
    /// </summary>
    private static double KolmogorovComplement( double lambda ) {
      // Below about 0.2 the series converges too slowly to sum, and Q is 1 to many digits.
      if( lambda < 0.2 ) {
        return 1.0;
      }
      double sum = 0.0;
      double sign = 1.0;
      for( int j = 1; j <= 100; j++ ) {
        double term = sign * Math.Exp( -2.0 * j * j * lambda * lambda );
        sum += term;
        if( Math.Abs( term ) < 1e-16 * Math.Abs( sum ) ) {
          break;
        }
        sign = -sign;
      }
      return Math.Min( 1.0, Math.Max( 0.0, 2.0 * sum ) );
    }

    #endregion  // Private Methods
  }
}
