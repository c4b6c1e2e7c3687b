using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;
using Xunit;

namespace NMathStats.Tests
{
  // Expected values were worked out by hand or with an independent least squares computation
  // (dummy coding, normal equations in exact fractions).
  public class AnovaTests
  {
    /// <summary>
    /// Puts A, B and Y at positions 0, 1 and 2, which is why every two-factor constructor below is
    /// called with 0, 1, 2; the three arrays must be the same length for AddColumn to accept them.
    /// </summary>
    private static DataFrame TwoFactorFrame( string[] a, string[] b, double[] y )
    {
      DataFrame frame = new DataFrame();
      frame.AddColumn( new DFStringColumn( "A", a ) );
      frame.AddColumn( new DFStringColumn( "B", b ) );
      frame.AddColumn( new DFNumericColumn( "Y", y ) );
      return frame;
    }

    [Fact]
    public void OneWayAnovaFromDataFrameGroups()
    {
      // Groups interleaved in the rows: means 2, 5, 8; SSB = 54, SSW = 6, F = 27,
      // p = (1 + 2F/6)^-3 = 0.001.
      DataFrame frame = new DataFrame();
      // Group a sits in rows 1, 3, 7 (Y 1, 2, 3), b in rows 0, 5, 8 (5, 4, 6) and c in rows 2, 4,
      // 6 (8, 9, 7), so each group's deviations are -1, 0, 1 and the grand mean is 5.
      frame.AddColumn( new DFStringColumn( "G", "b", "a", "c", "a", "c", "b", "c", "a", "b" ) );
      frame.AddColumn( new DFNumericColumn( "Y", 5, 1, 8, 2, 9, 4, 7, 3, 6 ) );
      OneWayAnova anova = new OneWayAnova( frame, 0, 1 );
      OneWayAnovaTable table = anova.AnovaTable;
      Assert.Equal( 54, table.SumOfSquaresBetween, 10 );
      Assert.Equal( 6, table.SumOfSquaresWithin, 10 );
      Assert.Equal( 2, table.DegreesOfFreedomBetween );
      Assert.Equal( 6, table.DegreesOfFreedomWithin );
      Assert.Equal( 27, table.FStatistic, 10 );
      Assert.Equal( 0.001, table.PValue, 8 );
      Assert.Equal( 8, anova.GetGroupMean( "c" ), 10 );
      // A clone must carry the computed table values, not start empty.
      Assert.Equal( 27, ( (OneWayAnovaTable)table.Clone() ).FStatistic, 10 );
      // A level that never occurs in the factor column is rejected rather than giving a mean of
      // zero or NaN.
      Assert.Throws<InvalidArgumentException>( () => anova.GetGroupMean( "d" ) );

      // From group summaries of unequal size, {1} and {3, 4, 5}: the grand mean is the pooled
      // 3.25, so SSB = 1 * 2.25^2 + 3 * 0.75^2 = 6.75 and F = 6.75 / (2 / 2).
      OneWayAnovaTable summary = new OneWayAnova( new DoubleVector( 1.0, 4.0 ), new DoubleVector( 0.0, 2.0 ),
        new[] { 1, 3 } ).AnovaTable;
      // F = 6.75 needs a within sum of squares of 2 on 4 - 2 = 2 degrees of freedom, which equals
      // the 1 + 0 + 1 squared deviations of {3, 4, 5}; the single value contributes none.
      Assert.Equal( 6.75, summary.SumOfSquaresBetween, 10 );
      Assert.Equal( 6.75, summary.FStatistic, 10 );
    }

    /// <summary>
    /// Two rows in every one of the 2 x 3 cells, which is what makes the layout balanced.
    /// </summary>
    private static readonly string[] BalA = { "a1", "a1", "a1", "a1", "a1", "a1", "a2", "a2", "a2", "a2", "a2", "a2" };
    private static readonly string[] BalB = { "b1", "b1", "b2", "b2", "b3", "b3", "b1", "b1", "b2", "b2", "b3", "b3" };

