using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Base class of the partial least squares calculations that relate a predictor matrix X to a
  /// response matrix Y.
  /// </summary>
  [Serializable]
  public abstract class IPLS2Calc : ICloneable
  {
    /// <summary>
    /// Fits the model with the given number of components.
    /// </summary>
    public abstract void Calculate( DoubleMatrix X, DoubleMatrix Y, int numComponents );

    /// <summary>
    /// Predicts the response for one observation of the predictors.
    /// </summary>
    public abstract DoubleVector Predict( DoubleVector z );

    /// <summary>
    /// Predicts the responses for the rows of X.
    /// </summary>
    public abstract DoubleMatrix Predict( DoubleMatrix X );

    /// <summary>
    /// Gets the regression coefficients.
    /// </summary>
    public abstract DoubleMatrix Coefficients { get; }

    /// <summary>
    /// Gets the predictor scores, one column per component.
    /// </summary>
    public abstract DoubleMatrix PredictorScores { get; }

    /// <summary>
    /// Gets the predictor loadings, one column per component.
    /// </summary>
    public abstract DoubleMatrix PredictorLoadings { get; }

    /// <summary>
    /// Gets true if the last calculation succeeded.
    /// </summary>
    public abstract bool IsGood { get; }

    /// <summary>
    /// Gets a message describing the last calculation.
    /// </summary>
    public abstract string Message { get; }

    /// <summary>
    /// Returns a deep copy.
    /// </summary>
    public abstract object Clone();
  }
}
