// Stand-in for an outside library (the numeric core CenterSpace.NMath.Matrix), written from its
// callers in the statistics library. Not the maker's code. MathNet.Numerics does the factoring.
using System;
using CenterSpace.NMath.Core;
using MathNet.Numerics.LinearAlgebra;

namespace CenterSpace.NMath.Matrix
{
  /// <summary>
  /// The thin singular value decomposition A = U·S·Vᵀ of a rows x cols matrix: U (LeftVectors) is
  /// rows x k, V (RightVectors) is cols x k and S holds the k singular values in decreasing order,
  /// with k = min(rows, cols) until <see cref="Truncate"/> drops the small ones.
  /// </summary>
  public class DoubleSVDecomp : ICloneable
  {
    private DoubleMatrix u_;
    private DoubleMatrix v_;
    private DoubleVector s_;
    private int rows_;
    private int cols_;
    private bool fail_;

    /// <summary>An empty decomposition (of a 0 x 0 matrix).</summary>
    public DoubleSVDecomp()
    {
      u_ = new DoubleMatrix( 0, 0 );
      v_ = new DoubleMatrix( 0, 0 );
      s_ = new DoubleVector( 0 );
    }

    public DoubleSVDecomp( DoubleMatrix a ) : this( a, true ) { }

    /// <summary>
    /// Decomposes a. The singular vectors are always computed (callers read them after asking
    /// for the values only), so the flag changes nothing.
    /// </summary>
    public DoubleSVDecomp( DoubleMatrix a, bool computeVectors )
    {
      rows_ = a.Rows;
      cols_ = a.Cols;
      int k = Math.Min( rows_, cols_ );
      try
      {
        if ( !a.IsNumeric() )
          throw new ArithmeticException( "The matrix holds NaN or infinite values." );
        var svd = MathNetBridge.ToMathNet( a ).Svd( true );
        u_ = MathNetBridge.FromMathNet( svd.U.SubMatrix( 0, rows_, 0, k ) );
        v_ = MathNetBridge.FromMathNet( svd.VT.SubMatrix( 0, k, 0, cols_ ).Transpose() );
        s_ = MathNetBridge.FromMathNet( svd.S.SubVector( 0, k ) );
      }
      catch ( Exception )
      {
        fail_ = true;
        u_ = new DoubleMatrix( rows_, 0 );
        v_ = new DoubleMatrix( cols_, 0 );
        s_ = new DoubleVector( 0 );
      }
    }

    /// <summary>True when the decomposition could not be computed.</summary>
    public bool Fail => fail_;

    /// <summary>Rows of the decomposed matrix.</summary>
    public int Rows => rows_;

    /// <summary>Columns of the decomposed matrix.</summary>
    public int Cols => cols_;

    /// <summary>U, the left singular vectors as columns.</summary>
    public DoubleMatrix LeftVectors => u_;

    /// <summary>V, the right singular vectors as columns.</summary>
    public DoubleMatrix RightVectors => v_;

    /// <summary>The singular values, largest first.</summary>
    public DoubleVector SingularValues => s_;

    public DoubleVector LeftVector( int i ) => u_.Col( i );

    public DoubleVector RightVector( int i ) => v_.Col( i );

    public double SingularValue( int i ) => s_[i];

    /// <summary>
    /// The number of kept singular values that are not negligible (above
    /// machine epsilon x max(rows, cols) x the largest one).
    /// </summary>
    public int Rank
    {
      get
      {
        if ( s_.Length == 0 )
          return 0;
        double tol = NMathFunctions.DoubleMachineEpsilon * Math.Max( rows_, cols_ ) * s_[0];
        int r = 0;
        for ( int i = 0; i < s_.Length; i++ )
          if ( s_[i] > tol )
            r++;
        return r;
      }
    }

    /// <summary>
    /// Drops the singular values below tol and their singular vectors, and returns how many are
    /// left.
    /// </summary>
    public int Truncate( double tol )
    {
      int keep = 0;
      while ( keep < s_.Length && s_[keep] >= tol )
        keep++;
      if ( keep < s_.Length )
      {
        s_ = new DoubleVector( s_.ToArray() ).Resize( keep );
        u_ = ( (DoubleMatrix)u_.Clone() ).Resize( u_.Rows, keep );
        v_ = ( (DoubleMatrix)v_.Clone() ).Resize( v_.Rows, keep );
      }
      return keep;
    }

    public object Clone()
    {
      var c = (DoubleSVDecomp)MemberwiseClone();
      c.u_ = (DoubleMatrix)u_.Clone();
      c.v_ = (DoubleMatrix)v_.Clone();
      c.s_ = (DoubleVector)s_.Clone();
      return c;
    }
  }

