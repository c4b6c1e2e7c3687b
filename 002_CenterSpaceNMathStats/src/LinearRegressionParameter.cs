using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// One estimated parameter of a <see cref="LinearRegression"/>, with its standard error and
  /// t test of the hypothesis that the parameter is zero.
  /// </summary>
  /// <remarks>
  /// The values are taken from the regression when the object is made.
  /// </remarks>
  [Serializable]
  public class LinearRegressionParameter
  {
    private double value_;
    private double standardError_;
    private int degreesOfFreedom_;

    /// <summary>
    /// Describes parameter <paramref name="index"/> of the regression.
    /// </summary>
    /// <param name="lr">A fitted regression.</param>
    /// <param name="index">The parameter position; 0 is the intercept if there is one.</param>
    public LinearRegressionParameter( LinearRegression lr, int index )
    {
      value_ = lr.Parameters[index];
      degreesOfFreedom_ = lr.NumberOfObservations - lr.NumberOfParameters;
      // Var(b_i) = s^2 (X'X)^-1_ii with s^2 the residual variance.
      standardError_ = lr.IsGood ? Math.Sqrt( lr.Variance * lr.XTXInv[index, index] ) : double.NaN;
    }

    /// <summary>
    /// Gets the estimated value of the parameter.
    /// </summary>
    public double Value
    {
      get { return value_; }
    }

    /// <summary>
    /// Gets the standard error of the estimate.
    /// </summary>
    public double StandardError
    {
      get { return standardError_; }
    }

    /// <summary>
    /// Gets the t statistic, the estimate over its standard error.
    /// </summary>
    public double TStatistic
    {
      get { return value_ / standardError_; }
    }

    /// <summary>
    /// Gets the two-sided p-value of the t statistic, with n - p degrees of freedom. NaN when
    /// there are no degrees of freedom left.
    /// </summary>
    public double TStatisticPValue
    {
      get
      {
        if ( degreesOfFreedom_ <= 0 || double.IsNaN( TStatistic ) )
        {
          return double.NaN;
        }
        TDistribution t = new TDistribution( degreesOfFreedom_ );
        return 2 * ( 1 - t.CDF( Math.Abs( TStatistic ) ) );
      }
    }
  }
}
