using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Splits a data set into the testing subsets of a cross validation.
  /// </summary>
  public interface ICrossValidationSubsets
  {
    /// <summary>
    /// Returns the row subsets to be held out for testing, one per fold.
    /// </summary>
    /// <param name="predictorData">Predictor values, one row per observation.</param>
    /// <param name="responseData">Response values, one row per observation.</param>
    Subset[] GetTestingSubsets( DoubleMatrix predictorData, DoubleMatrix responseData );
  }
}
