using System;
using System.Linq;

using CenterSpace.NMath.Core;
using Tuple = System.Tuple;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Performs Type II analysis of variance on two factors of unbalanced data. 
  /// </summary>
  /// <remarks>
  /// <para>
  /// This class defines a two-way ANOVA analysis which can be applied to unbalanced data.
  /// </para>
  /// <para>
  /// In an ANOVA, data (observations) are grouped based on the levels of one or two 
  /// categorical variables, referred to as factors. As the factors change, the effect 
  /// on the observations is measured. A one-way ANOVA studies the effect of a single 
  /// factor on the data; a two-way ANOVA studies the effect of two factors.
  /// </para>
  /// <para>
  /// NMath Stats provides three two-ANOVA classes: <see cref="TwoWayAnovaBalanced" />, 
  /// which provides analysis for balanced data, 
  /// and <see cref="TwoWayAnovaTypeI" /> and <see cref="TwoWayAnovaTypeII" />, which
  /// both provide analysis for unbalanced data. Analysis of unbalanced data uses one of three
  /// approaches: Type I, II, or III. Type III analysis is quite difficult to compute, and
  /// its results can be difficult to interpret (see Welham 1992, appendix I). Type I 
  /// ANOVA also provides results that are hard to interpret. Type II analysis is fairly 
  /// easy to compute and provides results that are as easy to interpret as possible given
  /// the mathematical constraints. Type II analysis is thus the 
  /// most commonly used approach. NMath Stats provides both Type I and Type II analyses. 
  /// For more information, refer to <i>Statistical Theory and Data Analysis II</i>, by 
  /// S.R. Searle, or <i>Variance Components</i>, by Searle, Casella, and McCulloch.
  /// </para>
  /// <para>
  /// Unlike Type I analysis, Type II analysis computes interactions before computing factor parameters. Thus, the
  /// second factor is introduced to the regression matrix, along with the interactions between the first and second
  /// factors, before measuring the effect of the first factor. Computing the main effect for each factor (the factor's sum
  /// of squares without any interactions) and the interaction term can be accomplished by removing each of the 
  /// interactions one at a time from the regression and calculating the incremental sum of squares.
  /// </para>
  /// </remarks>  
  /// 
  /// <seealso cref="TwoWayAnovaBase" />
  /// <seealso cref="TwoWayAnovaBalanced" />
  /// <seealso cref="TwoWayAnovaTypeI" />
  public class TwoWayAnovaTypeII : TwoWayAnovaUnbalanced
  {
    #region Constructors

    /// <summary>
    /// Performs a two-factor Type II ANOVA on the given data.  
    /// </summary>
    /// <param name="data">A data frame containing the ANOVA data.</param>
    /// <param name="factorAColIndex">The col index of the first 
    /// categorical variable.</param>
    /// <param name="factorBColIndex">The col index of the second 
    /// categorical variable.</param>
    /// <param name="dataColIndex">The col index of the data.</param>
    /// <param name="fullIncrementalSumOfSquares">If <see langword="true" />, then 
    /// the incremental sum of squares is calculated by completely recomputing
    /// the regression matrix with the factors in the new order. If 
    /// <see langword="false" />, the incremental sum of squares is computed by
    /// simply dropping out regression terms from the existing regression matrix.
    /// This can save time for large datasets, but introduces the danger of 
    /// minor roundoff errors when computing the incremental sum of squares.
    /// </param>
    public TwoWayAnovaTypeII( DataFrame data, int factorAColIndex, int factorBColIndex,
      int dataColIndex, bool fullIncrementalSumOfSquares = true )
    {
      bool unbalancedData = InitializeFactorsAndCellData( data, factorAColIndex,
        factorBColIndex, dataColIndex );

      // The interaction parameter count is the product of the per-factor counts.
      numInteractionParams_ = numFactorAparams_ * numFactorBparams_;
      try
      {
        if ( unbalancedData )
        {
          if ( fullIncrementalSumOfSquares )
            GetFirstFactorSumOfSquares( data, factorAColIndex, factorBColIndex, dataColIndex );
          else
            GetFirstFactorQuickSumOfSquares( data, factorAColIndex, factorBColIndex,
              dataColIndex );
        }
        else
          ComputeBalancedAnova( data, factorAColIndex, factorBColIndex, dataColIndex );
      }
      catch ( InvalidArgumentException ex )
      {
        // Any invalid-argument failure is re-raised as a bad data column, keeping the inner
        // exception.
        throw new InvalidArgumentException( "Bad dataframe column specified: " +
          data[dataColIndex].Label + ". Was the column specified " +
          "as numeric?", ex );
      }
    }

    #endregion // Constructors
    #region Private methods

    private void GetFirstFactorSumOfSquares( DataFrame data, int factorAColIndex,
      int factorBColIndex, int dataColIndex )
    {
      // Load regression matrix with the second factor first,
      // followed by the first factor
      TwoWayAnovaUnbalanced.OrderedLinearRegression lr = GetOrderedRegression( data,
        factorAColIndex, factorBColIndex, dataColIndex, ParameterOrder.FactorB_FactorA );

      var slices = lr.ParamSlices;
      var ss = ComputeFactorSumsOfSquares( lr.Regression.RegressionMatrix,
        slices.ParamOrder, slices );
      var factorASS = new Tuple<Factor, DoubleVector>( factorA_,
        ss[slices.FactorAregressionSlice] );

      factorAparams_ = MakeFactorParameters( lr.Regression, ss, slices.FactorAstartCol, factorA_ );

      // Compute the sums of squares with the columns in first factor, second factor order
      var ps = GetParameterSlices( ParameterOrder.FactorA_FactorB );
      ss = ComputeFactorSumsOfSquares( lr.Regression.RegressionMatrix,
        ps.ParamOrder, lr.ParamSlices );
      var factorBSS = new Tuple<Factor, DoubleVector>( factorB_,
        ss[lr.ParamSlices.FactorBregressionSlice] );

      factorBparams_ = MakeFactorParameters( lr.Regression, ss, lr.ParamSlices.FactorBstartCol, factorB_ );

      // The interaction model supplies the interaction sums of squares, the overall ANOVA, the
      // intercept and the grand mean.
      lr = GetOrderedRegression( data, factorAColIndex, factorBColIndex, dataColIndex,
        ParameterOrder.FactorA_FactorB_Interaction );

      slices = lr.ParamSlices;
      ss = ComputeFactorSumsOfSquares( lr.Regression.RegressionMatrix, slices.ParamOrder, slices );

      DoubleVector interactionSS = ss[slices.InteractionRegressionSlice];

      interactionParams_ = MakeInteractionParameters( lr.Regression, ss,
        lr.ParamSlices.InteractionStartCol );

      var anova = new LinearRegressionAnova( lr.Regression );

      anovaTable_ = new TwoWayAnovaUnbalancedTable( factorASS, factorBSS, interactionSS,
        ParameterOrder.FactorA_FactorB_Interaction, anova );

      // Index 0 holds the intercept term's sum of squares in the vector.
      interceptParameter_ = new AnovaRegressionParameter( lr.Regression, 0, ss[0] );
      grandMean_ = lr.Regression.Parameters[0];
    }

    /// <summary>
    /// The quick variant drops trailing columns instead of refitting, so the parameters get NaN
    /// sums of squares.
    /// </summary>
    private void GetFirstFactorQuickSumOfSquares( DataFrame data, int factorAColIndex,
      int factorBColIndex, int dataColIndex )
    {
      // Load the regression matrix with our initial factor order: B and A
      var lr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorB_FactorA );

      // The mean is used to compute the intremental sum-of-squares in the computations below.
      var observationsMean = NMathFunctions.Mean( observations_ );

      // Now compute the sum-of-squares for the Factor A.
      var factorAsumOfSq = IncrementalSumOfSquares( lr.Regression,
        numFactorAparams_, observations_, observationsMean );

      factorAparams_ = MakeFactorParameters( lr.Regression, null,
        lr.ParamSlices.FactorAstartCol, factorA_ );

      // Reorder the regression matrix columns corresponding to the parameters to have A 
      // first then B
      var fullRegMat = lr.Regression.RegressionMatrix;
      // The columns are copied into A, B order so that B becomes the trailing block to drop; the
      // matrix must be the same size as the source.
      var reorderedRegMat = new DoubleMatrix( fullRegMat.Rows, fullRegMat.Cols );
      ReorderRegressionMatrix( fullRegMat, ParameterOrder.FactorA_FactorB,
        lr.ParamSlices, reorderedRegMat );

      var factorBsumOfSq = IncrementalSumOfSquares( reorderedRegMat, numFactorBparams_,
        observations_, observationsMean, factorB_, out factorBparams_ );

      // Load the regression matrix with the factors followed by their interaction
      lr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorA_FactorB_Interaction );

      // The interaction columns are last, so its increment is adjusted for both factors.
      var interactionSumOfSq = IncrementalSumOfSquares( lr.Regression,
        numInteractionParams_, observations_, observationsMean );

      interactionParams_ = MakeInteractionParameters( lr.Regression, null,
        lr.ParamSlices.InteractionStartCol );

      var anova = new LinearRegressionAnova( lr.Regression );

      var factorASS = new Tuple<Factor, double>( factorA_, factorAsumOfSq );
      var factorBSS = new Tuple<Factor, double>( factorB_, factorBsumOfSq );

      anovaTable_ = new TwoWayAnovaUnbalancedTable( factorASS, factorBSS,
        interactionSumOfSq, ParameterOrder.FactorA_FactorB_Interaction, anova );

      // The intercept's sum of squares is not computed on this path.
      interceptParameter_ = new AnovaRegressionParameter( lr.Regression, 0, double.NaN );
      grandMean_ = lr.Regression.Parameters[0];
    }

    #endregion // Private methods
  }
}
