/*
 * Checks the least squares and logistic regressions against hand-derived or independently iterated
 * estimates, standard errors and test statistics, and how the fitting classes respond to linearly
 * dependent columns, NaN values and cloning of regressions that are not good. In each case the
 * intercept comes first in Parameters and the slopes follow in column order.
 */
using System;
using System.Linq;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;
using Xunit;

namespace NMathStats.Tests
{
  // Expected values worked out by hand (least squares line) or with an independent Newton
  // iteration (logistic maximum likelihood).
  public class RegressionTests
  {
    [Fact]
    public void LinearRegressionFromDataFrame()
    {
      // x = 1..5, y = 1,3,2,5,4: slope Sxy/Sxx = 8/10, intercept 3 - 0.8*3 = 0.6, SSE = 3.6,
      // s^2 = 1.2, SE(slope) = sqrt(1.2/10), t = 2.3094, two-sided p (3 df) = 0.104088.
      DataFrame frame = new DataFrame();
      frame.AddColumn( new DFNumericColumn( "x", 1, 2, 3, 4, 5 ) );
      frame.AddColumn( new DFNumericColumn( "y", 1, 3, 2, 5, 4 ) );
      // Column 1 is the response and the remaining column x is the predictor; true adds the
      // intercept as parameter 0.
      LinearRegression lr = new LinearRegression( frame, 1, true );
      Assert.True( lr.IsGood );
      Assert.Equal( 0.6, lr.Parameters[0], 10 );
      Assert.Equal( 0.8, lr.Parameters[1], 10 );
      LinearRegressionParameter slope = lr.ParameterEstimates[1];
      Assert.Equal( Math.Sqrt( 0.12 ), slope.StandardError, 10 );
      Assert.Equal( 2.3094010768, slope.TStatistic, 8 );
      // Two-sided, on 5 - 2 = 3 degrees of freedom.
      Assert.Equal( 0.1040880387, slope.TStatisticPValue, 6 );
      Assert.Equal( 3.6, new LinearRegressionAnova( lr ).ResidualSumOfSquares, 10 );
    }

    [Fact]
    public void PredictionInterval()
    {
      // Same line as above at x = 5: 4.6 +- t(0.975, 3) sqrt(1.2 (1 + 1/5 + (5 - 3)^2 / 10)).
      DoubleMatrix X = new DoubleMatrix( 5, 1 );
      // The matrix holds only the predictor; the true argument supplies the intercept column.
      for ( int i = 0; i < 5; i++ ) X[i, 0] = i + 1;
      var lr = new LinearRegression( X, new DoubleVector( 1.0, 3.0, 2.0, 5.0, 4.0 ), true );
      // The interval is read back from its text form, [lower, upper], so these assertions depend
      // on that format.
      string[] ends = lr.PredictionInterval( new DoubleVector( 5.0 ), 0.95 ).ToString().Trim( '[', ']' ).Split( new[] { ", " }, StringSplitOptions.None );
      // Half-width 3.182446 x sqrt(1.2 x 1.6) = 3.182446 x 1.385641.
      Assert.Equal( 4.6 - 4.409726954488991, double.Parse( ends[0] ), 8 );
      Assert.Equal( 4.6 + 4.409726954488991, double.Parse( ends[1] ), 8 );
    }

    [Fact]
    public void QRRegressionRejectsDependentColumns()
    {
      DoubleMatrix X = new DoubleMatrix( 4, 2 );
      for ( int i = 0; i < 4; i++ )
      {
        X[i, 0] = i;
        // Column 1 is exactly twice column 0, so the design has rank 1 and no unique solution.
        X[i, 1] = 2 * i;
      }
      DoubleVector y = new DoubleVector( 1.0, 2.0, 2.0, 5.0 );
      Assert.Throws<SingularMatrixException>( () => new QRRegressionCalculation().CalculateParameters( X, y ) );
      // The same singular design marks the regression as not good instead of throwing.
      Assert.False( new LinearRegression( X, y, true ).IsGood );
      // NaN input gets its own exception type, distinct from the singular case.
      X[1, 1] = double.NaN;
      Assert.Throws<InvalidArgumentException>( () => new QRRegressionCalculation().CalculateParameters( X, y ) );
    }

    [Fact]
    public void CloneOfARegressionNeverFitted()
    {
      DoubleMatrix X = new DoubleMatrix( 3, 1 );
      X[1, 0] = double.NaN;
      // Neither the default-constructed regression nor the one given NaN input is good, and
      // cloning must keep it that way.
      foreach ( var lr in new[] { new LinearRegression(), new LinearRegression( X, new DoubleVector( 1.0, 2.0, 3.0 ), true ) } )
        Assert.False( ( (LinearRegression) lr.Clone() ).IsGood );
    }

    /// <summary>
    /// Outcome i belongs to dose i + 1 from Doses; the mixed pattern keeps the maximum likelihood
    /// estimate finite.
    /// </summary>
    private static readonly bool[] Outcomes = { false, false, true, false, true, false, true, true };

    private static DoubleMatrix Doses()
    {
      DoubleMatrix A = new DoubleMatrix( 8, 1 );
      for ( int i = 0; i < 8; i++ ) A[i, 0] = i + 1;
      return A;
    }

    [Fact]
    public void LogisticRegressionNewtonRaphson()
    {
      // Maximum likelihood: b0 = -2.673380, b1 = 0.594084; SE(b1) = 0.432242 from the inverse
      // information matrix.
      var lr = new LogisticRegression<NewtonRaphsonParameterCalc>( Doses(), Outcomes.ToList(), true );
      Assert.True( lr.IsGood );
      Assert.Equal( -2.673380, lr.Parameters[0], 5 );
      Assert.Equal( 0.594084, lr.Parameters[1], 5 );
      Assert.Equal( 0.432242, lr.ParameterEstimates[1].StandardError, 5 );
      // The statistic is the Wald ratio estimate / standard error, about 1.3744.
      Assert.Equal( 0.594084 / 0.432242, lr.ParameterEstimates[1].Statistic, 4 );
      // An intercept-only model predicts the inverse logit of its intercept: 1 / (1 + e^-2).
      DoubleVector p = LogisticRegression<NewtonRaphsonParameterCalc>.PredictedProbabilities( new DoubleMatrix( 2, 0 ),
        new DoubleVector( 2.0 ) );
      // Both of the two rows get the same probability; p[1] checks the second.
      Assert.Equal( 0.880797078, p[1], 8 );
    }

    [Fact]
    public void LogisticRegressionTrustRegion()
    {
      var lr = new LogisticRegression<TrustRegionParameterCalc>( Doses(), Outcomes.ToList(), true );
      Assert.True( lr.IsGood );
      // Only three decimals are asked of the trust region solver, against five for Newton-Raphson.
      Assert.Equal( -2.673380, lr.Parameters[0], 3 );
      Assert.Equal( 0.594084, lr.Parameters[1], 3 );
    }
  }
}
