using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Least squares helpers shared by the regression and ANOVA classes, built on a Householder QR
  /// factorization.
  /// </summary>
  /// <remarks>
  /// With X = QR, the least squares solution b solves R b = (Q'y) restricted to the first p
  /// entries. The square of entry j of Q'y is the sequential sum of squares of column j: how much
  /// the regression sum of squares grows when column j is added after columns 0..j-1.
  /// </remarks>
  [Serializable]
  public class RegressionMath
  {
    // A column whose part left after removing the earlier columns is below this fraction of its
    // own length counts as a linear combination of them.
    private const double DependenceTolerance = 1e-10;

    /// <summary>
    /// Creates a <c>RegressionMath</c> object.
    /// </summary>
    public RegressionMath()
    {
    }

    /// <summary>
    /// Returns the least squares parameters b that minimize |y - X b|.
    /// </summary>
    /// <param name="X">The regression matrix.</param>
    /// <param name="y">The observations.</param>
    /// <param name="addIntercept">If true and the first column of X is not all ones, a column of
    /// ones is put in front of X, and the first parameter returned is the intercept.</param>
    /// <exception cref="SingularMatrixException">The columns are linearly dependent.</exception>
    public DoubleVector ComputeParameters( DoubleMatrix X, DoubleVector y, bool addIntercept )
    {
      if ( addIntercept && !RegressionBase.FirstColumnIsAllOnes( X ) )
      {
        DoubleMatrix withOnes = new DoubleMatrix( X.Rows, X.Cols + 1 );
        withOnes.Col( 0 ).Set( Slice.All, 1 );
        withOnes[Slice.All, new Slice( 1, X.Cols )] = X;
        X = withOnes;
      }
      QR qr = new QR( X, y );
      if ( qr.Rank < X.Cols )
      {
        throw new SingularMatrixException( "The regression matrix columns are linearly dependent." );
      }
      return qr.Solve();
    }

    /// <summary>
    /// Returns the sum of the squared differences between the values and the mean.
    /// </summary>
    public static double TotalSumOfSquares( double[] y, double mean )
    {
      double sum = 0;
      foreach ( double v in y )
      {
        sum += ( v - mean ) * ( v - mean );
      }
      return sum;
    }

    /// <summary>
    /// Returns the sequential sum of squares of each column of X: entry j is the growth of the
    /// regression sum of squares when column j is added to columns 0..j-1. A column that depends
    /// linearly on the earlier ones gets 0. With a first column of ones, entry 0 is n * mean^2.
    /// </summary>
    internal static double[] SequentialSumsOfSquares( DoubleMatrix X, DoubleVector y )
    {
      QR qr = new QR( X, y );
      double[] ss = new double[X.Cols];
      for ( int j = 0; j < X.Cols; j++ )
      {
        ss[j] = qr.Pivot[j] < 0 ? 0.0 : qr.Qty[qr.Pivot[j]] * qr.Qty[qr.Pivot[j]];
      }
      return ss;
    }

    /// <summary>
    /// Householder QR factorization of X (n x p), applied to y as well.
    /// </summary>
    internal sealed class QR
    {
      /// <summary>R as rows of an upper triangle: R[i][j], j >= i, for the independent columns.</summary>
      internal readonly double[][] R;
      /// <summary>Q'y.</summary>
      internal readonly double[] Qty;
      /// <summary>For each column, the row of R it was reduced to, or -1 if it is dependent.</summary>
      internal readonly int[] Pivot;
      internal readonly int Rank;

      internal QR( DoubleMatrix X, DoubleVector y )
      {
        int n = X.Rows, p = X.Cols;
        double[][] a = new double[p][];
        for ( int j = 0; j < p; j++ )
        {
          a[j] = new double[n];
          for ( int i = 0; i < n; i++ )
          {
            a[j][i] = X[i, j];
          }
        }
        Qty = new double[n];
        for ( int i = 0; i < n; i++ )
        {
          Qty[i] = y[i];
        }
        R = new double[Math.Min( n, p )][];
        Pivot = new int[p];

        int r = 0;
        for ( int k = 0; k < p; k++ )
        {
          double full = 0, rest = 0;
          for ( int i = 0; i < n; i++ )
          {
            full += a[k][i] * a[k][i];
            if ( i >= r ) rest += a[k][i] * a[k][i];
          }
          if ( r >= n || rest == 0 || Math.Sqrt( rest ) <= DependenceTolerance * Math.Sqrt( full ) )
          {
            Pivot[k] = -1;
            continue;
          }

          // The reflection H = I - 2 v v'/(v'v) maps a[k][r..] onto alpha * e_r.
          double alpha = a[k][r] > 0 ? -Math.Sqrt( rest ) : Math.Sqrt( rest );
          double[] v = new double[n - r];
          for ( int i = r; i < n; i++ )
          {
            v[i - r] = a[k][i];
          }
          v[0] -= alpha;
          double vv = 0;
          foreach ( double vi in v )
          {
            vv += vi * vi;
          }
          for ( int j = k + 1; j < p; j++ )
          {
            Reflect( v, vv, a[j], r );
          }
          Reflect( v, vv, Qty, r );

          R[r] = new double[p];
          R[r][k] = alpha;
          for ( int j = k + 1; j < p; j++ )
          {
            R[r][j] = a[j][r];
          }
          Pivot[k] = r;
          r++;
        }
        Rank = r;
      }

      private static void Reflect( double[] v, double vv, double[] x, int r )
      {
        double s = 0;
        for ( int i = 0; i < v.Length; i++ )
        {
          s += v[i] * x[r + i];
        }
        s = 2 * s / vv;
        for ( int i = 0; i < v.Length; i++ )
        {
          x[r + i] -= s * v[i];
        }
      }

      /// <summary>Solves R b = Q'y by back substitution; all columns must be independent.</summary>
      internal DoubleVector Solve()
      {
        int p = Pivot.Length;
        DoubleVector b = new DoubleVector( p );
        for ( int k = p - 1; k >= 0; k-- )
        {
          double sum = Qty[k];
          for ( int j = k + 1; j < p; j++ )
          {
            sum -= R[k][j] * b[j];
          }
          b[k] = sum / R[k][k];
        }
        return b;
      }

      /// <summary>(X'X)^-1 = R^-1 R^-T; all columns must be independent.</summary>
      internal DoubleMatrix XTXInverse()
      {
        int p = Pivot.Length;
        // Column j of R^-1 solves R z = e_j; it is zero below row j.
        double[,] rinv = new double[p, p];
        for ( int j = 0; j < p; j++ )
        {
          for ( int k = j; k >= 0; k-- )
          {
            double sum = k == j ? 1.0 : 0.0;
            for ( int m = k + 1; m <= j; m++ )
            {
              sum -= R[k][m] * rinv[m, j];
            }
            rinv[k, j] = sum / R[k][k];
          }
        }
        DoubleMatrix result = new DoubleMatrix( p, p );
        for ( int i = 0; i < p; i++ )
        {
          for ( int j = 0; j < p; j++ )
          {
            double sum = 0;
            for ( int m = Math.Max( i, j ); m < p; m++ )
            {
              sum += rinv[i, m] * rinv[j, m];
            }
            result[i, j] = sum;
          }
        }
        return result;
      }
    }
  }
}
