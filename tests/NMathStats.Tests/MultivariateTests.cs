using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;
using Xunit;

namespace NMathStats.Tests
{
  // Expected values worked out by hand or with an independent one-component PLS computation
  // (weights X'y on standardized data, fit = t (t'y / t't)).
  public class MultivariateTests
  {
    private static readonly double[,] PlsX = { { 1, 2, 0 }, { 2, 1, 1 }, { 3, 4, 0 }, { 4, 3, 2 }, { 5, 6, 1 }, { 6, 5, 3 } };
    private static readonly double[] PlsY = { 1.0, 2.5, 2.0, 4.0, 4.5, 6.5 };

    private static DoubleMatrix Matrix( double[,] values )
    {
      DoubleMatrix m = new DoubleMatrix( values.GetLength( 0 ), values.GetLength( 1 ) );
      for ( int i = 0; i < m.Rows; i++ )
        for ( int j = 0; j < m.Cols; j++ )
          m[i, j] = values[i, j];
      return m;
    }

    [Fact]
    public void SparsePlsOneComponent()
    {
      DoubleMatrix X = Matrix( PlsX );
      DoubleMatrix Y = new DoubleMatrix( new DoubleVector( PlsY ) );
      SparsePls pls = new SparsePls( X, Y, 1 );
      Assert.True( pls.IsGood );
      double[] fit = { 1.048653361, 1.866764332, 2.554210113, 4.052422686, 4.739868467, 6.238081041 };
      DoubleMatrix predicted = pls.Predict( X );
      for ( int i = 0; i < fit.Length; i++ )
      {
        Assert.Equal( fit[i], predicted[i, 0], 6 );
      }
      Assert.Equal( 3.643367201, pls.Predict( new DoubleVector( 3.5, 3.5, 1.5 ) )[0], 6 );

      // Keeping one X weight zeroes the two with the smallest |X'y| (columns 1 and 2).
      SparsePls sparse = new SparsePls( X, Y, 1, new int[] { 1 } );
      Assert.NotEqual( 0.0, sparse.XLoadings[0, 0] );
      Assert.Equal( 0.0, sparse.XLoadings[1, 0] );
      Assert.Equal( 0.0, sparse.XLoadings[2, 0] );

      Assert.Throws<InvalidArgumentException>( () => new SparsePls( X, Y, 4 ) );
    }

    [Fact]
    public void LeaveOneOutSubsetsHoldOutEachRow()
    {
      DataFrame responses = new DataFrame();
      responses.AddColumn( new DFNumericColumn( "y", 1, 2, 3 ) );
      DataFrame predictors = new DataFrame();
      predictors.AddColumn( new DFNumericColumn( "x", 4, 5, 6 ) );
      Subset[] subsets = new LeaveOneOutSubsets().GetTestingSubsets( responses, predictors );
      Assert.Equal( 3, subsets.Length );
      for ( int i = 0; i < 3; i++ )
      {
        Assert.Equal( new[] { i }, subsets[i].Indices );
      }
      ICrossValidationSubsets cv = new LeaveOneOutSubsets();
      Assert.Throws<InvalidArgumentException>( () => cv.GetTestingSubsets( new DoubleMatrix( 3, 1 ), new DoubleMatrix( 2, 1 ) ) );
    }

    [Fact]
    public void KMeansSeparatesTwoGroups()
    {
      DoubleMatrix data = Matrix( new double[,] { { 0, 0 }, { 10, 10 }, { 0, 1 }, { 10, 11 }, { 1, 0 } } );
      KMeansClustering km = new KMeansClustering( data );
      ClusterSet clusters = km.Cluster( Matrix( new double[,] { { 1, 1 }, { 9, 9 } } ) );
      Assert.Equal( new[] { 0, 1, 0, 1, 0 }, clusters.Clusters );
      Assert.Equal( 2, clusters.NumberOfClusters );
      Assert.Equal( new[] { 1, 3 }, clusters.Cluster( 1 ).Indices );
      // Centres (1/3, 1/3) and (10, 10.5); within sums of squares 4/3 and 0.5.
      Assert.Equal( 10.5, km.FinalCenters[1, 1], 10 );
      Assert.Equal( 4.0 / 3, km.WithinSumOfSquares[0], 10 );
      Assert.Equal( 0.5, km.WithinSumOfSquares[1], 10 );

      // Three groups on a line, seeded at 0, 2 and 10: 10, 11 and 12 start with the far group and
      // reach their own only after several passes.
      DoubleMatrix line = Matrix( new double[,] { { 10 }, { 0 }, { 20 }, { 1 }, { 11 }, { 21 }, { 2 }, { 12 }, { 22 } } );
      ClusterSet three = new KMeansClustering( line ).Cluster( Matrix( new double[,] { { 0 }, { 2 }, { 10 } } ) );
      Assert.Equal( new[] { 1, 0, 2, 0, 1, 2, 0, 1, 2 }, three.Clusters );
    }

    [Fact]
    public void PowerMethodFindsDominantEigenpair()
    {
      // [[2,1],[1,3]] has eigenvalues (5 +- sqrt 5)/2; the eigenvector of the larger one,
      // scaled so its largest entry is 1, is ((sqrt 5 - 1)/2, 1).
      PowerMethod pm = new PowerMethod();
      Assert.True( pm.CalculateDominantEigenvector( Matrix( new double[,] { { 2, 1 }, { 1, 3 } } ) ) );
      Assert.Equal( ( 5 + Math.Sqrt( 5 ) ) / 2, pm.DominantEigenvalue, 6 );
      Assert.Equal( ( Math.Sqrt( 5 ) - 1 ) / 2, pm.DominantEigenvector[0], 6 );
      Assert.Equal( 1, pm.DominantEigenvector[1], 10 );
      Assert.Throws<InvalidArgumentException>( () => pm.CalculateDominantEigenvector( new DoubleMatrix( 2, 3 ) ) );
    }
  }
}