    [Fact]
    public void TwoWayAnovaBalanced()
    {
      // Cell pairs (4,6), (7,9), (5,5), (8,10), (6,8), (12,14) have means 5, 8, 5, 9, 7, 13; five
      // pairs differ by 2 and one by 0, giving the error sum of squares 5 x 2 = 10 on 12 - 6 = 6
      // degrees of freedom.
      DataFrame frame = TwoFactorFrame( BalA, BalB, new double[] { 4, 6, 7, 9, 5, 5, 8, 10, 6, 8, 12, 14 } );
      TwoWayAnovaTable table = new TwoWayAnova( frame, 0, 1, 2 ).AnovaTable;
      // Level means 6 and 29/3 around the grand mean 94/12: 6 x (1.8333^2 + 1.8333^2) = 40.333.
      Assert.Equal( 40.333333333, table.SumOfSquares( "A" ), 6 );
      Assert.Equal( 8.666666667, table.SumOfSquares( "B" ), 6 );
      Assert.Equal( 40.666666667, table.InteractionSumOfSquares, 6 );
      Assert.Equal( 10, table.ErrorSumOfSquares, 6 );
      Assert.Equal( 6, table.ErrorDegreesOfFreedom );
      Assert.Equal( 2, table.DegreesOfFreedom( "B" ) );
      // F(A) = 40.333 / (10/6).
      Assert.Equal( 24.2, table.Fstatistic( "A" ), 6 );
    }

    [Fact]
    public void TwoWayAnovaUnbalancedTypeIAndII()
    {
      // Cell counts are 3, 1, 2 under a1 and 2, 3, 1 under a2, so A and B are not orthogonal and
      // the order of entry matters.
      string[] a = { "a1", "a1", "a1", "a1", "a1", "a1", "a2", "a2", "a2", "a2", "a2", "a2" };
      string[] b = { "b1", "b1", "b1", "b2", "b3", "b3", "b1", "b1", "b2", "b2", "b2", "b3" };
      DataFrame frame = TwoFactorFrame( a, b, new double[] { 4, 6, 5, 7, 5, 5, 8, 10, 6, 8, 9, 12 } );

      // Type I, order A, B, AB: R(A), R(B|A), R(AB|A,B).
      TwoWayAnovaTypeI typeI = new TwoWayAnovaTypeI( frame, 0, 1, 2 );
      // Entered first, A is the plain between-levels sum: means 32/6 and 53/6 around 85/12, so 6 x
      // (1.75^2 x 2) = 36.75.
      Assert.Equal( 36.75, typeI.AnovaTable.SumOfSquares( "A" ), 6 );
      Assert.Equal( 3.262208068, typeI.AnovaTable.SumOfSquares( "B" ), 6 );
      Assert.Equal( 14.237791932, typeI.AnovaTable.InteractionSumOfSquares, 6 );
      // Within-cell sums: 2 for {4,6,5}, 2 for {8,10}, 14/3 for {6,8,9} and 0 for the rest,
      // totalling 26/3.
      Assert.Equal( 8.666666667, typeI.AnovaTable.ErrorSumOfSquares, 6 );
      // The four parts add up to this total, 665 - 85^2/12.
      Assert.Equal( 62.916666667, typeI.AnovaTable.TotalSumOfSquares, 6 );

      // Type II: R(A|B), R(B|A), R(AB|A,B).
      TwoWayAnovaTypeII typeII = new TwoWayAnovaTypeII( frame, 0, 1, 2 );
      // Only A's sum changes from Type I, because B and the interaction are adjusted for the same
      // terms in both types.
      Assert.Equal( 37.962208068, typeII.AnovaTable.SumOfSquares( "A" ), 6 );
      Assert.Equal( 3.262208068, typeII.AnovaTable.SumOfSquares( "B" ), 6 );
      Assert.Equal( 14.237791932, typeII.AnovaTable.InteractionSumOfSquares, 6 );

      // The quick paths drop the trailing block from the full regressions instead.
      Assert.Equal( 36.75, new TwoWayAnovaTypeI( frame, 0, 1, 2, false ).AnovaTable.SumOfSquares( "A" ), 6 );
      // Passing false selects the quick path, which must give the same sums as the full
      // computation.
      TwoWayAnovaTypeII quick = new TwoWayAnovaTypeII( frame, 0, 1, 2, false );
      Assert.Equal( 37.962208068, quick.AnovaTable.SumOfSquares( "A" ), 6 );
      Assert.Equal( 3.262208068, quick.AnovaTable.SumOfSquares( "B" ), 6 );

      // Balanced data need the balanced design: the plain TwoWayAnova rejects these.
      Assert.Throws<NMathException>( () => new TwoWayAnova( frame, 0, 1, 2 ) );
    }

