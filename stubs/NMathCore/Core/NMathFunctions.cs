// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;

namespace CenterSpace.NMath.Core
{
  /// <summary>Which operands of a matrix product are transposed.</summary>
  public enum ProductTransposeOption
  {
    TransposeNone,
    TransposeFirst,
    TransposeSecond,
    TransposeBoth
  }

  /// <summary>
  /// Functions on vectors and matrices: sums, means and variances (column-wise for matrices),
  /// order statistics, element-wise maths, and products. The statistics library's StatsFunctions
  /// derives from this class and calls the functions unqualified.
  /// </summary>
  public class NMathFunctions
  {
    public NMathFunctions() { }

    /// <summary>The distance from 1.0 to the next larger double.</summary>
    public static double DoubleMachineEpsilon => 2.220446049250313e-16;

    #region Vector reductions

    public static double Sum( DoubleVector v )
    {
      double s = 0;
      for ( int i = 0; i < v.Length; i++ )
        s += v[i];
      return s;
    }

    public static float Sum( FloatVector v )
    {
      float s = 0;
      for ( int i = 0; i < v.Length; i++ )
        s += v[i];
      return s;
    }

    /// <summary>The product of the elements.</summary>
    public static double Product( DoubleVector v )
    {
      double p = 1;
      for ( int i = 0; i < v.Length; i++ )
        p *= v[i];
      return p;
    }

    public static double Mean( DoubleVector v )
    {
      return Sum( v ) / v.Length;
    }

    /// <summary>The mean of the elements that are not NaN.</summary>
    public static double NaNMean( DoubleVector v )
    {
      double s = 0;
      int n = 0;
      for ( int i = 0; i < v.Length; i++ )
        if ( !double.IsNaN( v[i] ) )
        {
          s += v[i];
          n++;
        }
      return s / n;
    }

    /// <summary>The sum of the squared deviations from the mean.</summary>
    public static double SumOfSquares( DoubleVector v )
    {
      return NMathKernel.Kernel.SumOfSquares( v.Length, v.DataBlock, v.Stride );
    }

    /// <summary>The unbiased variance (divided by n - 1).</summary>
    public static double Variance( DoubleVector v )
    {
      return SumOfSquares( v ) / ( v.Length - 1 );
    }

    /// <summary>The unbiased variance (divided by n - 1).</summary>
    public static float Variance( FloatVector v )
    {
      return NMathKernel.Kernel.SumOfSquares( v.Length, v.DataBlock, v.Stride ) / ( v.Length - 1 );
    }

    /// <summary>The unbiased variance of the elements that are not NaN.</summary>
    public static double NaNVariance( DoubleVector v )
    {
      double mean = NaNMean( v );
      double ss = 0;
      int n = 0;
      for ( int i = 0; i < v.Length; i++ )
        if ( !double.IsNaN( v[i] ) )
        {
          double d = v[i] - mean;
          ss += d * d;
          n++;
        }
      return ss / ( n - 1 );
    }

    public static double MaxValue( DoubleVector v )
    {
      return v[MaxIndex( v )];
    }

    public static double MinValue( DoubleVector v )
    {
      CheckNotEmpty( v );
      double m = v[0];
      for ( int i = 1; i < v.Length; i++ )
        if ( v[i] < m )
          m = v[i];
      return m;
    }

    /// <summary>The index of the largest element (the first one on ties).</summary>
    public static int MaxIndex( DoubleVector v )
    {
      CheckNotEmpty( v );
      int k = 0;
      for ( int i = 1; i < v.Length; i++ )
        if ( v[i] > v[k] )
          k = i;
      return k;
    }

    /// <summary>The index of the element of largest magnitude (the first one on ties).</summary>
    public static int MaxAbsIndex( DoubleVector v )
    {
      CheckNotEmpty( v );
      int k = 0;
      for ( int i = 1; i < v.Length; i++ )
        if ( Math.Abs( v[i] ) > Math.Abs( v[k] ) )
          k = i;
      return k;
    }

    private static void CheckNotEmpty( DoubleVector v )
    {
      if ( v.Length == 0 )
        throw new InvalidArgumentException( "The vector is empty." );
    }

    public static double Dot( DoubleVector a, DoubleVector b )
    {
      if ( a.Length != b.Length )
        throw new MismatchedSizeException( "Vector lengths differ.", a.Length, b.Length );
      double s = 0;
      for ( int i = 0; i < a.Length; i++ )
        s += a[i] * b[i];
      return s;
    }

    #endregion

    #region Order statistics

    /// <summary>A sorted (ascending) copy.</summary>
    public static DoubleVector Sort( DoubleVector v )
    {
      double[] a = v.ToArray();
      Array.Sort( a );
      return new DoubleVector( a );
    }