  /// <summary>Makes singular value decompositions.</summary>
  public class DoubleSVDecompServer
  {
    public DoubleSVDecompServer() { }

    public DoubleSVDecomp GetDecomp( DoubleMatrix a )
    {
      return new DoubleSVDecomp( a );
    }
  }

  /// <summary>
  /// A symmetric square matrix. Setting element (i, j) also sets (j, i). The packed constructor
  /// takes the upper triangle column by column: a00, a01, a11, a02, a12, a22, ...
  /// </summary>
  public class DoubleSymmetricMatrix
  {
    private readonly DoubleMatrix m_;

    public DoubleSymmetricMatrix( int order )
    {
      if ( order < 0 )
        throw new InvalidArgumentException( "The order must not be negative: " + order );
      m_ = new DoubleMatrix( order, order );
    }

    /// <summary>The symmetric matrix of a square matrix's upper triangle.</summary>
    public DoubleSymmetricMatrix( DoubleMatrix m )
    {
      if ( m.Rows != m.Cols )
        throw new MismatchedSizeException( "A symmetric matrix must be square.", m.Rows, m.Cols );
      m_ = new DoubleMatrix( m.Rows, m.Rows );
      for ( int j = 0; j < m.Cols; j++ )
        for ( int i = 0; i <= j; i++ )
          this[i, j] = m[i, j];
    }

    /// <summary>The symmetric matrix of a packed upper triangle (n(n+1)/2 values).</summary>
    public DoubleSymmetricMatrix( DoubleVector packed )
    {
      int n = (int)Math.Round( ( Math.Sqrt( 8.0 * packed.Length + 1 ) - 1 ) / 2 );
      if ( n * ( n + 1 ) / 2 != packed.Length )
        throw new InvalidArgumentException(
          "A packed symmetric matrix needs n(n+1)/2 values, not " + packed.Length + "." );
      m_ = new DoubleMatrix( n, n );
      int k = 0;
      for ( int j = 0; j < n; j++ )
        for ( int i = 0; i <= j; i++ )
          this[i, j] = packed[k++];
    }

    public int Order => m_.Rows;
    public int Rows => m_.Rows;
    public int Cols => m_.Cols;

    public double this[int i, int j]
    {
      get { return m_[i, j]; }
      set
      {
        m_[i, j] = value;
        m_[j, i] = value;
      }
    }

    /// <summary>The full square matrix (a copy).</summary>
    internal DoubleMatrix ToGeneralMatrix()
    {
      return (DoubleMatrix)m_.Clone();
    }
  }

  /// <summary>An upper triangular square matrix (zero below the diagonal).</summary>
  public class DoubleUpperTriMatrix
  {
    private readonly DoubleMatrix m_;

    internal DoubleUpperTriMatrix( DoubleMatrix m )
    {
      if ( m.Rows != m.Cols )
        throw new MismatchedSizeException( "A triangular matrix must be square.", m.Rows, m.Cols );
      m_ = (DoubleMatrix)m.Clone();
      for ( int j = 0; j < m_.Cols; j++ )
        for ( int i = j + 1; i < m_.Rows; i++ )
          m_[i, j] = 0.0;
    }

    internal DoubleMatrix Matrix => m_;
  }

  /// <summary>
  /// The Cholesky factorization C = UᵀU of a symmetric positive definite matrix, with U upper
  /// triangular. <see cref="IsGood"/> is false when the matrix is not positive definite.
  /// </summary>
  public class DoubleSymPDFact
  {
    private readonly DoubleUpperTriMatrix u_;

    public DoubleSymPDFact( DoubleSymmetricMatrix m )
    {
      try
      {
        var a = MathNetBridge.ToMathNet( m.ToGeneralMatrix() );
        Matrix<double> lower = a.Cholesky().Factor;
        u_ = new DoubleUpperTriMatrix( MathNetBridge.FromMathNet( lower.Transpose() ) );
        IsGood = true;
      }
      catch ( ArgumentException )
      {
        // MathNet reports a matrix that is not positive definite this way.
        IsGood = false;
      }
    }

    public bool IsGood { get; }

    /// <summary>The upper triangular U with C = UᵀU; null when the factorization failed.</summary>
    public DoubleUpperTriMatrix CholeskyFactor => u_;
  }

  /// <summary>Conversions between the structured matrices and general ones.</summary>
  public static class MatrixFunctions
  {
    public static DoubleMatrix ToGeneralMatrix( DoubleUpperTriMatrix m )
    {
      return (DoubleMatrix)m.Matrix.Clone();
    }
  }
}
