using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents the result of a two-way analysis of variance on two factors.
  /// </summary>
  /// <remarks>
  /// <para>See the abstract base class <see cref="TwoWayAnovaBase"/> for
  /// details on two-way analysis of variance. The sums of squares are computed
  /// by fitting a linear regression model to the coded factor levels.
  /// </para>
  /// 
  /// <para>
  /// See <see cref="CenterSpace.NMath.Stats.OneWayAnova"/> for a description of how to
  /// use Anova-related classes in NMath.
  /// </para>
  /// </remarks>
  /// 
  /// <seealso cref="CenterSpace.NMath.Stats.OneWayAnova">
  /// <c>OneWayAnova</c> for an example of how to use analysis of variance classes.
  /// </seealso>
  [Serializable]
  public class TwoWayAnova : TwoWayAnovaBase, ICloneable
  {
    #region Protected Member Variables

    protected DoubleMatrix regressionMatrix_;
    protected LinearRegression lr_;
    protected LinearRegressionAnova lrAnova_;
    protected DoubleVector parameterSumsOfSquares_;

    protected TwoWayAnovaTable anovaTable_;

    protected AnovaRegressionFactorParam[] factorParameters_;
    protected AnovaRegressionInteractionParam[] interactionParameters_;

    protected AnovaRegressionParameter interceptParameter_;

    #endregion

    #region Constructors

    /// <summary>
    /// Construct a <c>TwoWayAnova</c> object given data.
    /// </summary>
    /// <param name="data">A data frame containing two factors and one numeric data
    /// column.  <paramref name="data"/> cannot have missing values.</param>
    /// <param name="factorAColIndex">The column index of the first factor.</param>
    /// <param name="factorBColIndex">The column index of the second factor.</param>
    /// <param name="dataColIndex">The column index of the data.</param>
    /// <exception cref="InvalidArgumentException">Thrown if one of the cells contains no
    /// observations.</exception>
    /// <exception cref="NMathStatsException">Thrown if
    /// <paramref name="factorAColIndex"/>, <paramref name="factorBColIndex"/>, or
    /// <paramref name="dataColIndex"/> cannot be resolved to a Factor. </exception>
    /// <exception cref="NMathException">Thrown if <paramref name="data"/> contains missing
    /// values.</exception>
    public TwoWayAnova(DataFrame data, int factorAColIndex,
      int factorBColIndex, int dataColIndex)
      : base(data, factorAColIndex, factorBColIndex, dataColIndex)
    {

      // Wraps any cell failure so the message names the data column; the original exception is
      // kept as the inner exception.
      try
      {
        ComputeAnova(
          data, factorAColIndex, factorBColIndex, dataColIndex);
      }
      catch (InvalidArgumentException ex)
      {
        throw new InvalidArgumentException(
          "Not all cells were able to be computed for " +
          data[dataColIndex].Label + ".", ex);
      }

    }
  
    protected TwoWayAnova()
      : base()
    {
    }
  #endregion

    #region Properties

    /// <summary>
    /// Returns the anova table.
    /// </summary>
    public TwoWayAnovaTable AnovaTable
    {
      get
      {
        return anovaTable_;
      }
    }

    /// <summary>
    /// Returns the mean of the observations.
    /// </summary>
    public override double GrandMean
    {
      get
      {
        // The regression is fit with an intercept on effect-coded columns, so parameter 0 is the
        // intercept, which this reports as the mean.
        return lr_.Parameters[0];
      }
    }

    /// <summary>
    /// Returns the regression parameters for every level of the two regression factors.
    /// </summary>
    /// <seealso cref="GetRegressionFactorParameter"/>
    public AnovaRegressionFactorParam[] RegressionFactorParameters
    {
      get
      {
        // Built lazily on first access, because parameterSumsOfSquares_ and lr_ only exist after
        // ComputeAnova has run.
        if (factorParameters_ == null)
        {
          GetRegressionFactorParameters();
        }
        return factorParameters_;
      }
    }

    /// <summary>
    /// Returns the regression parameters for every interaction level of the two regression factors.
    /// </summary>
    /// <seealso cref="GetRegressionInteractionParameter"/>
    public AnovaRegressionInteractionParam[] RegressionInteractionParameters
    {
      get
      {
        if (interactionParameters_ == null)
        {
          GetRegressionInteractionParameters();
        }
        return interactionParameters_;
      }
    }

    /// <summary>
    /// Returns the parameter corresponding to the intercept term of the linear
    /// regression.
    /// </summary>
    /// <seealso cref="NMath.Stats.AnovaRegressionParameter"/>
    /// <seealso cref="NMath.Stats.OneWayAnova.RegressionInterceptParameter"/>
    public override AnovaRegressionParameter RegressionInterceptParameter
    {
      get
      {
        if (interceptParameter_ == null)
        {
          CreateRegressionParameters();
        }
        return interceptParameter_;
      }
    }
    #endregion

    #region Methods

    /// <summary>
    /// Returns an AnovaRegressionFactorParam corresponding to <paramref name="factorLevel"/>
    /// of factor <paramref name="factorName"/>. 
    /// </summary>
    /// <param name="factorName">The name of the factor of interest.</param>
    /// <param name="factorLevel">A factor level of interest.</param>
    /// <returns>An AnovaRegressionFactorParam corresponding to <paramref name="factorLevel"/> or
    /// <c>null</c> if <paramref name="factorLevel"/> not found in factor.</returns>
    public AnovaRegressionFactorParam GetRegressionFactorParameter(string factorName, object factorLevel)
    {
      AnovaRegressionFactorParam[] factorParams = RegressionFactorParameters;

      foreach(AnovaRegressionFactorParam param in factorParams )
      {
        // Both the name and the level must match. Levels are compared with object.Equals, so a
        // level given as a different boxed type will not match.
        if (param.FactorName.Equals(factorName))
        if (param.FactorLevel.Equals(factorLevel))
        {
          return param;
        }
      }

      // The last level of each factor has no parameter under effect coding, so asking for it
      // returns null.
      return null;
    }

    /// <summary>
    /// Returns the AnovaRegressionInteractionParam corresponding to the levels of <paramref name="factorAName"/>
    /// and <paramref name="factorBName"/>. 
    /// </summary>
    /// <param name="factorAName">The name of the first factor.</param>
    /// <param name="factorBName">The name of the second factor.</param>
    /// <param name="factorALevel">The level of the first factor.</param>
    /// <param name="factorBLevel">The level of the second factor.</param>
    /// <returns>An AnovaRegressionInteractionParam or <c>null</c> if 
    /// <paramref name="factorAName"/>, 
    /// <paramref name="factorBName"/>, <paramref name="factorALevel"/>, 
    /// <paramref name="factorBLevel"/> do not uniquely identify an interaction parameter.</returns>
    public AnovaRegressionInteractionParam GetRegressionInteractionParameter(string factorAName, object factorALevel, string factorBName, object factorBLevel)
    {
      AnovaRegressionInteractionParam[] interactionParams = RegressionInteractionParameters;

      foreach (AnovaRegressionInteractionParam interaction in interactionParams )
      {
        if (interaction.FactorAName.Equals(factorAName))
        if (interaction.FactorALevel.Equals(factorALevel))
        if (interaction.FactorBName.Equals(factorBName))
        if (interaction.FactorBLevel.Equals(factorBLevel))
        {
          return interaction;
        }

        // The pair is also accepted with A and B swapped, so callers need not know which factor
        // was stored first.
        if (interaction.FactorAName.Equals(factorBName))
        if (interaction.FactorALevel.Equals(factorBLevel))
        if (interaction.FactorBName.Equals(factorAName))
        if (interaction.FactorBLevel.Equals(factorALevel))
        {
          return interaction;
        }
      }

      return null;
    }

    /// <summary>
    /// Deep-copy clone.
    /// </summary>
    public virtual object Clone()
    {
      TwoWayAnova twoWayAnovaClone = new TwoWayAnova();
      twoWayAnovaClone.regressionMatrix_ = 
        (DoubleMatrix) regressionMatrix_.Clone();
      // The observations vector and the cells are shared with the clone, not copied.
      twoWayAnovaClone.observations_ = observations_; 
      twoWayAnovaClone.lr_ = (LinearRegression) lr_.Clone();
      twoWayAnovaClone.cells_ = new DFNumericColumn[cells_.GetLength(0), cells_.GetLength(1)];
      for ( int i = 0; i < cells_.GetLength(0); i++ )
        for ( int j = 0; j < cells_.GetLength(1); j++ )
          twoWayAnovaClone.cells_[i,j] = cells_[i,j];
      twoWayAnovaClone.factorA_ = 
        (Factor) factorA_.Clone();
      twoWayAnovaClone.factorB_ = 
        (Factor) factorB_.Clone();
      twoWayAnovaClone.lrAnova_ = 
        (LinearRegressionAnova) lrAnova_.Clone();
      // The sums-of-squares vector is shared by reference with the clone.
      twoWayAnovaClone.parameterSumsOfSquares_ = parameterSumsOfSquares_;
      twoWayAnovaClone.anovaTable_ = 
        (TwoWayAnovaTable) anovaTable_.Clone();
      return twoWayAnovaClone;
    }
 
    /// <summary>
    /// Returns a string suitable for printing.
    /// </summary>
    /// <returns>a string</returns>
    public override string ToString( )
    {
      return AnovaTable.ToString();
    }
 
    #endregion

    #region Protected Methods

    /// <summary>
    /// Initializes fields.
    /// </summary>
    protected virtual void GetRegressionFactorParameters()
    {
      // Index 0 holds the intercept, so the factor parameters start at 1.
      factorParameters_ = MakeFactorParameters( 1 );
    }

    /// <summary>
    /// Helper routines which creates array of factor parameters.  
    /// </summary>
    /// <param name="sumOfSquaresIndex">The index into <c>parameterSumsOfSquares_</c>
    /// corresponding to the first factor parameter.</param>
    /// <returns>An array of factor parameters</returns>
    protected AnovaRegressionFactorParam[] MakeFactorParameters( int sumOfSquaresIndex )
    {
      // Effect coding gives a factor with n levels n-1 columns. For example, 3 and 4 levels give 2
      // + 3 = 5 factor parameters.
      AnovaRegressionFactorParam[] factorParams = 
        new AnovaRegressionFactorParam[factorA_.NumberOfLevels + 
        factorB_.NumberOfLevels - 2];

      int index = 0;
      for (int i = 0; i < factorA_.NumberOfLevels - 1; i++)
      {
        factorParams[index++] = 
          new AnovaRegressionFactorParam( lr_, sumOfSquaresIndex, 
            parameterSumsOfSquares_[sumOfSquaresIndex], factorA_.Name, 
            factorA_.Levels[i], 1 );
        sumOfSquaresIndex++;
      }
      // The order must match the column order built by CombineLevels: all of A's columns, then all
      // of B's.
      for (int j = 0; j < factorB_.Levels.Length - 1; j++)
      {
        factorParams[index++] = 
          new AnovaRegressionFactorParam( lr_, sumOfSquaresIndex, 
            parameterSumsOfSquares_[sumOfSquaresIndex], factorB_.Name, 
            factorB_.Levels[j], 1 );
        sumOfSquaresIndex++;
      }
      return factorParams;
    }

    /// <summary>
    /// Initializes fields.
    /// </summary>
    protected virtual void GetRegressionInteractionParameters()
    {
      // This skips the intercept and the (a-1)+(b-1) factor entries. For example, with 3 and 4
      // levels it gives 1 + 5 = 6 = 3+4-1.
      int sumOfSquaresIndex = factorA_.NumberOfLevels + 
        factorB_.NumberOfLevels - 1;
      interactionParameters_ = MakeInteractionParameters( 
        sumOfSquaresIndex ); 
    }

    /// <summary>
    /// Helper routines which creates array of interaction parameters.  
    /// </summary>
    /// <param name="sumOfSquaresIndex">The index into <c>parameterSumsOfSquares_</c>
    /// corresponding to the first interaction parameter.</param>
    /// <returns>An array of interaction parameters</returns>
    protected AnovaRegressionInteractionParam[] MakeInteractionParameters( 
      int sumOfSquaresIndex ) 
    {
      // One parameter for each product of an A column and a B column, in row-major order (i over
      // A, j over B), matching CombineLevels. For example, 2*3 = 6.
      AnovaRegressionInteractionParam[] interactionParams =
        new AnovaRegressionInteractionParam[
        (factorA_.Levels.Length - 1) * (factorB_.Levels.Length - 1)];

      int index = 0;
      for (int i = 0; i < factorA_.Levels.Length - 1; i++)
      {
        for (int j = 0; j < factorB_.Levels.Length - 1; j++)
        {
          interactionParams[ index++ ] =
            new AnovaRegressionInteractionParam( lr_, sumOfSquaresIndex,
            parameterSumsOfSquares_[sumOfSquaresIndex], factorA_.Name,
            factorA_.Levels[i], factorB_.Name, factorB_.Levels[j] );
          sumOfSquaresIndex++;
        }
      }
      return interactionParams;
    }

    /// <summary>
    /// Helper routines which creates anova table.  
    /// </summary>
    protected virtual void CreateAnovaTable()
    {
      // Drops index 0, the intercept, so the table slices start with factor A's entries.
      Range r = new Range( 1, Position.End );
      anovaTable_ = new TwoWayAnovaTable( factorA_, factorB_, 
        parameterSumsOfSquares_ [ r ], lrAnova_ ); 
    }

    /// <summary>
    /// Fills in the regression matrix and the observations vector.
    /// </summary>
    protected virtual void FillInRegressionMatrix( DataFrame data, 
      int factorAColIndex, int factorBColIndex, int dataColIndex )
    {
      // Column count is (a-1) + (b-1) + (a-1)(b-1) = ab - 1. With the intercept
      // added this gives one parameter per cell.
      int numCols =
        factorA_.NumberOfLevels - 1 +
        factorB_.NumberOfLevels - 1 +
        (factorA_.NumberOfLevels - 1) * (factorB_.NumberOfLevels - 1);

      regressionMatrix_ = new DoubleMatrix( data.Rows, numCols );
      observations_ = new DoubleVector( data.Rows );

      DoubleVector aParams;
      DoubleVector aLevel = new DoubleVector( factorA_.NumberOfLevels - 1 );
      DoubleVector bLevel = new DoubleVector( factorB_.NumberOfLevels - 1 );

      // b is the next row to write. Rows are laid out cell by cell, A-major, so the row order
      // follows the cells_ order.
      int b = 0;
      // run effect contrasts on factorA levels
      for ( int i = 0; i < factorA_.NumberOfLevels; i++ )
      {
        // run effect contrasts on factorB levels
        for ( int j = 0; j < factorB_.NumberOfLevels; j++ )
        {
          // Let aLevel length n-1 be the coding vector corresponding
          //  to factorA = i level 
          for ( int ii = 0; ii < factorA_.NumberOfLevels - 1; ii++ )
          {
            // Effect coding: level i gets 1 in its own column. The last level gets -1 in every
            // column, so each column sums to zero over balanced levels.
            if ( ii == i )
            {
              aLevel[ii] = 1;
            }
            else
            {
              if (i == factorA_.NumberOfLevels - 1)
              {
                aLevel[ii] = -1;
              }
              else
              {
                aLevel[ii] = 0;
              }
            }
          }

          // Let bLevel length m-1 be the coding vector corresponding
          // to factorB = j level
          for ( int jj = 0; jj < factorB_.NumberOfLevels - 1; jj++ )
          {
            // Same effect coding for factor B. For example, with 3 levels: level 0 -> (1,0), level
            // 1 -> (0,1), level 2 -> (-1,-1).
            if ( jj == j )
            {
              bLevel[jj] = 1;
            }
            else
            {
              if (j == factorB_.NumberOfLevels - 1)
              {
                bLevel[jj] = -1;
              }
              else
              {
                bLevel[jj] = 0;
              }
            }
          }
          
          // Form the row from aLevel, bLevel and all products
          // aLevel[ii] * bLevel[jj].
          
          aParams = CombineLevels( aLevel, bLevel );

          // Add the row to the model matrix once for each observation in cells[i,j]
          for ( int k = 0; k < cells_[i,j].Count; k++ ) 
          {
            // Every observation in a cell shares the same coded row; only the observation value
            // differs.
            regressionMatrix_.Row( b )[Slice.All] = aParams;
            observations_[b] = cells_[i,j][k];
            b++;
          }
        }
      }
    }

    /// <summary>
    /// Runs linear regression on a two-way data set and populates the fields
    /// with the results.
    /// </summary>
    protected virtual void ComputeAnova( DataFrame data, int factorAColIndex, 
      int factorBColIndex, int dataColIndex )
    {
      // Must run first: it sets regressionMatrix_ and observations_, which the fit and the sums of
      // squares read. The subclass also widens the matrix here.
      FillInRegressionMatrix( data, factorAColIndex, factorBColIndex, 
        dataColIndex );

      // run linear regression
      lr_ = new LinearRegression( regressionMatrix_, observations_, true );

      lrAnova_ = new LinearRegressionAnova( lr_ );

      // compute sum of squares corresponding to linear regression parameters
      ComputeFactorSumsOfSquares();

      // Needs parameterSumsOfSquares_, so it must follow ComputeFactorSumsOfSquares.
      CreateAnovaTable();
    }

    /// <summary>
    /// Fits null models and computes sum of squares for each level of factor A and
    /// factor B and populates the <c>parameterSumsOfSquares_</c> field.
    /// </summary>
    protected void ComputeFactorSumsOfSquares()
    {
      // Slot 0 holds the intercept and slot i+1 holds column i of the regression matrix.
      parameterSumsOfSquares_ =
        new DoubleVector( regressionMatrix_.Cols + 1 );

      LinearRegression lr = new LinearRegression();
      LinearRegressionAnova anova;

      Slice c = new Slice( 1, 1 );
      double sum = 0;

      // First fit uses column 0 with an intercept. Its regression sum of squares is subtracted
      // from the no-intercept fit below to give the intercept's share.
      lr.SetRegressionData( regressionMatrix_[Slice.All, 
        new Slice( 0, 1 ) ], observations_, true );
      double mean = NMathFunctions.Mean( lr.Observations );
      DoubleVector predicted = lr.PredictedObservations( 
        lr.PredictorMatrix );
      double diff;
      for ( int i = 0; i < predicted.Length; i++ )
      {
        diff = predicted[i] - mean;
        sum += diff * diff;
      }

      lr.SetRegressionData( regressionMatrix_[Slice.All, 
        new Slice( 0, 1 ) ], observations_, false );
      mean = NMathFunctions.Mean( lr.Observations );
      predicted = lr.PredictedObservations( lr.PredictorMatrix );
      double sumOfSqs = 0;
      for ( int i = 0; i < predicted.Length; i++ )
      {
        diff = predicted[i] - mean;
        sumOfSqs += diff * diff;
      }
      parameterSumsOfSquares_[0] = sumOfSqs - sum;

      // Sequential (type I) sums of squares: columns 0..i are fit and the previous fit's
      // regression sum of squares is subtracted, so each entry depends on column order.
      sum = 0;
      for (int i = 0; i < regressionMatrix_.Cols; i++)
      {
        // The slice widens to columns 0..i on each pass.
        c.Set( 0, i + 1, 1 );
        lr.SetRegressionData( regressionMatrix_[Slice.All, c],
          observations_, true );

        // A failed fit of any nested model stops the analysis; otherwise the differences would be
        // meaningless.
        if ( !lr.IsGood )
        {
          throw new NMathException( "A linear model could not be fit to the data." );
        }

        anova = new LinearRegressionAnova( lr );
        parameterSumsOfSquares_[i + 1] = 
          anova.RegressionSumOfSquares - sum;
        sum = anova.RegressionSumOfSquares;

      }
    }

    #endregion
    #region Private Methods

    private void CreateRegressionParameters()
    {
      interceptParameter_ = new AnovaRegressionParameter( lr_, 0,
        parameterSumsOfSquares_[0] );
    }

    private DoubleVector CombineLevels( DoubleVector a, DoubleVector b )
    {
      // Layout: a's values, then b's values, then every a[i]*b[j] with i outer. For example,
      // lengths 2 and 3 give 2+3+6 = 11 entries.
      DoubleVector prod = new DoubleVector( a.Length + b.Length +
        a.Length * b.Length );

      Slice slice = new Slice( 0, a.Length );
      prod[slice] = a;
      slice.Set( a.Length, b.Length, 1 );
      prod[slice] = b;

      int offset = a.Length + b.Length;
      for (int i = 0; i < a.Length; i++)
      {
        for (int j = 0; j < b.Length; j++)
        {
          prod[offset] = a[i] * b[j];
          offset++;
        }
      }
      return prod;
    }
    #endregion
  }
}
