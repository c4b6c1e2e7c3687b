// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;
using MathNet.Numerics.Providers.LinearAlgebra;

namespace CenterSpace.NMath.Core
{
  /// <summary>
  /// BLAS- and LAPACK-style routines on raw storage blocks (column-major matrices). Each block
  /// argument starts at its own Offset unless an explicit offset is given.
  /// </summary>
  public class NMathKernel
  {
    /// <summary>The shared instance.</summary>
    public static NMathKernel Kernel { get; } = new NMathKernel();

    protected NMathKernel() { }

    /// <summary>y[yoff + i*incy] = x[xoff + i*incx] for i below n (offsets add to the blocks' own).</summary>
    public void copy( int n, DoubleDataBlock x, int xoff, int incx, DoubleDataBlock y, int yoff, int incy )
    {
      int kx = x.Offset + xoff, ky = y.Offset + yoff;
      for ( int i = 0; i < n; i++, kx += incx, ky += incy )
        y.Data[ky] = x.Data[kx];
    }

    /// <summary>x -= y, element by element, over n elements.</summary>
    public void Subtract( int n, DoubleDataBlock x, int incx, DoubleDataBlock y, int incy )
    {
      int kx = x.Offset, ky = y.Offset;
      for ( int i = 0; i < n; i++, kx += incx, ky += incy )
        x.Data[kx] -= y.Data[ky];
    }

    /// <summary>y = A·x, where A is rows x cols with the given strides.</summary>
    public void Product( int rows, int cols, DoubleDataBlock a, int rowStride, int colStride,
      DoubleDataBlock x, int incx, DoubleDataBlock y, int incy )
    {
      var tmp = new double[rows];
      for ( int c = 0; c < cols; c++ )
      {
        double xc = x.Data[x.Offset + c * incx];
        int k = a.Offset + c * colStride;
        for ( int r = 0; r < rows; r++, k += rowStride )
          tmp[r] += a.Data[k] * xc;
      }
      for ( int r = 0; r < rows; r++ )
        y.Data[y.Offset + r * incy] = tmp[r];
    }

    /// <summary>The sum of squared deviations from the mean of n strided elements.</summary>
    public double SumOfSquares( int n, DoubleDataBlock x, int incx )
    {
      if ( n == 0 )
        return 0.0;
      double mean = 0;
      int k = x.Offset;
      for ( int i = 0; i < n; i++, k += incx )
        mean += x.Data[k];
      mean /= n;
      double ss = 0;
      k = x.Offset;
      for ( int i = 0; i < n; i++, k += incx )
      {
        double d = x.Data[k] - mean;
        ss += d * d;
      }
      return ss;
    }

    /// <summary>The sum of squared deviations from the mean of n strided elements.</summary>
    public float SumOfSquares( int n, FloatDataBlock x, int incx )
    {
      if ( n == 0 )
        return 0.0f;
      double mean = 0;
      int k = x.Offset;
      for ( int i = 0; i < n; i++, k += incx )
        mean += x.Data[k];
      mean /= n;
      double ss = 0;
      k = x.Offset;
      for ( int i = 0; i < n; i++, k += incx )
      {
        double d = x.Data[k] - mean;
        ss += d * d;
      }
      return (float)ss;
    }

    /// <summary>The sum of squared deviations from the mean of the whole array.</summary>
    public double SumOfSquares( double[] x )
    {
      return SumOfSquares( x.Length, new DoubleDataBlock( x, 0 ), 1 );
    }

    /// <summary>
    /// LU factorization with partial pivoting, in place, of the square column-major matrix held in
    /// the block (leading dimension = rows). On return the block holds L (unit diagonal, not
    /// stored) below the diagonal and U on and above it, and pivots[i] is the row that row i was
    /// exchanged with (0-based). Returns 0 on success, i + 1 when U(i, i) is exactly zero, or a
    /// negative number for an illegal argument.
    /// </summary>
    public int LUFactorization( int rows, int cols, DoubleDataBlock a, int[] pivots )
    {
      if ( rows < 0 ) return -1;
      if ( cols != rows ) return -2;
      if ( a == null || a.Offset + rows * cols > a.Data.Length ) return -3;
      if ( pivots == null || pivots.Length < rows ) return -4;
      int n = rows;
      var work = new double[n * n];
      Array.Copy( a.Data, a.Offset, work, 0, n * n );
      var ipiv = new int[n];
      LinearAlgebraControl.Provider.LUFactor( work, n, ipiv );
      Array.Copy( work, 0, a.Data, a.Offset, n * n );
      Array.Copy( ipiv, pivots, n );
      for ( int i = 0; i < n; i++ )
        if ( work[i + i * n] == 0.0 )
          return i + 1;
      return 0;
    }

    /// <summary>
    /// Solves A·X = B in place in B, where the block a holds the LU factors and pivots from
    /// <see cref="LUFactorization"/>. Returns 0 on success or -(argument position) for an illegal
    /// argument.
    /// </summary>
    public int LUSolve( int n, int nrhs, DoubleDataBlock a, int lda, int[] pivots, DoubleDataBlock b, int ldb )
    {
      if ( n < 0 ) return -1;
      if ( nrhs < 0 ) return -2;
      if ( a == null ) return -3;
      if ( lda < Math.Max( 1, n ) ) return -4;
      if ( pivots == null || pivots.Length < n ) return -5;
      if ( b == null ) return -6;
      if ( ldb < Math.Max( 1, n ) ) return -7;
      var lu = new double[n * n];
      for ( int c = 0; c < n; c++ )
        Array.Copy( a.Data, a.Offset + c * lda, lu, c * n, n );
      var rhs = new double[n * nrhs];
      for ( int c = 0; c < nrhs; c++ )
        Array.Copy( b.Data, b.Offset + c * ldb, rhs, c * n, n );
      var ipiv = new int[n];
      Array.Copy( pivots, ipiv, n );
      LinearAlgebraControl.Provider.LUSolveFactored( nrhs, lu, n, ipiv, rhs );
      for ( int c = 0; c < nrhs; c++ )
        Array.Copy( rhs, c * n, b.Data, b.Offset + c * ldb, n );
      return 0;
    }
  }
}