    /// <summary>
    /// The k-th smallest value (k counted from 0) of the array. The array is left unchanged.
    /// </summary>
    public static double KthSmallestValue( double[] v, int k )
    {
      if ( k < 0 || k >= v.Length )
        throw new InvalidArgumentException( string.Format(
          "k = {0} is outside an array of length {1}.", k, v.Length ) );
      double[] a = (double[])v.Clone();
      // Quickselect: partition around a pivot until position k holds its sorted value.
      int lo = 0, hi = a.Length - 1;
      while ( lo < hi )
      {
        double pivot = a[( lo + hi ) >> 1];
        int i = lo, j = hi;
        while ( i <= j )
        {
          while ( a[i] < pivot ) i++;
          while ( a[j] > pivot ) j--;
          if ( i <= j )
          {
            double t = a[i]; a[i] = a[j]; a[j] = t;
            i++; j--;
          }
        }
        if ( k <= j ) hi = j;
        else if ( k >= i ) lo = i;
        else break;
      }
      return a[k];
    }

    public static double Median( DoubleVector v )
    {
      return Median( v.ToArray(), false );
    }

    public static double Median( double[] v )
    {
      return Median( v, true );
    }

    /// <summary>
    /// The median (the mean of the two middle values for an even count). When preserveInput is
    /// false the array is sorted in place instead of copied.
    /// </summary>
    public static double Median( double[] v, bool preserveInput )
    {
      if ( v.Length == 0 )
        return double.NaN;
      double[] a = preserveInput ? (double[])v.Clone() : v;
      Array.Sort( a );
      int n = a.Length;
      return n % 2 == 1 ? a[n / 2] : ( a[n / 2 - 1] + a[n / 2] ) / 2.0;
    }

    public static double Median( int[] v )
    {
      return Median( v, true );
    }

    /// <summary>The median; when preserveInput is false the array is sorted in place.</summary>
    public static double Median( int[] v, bool preserveInput )
    {
      if ( v.Length == 0 )
        return double.NaN;
      int[] a = preserveInput ? (int[])v.Clone() : v;
      Array.Sort( a );
      int n = a.Length;
      return n % 2 == 1 ? a[n / 2] : ( a[n / 2 - 1] + (double)a[n / 2] ) / 2.0;
    }

    public static float Median( float[] v )
    {
      if ( v.Length == 0 )
        return float.NaN;
      float[] a = (float[])v.Clone();
      Array.Sort( a );
      int n = a.Length;
      return n % 2 == 1 ? a[n / 2] : ( a[n / 2 - 1] + a[n / 2] ) / 2.0f;
    }

    public static float Median( FloatVector v )
    {
      return Median( v.ToArray() );
    }

    #endregion

    #region Element-wise functions

    public static double Sqrt( double x ) => Math.Sqrt( x );

    public static double Pow( double x, double y ) => Math.Pow( x, y );

    public static DoubleVector Abs( DoubleVector v ) => DoubleVector.Apply( v, Math.Abs );

    public static DoubleVector Exp( DoubleVector v ) => DoubleVector.Apply( v, Math.Exp );

    /// <summary>Each element raised to the integer power n.</summary>
    public static DoubleVector Pow( DoubleVector v, int n ) => DoubleVector.Apply( v, x => Math.Pow( x, n ) );

    #endregion

    #region Column-wise matrix functions

    private static DoubleVector ByColumn( DoubleMatrix m, Func<DoubleVector, double> f )
    {
      var r = new DoubleVector( m.Cols );
      for ( int c = 0; c < m.Cols; c++ )
        r[c] = f( m.Col( c ) );
      return r;
    }

    /// <summary>The column sums.</summary>
    public static DoubleVector Sum( DoubleMatrix m ) => ByColumn( m, Sum );

    /// <summary>The column means.</summary>
    public static DoubleVector Mean( DoubleMatrix m ) => ByColumn( m, Mean );

    /// <summary>The means of the non-NaN elements of each column.</summary>
    public static DoubleVector NaNMean( DoubleMatrix m ) => ByColumn( m, NaNMean );

    /// <summary>The unbiased variances of the columns.</summary>
    public static DoubleVector Variance( DoubleMatrix m ) => ByColumn( m, Variance );

    /// <summary>The column sums.</summary>
    public static FloatVector Sum( FloatMatrix m )
    {
      var r = new FloatVector( m.Cols );
      for ( int c = 0; c < m.Cols; c++ )
        r[c] = Sum( m[Slice.All, c] );
      return r;
    }

    /// <summary>The unbiased variances of the columns.</summary>
    public static FloatVector Variance( FloatMatrix m )
    {
      var r = new FloatVector( m.Cols );
      for ( int c = 0; c < m.Cols; c++ )
        r[c] = Variance( m[Slice.All, c] );
      return r;
    }

    #endregion

