using System;
using System.Linq;

using CenterSpace.NMath.Core;
using Tuple = System.Tuple;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Encapsulates a Type I ANOVA decomposition on unbalanced data.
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
  /// NMath Stats provides three two-factor ANOVA classes: <see cref="TwoWayAnovaBalanced" />, 
  /// which provides analysis for balanced data, and
  /// <see cref="TwoWayAnovaTypeI" /> and <see cref="TwoWayAnovaTypeII" />, which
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
  /// Type I analysis introduces each factor, along with any interactions, into the linear regression 
  /// model sequentially. The first factor is introduced and its sums of squares computed; then the
  /// second factor is introduced and its sum of squares computed; then the first-second interaction is
  /// introduced and its sum of squares computed.
  /// </para>
  /// </remarks>  
  /// 
  /// <seealso cref="TwoWayAnovaBase" />
  /// <seealso cref="TwoWayAnovaBalanced" />
  /// <seealso cref="TwoWayAnovaTypeII" />
  public class TwoWayAnovaTypeI : TwoWayAnovaUnbalanced
  {
    #region Constructors

    /// <summary>
    /// Performs a two-factor Type I ANOVA on the given unbalanced data.  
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
    public TwoWayAnovaTypeI( DataFrame data, int factorAColIndex, int factorBColIndex,
      int dataColIndex, bool fullIncrementalSumOfSquares = true )
    {
      // The return value is true when the cell sizes differ; balanced data takes the ordinary
      // balanced computation instead.
      bool unbalancedData = InitializeFactorsAndCellData( data, factorAColIndex,
        factorBColIndex, dataColIndex );

      // The interaction parameter count is the product of the per-factor counts, for example 2 × 3
      // = 6 for factors with 3 and 4 levels.
      numInteractionParams_ = numFactorAparams_ * numFactorBparams_;
      try
      {
        if ( unbalancedData )
        {
          if ( fullIncrementalSumOfSquares )
            GetFirstFactorSumOfSquares( data, factorAColIndex, factorBColIndex, dataColIndex );
          else
            GetFirstFactorQuickSumOfSquares( data, factorAColIndex, factorBColIndex, dataColIndex );
        }
        else
          ComputeBalancedAnova( data, factorAColIndex, factorBColIndex, dataColIndex );
      }
      catch ( InvalidArgumentException ex )
      {
        // Any invalid-argument failure from the regression is reported as a bad data column, with
        // the original exception kept as the inner exception.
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
      var ofLr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorA );
      var ofSlices = ofLr.ParamSlices;
      var tempSS = ComputeFactorSumsOfSquares( ofLr.Regression.RegressionMatrix,
        ofSlices.ParamOrder, ofLr.ParamSlices );

      var factorASS = new Tuple<Factor, DoubleVector>
        ( factorA_, tempSS[ofSlices.FactorAregressionSlice] );
      factorAparams_ = MakeFactorParameters( ofLr.Regression, tempSS,
        ofLr.ParamSlices.FactorAstartCol, factorA_ );

      // The regression is built in B, A order; its sums of squares are taken with B entering after
      // A and come back in the regression's own column layout.
      var bofLr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorB_FactorA );
      var bofSlices = GetParameterSlices( ParameterOrder.FactorA_FactorB );
      tempSS = ComputeFactorSumsOfSquares( bofLr.Regression.RegressionMatrix,
        bofSlices.ParamOrder, bofLr.ParamSlices );

      var factorBSS = new Tuple<Factor, DoubleVector>
        ( factorB_, tempSS[bofLr.ParamSlices.FactorBregressionSlice] );
      factorBparams_ = MakeFactorParameters( bofLr.Regression, tempSS,
        bofLr.ParamSlices.FactorBstartCol, factorB_ );

      // The interaction is evaluated from the fully ordered model, and its fit also supplies the
      // overall ANOVA, grand mean and intercept.
      var obfLr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.Interaction_FactorB_FactorA );
      var obfSlices = GetParameterSlices( ParameterOrder.Interaction_FactorB_FactorA );
      tempSS = ComputeFactorSumsOfSquares( obfLr.Regression.RegressionMatrix,
        obfSlices.ParamOrder, obfLr.ParamSlices );

      var interactionSS = tempSS[obfSlices.InteractionRegressionSlice];
      interactionParams_ = MakeInteractionParameters( obfLr.Regression, tempSS,
        obfLr.ParamSlices.InteractionStartCol );

      var anova = new LinearRegressionAnova( obfLr.Regression );
      anovaTable_ = new TwoWayAnovaUnbalancedTable( factorASS, factorBSS,
        interactionSS, ParameterOrder.FactorA_FactorB_Interaction, anova );

      // The grand mean is taken as the first parameter of this full model (the intercept), not as
      // the mean of the observations.
      grandMean_ = obfLr.Regression.Parameters[0];

      interceptParameter_ = new AnovaRegressionParameter( obfLr.Regression, 0, tempSS[0] );
    }

    /// <summary>
    /// This variant fits each model once and obtains each sum of squares by dropping trailing
    /// columns, so the parameters get NaN sums of squares.
    /// </summary>
    private void GetFirstFactorQuickSumOfSquares( DataFrame data, int factorAColIndex,
      int factorBColIndex, int dataColIndex )
    {
      // First, load the regression matrix with our initial factor order. 
      var lr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorA );

      // The mean is used to compute the intremental sum-of-squares in the loops below
      var observationsMean = NMathFunctions.Mean( observations_ );

      // Now compute SS for the Factor A.
      var factorAsumOfSq = IncrementalSumOfSquares( lr.Regression,
        numFactorAparams_, observations_, observationsMean );

      // Passing null gives each factor parameter a NaN sum of squares.
      factorAparams_ = MakeFactorParameters( lr.Regression, null,
        lr.ParamSlices.FactorAstartCol, factorA_ );

      // Load the regression with Factor A first, followed by Factor B
      lr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorA_FactorB );

      // The sum-of-squares for factor B alone is the total minus the
      // contribution from A.
      var factorBsumOfSq = IncrementalSumOfSquares( lr.Regression.RegressionMatrix,
        numFactorBparams_, observations_, observationsMean, factorB_, out factorBparams_ );

      // For the interaction, the sum of squares is the difference
      // between the full SS and the SS with the interaction terms
      // dropped.
      lr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorA_FactorB_Interaction );
      // The interaction terms are last in this order, so dropping them gives the interaction's
      // increment over A and B.
      double interactionSumOfSq = IncrementalSumOfSquares( lr.Regression,
        numInteractionParams_, observations_, observationsMean );

      interactionParams_ = MakeInteractionParameters( lr.Regression, null,
        lr.ParamSlices.InteractionStartCol );

      // Create an anova for the overall regression
      var anova = new LinearRegressionAnova( lr.Regression );

      // Create the unbalanced ANOVA Type I model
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
