using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// One estimated parameter of a <see cref="LogisticRegression{ParameterCalc}"/>, with its
  /// standard error and Wald test of the hypothesis that the parameter is zero.
  /// </summary>
  /// <typeparam name="ParameterCalc">The parameter calculation of the regression.</typeparam>
  [Serializable]
  public class LogisticRegressionParameter<ParameterCalc> : ICloneable
    where ParameterCalc : ILogisticRegressionCalc, new()
  {
    private LogisticRegression<ParameterCalc> lr_;
    private int index_;
    private double value_;

    /// <summary>
    /// Describes parameter <paramref name="index"/> of the regression.
    /// </summary>
    /// <param name="lr">A fitted logistic regression.</param>
    /// <param name="index">The parameter position; 0 is the intercept if there is one.</param>
    public LogisticRegressionParameter( LogisticRegression<ParameterCalc> lr, int index )
    {
      lr_ = lr;
      index_ = index;
      value_ = lr.Parameters[index];
    }

    /// <summary>
    /// Gets the estimated value of the parameter.
    /// </summary>
    public double Value
    {
      get { return value_; }
    }

    /// <summary>
    /// Gets the standard error of the estimate: the square root of the diagonal element of the
    /// parameter covariance matrix (the inverse of the information matrix). NaN if the
    /// calculation provides no information matrix.
    /// </summary>
    public double StandardError
    {
      get
      {
        DoubleMatrix covariance = lr_.ParameterCovarianceMatrix;
        return covariance == null ? double.NaN : Math.Sqrt( covariance[index_, index_] );
      }
    }

    /// <summary>
    /// Gets the Wald statistic, the estimate over its standard error.
    /// </summary>
    public double Statistic
    {
      get { return value_ / StandardError; }
    }

    /// <summary>
    /// Gets the two-sided p-value of the Wald statistic from the standard normal distribution.
    /// </summary>
    public double StatisticPValue
    {
      get { return 2 * ( 1 - new NormalDistribution( 0, 1 ).CDF( Math.Abs( Statistic ) ) ); }
    }

    /// <summary>
    /// Returns a copy that describes the same parameter of the same regression.
    /// </summary>
    public object Clone()
    {
      return new LogisticRegressionParameter<ParameterCalc>( lr_, index_ );
    }
  }
}