    [Fact]
    public void UnbalancedFactorBParametersHaveTheirSequentialSumsOfSquares()
    {
      string[] a = { "a1", "a1", "a1", "a1", "a1", "a1", "a2", "a2", "a2", "a2", "a2", "a2" };
      string[] b = { "b1", "b1", "b1", "b2", "b3", "b3", "b1", "b1", "b2", "b2", "b2", "b3" };
      // Same unbalanced data as the previous fact.
      DataFrame frame = TwoFactorFrame( a, b, new double[] { 4, 6, 5, 7, 5, 5, 8, 10, 6, 8, 9, 12 } );
      // Effect-coded columns entered intercept, A, b1, b2: R(b1|A) = 361/276, R(b2|A,b1) = 28227/14444.
      foreach ( TwoWayAnovaUnbalanced anova in new TwoWayAnovaUnbalanced[] {
        new TwoWayAnovaTypeI( frame, 0, 1, 2 ), new TwoWayAnovaTypeII( frame, 0, 1, 2 ) } )
      {
        // Index 0 is not checked; indices 1 and 2 hold the two B columns, and their sums 1.30797 +
        // 1.95424 add up to the 3.262208068 sum of squares for B.
        AnovaRegressionFactorParam[] p = anova.RegressionFactorParameters;
        Assert.Equal( 361.0 / 276, p[1].SumOfSquares, 8 );
        Assert.Equal( 28227.0 / 14444, p[2].SumOfSquares, 8 );
      }
    }

    [Fact]
    public void UnbalancedAnovaOnBalancedDataMatchesBalancedAnova()
    {
      // On balanced data the Type II adjustments remove nothing, so the balanced results must come
      // back.
      DataFrame frame = TwoFactorFrame( BalA, BalB, new double[] { 4, 6, 7, 9, 5, 5, 8, 10, 6, 8, 12, 14 } );
      TwoWayAnovaTypeII anova = new TwoWayAnovaTypeII( frame, 0, 1, 2 );
      Assert.Equal( 40.333333333, anova.AnovaTable.SumOfSquares( "A" ), 6 );
      Assert.Equal( 40.666666667, anova.AnovaTable.InteractionSumOfSquares, 6 );
      // The intercept of the effect-coded model is the mean of the cell means: 94/12.
      Assert.Equal( 94.0 / 12, anova.GrandMean, 8 );
    }

    [Fact]
    public void TwoWayRepeatedMeasuresAnova()
    {
      // Two groups of two subjects, each measured at three times; rows are subject by subject.
      DataFrame frame = new DataFrame();
      // Subjects are the row triples: means 5, 19/3, 7 and 10, a between-subjects sum of 40.25
      // that splits into Group 24.083 and subjects within groups 16.167.
      frame.AddColumn( new DFStringColumn( "Time", "t1", "t2", "t3", "t1", "t2", "t3", "t1", "t2", "t3", "t1", "t2", "t3" ) );
      frame.AddColumn( new DFStringColumn( "Group", "g1", "g1", "g1", "g1", "g1", "g1", "g2", "g2", "g2", "g2", "g2", "g2" ) );
      frame.AddColumn( new DFNumericColumn( "Y", 3, 5, 7, 4, 7, 8, 6, 6, 9, 8, 9, 13 ) );
      // Columns are passed as within factor (Time), between factor (Group), response.
      TwoWayRanovaTable table = new TwoWayRanova( frame, 0, 1, 2 ).RanovaTable;
      Assert.Equal( 32.666666667, table.SumOfSquares( "Time" ), 6 );
      Assert.Equal( 24.083333333, table.SumOfSquares( "Group" ), 6 );
      Assert.Equal( 2.666666667, table.InteractionSumOfSquares, 6 );
      Assert.Equal( 16.166666667, table.SumOfSquares( TwoWayRanovaTable.SubjectsRowKey ), 6 );
      Assert.Equal( 1.333333333, table.ErrorSumOfSquares, 6 );
      // (3 - 1) times levels (4 - 2) subjects within groups.
      Assert.Equal( 4, table.ErrorDegreesOfFreedom );
      // Time is tested against the error, the between-subjects Group against the subjects.
      Assert.Equal( 49, table.Fstatistic( "Time" ), 6 );
      // (24.083 / 1) / (16.167 / 2), an F on 1 and 2 degrees of freedom, which is why its p-value
      // is large.
      Assert.Equal( 2.979381443, table.Fstatistic( "Group" ), 6 );
      Assert.Equal( 0.226473216, table.FstatisticPvalue( "Group" ), 6 );
    }
  }
}
