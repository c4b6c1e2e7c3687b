using System;
using System.Collections;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents an Two-Way Analysis of Variance (Anova) table for the study of
  /// the effect of two factors.
  /// </summary>
  /// <remarks>
  /// <para>An Anova table contains sum of squares by each factor, the
  /// interaction, the residual sum of squares, and the total sum of squares.
  /// Look at the <see cref="DataFrame">DataFrame</see> base class for more 
  /// details on how to use this table.</para>
  /// 
  /// <para>The table has the columns degrees of freedom, sum of squares,
  /// mean square, F statistic and p-value, and one row for each factor, the
  /// interaction, the error and the total (the factor names are data
  /// dependent).</para>
  /// </remarks>
  [Serializable]
  public class TwoWayAnovaTable : DataFrame, ICloneable
  {
    #region Constants

    public static readonly string InteractionRowKey = "Interaction";
    public static readonly string ErrorRowKey = "Error";
    public static readonly string TotalRowKey = "Total";
    public static readonly string DegressOfFreedomColName = "DF";
    public static readonly string SumOfSquaresColName = "Sum Sq";
    public static readonly string MeanSquareColName = "Mean Sq";
    public static readonly string FstatisticColName = "F";
    public static readonly string PvalueColName = "P-Value";
    protected static readonly string RowKeyHeaderName = "Source";

    #endregion

    #region Constructors

    /// <summary>
    /// Private constructor used by the clone method.
    /// </summary>
    /// <param name="empty">An dummy argument.</param>
    private TwoWayAnovaTable( bool empty )
    {
    }

    /// <summary>
    /// Creates an empty anova table.
    /// </summary>
    public TwoWayAnovaTable()
    {
      RowKeyHeader = RowKeyHeaderName;

      DFIntColumn degreesOfFreedomCol =
        new DFIntColumn( DegressOfFreedomColName );
      DataFrame degreesOfFreedom = AddColumn( degreesOfFreedomCol );

      DataFrame sumOfSquares = AddColumn(
        new DFNumericColumn( SumOfSquaresColName ) );

      DataFrame meanSquare =
        AddColumn( new DFNumericColumn( MeanSquareColName ) );

      DataFrame fstatistic =
        AddColumn( new DFNumericColumn( FstatisticColName ) );

      DataFrame pvalue = AddColumn( new DFNumericColumn( PvalueColName ) );
    }

    /// <summary>
    /// Creates an Anova table given the correct parameters.
    /// </summary>
    /// <param name="factorA">Factor A.</param>
    /// <param name="factorB">Factor B.</param>
    /// <param name="parameterSumsOfSquares">Regression sums of squares to use 
    /// for the factors, interaction and residual.
    /// </param>
    /// <param name="lrAnova">Regression Anova instance containing standard
    /// regression sum of squares.
    /// </param>
    public TwoWayAnovaTable( Factor factorA, Factor factorB,
      DoubleVector parameterSumsOfSquares,
      LinearRegressionAnova lrAnova )
      : this()
    {
      // parameterSumsOfSquares here excludes the intercept. Entries 0..a-2 are factor A, the next
      // b-1 entries are B, and the remaining (a-1)(b-1) entries are the interaction.
      Slice slice =
        new Slice( 0, factorA.NumberOfLevels - 1 );
      DoubleVector factorSums = parameterSumsOfSquares[slice];
      AddAnovaRowForFactor( factorSums, lrAnova, factorA.Name );

      slice.Set( factorA.NumberOfLevels - 1, factorB.NumberOfLevels - 1, 1 );
      factorSums = parameterSumsOfSquares[slice];
      AddAnovaRowForFactor( factorSums, lrAnova, factorB.Name );

      slice.Set( factorA.NumberOfLevels + factorB.NumberOfLevels - 2,
        (factorA.NumberOfLevels - 1) * (factorB.NumberOfLevels - 1), 1 );
      factorSums = parameterSumsOfSquares[slice];

      AddAnovaRowForFactor( factorSums, lrAnova,
        TwoWayAnovaTable.InteractionRowKey );

      int errorDf;
      // When the error degrees of freedom are zero, this division gives infinity or NaN instead of
      // throwing.
      double errorSs = lrAnova.ResidualSumOfSquares;
      errorDf = lrAnova.ErrorDegreesOfFreedom;
      double errorMs = errorSs / errorDf;
      DataFrame errorRow =
        AddRow( TwoWayAnovaTable.ErrorRowKey,
        errorDf, errorSs, errorMs, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue );

      // The total row is model plus residual, both taken from the full regression, so it is the
      // corrected total about the mean.
      DataFrame totalRow =
        AddRow( TwoWayAnovaTable.TotalRowKey,
        lrAnova.ErrorDegreesOfFreedom + lrAnova.ModelDegreesOfFreedom,
        lrAnova.ResidualSumOfSquares + lrAnova.RegressionSumOfSquares,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue );
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets the interaction sum of squares.
    /// </summary>
    public double InteractionSumOfSquares
    {
      get
      {
        return SumOfSquares( InteractionRowKey );
      }
    }

    /// <summary>
    /// Gets the error sum of squares.
    /// </summary>
    public double ErrorSumOfSquares
    {
      get
      {
        return SumOfSquares( ErrorRowKey );
      }
    }

    /// <summary>
    /// Gets the total sum of squares
    /// </summary>
    public double TotalSumOfSquares
    {
      get
      {
        return SumOfSquares( TotalRowKey );
      }
    }

    /// <summary>
    /// Gets the interaction degrees of freedom.
    /// </summary>
    public int InteractionDegreesOfFreedom
    {
      get
      {
        return DegreesOfFreedom( InteractionRowKey );
      }
    }

    /// <summary>
    /// Gets the error degrees of freedom.
    /// </summary>
    public int ErrorDegreesOfFreedom
    {
      get
      {
        return DegreesOfFreedom( ErrorRowKey );
      }
    }

    /// <summary>
    /// Gets the total degrees of freedom.
    /// </summary>
    public int TotalDegreesOfFreedom
    {
      get
      {
        return DegreesOfFreedom( TotalRowKey );
      }
    }

    /// <summary>
    /// Gets the interaction mean square.
    /// </summary>
    public double InteractionMeanSquare
    {
      get
      {
        return (MeanSquare( InteractionRowKey ));
      }
    }

    /// <summary>
    /// Gets the error mean square.
    /// </summary>
    public double ErrorMeanSquare
    {
      get
      {
        return (MeanSquare( ErrorRowKey ));
      }
    }

    /// <summary>
    /// Gets the interaction F statistic.
    /// </summary>
    public double InteractionFstatistic
    {
      get
      {
        return Fstatistic( InteractionRowKey );
      }
    }

    /// <summary>
    /// Gets the interaction F statistic p-value.
    /// </summary>
    public double InteractionFstatisticPvalue
    {
      get
      {
        return FstatisticPvalue( InteractionRowKey );
      }
    }
    #endregion

    #region Methods

    /// <summary>
    /// Returns the sum of squares for a given factor.
    /// </summary>
    public double SumOfSquares( string factorName )
    {
      int factorRow = IndexOfKey( factorName );
      int sumOfSquaresCol = IndexOfColumn( SumOfSquaresColName );

      // Throws if the key is not in the table. The values computed in the two lines above are
      // unused.
      return (double) this[IndexOfKey( factorName ),
        IndexOfColumn( SumOfSquaresColName )];
    }

    /// <summary>
    /// Returns the degrees of freedom for a given factor.
    /// </summary>
    public int DegreesOfFreedom( string factorName )
    {
      return (int) this[IndexOfKey( factorName ),
        IndexOfColumn( DegressOfFreedomColName )];
    }

    /// <summary>
    /// Returns the mean square for a given factor.
    /// </summary>
    public double MeanSquare( string factorName )
    {
      return (double) this[IndexOfKey( factorName ),
        IndexOfColumn( MeanSquareColName )];
    }

    /// <summary>
    /// Returns the F statistic for a given factor.
    /// </summary>
    public double Fstatistic( string factorName )
    {
      return (double) this[IndexOfKey( factorName ),
        IndexOfColumn( FstatisticColName )];
    }

    /// <summary>
    /// Returns the F statistic p-value for a given factor.
    /// </summary>
    public double FstatisticPvalue( string factorName )
    {
      return (double) this[IndexOfKey( factorName ),
        IndexOfColumn( PvalueColName )];
    }

    /// <summary>
    /// Deep-copy clone.
    /// </summary>
    public object Clone()
    {
      // Uses the constructor that adds no columns, so the copied columns are not duplicated.
      TwoWayAnovaTable tableClone = new TwoWayAnovaTable( true );

      int N = Cols;
      for ( int j = 0; j < N; j++ )
        tableClone.columns_.Add( columns_[j].Clone() as DFColumn );

      tableClone.rowKeys_ = rowKeys_.Clone() as ArrayList;

      // The clone gets a fresh creation time rather than the source table's.
      tableClone.creationDate_ = System.DateTime.Now;
      tableClone.rowKeyHeader_ = rowKeyHeader_;

      return tableClone;
    }
    #endregion

      #region Protected Methods

    /// <summary>
    /// Adds a row with the given statistics the table.
    /// </summary>
    protected virtual void AddAnovaRowForFactor( double factorSumOfSquares,
      int degreesOfFreedom, LinearRegressionAnova lrAnova,
      string factorName )
    {

      double factorMeanSquare =
        factorSumOfSquares / degreesOfFreedom;
      double factorFstatistic = factorMeanSquare /
        lrAnova.MeanSquaredResidual;
      double factorPvalue;
      // With no error degrees of freedom an F distribution cannot be formed, so the p-value is
      // marked missing.
      if ( lrAnova.ErrorDegreesOfFreedom == 0 )
      {
        factorPvalue = StatsSettings.NumericMissingValue;
      }
      else
      {
        FDistribution fDistribution =
          new FDistribution( degreesOfFreedom,
          lrAnova.ErrorDegreesOfFreedom );
        // Upper-tail probability of the F statistic.
        factorPvalue = 1 - fDistribution.CDF( factorFstatistic );
      }

      DataFrame factorRow = AddRow( factorName,
        degreesOfFreedom, factorSumOfSquares,
        factorMeanSquare, factorFstatistic, factorPvalue );
    }

    /// <summary>
    /// Adds a row with the given statistics the table.
    /// </summary>
    protected virtual void AddAnovaRowForFactor( DoubleVector factorSumOfSquares,
      LinearRegressionAnova lrAnova, string factorName )
    {

      // Each coded column contributes one degree of freedom, so the degrees of freedom equal the
      // number of entries. An empty vector gives 0/0 for the mean square.
      int factorDf = factorSumOfSquares.Length;


      double factorSs = 0;
      for ( int i = 0; i < factorSumOfSquares.Length; i++ )
      {
        factorSs += factorSumOfSquares[i];
      }

      double factorMs = factorSs / factorDf;
      double factorFstatistic = factorMs / lrAnova.MeanSquaredResidual;
      double factorPvalue;
      if ( lrAnova.ErrorDegreesOfFreedom == 0 )
      {
        factorPvalue = StatsSettings.NumericMissingValue;
      }
      else
      {
        FDistribution fDistribution =
          new FDistribution( factorDf, lrAnova.ErrorDegreesOfFreedom );
        factorPvalue =
          1 - (fDistribution.CDF( factorFstatistic ));
      }


      AddRow( factorName,
        factorDf, factorSs, factorMs,
        factorFstatistic, factorPvalue );
    }
    #endregion
  }
}
