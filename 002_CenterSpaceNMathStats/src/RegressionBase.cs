/*
 * Holds a linear-model regression matrix and observation vector as views into larger backing
 * storage, which grows by fixed increments so that adding data does not reallocate every time.
 * Each mutator moves data inside the backing storage, widens or narrows the row or column slice,
 * and rebuilds the views from those slices. Most mutators then call the abstract
 * RecalculateParameters, which a derived class implements to refit parameters_, isGood_ and
 * errorMessage_. An intercept is stored as a column of ones at column 0 of the matrix.
 */
using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Invariant kept by every mutator: regressionMatrix_ equals regressionData_[regMatRowSlice_,
  /// regMatColSlice_] and observations_ equals observationData_[regMatRowSlice_], so the backing
  /// objects may hold spare rows and columns past the views.
  /// </summary>
  [Serializable]
  public abstract class RegressionBase
  {
    /// <summary>
    /// Leaves every data field null, so a derived constructor must set the backing data, slices and
    /// views before any property or mutator is used.
    /// </summary>
    protected RegressionBase()
    {
    }

    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="other">source object</param>
    protected RegressionBase( RegressionBase other )
    {
      isGood_ = other.isGood_;
      errorMessage_ = other.errorMessage_;
      // The views are rebuilt over the cloned backing data so the copy never shares storage with
      // the source. A source never fitted (empty data, or data that failed the NaN check) has no
      // slices, and its own matrix, observations and parameters, if any, are copied.
      regressionData_ = (DoubleMatrix) other.regressionData_.Clone();
      regMatRowSlice_ = (Slice) other.regMatRowSlice_?.Clone();
      regMatColSlice_ = (Slice) other.regMatColSlice_?.Clone();
      // Indexing with the source's slices gives the same rows and columns as the clones, since the
      // clones copy their start, count and stride.
      regressionMatrix_ = regMatRowSlice_ == null ? (DoubleMatrix) other.regressionMatrix_?.Clone() : regressionData_[ other.regMatRowSlice_, other.regMatColSlice_ ];
      observationData_ = (DoubleVector) other.observationData_.Clone();
      observations_ = regMatRowSlice_ == null ? (DoubleVector) other.observations_?.Clone() : observationData_[ regMatRowSlice_ ];
      // Parameters are copied as fitted; the copy is not refitted.
      parameters_ = (DoubleVector) other.parameters_?.Clone();
      hasIntercept_ = other.hasIntercept_;
      rowResizeIncrement_ = other.rowResizeIncrement_;
      colResizeIncrement_ = other.colResizeIncrement_;
    }

    public DoubleVector Parameters
    {
      get { return parameters_; }
    }

    public DoubleMatrix RegressionMatrix
    {
      get { return regressionMatrix_; }
    }

    public DoubleMatrix PredictorMatrix
    {
      // Without an intercept this is the whole regression matrix; with one, it is a view that
      // skips the ones column, sharing storage with the regression matrix.
      get
      {
        if( hasIntercept_ )
        {
          if( regressionMatrix_.Cols > 1 )
          {
            return regressionMatrix_[ Range.All, new Range( 1, Position.End ) ];
          }
        }
        return regressionMatrix_;
      }
    }

    public DoubleVector Observations
    {
      get { return observations_; }
    }

    public int NumberOfPredictors
    {
      // Excludes the intercept column, e.g. 4 columns with an intercept give 3 predictors.
      get
      {
        if( !hasIntercept_ )
        {
          return regressionMatrix_.Cols;
        }
        else
        {
          return regressionMatrix_.Cols - 1;
        }
      }
    }

    public int NumberOfParameters
    {
      // Counts the intercept column too, so it is one more than NumberOfPredictors when an
      // intercept is present.
      get { return regressionMatrix_.Cols; }
    }

    public int NumberOfObservations
    {
      get { return observations_.Length; }
    }

    /// <summary>
    /// Extra backing rows added whenever storage must grow for new observations; defaults to 10.
    /// </summary>
    public int RowResizeIncrement
    {
      get { return rowResizeIncrement_; }
      set { rowResizeIncrement_ = value; }
    }

    public int ColumnResizeIncrement
    {
      get { return colResizeIncrement_; }
      set { colResizeIncrement_ = value; }
    }

    public bool HasInterceptParameter
    {
      get { return hasIntercept_; }
    }

    public bool IsGood
    {
      get { return isGood_; }
    }

    public string ParameterCalculationErrorMessage
    {
      get { return errorMessage_; }
    }

    public double Intercept
    {
      get
      {
        // Relies on the intercept always being column 0, so its parameter is the first entry;
        // without one the intercept is reported as 0.0.
        if( HasInterceptParameter )
        {
          return parameters_[ 0 ];
        }
        else
        {
          return 0.0;
        }
      }

    }

    public void AddPredictor( DoubleVector predictorValues )
    {
      // The new column must have one value per current observation.
      if( predictorValues.Length != regressionMatrix_.Rows )
      {
        throw new MismatchedSizeException(
          NMathStatsResources.PredictorSizeMismatch,
          predictorValues.Length, regressionMatrix_.Rows,
          regressionMatrix_.Cols
          );
      }

      // The view already uses every backing column, so colResizeIncrement_ spare columns are
      // added, e.g. 3 columns become 13 with the default.
      if( regressionMatrix_.Cols == regressionData_.Cols )
      {
        regressionData_.Resize(
                             regressionData_.Rows,
                             regressionData_.Cols + colResizeIncrement_
                             );
      }

      Slice rows = new Slice( 0, regressionMatrix_.Rows );
      // Writes into the first backing column past the view, which becomes visible once the column
      // slice grows by one.
      regressionData_.Col( regressionMatrix_.Cols )[ rows ] = predictorValues;

      regMatColSlice_.Set( regMatColSlice_.Start,
        regMatColSlice_.NumElements + 1, regMatColSlice_.Stride );
      regressionMatrix_ = regressionData_[ regMatRowSlice_, regMatColSlice_ ];

      RecalculateParameters();
    }

    public void AddPredictors( DoubleMatrix predictorValues )
    {
      if( predictorValues.Rows != regressionMatrix_.Rows )
      {
        throw new MismatchedSizeException(
          NMathStatsResources.PredictorSizeMismatch,
          predictorValues.Rows, regressionMatrix_.Rows,
          regressionMatrix_.Cols
          );
      }

      // Grows even when the new columns would fit exactly, e.g. 3 used of 13 plus 10 new gives 13
      // >= 13, so the backing becomes 13 + 10 + 10 = 33 columns.
      if( regressionMatrix_.Cols + predictorValues.Cols >= regressionData_.Cols )
      {
        regressionData_.Resize(
                             regressionData_.Rows,
                             regressionData_.Cols +
                                 predictorValues.Cols + colResizeIncrement_
                             );
      }

      // The new block starts at the current column count, directly after the last used column.
      Slice newcols = new Slice( regressionMatrix_.Cols, predictorValues.Cols );
      regressionData_[ regMatRowSlice_, newcols ] = predictorValues;

      regMatColSlice_.Set( regMatColSlice_.Start,
        regMatColSlice_.NumElements + predictorValues.Cols, regMatColSlice_.Stride );
      regressionMatrix_ = regressionData_[ regMatRowSlice_, regMatColSlice_ ];

      RecalculateParameters();
    }

    /// <summary>
    /// Does nothing if an intercept already exists, and does not call RecalculateParameters, so
    /// parameters_ keeps its old values until a later refit.
    /// </summary>
    public void AddInterceptParameter()
    {
      if( hasIntercept_ )
      {
        return;
      }

      if( regressionMatrix_.Cols == regressionData_.Cols )
      {
        regressionData_.Resize(
                                      regressionData_.Rows,
                                      regressionData_.Cols + colResizeIncrement_
                                         );
      }

      // Copies whole backing columns, spare rows included.
      Slice rows = Slice.All;
      // Shift the columns of predictors over 
      for( int i = regressionMatrix_.Cols; i >= 1; i-- )
      {
        // Runs from the last column down so each column is copied before it is overwritten.
        regressionData_.Col( i )[ rows ] = regressionData_.Col( i - 1 )[ rows ];
      }

      // Set first column to all ones
      regressionData_.Col( 0 ).Set( rows, 1 );

      regMatColSlice_.Set( regMatColSlice_.Start,
        regMatColSlice_.NumElements + 1, regMatColSlice_.Stride );
      regressionMatrix_ = regressionData_[
        regMatRowSlice_, regMatColSlice_ ];

      hasIntercept_ = true;
    }

    public void RemovePredictor( int i )
    {
      RemovePredictors( i, 1 );
    }

    public void RemovePredictors( int startIndex, int numberToRemove )
    {
      // Indices count predictors only, excluding the intercept; numberToKeep is how many
      // predictors follow the removed block.
      int numberToKeep = this.PredictorMatrix.Cols - startIndex - numberToRemove;

      if( numberToKeep < 0 )
      {
        throw new CenterSpace.NMath.Core.IndexOutOfRangeException( string.Format
            ( NMathStatsResources.CantRemovePredictors,
              startIndex, numberToRemove ) );
      }

      Slice rows = Slice.All;
      // Shift the remaining predictor rows over
      if( hasIntercept_ )
      {
        // Converts the predictor index to a matrix column index. Example: intercept plus 4
        // predictors, removing 2 from index 1 keeps 1; the start becomes column 2, column 4 moves
        // to column 2, and the view shrinks from 5 to 3 columns.
        startIndex++;
      }

      for( int i = 0; i < numberToKeep; i++ )
      {
        int orig = i + startIndex + numberToRemove;
        // Stops if the source column would lie past the view.
        if( orig >= regressionMatrix_.Cols )
          break;

        regressionData_.Col( i + startIndex )[ rows ] =
            regressionData_.Col( orig )[ rows ];
      }

      regMatColSlice_.Set( regMatColSlice_.Start,
        regMatColSlice_.NumElements - numberToRemove, regMatColSlice_.Stride );
      regressionMatrix_ = regressionData_[ regMatRowSlice_, regMatColSlice_ ];

      RecalculateParameters();
    }

    public void RemoveInterceptParameter()
    {
      // With no intercept this does nothing; like AddInterceptParameter it does not refit.
      if( hasIntercept_ )
      {
        // Shift the columns of predictors over 
        Slice rows = Slice.All;
        for( int i = 1; i < regressionMatrix_.Cols; i++ )
        {
          // Shifting left overwrites the ones column; the old last column stays in the backing
          // storage but falls outside the shrunk view.
          regressionData_.Col( i - 1 )[ rows ] = regressionData_.Col( i )[ rows ];
        }

        regMatColSlice_.Set( regMatColSlice_.Start,
          regMatColSlice_.NumElements - 1, regMatColSlice_.Stride );
        regressionMatrix_ = regressionData_[
          regMatRowSlice_, regMatColSlice_ ];

        hasIntercept_ = false;
      }
    }

    public void AddObservation( DoubleVector observedPredictorValues, double observation )
    {
      // Takes predictor values only; the intercept's 1 is filled in below.
      if( observedPredictorValues.Length != NumberOfPredictors )
      {
        throw new MismatchedSizeException(
          NMathStatsResources.ObservedPredictorSizeMismatch );
      }

      // Every backing row is in use, so both backing objects grow by rowResizeIncrement_ rows
      // together, keeping their lengths in step.
      if( regressionData_.Rows <= regressionMatrix_.Rows )
      {
        regressionData_.Resize(
          regressionData_.Rows + rowResizeIncrement_,
          regressionData_.Cols );

        observationData_.Resize(
                observationData_.Length + rowResizeIncrement_ );
      }

      int ii;
      if( hasIntercept_ )
      {
        ii = 1;
        // The new row goes just after the last used row.
        regressionData_.Row( regressionMatrix_.Rows )[ 0 ] = 1;
      }
      else
      {
        ii = 0;
      }

      Slice cols = new Slice( ii, observedPredictorValues.Length );
      regressionData_.Row( regressionMatrix_.Rows )[ cols ] =
        observedPredictorValues;

      regMatRowSlice_.Set( regMatRowSlice_.Start,
        regMatRowSlice_.NumElements + 1, regMatRowSlice_.Stride );
      regressionMatrix_ = regressionData_[ regMatRowSlice_, regMatColSlice_ ];

      // The old observation count is the index of the new row in the observation backing vector.
      observationData_[ observations_.Length ] = observation;
      observations_ = observationData_[ regMatRowSlice_ ];

      RecalculateParameters();
    }

    public void AddObservations( DoubleMatrix observedPredictorValues, DoubleVector observations )
    {
      if( observedPredictorValues.Cols != NumberOfPredictors )
      {
        throw new MismatchedSizeException(
          NMathStatsResources.ObservedPredictorSizeMismatch
          );
      }

      if( observedPredictorValues.Rows != observations.Length )
      {
        throw new MismatchedSizeException(
          NMathStatsResources.ObservedPredictorObservedValueMismatch
          );
      }

      // Grows by the needed rows plus the increment, e.g. 12 observations in 15 backing rows plus
      // 5 new gives 17 > 15, so the backing becomes 15 + 5 + 10 = 30 rows.
      if( NumberOfObservations + observedPredictorValues.Rows > regressionData_.Rows )
      {
        regressionData_.Resize(
            regressionData_.Rows + observedPredictorValues.Rows + rowResizeIncrement_,
            regressionData_.Cols
            );

        observationData_.Resize(
            observationData_.Length + observedPredictorValues.Rows + rowResizeIncrement_
            );
      }

      // Selects the new rows, starting right after the last used row.
      Slice select = new Slice(
                regressionMatrix_.Rows,
                observedPredictorValues.Rows
                );

      int ii;
      if( hasIntercept_ )
      {
        ii = 1;
        // Fills the ones column for the new rows before the predictor values are written beside
        // it.
        regressionData_.Col( 0 ).Set( select, 1 );
      }
      else
      {
        ii = 0;
      }

      Slice cols = new Slice( ii, observedPredictorValues.Cols );
      regressionData_[ select, cols ] = observedPredictorValues;

      regMatRowSlice_.Set( regMatRowSlice_.Start,
        regMatRowSlice_.NumElements + observedPredictorValues.Rows, regMatRowSlice_.Stride );
      regressionMatrix_ = regressionData_[ regMatRowSlice_, regMatColSlice_ ];

      // Uses the same row selection as the matrix, so each observation lines up with its predictor
      // row.
      observationData_[ select ] = observations;
      observations_ = observationData_[ regMatRowSlice_ ];

      RecalculateParameters();
    }

    public void RemoveObservation( int row )
    {
      RemoveObservations( row, 1 );
    }

    public void RemoveObservations( int startRow, int numberToRemove )
    {
      // numberToKeep is how many rows follow the removed block, which are moved up to close the
      // gap.
      int numberToKeep =
        regressionMatrix_.Rows - startRow - numberToRemove;

      if( numberToKeep < 0 )
      {
        throw new CenterSpace.NMath.Core.IndexOutOfRangeException( string.Format
            ( NMathStatsResources.CantRemoveObservations,
              startRow, numberToRemove ) );
      }

      // Row slice selects the entire row
      Slice cols = Slice.All;
      for( int i = 0; i < numberToKeep; i++ )
      {
        int orig = i + startRow + numberToRemove;
        int targ = i + startRow;

        if( orig >= regressionMatrix_.Rows )
          break;

        // Copies whole backing rows, spare columns included, and the matching observation, e.g.
        // with 10 rows, removing 2 from row 3 moves rows 5 to 9 up to rows 3 to 7 and the view
        // shrinks to 8 rows.
        regressionData_.Row( targ )[ cols ] = regressionData_.Row( orig )[ cols ];
        observationData_[ targ ] = observationData_[ orig ];
      }

      // Adjust observations slice selector
      regMatRowSlice_.Set( regMatRowSlice_.Start,
        regMatRowSlice_.NumElements - numberToRemove, regMatRowSlice_.Stride );
      regressionMatrix_ = regressionData_[ regMatRowSlice_, regMatColSlice_ ];
      observations_ = observationData_[ regMatRowSlice_ ];

      RecalculateParameters();
    }


    // Abstract members
    public abstract void RecalculateParameters();



    // Member variables

    // These must be accessbile for any derived regression class.  They are the minimal
    // set of member variables necessary to calculate parameters.
    protected bool isGood_;
    protected string errorMessage_;
    /// <summary>
    /// Backing storage for the regression matrix; it may have more rows and columns than the view.
    /// </summary>
    protected DoubleMatrix regressionData_;
    /// <summary>
    /// View over regressionData_ selected by the two slices.
    /// </summary>
    protected DoubleMatrix regressionMatrix_;
    /// <summary>
    /// Selects the used rows of both backing objects; it is widened or narrowed in place by the
    /// mutators.
    /// </summary>
    protected Slice regMatRowSlice_;
    protected Slice regMatColSlice_;
    /// <summary>
    /// Backing storage for observations, grown together with the rows of regressionData_.
    /// </summary>
    protected DoubleVector observationData_;
    protected DoubleVector observations_;
    /// <summary>
    /// Set by the derived class's RecalculateParameters; with an intercept its first entry is the
    /// intercept.
    /// </summary>
    protected DoubleVector parameters_;
    protected bool hasIntercept_;

    // Other member variables.  These are for size adjustment.

    protected int rowResizeIncrement_ = 10;
    /// <summary>
    /// Extra backing columns added whenever storage must grow for new predictors; defaults to 10.
    /// </summary>
    protected int colResizeIncrement_ = 10;

    #region Utility Methods

    ///<summary>
    /// Checks to see if the first column of a regression matrix
    /// is all ones.
    ///</summary>

    public static bool FirstColumnIsAllOnes( DoubleMatrix A )
    {
      // Takes column 0 as a vector and checks it with the overload below.
      return FirstColumnIsAllOnes( A[ Slice.All, 0 ] );
    }


    protected static bool FirstColumnIsAllOnes( DoubleVector v )
    {
      // Uses exact equality with 1, and an empty vector counts as all ones.
      for( int j = 0; j < v.Length; j++ )
      {
        if( v[ j ] != 1 )
        {
          return false;
        }
      }
      return true;
    }

    protected static bool FirstColumnIsAllOnes( DFNumericColumn c )
    {
      // Same exact check over a data frame column; an empty column gives true.
      for( int j = 0; j < c.Count; j++ )
      {
        if( c[ j ] != 1 )
        {
          return false;
        }
      }
      return true;
    }

    #endregion Utility Methods

  }
}
