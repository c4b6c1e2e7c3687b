using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents the result of a two-way analysis of variance on two factors,
  /// where one factor is a repeated measures factor.
  /// </summary>
  /// <remarks>
  /// <para>For more information on repeated measures analysis of variance, read
  /// <see cref="CenterSpace.NMath.Stats.OneWayRanova"/>.</para>
  /// 
  /// <para>Notice that because a repeated measures analysis of variance is performed
  /// on the data, the ANOVA table is different than that of <see 
  /// cref="OneWayAnova" /> or <see cref="TwoWayAnova" />. Subject dummy variables
  /// are added to the regression model and their sums of squares are reported
  /// separately.</para>
  /// </remarks>
  [Serializable]
  public class TwoWayRanova : TwoWayAnova, ICloneable
  {
    #region Private Member Data 
 
    /// <summary>
    /// Not serialized; it is rebuilt lazily from the other fields.
    /// </summary>
    [NonSerialized]
    private AnovaRegressionSubjectParam[] subjectParameters_;
    
    #endregion
    private int[] nonRepeatedSubjectCounts_;
    private int numSubjectDummyVars_;

    #region Constructors

    /// <summary>
    /// Construct a <c>TwoWayRanova</c> object given data.
    /// </summary>
    /// <param name="data">A data frame containing two factors and one numeric data
    /// column.  <paramref name="data"/> cannot have missing values.</param>
    /// <param name="repeatedFactorColIndex">The column index of the repeated measures
    /// factor.</param>
    /// <param name="nonRepeatedFactorColIndex">The column index of the non repeated 
    /// factor.</param>
    /// <param name="dataColIndex">The column index of the data.</param>
    /// <exception cref="InvalidArgumentException">Thrown if one of the cells contains no
    /// observations.</exception>
    /// <exception cref="NMathStatsException">Thrown if
    /// <paramref name="repeatedFactorColIndex"/>, 
    /// <paramref name="nonRepeatedFactorColIndex"/>, or
    /// <paramref name="dataColIndex"/> cannot be resolved to a Factor. </exception>
    /// <exception cref="NMathException">Thrown if <paramref name="data"/> contains missing
    /// values.</exception>
    public TwoWayRanova( DataFrame data, int repeatedFactorColIndex,
      int nonRepeatedFactorColIndex, int dataColIndex )
      : base( data, repeatedFactorColIndex, nonRepeatedFactorColIndex, dataColIndex )
    {
    }

    protected TwoWayRanova()
      : base()
    {

    }
    #endregion

    #region Properties

    public TwoWayRanovaTable RanovaTable
    {
      get
      {
        // This cast succeeds only after CreateAnovaTable, which stores a TwoWayRanovaTable.
        return (TwoWayRanovaTable) anovaTable_;
      }
    }


    /// <summary>
    /// Returns the subject parameters for the linear regression.
    /// </summary>
    public AnovaRegressionSubjectParam[] RegressionSubjectParameters
    {
      get
      {
        if ( subjectParameters_ == null )
        {
          subjectParameters_ = new AnovaRegressionSubjectParam[numSubjectDummyVars_];
          object subject;
          // Subject sums of squares follow the intercept, at indices 1..numSubjectDummyVars_.
          int sos = 1;
          int subjParamIdx = 0;
          // B levels are walked from first to last, and each level gives count-1 subject
          // parameters.
          for ( int i = 0; i < factorB_.NumberOfLevels; i++ )
          {
            subject = factorB_.Levels[i];
            for ( int j = 0; j < nonRepeatedSubjectCounts_[i] - 1; j++ )
            {
              subjectParameters_[subjParamIdx++] = new AnovaRegressionSubjectParam( this.lr_, sos, 
                parameterSumsOfSquares_[sos], j, factorB_.Name, subject, 1 );
              sos++;
            }
          }
        }
        return subjectParameters_;
      }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Deep-copy clone.
    /// </summary>
    public override object Clone()
    {
      TwoWayRanova twoWayAnovaClone = new TwoWayRanova();
      twoWayAnovaClone.regressionMatrix_ =
        (DoubleMatrix) regressionMatrix_.Clone();
      twoWayAnovaClone.observations_ = observations_;
      twoWayAnovaClone.lr_ = (LinearRegression) lr_.Clone();
      twoWayAnovaClone.cells_ = new DFNumericColumn[cells_.GetLength( 0 ), cells_.GetLength( 1 )];
      for ( int i = 0; i < cells_.GetLength( 0 ); i++ )
        for ( int j = 0; j < cells_.GetLength( 1 ); j++ )
          twoWayAnovaClone.cells_[i, j] = cells_[i, j];
      twoWayAnovaClone.factorA_ =
        (Factor) factorA_.Clone();
      twoWayAnovaClone.factorB_ =
        (Factor) factorB_.Clone();
      twoWayAnovaClone.lrAnova_ =
        (LinearRegressionAnova) lrAnova_.Clone();
      twoWayAnovaClone.parameterSumsOfSquares_ = parameterSumsOfSquares_;
      twoWayAnovaClone.nonRepeatedSubjectCounts_ =
        (int[]) nonRepeatedSubjectCounts_.Clone();
      twoWayAnovaClone.numSubjectDummyVars_ = numSubjectDummyVars_;
      // The table is rebuilt rather than cloned, so that it is a TwoWayRanovaTable built from the
      // copied fields.
      twoWayAnovaClone.CreateAnovaTable();
      // This clears the cache on the source object, not on the clone.
      subjectParameters_ = null;
      return twoWayAnovaClone;
    }

    /// <summary>
    /// Helper routines fills in the regression matrix and the observations vector.  
    /// </summary>
    protected override void FillInRegressionMatrix( DataFrame data,
      int repeatedFactorColIndex, int nonRepeatedFactorColIndex, int dataColIndex )
    {
      base.FillInRegressionMatrix( data, repeatedFactorColIndex,
        nonRepeatedFactorColIndex, dataColIndex );

      // Factor A is the repeated factor and factor B is the non-repeated factor, as passed by the
      // constructor.
      int numNonRepeatedLevels = factorB_.NumberOfLevels;
      int numRepeatedLevels = factorA_.NumberOfLevels;

      nonRepeatedSubjectCounts_ = new int[numNonRepeatedLevels];
      numSubjectDummyVars_ = 0;

      for (int i = 0; i < factorB_.NumberOfLevels; i++)
      {
        // Subject counts are read from A's first level, so every repeated level is assumed to have
        // the same count per B group.
        nonRepeatedSubjectCounts_[i] = cells_[0, i].Count;
        numSubjectDummyVars_ += cells_[0, i].Count - 1;
      }
      
      // Subject dummy columns go to the left of the base columns, so the subject sums of squares
      // come right after the intercept.
      DoubleMatrix subjectRegMat =
        new DoubleMatrix( regressionMatrix_.Rows,
        regressionMatrix_.Cols + numSubjectDummyVars_ );
      Slice colsFilled
        = new Slice( subjectRegMat.Cols - regressionMatrix_.Cols,
        regressionMatrix_.Cols );

      subjectRegMat[Slice.All, colsFilled] =
        regressionMatrix_;

      Slice currentSubject =
        new Slice( 1, 1, 1 );

      int colStart = 0;
      int rowStart = 0;

      for ( int anovaFactor1Level = 0; anovaFactor1Level < numRepeatedLevels; anovaFactor1Level++ )
      {
        for ( int anovaFactor2Level = 0; anovaFactor2Level < numNonRepeatedLevels; anovaFactor2Level++ )
        {
          // Rows follow the base layout, A-major then B, so each (A,B) cell is one block of rows.
          currentSubject.Set( rowStart,
            nonRepeatedSubjectCounts_[anovaFactor2Level]
            , 1 );
          colsFilled.Set( colStart,
            nonRepeatedSubjectCounts_[anovaFactor2Level] - 1, 1 );

          FillInSubjectMatrix( subjectRegMat[currentSubject, colsFilled] );

          rowStart += nonRepeatedSubjectCounts_[anovaFactor2Level];
          colStart += nonRepeatedSubjectCounts_[anovaFactor2Level] - 1;
        }
        // The columns restart for each repeated level, so the same subject gets the same dummy
        // columns at every level of A.
        colStart = 0;
      }

      regressionMatrix_ = subjectRegMat;
    } 

    /// <summary>
    /// Initializes fields.
    /// </summary>
    protected override void GetRegressionFactorParameters()
    {
      // Factor entries come after the intercept and all the subject dummies.
      factorParameters_ = MakeFactorParameters( numSubjectDummyVars_ + 1 );
    }

    /// <summary>
    /// Helper routines which fills in subject part of regression matrix.  
    /// </summary>
    /// <param name="subjectMatrix">The matrix to be filled in</param>
    protected void FillInSubjectMatrix( DoubleMatrix subjectMatrix )
    {
      // Each subject block is an n x (n-1) effect code: an identity for the first n-1 subjects and
      // -1 across the row of the last subject.
      subjectMatrix.Set( Slice.All, Slice.All, 0 );
      Slice firstFillIn = new Slice( 0, subjectMatrix.Rows - 1 );
      subjectMatrix.Diagonal().Set( firstFillIn, 1 );
      subjectMatrix.Row( subjectMatrix.Rows - 1 ).Set( Slice.All, -1 );
    }

    /// <summary>
    /// Helper routines which creates anova table.  
    /// </summary>
    protected override void CreateAnovaTable()
    {
      // Index 0 is the intercept. The subject entries come next, then the factor and interaction
      // entries.
      Range r = new Range( 1, numSubjectDummyVars_ );
      Range r2 = new Range( numSubjectDummyVars_ + 1, parameterSumsOfSquares_.Length - 1 );
      anovaTable_ = new TwoWayRanovaTable( factorA_, factorB_,
        parameterSumsOfSquares_[r], parameterSumsOfSquares_[r2], lrAnova_ );
    }

    /// <summary>
    /// Returns interaction parameter set with proper sums of scares for 
    /// repeated measures design.
    /// </summary>
    protected override void GetRegressionInteractionParameters()
    {
      // This skips the intercept, the subject dummies and the (a-1)+(b-1) factor entries.
      int sumOfSquaresIndex = numSubjectDummyVars_ + 
          factorA_.NumberOfLevels + factorB_.NumberOfLevels - 1;
      interactionParameters_ = MakeInteractionParameters( 
        sumOfSquaresIndex ); 
    }

    #endregion
  }
}
