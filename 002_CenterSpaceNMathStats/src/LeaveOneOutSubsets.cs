using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Encapsulates a leave-one-out (LOO) approach to creating subsets for cross
  /// validation of a regression model.
  /// </summary>
  /// <remarks>
  /// The LOO approach implements the implementation of <c>PRESS</c>
  /// statistics.
  /// <para>Each predictor data vector is deleted in turn, with the response
  /// for the omitted sample predicted using the model fitted with the
  /// remaining observations.  The <c>PRESS</c> estimate is then
  /// \newline
  /// <c>PRESS = sum_{i = 1..n}( yhat_i - y_i )^2</c>,
  /// \newline
  /// where <c>yhat_i</c> is the LOO estimate of <c>y_i</c>.</para>
  ///
  /// <para>This particular form of cross validation is appropriate for
  /// smaller datasets; the model being cross-validated is trained on all but
  /// one data point.</para>
  ///
  /// <para>For complete information on how to cross-validate a model, see
  /// <c>CrossValidation</c>.</para>
  /// </remarks>
  /// <seealso cref="CrossValidation"/>
  [Serializable]
  public class LeaveOneOutSubsets : ICrossValidationSubsets, ICloneable
  {
    /// <summary>
    /// Clones the <c>LeaveOneOutSubsets</c>.
    /// </summary>
    ///
    /// <returns>A duplicate <c>LeaveOneOutSubsets</c>.</returns>
    public object Clone()
    {
      // The class has no state, so a new instance works as a copy.
      return new LeaveOneOutSubsets();
    }

    /// <summary>
    /// Returns a jagged matrix of subsets to be used for testing the
    /// prediction capabilities of a regression model. 
    /// </summary>
    ///
    /// <param name="predictorData">Data to be used to fit the
    /// regression model.  Rows correspond to observations and columns
    /// correspond to individual predictors.</param>
    /// <param name="responseData">Response data that corresponds to the
    /// predictors.</param>
    ///
    /// <returns>
    /// A jagged matrix (represented by an array of subsets, see 
    /// <c>Subset</c> for details on subset arrays) in which each subset is
    /// used to create a subsets of <c>predictorData</c> and
    /// <c>responseData</c> called testing samples (containing the subset
    /// observations themselves) and training samples (containing all others
    /// not in the subset). 
    /// </returns>
    public Subset[] GetTestingSubsets(DoubleMatrix predictorData,
      DoubleMatrix responseData)
    {
      // Only the row counts are checked; each row is taken as one observation in both matrices.
      if (predictorData.Rows != responseData.Rows)
      {
        throw new InvalidArgumentException(
          "predictorData and responseData don't have the same number of rows.");
      }

      // The number of columns makes no difference; only the row count decides how many subsets
      // there are.
      return GetSubsets(predictorData.Rows);
    }

    /// <summary>
    /// Returns a jagged data frame of subsets to be used for testing the
    /// prediction capabilities of a regression model. 
    /// </summary>
    ///
    /// <param name="responseData">Response data that corresponds to the
    /// predictors.</param>
    /// <param name="predictorData">Data to be used to fit the
    /// regression model.  Rows correspond to observations and columns
    /// correspond to individual predictors.</param>
    ///
    /// <returns>
    /// A jagged matrix (represented by an array of subsets, see 
    /// <c>Subset</c> for details on subset arrays) in which each subset is
    /// used to create a subsets of <c>predictorData</c> and
    /// <c>responseData</c> called testing samples (containing the subset
    /// observations themselves) and training samples (containing all others
    /// not in the subset). 
    /// </returns>
    public Subset[] GetTestingSubsets(DataFrame responseData,
      DataFrame predictorData)
    {
      // The DataFrame overload takes the response first and the predictors second, the reverse of
      // the matrix overload.
      if (predictorData.Rows != responseData.Rows)
      {
        throw new InvalidArgumentException(
          "predictorData and responseData don't have the same number of rows.");
      }

      return GetSubsets(predictorData.Rows);
    }

    /// <summary>
    /// This returns one subset for each observation, holding only that row index: 0, 1, ...
    /// samples-1. Zero samples gives an empty array.
    /// </summary>
    private Subset[] GetSubsets(int samples)
    {
      Subset[] subsets = new Subset[samples];
      for (int i = 0; i < samples; i++)
      {
        // Each testing subset holds exactly one row, and training uses all the rest, so n rows
        // lead to n model fits.
        subsets[i] = new Subset(1);
        subsets[i][0] = i;
      }
      return subsets;
    }
  }
}
