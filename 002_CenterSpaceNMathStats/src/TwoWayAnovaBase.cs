using System;
using System.Linq;

using CenterSpace.NMath.Core;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Base class for <b>NMath Stats</b> two-way ANOVA analyses. This class provides
  /// access to the cell means and estimated regression parameters for the full model. 
  /// </summary>
  /// <remarks>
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
  /// both provide analysis for unbalanced data. There are three approaches to analyzing 
  /// unbalanced ANOVA, Type I, II, and III. Type III analysis is quite difficult, and
  /// its results can be difficult to interpret (see Welham 1992, appendix I). Type I 
  /// ANOVA also provides results that are hard to interpret. Type II analysis is fairly 
  /// easy to compute and provides results that are as easy to interpret rather 
  /// as possible in the mathematics of linear regression. Type II analysis is thus the 
  /// most commonly used approach. NMath Stats provides both Type I and Type II analyses. 
  /// For more information, refer to <i>Statistical Theory and Data Analysis II</i>, by 
  /// S.R. Searle, <i>Variance Components</i>, by Searle, Casella, and McCulloch.
  /// </para>
  /// </remarks>  
  /// 
  /// <seealso cref="TwoWayAnovaBalanced" />
  /// <seealso cref="TwoWayAnovaTypeI" />
  /// <seealso cref="TwoWayAnovaTypeII" />
  [Serializable]
  public abstract class TwoWayAnovaBase
  {
    #region Constructors

    /// <summary>
    /// Creates a new object by copying the given object. Used to support cloning.
    /// </summary>
    protected TwoWayAnovaBase( TwoWayAnovaBase other )
    {
      // The observations vector is shared with the source object, not copied, so both objects see
      // the same data.
      observations_ = other.observations_;

      // The cell array is rebuilt, but each cell column is shared with the source; callers of
      // GetCellData get a clone, so the shared columns are never handed out for modification.
      cells_ = new DFNumericColumn[other.cells_.GetLength( 0 ), other.cells_.GetLength( 1 )];
      for ( int i = 0; i < other.cells_.GetLength( 0 ); i++ )
        for ( int j = 0; j < other.cells_.GetLength( 1 ); j++ )
          cells_[i, j] = other.cells_[i, j];

      // Factors are cloned so that the copy does not share level arrays with the source.
      factorA_ = (Factor)other.factorA_.Clone();
      factorB_ = (Factor)other.factorB_.Clone();
    }

    /// <summary>
    /// Used by derived classes that set up the factors and cells themselves.
    /// </summary>
    protected TwoWayAnovaBase()
    { }

    /// <summary>
    /// Computes a <see cref="TwoWayAnovaBase" /> for the factors. 
    /// </summary>
    /// <param name="data">A data frame containing the ANOVA data.</param>
    /// <param name="factorAColIndex">The column index of the first factor.</param>
    /// <param name="factorBColIndex">The column index of the second factor.</param>
    /// <param name="dataColIndex">The column index of the data.</param> 
    public TwoWayAnovaBase( DataFrame data, int factorAColIndex, int factorBColIndex, int dataColIndex )
    {
      factorA_ = data.GetFactor( factorAColIndex );
      factorB_ = data.GetFactor( factorBColIndex );

      // The constructor requires balanced data; MakeCellData throws on imbalance, so its return
      // value is always false here and is discarded.
      MakeCellData( data, factorAColIndex, factorBColIndex, dataColIndex );
    }

    #endregion // Constructors

    #region Public methods   

    /// <summary>
    /// Returns the mean for the data corresponding to the 
    /// given level of two factors, specified by their names and levels.
    /// </summary>
    /// 
    /// <param name="factorAName">The name of the first factor.</param>
    /// <param name="factorALevel">A level of the first factor.</param>
    /// <param name="factorBName">The name of the second factor.</param>
    /// <param name="factorBLevel">A level of the second factor.</param>
    /// <returns>The mean of the data for the level.</returns>
    /// 
    public double GetMeanForCell( string factorAName, object factorALevel,
      string factorBName, object factorBLevel )
    {
      var cell = GetCellData( factorAName, factorALevel, factorBName, factorBLevel );
      return StatsFunctions.Mean( cell );
    }

    /// <summary>
    /// Returns the cell data corresponding to the given level of two factors, 
    /// specified by their names and levels, as a range proxy, <see cref="IDFColumn" />.
    /// </summary>
    /// 
    /// <param name="factorAName">The name of the first factor.</param>
    /// <param name="factorALevel">A level of the first factor.</param>
    /// <param name="factorBName">The name of the second factor.</param>
    /// <param name="factorBLevel">A level of the second factor.</param>
    /// <returns>The cell data of the first and second level.</returns>
    /// 
    public DFNumericColumn GetCellData( string factorAName, object factorALevel,
      string factorBName, object factorBLevel )
    {
      // Order the factors so that it can find classes specified in any order. 
      object levelA;
      object levelB;
      // If factorAName does not match factor A, the arguments are assumed to be given in B, A
      // order; a name matching neither factor is not rejected here, and the lookup only fails when
      // a level is missing.
      if ( factorAName.Equals( factorA_.Name ) )
      {
        levelA = factorALevel;
        levelB = factorBLevel;
      }
      else
      {
        levelA = factorBLevel;
        levelB = factorALevel;
      }

      // Levels are matched with Equals, so a level of a different boxed type (for example an int
      // instead of a double) is not found.
      int aIndex = Array.IndexOf( factorA_.Levels, levelA );
      int bIndex = Array.IndexOf( factorB_.Levels, levelB );

      // Check if the factor levels were found
      if ( aIndex < 0 || bIndex < 0 )
      {
        const string Msg = "{0} = {1} or {2} = {3} was not found.";
        throw new InvalidArgumentException( String.Format( Msg, factorAName, factorALevel, factorBName, factorBLevel ) );
      }

      // A clone is returned so that callers cannot alter the stored cell.
      return (DFNumericColumn)cells_[aIndex, bIndex].Clone();
    }

    /// <summary>
    /// Returns the mean for the data corresponding to the 
    /// given level of the factor, specified by name.
    /// </summary>
    /// 
    /// <param name="factorName">The factor's name.</param>
    /// <param name="factorLevel">A level of the factor.</param>      
    /// <returns>The mean of the data for the level.</returns>
    /// 
    /// <remarks>
    ///	<para>
    /// This function computes the mean of the data from a particular level of
    /// the given factor by averaging the means from all levels of the 
    /// other factors crossed with the given factor level.
    /// </para>
    /// </remarks>   
    public double GetMeanForFactorLevel( string factorName, object factorLevel )
    {
      double meanResult = 0.0;
      if ( factorName.Equals( factorA_.Name ) )
      {
        int indexA = Array.IndexOf( factorA_.Levels, factorLevel );
        if ( indexA < 0 )
          throw new InvalidArgumentException( "Factor level " + 
            (factorLevel != null ? factorLevel.ToString() : null) + 
            " not found in factor " + factorName + "." );

        // This is the unweighted mean of the cell means, so every cell counts equally whatever its
        // size. For example, cell means 2 and 4 with sizes 1 and 3 give 3, not 3.5. An empty cell
        // makes its mean NaN, and the result is then NaN.
        for ( int j = 0; j < factorB_.NumberOfLevels; j++ )
          meanResult += StatsFunctions.Mean( cells_[indexA, j] );
        meanResult /= factorB_.NumberOfLevels;
      }
      else if ( factorName.Equals( factorB_.Name ) )
      {
        int indexB = Array.IndexOf( factorB_.Levels, factorLevel );
        if ( indexB < 0 )
          throw new InvalidArgumentException( "Factor level " + 
            (factorLevel != null ? factorLevel.ToString() : null) + 
            " not found in factor " + factorName + "." );

        for ( int i = 0; i < factorA_.NumberOfLevels; i++ )
          meanResult += StatsFunctions.Mean( cells_[i, indexB] );

        meanResult /= factorA_.NumberOfLevels;
      }
      else
        throw new InvalidArgumentException( "Factor " + factorName + " not found." );

      return meanResult;
    }

    #endregion // Public methods
    #region Public abstract properties

    /// <summary>
    /// Returns the overall mean (intercept) of the dependent variable
    /// computed by the model.
    /// </summary>
    public abstract double GrandMean { get; }

    /// <summary>
    /// Returns the intercept parameter.
    /// </summary>
    public abstract AnovaRegressionParameter RegressionInterceptParameter { get; }

    #endregion // Public abstract properties

    #region Protected methods

    // Computes the Sum of Squares for each term of the linear model encoded
    // in the regression matrix.
    protected virtual DoubleVector ComputeFactorSumsOfSquares( DoubleMatrix regressionMatrix )
    {
      // There is an element for each term, including the intercept, which is 
      // the first element.
      var factorSumsOfSquares = new DoubleVector( regressionMatrix.Cols + 1 );

      var lr = new LinearRegression();

      // Compute the intercept's sum of squares
      lr.SetRegressionData( regressionMatrix[Slice.All, new Slice( 0, 1 )],
        observations_, true );
      var obsMean = NMathFunctions.Mean( lr.Observations );
      var predObs = lr.PredictedObservations( lr.PredictorMatrix );
      double ssTotalWithIntercept = 0;
      foreach ( double predOb in predObs )
      {
        var diff = predOb - obsMean;
        ssTotalWithIntercept += (diff * diff);
      }

      lr.SetRegressionData( regressionMatrix[Slice.All, new Slice( 0, 1 )],
        observations_, false );
      obsMean = NMathFunctions.Mean( lr.Observations );
      predObs = lr.PredictedObservations( lr.PredictorMatrix );
      double ssTotalWithoutIntercept = 0;
      foreach ( double predOb in predObs )
      {
        var diff = predOb - obsMean;
        ssTotalWithoutIntercept += (diff * diff);
      }
      // The comparison is against the observation mean, so with the intercept the fitted values
      // equal the mean and this difference measures what the intercept column itself explains.
      factorSumsOfSquares[0] = ssTotalWithoutIntercept - ssTotalWithIntercept;

      // The reused variable now holds the running regression sum of squares of the columns added
      // so far.
      ssTotalWithIntercept = 0;
      var ss = new Slice( 0, 1 );

      for ( int i = 0; i < regressionMatrix.Cols; i++ )
      {
        // The slice grows to columns 0 through i, so each term's sum of squares is the increase
        // from adding column i. These are sequential (Type I) sums that depend on column order.
        ss.Set( 0, i + 1, 1 );

        // Perform regression on this segment of the matrix
        lr.SetRegressionData( regressionMatrix[Slice.All, ss],
          observations_, true );
        // A rank-deficient slice stops the whole computation instead of producing a partial
        // vector.
        if ( !lr.IsGood )
          throw new NMathException( "Could not perform the linear regression." );

        // Compute the ANOVA on this regression
        var anova = new LinearRegressionAnova( lr );

        // Example: if cumulative regression sums are 10, 14 and 15, the terms get 10, 4 and 1.
        factorSumsOfSquares[i + 1] = anova.RegressionSumOfSquares -
          ssTotalWithIntercept;
        ssTotalWithIntercept = anova.RegressionSumOfSquares;
      }

      return factorSumsOfSquares;
    }

    // Computes the Sum of Squares for the given model provided is comprised of
    // blocks of terms (i.e. levels of parameter-grouped factors).
    protected virtual DoubleVector ComputeFactorSumsOfSquares( LinearRegression lr,
      int numFirstFactors, int numSecondFactors, int numThirdFactors )
    {
      // Every sum of squares below is measured about this one mean, so the differences between
      // models are consistent.
      var obsMean = NMathFunctions.Mean( observations_ );

      // This matrix defines the full regression
      var b = lr.Parameters;
      var rm = lr.RegressionMatrix;

      var predObs = NMathFunctions.Product( rm, b );
      var fullSumSq = RegressionMath.TotalSumOfSquares( predObs.DataBlock.Data, obsMean );

      var regressionMath = new RegressionMath();

      // Regression with 1st set of factors removed
      var sliceFactorAwithIntercpt = new Slice( 0, rm.Cols - numThirdFactors );
      var X = rm[Slice.All, sliceFactorAwithIntercpt];
      b = regressionMath.ComputeParameters( X, observations_, true );
      predObs = NMathFunctions.Product( X, b );
      var sumSqFactorAwithIntercpt = RegressionMath.TotalSumOfSquares( predObs.DataBlock.Data, obsMean );

      // Since the full SS includes both the 1st and 2nd factors, we
      // substract out the one with the 2nd set of factors removed to
      // get the value for this factor duo.
      var sumSqFactorA = fullSumSq - sumSqFactorAwithIntercpt;


      // Regression with first and second set of factors removed
      sliceFactorAwithIntercpt.Set( 0, rm.Cols - numSecondFactors - numThirdFactors, 1 );
      var Y = rm[Slice.All, sliceFactorAwithIntercpt];
      b = regressionMath.ComputeParameters( Y, observations_, true );
      predObs = NMathFunctions.Product( Y, b );
      var sumSqFirstSecondFactorswithIntercpt =
        RegressionMath.TotalSumOfSquares( predObs.DataBlock.Data, obsMean );

      var sumSqFactorB = (sumSqFactorAwithIntercpt - sumSqFirstSecondFactorswithIntercpt);

      // The leading block, including the intercept, is not separated from the intercept's own sum
      // of squares.
      var sumSqInteractionWithIntercpt = sumSqFirstSecondFactorswithIntercpt;

      // Results are in reverse column-block order: leading block, middle block, trailing block.
      return new DoubleVector( new double[] 
      {
        sumSqInteractionWithIntercpt, sumSqFactorB, sumSqFactorA,
      } );
    }

    protected AnovaRegressionFactorParam[] MakeFactorParameters( LinearRegression lr,
      DoubleVector parameterSumsOfSquares, int sumOfSquaresIndex, Factor factor )
    {
      // One parameter per level except the last, which is the baseline level with no column of its
      // own.
      var rv = new AnovaRegressionFactorParam[factor.NumberOfLevels - 1];
      int index = 0;

      for ( int i = 0; i < factor.NumberOfLevels - 1; i++ )
      {
        // A null vector means the sums of squares were not computed per parameter, and each
        // parameter gets NaN.
        double ss = parameterSumsOfSquares == null ? double.NaN :
          parameterSumsOfSquares[sumOfSquaresIndex];
        rv[index++] = new AnovaRegressionFactorParam( lr, sumOfSquaresIndex, ss,
          factor.Name, factor.Levels[i], 1.0 );

        sumOfSquaresIndex++;
      }

      return rv;
    }

    // Determines SST, sum of squares for the intercept parameter. Intercept parameter
    // is column 0.
    protected double InterceptParameterSumOfSquares( DoubleMatrix regressionMatrix,
      double observationsMean )
    {
      double SST_1; // Total SS without the intercept column
      double SST_0; // Total SS with the intercept column

      // First compute the SST without the intercept column
      var X = regressionMatrix[Slice.All, new Slice( 1, 1 )];
      var lr = new LinearRegression( X, observations_, false );
      var predObs = lr.PredictedObservations( lr.PredictorMatrix );
      SST_1 = 0.0;
      foreach ( double predOb in predObs )
      {
        var diff = predOb - observationsMean;
        SST_1 += (diff * diff);
      }

      // Then compute SST with the intercept column
      X = regressionMatrix[Slice.All, new Slice( 0, 2 )];
      lr.SetRegressionData( X, observations_, false );
      predObs = lr.PredictedObservations( lr.PredictorMatrix );
      SST_0 = 0.0;
      foreach ( double predOb in predObs )
      {
        var diff = predOb - observationsMean;
        SST_0 += (diff * diff);
      }

      // SS for the intercept is the difference
      return SST_0 - SST_1;
    }

    protected AnovaRegressionInteractionParam[] MakeInteractionParameters( LinearRegression lr,
      DoubleVector parameterSumsOfSquares, int sumOfSquaresIndex )
    {
      // The array has (a-1)(b-1) entries, in row-major order over the non-baseline levels; the
      // sum-of-squares index advances in that same order.
      var rv = new AnovaRegressionInteractionParam
        [(factorA_.Levels.Length - 1) * (factorB_.Levels.Length - 1)];

      // We skip the last level of each factor because these are the baseline levels and 
      // they are dependent on the other levels.
      int index = 0;
      for ( int i = 0; i < factorA_.Levels.Length - 1; i++ )
      {
        for ( int j = 0; j < factorB_.Levels.Length - 1; j++ )
        {
          double ss = parameterSumsOfSquares == null ? double.NaN :
            parameterSumsOfSquares[sumOfSquaresIndex];
          rv[index++] = new AnovaRegressionInteractionParam( lr, sumOfSquaresIndex, ss,
            factorA_.Name, factorA_.Levels[i], factorB_.Name, factorB_.Levels[j] );

          sumOfSquaresIndex++;
        }
      }

      return rv;
    }

    // Splits the data into smaller pieces based on where the factor labels change. Returns 'true'
    // if the data was unbalanced.
    protected bool MakeCellData( DataFrame data, int factorAColIndex, int factorBColIndex,
      int dataColIndex, bool requireBalancedData = true )
    {
      // check for blanks in data
      if ( StatsFunctions.NaNCheck( data[dataColIndex] ) )
        throw new InvalidArgumentException( "NMathStats does not support blanks in factor-based data." +
          "Please clean up the data." );

      // The grouping is by factor level pairs, so the observations of a cell do not have to be
      // next to each other.
      Subset[,] index = Subset.GetGroupings( factorA_, factorB_ );

      cells_ = new DFNumericColumn[factorA_.NumberOfLevels, factorB_.NumberOfLevels];

      // Break up test data into groups by the factor labels
      Subset temp;
      bool rv = false;
      for ( int i = 0; i < factorA_.NumberOfLevels; i++ )
      {
        for ( int j = 0; j < factorB_.NumberOfLevels; j++ )
        {
          temp = index[i, j];
          // A cell counts as unbalanced if it is empty or differs in size from cell [0,0]. When
          // the data is allowed to be unbalanced, empty cells are still stored.
          if ( temp.Length == 0 || temp.Length != index[0, 0].Length )
          {
            // When balanced data is required, this throws on the first mismatch, leaving cells_
            // partly filled.
            if ( requireBalancedData )
              throw new NMathException( "Data is not balanced." );
            else
              rv = true;
          }

          // Columns that are not numeric are wrapped in a numeric column labelled "Data".
          if (data[dataColIndex, temp] is DFNumericColumn)
            cells_[i, j] = (DFNumericColumn)data[dataColIndex, temp];
          else
            cells_[i, j] = new DFNumericColumn("Data", data[dataColIndex, temp]);
        }
      }

      return rv;
    }

    #endregion // Protected methods

    #region Protected fields

    protected DoubleVector observations_;
    protected DFNumericColumn[,] cells_;
    protected Factor factorA_;
    protected Factor factorB_;

    #endregion // Protected fields
  }
}