    #region Products and inverse (MathNet.Numerics does the work)

    private static Matrix<double> Op( DoubleMatrix m, bool transpose )
    {
      var x = MathNetBridge.ToMathNet( m );
      return transpose ? x.Transpose() : x;
    }

    private static Matrix<double> ProductOf( DoubleMatrix a, DoubleMatrix b, ProductTransposeOption o )
    {
      bool ta = o == ProductTransposeOption.TransposeFirst || o == ProductTransposeOption.TransposeBoth;
      bool tb = o == ProductTransposeOption.TransposeSecond || o == ProductTransposeOption.TransposeBoth;
      Matrix<double> x = Op( a, ta ), y = Op( b, tb );
      if ( x.ColumnCount != y.RowCount )
        throw new MismatchedSizeException( "Matrix dimensions do not fit for a product.",
          x.RowCount, x.ColumnCount, y.RowCount, y.ColumnCount );
      return x * y;
    }

    /// <summary>A·B.</summary>
    public static DoubleMatrix Product( DoubleMatrix a, DoubleMatrix b )
    {
      return MathNetBridge.FromMathNet( ProductOf( a, b, ProductTransposeOption.TransposeNone ) );
    }

    /// <summary>A·B with the operands transposed as the option says (TransposeFirst = AᵀB).</summary>
    public static DoubleMatrix Product( DoubleMatrix a, DoubleMatrix b, ProductTransposeOption o )
    {
      return MathNetBridge.FromMathNet( ProductOf( a, b, o ) );
    }

    /// <summary>Writes the product (transposed as the option says) into result.</summary>
    public static void Product( DoubleMatrix a, DoubleMatrix b, DoubleMatrix result, ProductTransposeOption o )
    {
      MathNetBridge.CopyInto( ProductOf( a, b, o ), result );
    }

    /// <summary>A·x.</summary>
    public static DoubleVector Product( DoubleMatrix a, DoubleVector x )
    {
      var r = new DoubleVector( a.Rows );
      Product( a, x, r );
      return r;
    }

    /// <summary>Writes A·x into result.</summary>
    public static void Product( DoubleMatrix a, DoubleVector x, DoubleVector result )
    {
      if ( a.Cols != x.Length )
        throw new MismatchedSizeException( "Matrix and vector sizes do not fit for a product.",
          a.Rows, a.Cols, x.Length );
      if ( result.Length != a.Rows )
        throw new MismatchedSizeException( "The result vector has the wrong size.", a.Rows, result.Length );
      double[] xs = x.ToArray();
      var tmp = new double[a.Rows];
      for ( int c = 0; c < a.Cols; c++ )
      {
        DoubleVector col = a.Col( c );
        double xc = xs[c];
        for ( int r = 0; r < a.Rows; r++ )
          tmp[r] += col[r] * xc;
      }
      for ( int r = 0; r < a.Rows; r++ )
        result[r] = tmp[r];
    }

    /// <summary>AᵀB.</summary>
    public static DoubleMatrix TransposeProduct( DoubleMatrix a, DoubleMatrix b )
    {
      return Product( a, b, ProductTransposeOption.TransposeFirst );
    }

    /// <summary>Writes AᵀB into result.</summary>
    public static void TransposeProduct( DoubleMatrix a, DoubleMatrix b, DoubleMatrix result )
    {
      Product( a, b, result, ProductTransposeOption.TransposeFirst );
    }

    /// <summary>Aᵀx.</summary>
    public static DoubleVector TransposeProduct( DoubleMatrix a, DoubleVector x )
    {
      if ( a.Rows != x.Length )
        throw new MismatchedSizeException( "Matrix and vector sizes do not fit for a product.",
          a.Rows, a.Cols, x.Length );
      var r = new DoubleVector( a.Cols );
      for ( int c = 0; c < a.Cols; c++ )
        r[c] = Dot( a.Col( c ), x );
      return r;
    }

    /// <summary>The outer product a·bᵀ.</summary>
    public static DoubleMatrix OuterProduct( DoubleVector a, DoubleVector b )
    {
      var m = new DoubleMatrix( a.Length, b.Length );
      for ( int c = 0; c < b.Length; c++ )
        for ( int r = 0; r < a.Length; r++ )
          m[r, c] = a[r] * b[c];
      return m;
    }

    /// <summary>The inverse of a square matrix; throws SingularMatrixException if it has none.</summary>
    public static DoubleMatrix Inverse( DoubleMatrix m )
    {
      if ( m.Rows != m.Cols )
        throw new MismatchedSizeException( "Only a square matrix has an inverse.", m.Rows, m.Cols );
      var lu = new DoubleLUFact( m );
      if ( lu.IsSingular )
        throw new SingularMatrixException( "The matrix is singular." );
      return lu.Inverse();
    }

    #endregion
  }
}
