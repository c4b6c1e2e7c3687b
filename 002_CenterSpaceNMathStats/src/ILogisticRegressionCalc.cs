using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Computes the parameters of a logistic regression model. Used by
  /// <see cref="LogisticRegression{ParameterCalc}"/>.
  /// </summary>
  public interface ILogisticRegressionCalc : ICloneable
  {
    /// <summary>
    /// Computes the parameters that maximize the likelihood of the 0/1 observations y given the
    /// regression matrix X.
    /// </summary>
    DoubleVector CalculateParameters( DoubleMatrix X, DoubleVector y );

    /// <summary>
    /// Gets true if the last calculation succeeded.
    /// </summary>
    bool IsGood { get; }

    /// <summary>
    /// Gets a message describing the last calculation.
    /// </summary>
    string CalculationMessage { get; }

    /// <summary>
    /// Gets the information matrix at the computed parameters, or null if none is available.
    /// Its inverse is the covariance matrix of the parameters.
    /// </summary>
    DoubleMatrix InformationMatrix { get; }
  }
}
