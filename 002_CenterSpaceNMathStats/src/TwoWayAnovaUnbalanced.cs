using System;
using System.Collections.Generic;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Base class of the two-way ANOVA for unbalanced data, <see cref="TwoWayAnovaTypeI"/> and
  /// <see cref="TwoWayAnovaTypeII"/>.
  /// </summary>
  /// <remarks>
  /// <para>
  /// The analysis fits the regression of the data on the effect-coded factors: a factor with k
  /// levels gets k - 1 columns, where level i has 1 in column i and the last level has -1 in
  /// every column. The interaction columns are the products of one column of each factor. The
  /// sum of squares of a term is the growth of the regression sum of squares when its columns
  /// are added to those entered before it; the derived classes choose the order of entry.
  /// </para>
  /// <para>
  /// As in the usual practice for hierarchical models, the interaction always enters after both
  /// factors, wherever it stands in a <see cref="ParameterOrder"/>.
  /// </para>
  /// </remarks>
  [Serializable]
  public abstract class TwoWayAnovaUnbalanced : TwoWayAnovaBase
  {
    #region Nested types

    /// <summary>
    /// The order of the blocks of regression columns after the intercept. The name lists the
    /// blocks from first to last; blocks that are not named are left out.
    /// </summary>
    public enum ParameterOrder
    {
      /// <summary>Factor A only.</summary>
      FactorA,
      /// <summary>Factor A, then factor B.</summary>
      FactorA_FactorB,
      /// <summary>Factor B, then factor A.</summary>
      FactorB_FactorA,
      /// <summary>Factor A, factor B, then the interaction.</summary>
      FactorA_FactorB_Interaction,
      /// <summary>The interaction, factor B, then factor A.</summary>
      Interaction_FactorB_FactorA
    }

    /// <summary>
    /// Where each block of columns lies in the regression matrix (column 0 is the intercept).
    /// A block that the order leaves out has a null slice and start column -1.
    /// </summary>
    protected class ParameterSlices
    {
      /// <summary>The order these slices describe.</summary>
      public ParameterOrder ParamOrder;
      /// <summary>The columns of factor A.</summary>
      public Slice FactorAregressionSlice;
      /// <summary>The columns of factor B.</summary>
      public Slice FactorBregressionSlice;
      /// <summary>The interaction columns.</summary>
      public Slice InteractionRegressionSlice;
      /// <summary>The first column of factor A.</summary>
      public int FactorAstartCol = -1;
      /// <summary>The first column of factor B.</summary>
      public int FactorBstartCol = -1;
      /// <summary>The first interaction column.</summary>
      public int InteractionStartCol = -1;

      internal Slice SliceOf( int block )
      {
        return block == BlockA ? FactorAregressionSlice :
          block == BlockB ? FactorBregressionSlice : InteractionRegressionSlice;
      }
    }

    /// <summary>
    /// A regression of the observations on the coded factors, with its column layout.
    /// </summary>
    protected class OrderedLinearRegression
    {
      /// <summary>The fitted regression, with an intercept.</summary>
      public LinearRegression Regression;
      /// <summary>The layout of the regression matrix.</summary>
      public ParameterSlices ParamSlices;
    }

    #endregion

    #region Fields

    private const int BlockA = 0, BlockB = 1, BlockInteraction = 2;

    protected TwoWayAnovaUnbalancedTable anovaTable_;
    protected AnovaRegressionFactorParam[] factorAparams_;
    protected AnovaRegressionFactorParam[] factorBparams_;
    protected AnovaRegressionInteractionParam[] interactionParams_;
    protected AnovaRegressionParameter interceptParameter_;
    protected double grandMean_;
    protected int numFactorAparams_;
    protected int numFactorBparams_;
    protected int numInteractionParams_;

    #endregion

    #region Constructors

    /// <summary>
    /// Derived classes set up the factors with <c>InitializeFactorsAndCellData</c>.
    /// </summary>
    protected TwoWayAnovaUnbalanced()
      : base()
    {
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets the ANOVA table.
    /// </summary>
    public TwoWayAnovaUnbalancedTable AnovaTable
    {
      get { return anovaTable_; }
    }

    /// <summary>
    /// Gets the intercept of the full model.
    /// </summary>
    public override double GrandMean
    {
      get { return grandMean_; }
    }

    /// <summary>
    /// Gets the intercept parameter of the full model.
    /// </summary>
    public override AnovaRegressionParameter RegressionInterceptParameter
    {
      get { return interceptParameter_; }
    }

    /// <summary>
    /// Gets the parameters of the levels of factor A, then of factor B; the last level of each
    /// factor has none.
    /// </summary>
    public AnovaRegressionFactorParam[] RegressionFactorParameters
    {
      get
      {
        List<AnovaRegressionFactorParam> all = new List<AnovaRegressionFactorParam>( factorAparams_ );
        all.AddRange( factorBparams_ );
        return all.ToArray();
      }
    }

    /// <summary>
    /// Gets the interaction parameters.
    /// </summary>
    public AnovaRegressionInteractionParam[] RegressionInteractionParameters
    {
      get { return interactionParams_; }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Returns the text of the ANOVA table.
    /// </summary>
    public override string ToString()
    {
      return anovaTable_.ToString();
    }

    #endregion

    #region Protected methods

    // Reads the factors, the observations and the cells. Returns true if the cells differ in size.
    protected bool InitializeFactorsAndCellData( DataFrame data, int factorAColIndex,
      int factorBColIndex, int dataColIndex )
    {
      factorA_ = data.GetFactor( factorAColIndex );
      factorB_ = data.GetFactor( factorBColIndex );
      numFactorAparams_ = factorA_.NumberOfLevels - 1;
      numFactorBparams_ = factorB_.NumberOfLevels - 1;
      numInteractionParams_ = numFactorAparams_ * numFactorBparams_;
      observations_ = data[dataColIndex].ToDoubleVector();
      return MakeCellData( data, factorAColIndex, factorBColIndex, dataColIndex, false );
    }

    // Balanced data: the terms are orthogonal, so one sequential fit in A, B, interaction order
    // gives the sums of squares of every analysis type.
    protected void ComputeBalancedAnova( DataFrame data, int factorAColIndex, int factorBColIndex,
      int dataColIndex )
    {
      OrderedLinearRegression olr = GetOrderedRegression( data, factorAColIndex, factorBColIndex,
        dataColIndex, ParameterOrder.FactorA_FactorB_Interaction );
      ParameterSlices s = olr.ParamSlices;
      DoubleVector ss = ComputeFactorSumsOfSquares( olr.Regression.RegressionMatrix, s.ParamOrder, s );

      factorAparams_ = MakeFactorParameters( olr.Regression, ss, s.FactorAstartCol, factorA_ );
      factorBparams_ = MakeFactorParameters( olr.Regression, ss, s.FactorBstartCol, factorB_ );
      interactionParams_ = MakeInteractionParameters( olr.Regression, ss, s.InteractionStartCol );

      anovaTable_ = new TwoWayAnovaUnbalancedTable(
        new Tuple<Factor, DoubleVector>( factorA_, ss[s.FactorAregressionSlice] ),
        new Tuple<Factor, DoubleVector>( factorB_, ss[s.FactorBregressionSlice] ),
        ss[s.InteractionRegressionSlice], s.ParamOrder, new LinearRegressionAnova( olr.Regression ) );

      interceptParameter_ = new AnovaRegressionParameter( olr.Regression, 0, ss[0] );
      grandMean_ = olr.Regression.Parameters[0];
    }

    // The layout of a regression matrix whose blocks follow the given order.
    protected ParameterSlices GetParameterSlices( ParameterOrder order )
    {
      ParameterSlices slices = new ParameterSlices();
      slices.ParamOrder = order;
      int col = 1;
      foreach ( int block in Blocks( order ) )
      {
        int size = BlockSize( block );
        Slice slice = new Slice( col, size );
        if ( block == BlockA )
        {
          slices.FactorAregressionSlice = slice;
          slices.FactorAstartCol = col;
        }
        else if ( block == BlockB )
        {
          slices.FactorBregressionSlice = slice;
          slices.FactorBstartCol = col;
        }
        else
        {
          slices.InteractionRegressionSlice = slice;
          slices.InteractionStartCol = col;
        }
        col += size;
      }
      return slices;
    }

    // Fits the regression of the observations (in data row order) on the effect-coded factors,
    // with the blocks of columns in the given order and an intercept in column 0.
    protected OrderedLinearRegression GetOrderedRegression( DataFrame data, int factorAColIndex,
      int factorBColIndex, int dataColIndex, ParameterOrder order )
    {
      ParameterSlices slices = GetParameterSlices( order );
      int cols = 0;
      foreach ( int block in Blocks( order ) )
      {
        cols += BlockSize( block );
      }

      DoubleMatrix X = new DoubleMatrix( observations_.Length, cols );
      for ( int row = 0; row < X.Rows; row++ )
      {
        double[] a = EffectCode( factorA_, row );
        double[] b = EffectCode( factorB_, row );
        foreach ( int block in Blocks( order ) )
        {
          // The slices count the intercept as column 0; X has no intercept column yet.
          int start = slices.SliceOf( block ).Start - 1;
          if ( block == BlockA )
          {
            for ( int i = 0; i < a.Length; i++ ) X[row, start + i] = a[i];
          }
          else if ( block == BlockB )
          {
            for ( int j = 0; j < b.Length; j++ ) X[row, start + j] = b[j];
          }
          else
          {
            // Same order as MakeInteractionParameters: factor A level outer, factor B inner.
            for ( int i = 0; i < a.Length; i++ )
              for ( int j = 0; j < b.Length; j++ )
                X[row, start + i * b.Length + j] = a[i] * b[j];
          }
        }
      }

      OrderedLinearRegression olr = new OrderedLinearRegression();
      olr.Regression = new LinearRegression( X, observations_, true );
      olr.ParamSlices = slices;
      return olr;
    }

    // Copies the intercept and the blocks of src (laid out as srcSlices) into dst, laid out in
    // the given order.
    protected void ReorderRegressionMatrix( DoubleMatrix src, ParameterOrder order,
      ParameterSlices srcSlices, DoubleMatrix dst )
    {
      ParameterSlices dstSlices = GetParameterSlices( order );
      dst[Slice.All, new Slice( 0, 1 )] = src[Slice.All, new Slice( 0, 1 )];
      foreach ( int block in Blocks( order ) )
      {
        dst[Slice.All, dstSlices.SliceOf( block )] = src[Slice.All, srcSlices.SliceOf( block )];
      }
    }

    // Sequential sums of squares, one per column, with the blocks entering in the given order
    // (the interaction after both factors). The result is laid out as the columns of
    // regressionMatrix (slices), so one index serves the regression and its sum of squares;
    // entry 0 is the intercept's sum of squares, n times the squared mean.
    protected DoubleVector ComputeFactorSumsOfSquares( DoubleMatrix regressionMatrix,
      ParameterOrder order, ParameterSlices slices )
    {
      List<int> entry = new List<int>( Blocks( order ) );
      if ( entry.Remove( BlockInteraction ) )
      {
        entry.Add( BlockInteraction );
      }

      int cols = 1;
      foreach ( int block in entry )
      {
        cols += BlockSize( block );
      }
      DoubleMatrix X = new DoubleMatrix( regressionMatrix.Rows, cols );
      X[Slice.All, new Slice( 0, 1 )] = regressionMatrix[Slice.All, new Slice( 0, 1 )];
      int col = 1;
      foreach ( int block in entry )
      {
        X[Slice.All, new Slice( col, BlockSize( block ) )] =
          regressionMatrix[Slice.All, slices.SliceOf( block )];
        col += BlockSize( block );
      }

      double[] seq = RegressionMath.SequentialSumsOfSquares( X, observations_ );
      DoubleVector result = new DoubleVector( regressionMatrix.Cols );
      result[0] = seq[0];
      col = 1;
      foreach ( int block in entry )
      {
        int start = slices.SliceOf( block ).Start;
        for ( int i = 0; i < BlockSize( block ); i++ )
        {
          result[start + i] = seq[col + i];
        }
        col += BlockSize( block );
      }
      return result;
    }

    // The growth of the regression sum of squares when the last numParams columns of the
    // regression are added to the others.
    protected double IncrementalSumOfSquares( LinearRegression lr, int numParams,
      DoubleVector obs, double obsMean )
    {
      DoubleMatrix full = lr.RegressionMatrix;
      double fullSS = RegressionMath.TotalSumOfSquares(
        NMathFunctions.Product( full, lr.Parameters ).ToArray(), obsMean );

      DoubleMatrix reduced = full[Slice.All, new Slice( 0, full.Cols - numParams )];
      DoubleVector b = new RegressionMath().ComputeParameters( reduced, obs, true );
      double reducedSS = RegressionMath.TotalSumOfSquares(
        NMathFunctions.Product( reduced, b ).ToArray(), obsMean );
      return fullSS - reducedSS;
    }

    // As above for a regression matrix whose first column is the intercept; also returns the
    // parameters of the factor whose columns are the last numParams.
    protected double IncrementalSumOfSquares( DoubleMatrix regressionMatrix, int numParams,
      DoubleVector obs, double obsMean, Factor factor, out AnovaRegressionFactorParam[] parameters )
    {
      LinearRegression lr = new LinearRegression( regressionMatrix, obs, false );
      parameters = MakeFactorParameters( lr, null, regressionMatrix.Cols - numParams, factor );
      return IncrementalSumOfSquares( lr, numParams, obs, obsMean );
    }

    #endregion

    #region Private methods

    private static int[] Blocks( ParameterOrder order )
    {
      switch ( order )
      {
        case ParameterOrder.FactorA:
          return new int[] { BlockA };
        case ParameterOrder.FactorA_FactorB:
          return new int[] { BlockA, BlockB };
        case ParameterOrder.FactorB_FactorA:
          return new int[] { BlockB, BlockA };
        case ParameterOrder.FactorA_FactorB_Interaction:
          return new int[] { BlockA, BlockB, BlockInteraction };
        default:
          return new int[] { BlockInteraction, BlockB, BlockA };
      }
    }

    private int BlockSize( int block )
    {
      return block == BlockA ? numFactorAparams_ :
        block == BlockB ? numFactorBparams_ : numFactorAparams_ * numFactorBparams_;
    }

    // The effect coding of the level of the given observation.
    private static double[] EffectCode( Factor factor, int row )
    {
      double[] code = new double[factor.NumberOfLevels - 1];
      int level = factor.Data[row];
      for ( int i = 0; i < code.Length; i++ )
      {
        code[i] = level == i ? 1 : ( level == code.Length ? -1 : 0 );
      }
      return code;
    }

    #endregion
  }
}
