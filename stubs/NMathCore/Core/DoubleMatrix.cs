// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;
using System.Globalization;
using System.Text;

namespace CenterSpace.NMath.Core
{
  /// <summary>
  /// A matrix of doubles stored column-major: element (r, c) lives at
  /// <c>DataBlock.Data[DataBlock.Offset + r * RowStride + c * ColStride]</c>. A new matrix has
  /// RowStride 1 and ColStride Rows. Rows, columns, the diagonal and sub-matrices taken with slices
  /// are views that share storage with the matrix, so writing into them writes through.
  /// </summary>
  public class DoubleMatrix : ICloneable
  {
    private DoubleDataBlock block_;
    private int rows_;
    private int cols_;
    private int rowStride_;
    private int colStride_;

    /// <summary>A rows x cols matrix of zeros.</summary>
    public DoubleMatrix( int rows, int cols )
    {
      if ( rows < 0 || cols < 0 )
        throw new InvalidArgumentException( string.Format(
          "Matrix dimensions must not be negative: {0} x {1}.", rows, cols ) );
      block_ = new DoubleDataBlock( rows * cols );
      rows_ = rows;
      cols_ = cols;
      rowStride_ = 1;
      colStride_ = rows;
    }

    /// <summary>A one-column matrix holding a copy of the vector.</summary>
    public DoubleMatrix( DoubleVector v ) : this( v.Length, 1 )
    {
      Array.Copy( v.ToArray(), block_.Data, v.Length );
    }

    /// <summary>A column-major rows x cols matrix over existing storage, from its offset.</summary>
    public DoubleMatrix( int rows, int cols, DoubleDataBlock data )
      : this( data, rows, cols, 1, rows )
    {
      if ( data.Offset + rows * cols > data.Data.Length )
        throw new MismatchedSizeException( "The data block is too short for the matrix.",
          data.Data.Length - data.Offset, rows * cols );
    }

    /// <summary>A view with the given strides over existing storage.</summary>
    internal DoubleMatrix( DoubleDataBlock data, int rows, int cols, int rowStride, int colStride )
    {
      block_ = data ?? throw new InvalidArgumentException( "Data block must not be null." );
      rows_ = rows;
      cols_ = cols;
      rowStride_ = rowStride;
      colStride_ = colStride;
    }

    public DoubleDataBlock DataBlock => block_;
    public int Rows => rows_;
    public int Cols => cols_;
    public int RowStride => rowStride_;
    public int ColStride => colStride_;

    /// <summary>
    /// True when the elements are stored column after column with no gaps and fill the block from
    /// its offset to its end.
    /// </summary>
    public bool IsCompactStride =>
      rowStride_ == 1 && ( colStride_ == rows_ || cols_ <= 1 ) &&
      block_.Data.Length - block_.Offset == rows_ * cols_;

    private int Index( int r, int c )
    {
      if ( r < 0 || r >= rows_ || c < 0 || c >= cols_ )
        throw new System.IndexOutOfRangeException( string.Format(
          "Element ({0}, {1}) is outside a {2} x {3} matrix.", r, c, rows_, cols_ ) );
      return block_.Offset + r * rowStride_ + c * colStride_;
    }

    public double this[int r, int c]
    {
      get { return block_.Data[Index( r, c )]; }
      set { block_.Data[Index( r, c )] = value; }
    }

    /// <summary>A view of the rows and columns the slices select; setting copies the values in.</summary>
    public DoubleMatrix this[Slice rows, Slice cols]
    {
      get
      {
        int nr = rows.Resolve( rows_ );
        int nc = cols.Resolve( cols_ );
        return new DoubleMatrix( new DoubleDataBlock( block_.Data,
            block_.Offset + rows.Start * rowStride_ + cols.Start * colStride_ ),
          nr, nc, rows.Stride * rowStride_, cols.Stride * colStride_ );
      }
      set
      {
        this[rows, cols].CopyFrom( value );
      }
    }

    /// <summary>A view of part of row r; setting copies the values in.</summary>
    public DoubleVector this[int r, Slice cols]
    {
      get { return Row( r )[cols]; }
      set { Row( r )[cols] = value; }
    }

    /// <summary>A view of part of column c; setting copies the values in.</summary>
    public DoubleVector this[Slice rows, int c]
    {
      get { return Col( c )[rows]; }
      set { Col( c )[rows] = value; }
    }

    /// <summary>A view of column c.</summary>
    public DoubleVector Col( int c )
    {
      if ( c < 0 || c >= cols_ )
        throw new System.IndexOutOfRangeException( string.Format(
          "Column {0} is outside a matrix with {1} columns.", c, cols_ ) );
      return new DoubleVector( new DoubleDataBlock( block_.Data, block_.Offset + c * colStride_ ),
        rows_, rowStride_ );
    }

    /// <summary>A view of row r.</summary>
    public DoubleVector Row( int r )
    {
      if ( r < 0 || r >= rows_ )
        throw new System.IndexOutOfRangeException( string.Format(
          "Row {0} is outside a matrix with {1} rows.", r, rows_ ) );
      return new DoubleVector( new DoubleDataBlock( block_.Data, block_.Offset + r * rowStride_ ),
        cols_, colStride_ );
    }

    /// <summary>A view of the main diagonal.</summary>
    public DoubleVector Diagonal()
    {
      return new DoubleVector( new DoubleDataBlock( block_.Data, block_.Offset ),
        Math.Min( rows_, cols_ ), rowStride_ + colStride_ );
    }

    internal void CopyFrom( DoubleMatrix m )
    {
      if ( m.Rows != rows_ || m.Cols != cols_ )
        throw new MismatchedSizeException( "Matrix dimensions differ.", rows_, cols_, m.Rows, m.Cols );
      // Through a compact copy, so overlapping views of one array copy correctly.
      DoubleMatrix src = (DoubleMatrix)m.Clone();
      for ( int c = 0; c < cols_; c++ )
        for ( int r = 0; r < rows_; r++ )
          block_.Data[block_.Offset + r * rowStride_ + c * colStride_] = src.block_.Data[r + c * rows_];
    }

    /// <summary>A copy with its own compact column-major storage.</summary>
    public object Clone()
    {
      var m = new DoubleMatrix( rows_, cols_ );
      double[] d = m.block_.Data;
      for ( int c = 0; c < cols_; c++ )
      {
        int k = block_.Offset + c * colStride_;
        for ( int r = 0; r < rows_; r++, k += rowStride_ )
          d[r + c * rows_] = block_.Data[k];
      }
      return m;
    }

    /// <summary>The elements column after column, as a new array.</summary>
    internal double[] ToColumnMajorArray()
    {
      return ( (DoubleMatrix)Clone() ).block_.Data;
    }

    /// <summary>Changes the size in place, keeping the leading block; new elements are zero.</summary>
    public DoubleMatrix Resize( int rows, int cols )
    {
      if ( rows < 0 || cols < 0 )
        throw new InvalidArgumentException( string.Format(
          "Matrix dimensions must not be negative: {0} x {1}.", rows, cols ) );
      var data = new double[rows * cols];
      int kr = Math.Min( rows, rows_ ), kc = Math.Min( cols, cols_ );
      for ( int c = 0; c < kc; c++ )
        for ( int r = 0; r < kr; r++ )
          data[r + c * rows] = block_.Data[block_.Offset + r * rowStride_ + c * colStride_];
      SetStorage( data, rows, cols );
      return this;
    }

    /// <summary>Changes the size in place and sets every element to zero.</summary>
    public void ResizeAndClear( int rows, int cols )
    {
      if ( rows < 0 || cols < 0 )
        throw new InvalidArgumentException( string.Format(
          "Matrix dimensions must not be negative: {0} x {1}.", rows, cols ) );
      SetStorage( new double[rows * cols], rows, cols );
    }

    private void SetStorage( double[] data, int rows, int cols )
    {
      block_ = new DoubleDataBlock( data, 0 );
      rows_ = rows;
      cols_ = cols;
      rowStride_ = 1;
      colStride_ = rows;
    }

    /// <summary>Multiplies every element by a, in place.</summary>
    public DoubleMatrix Scale( double a )
    {
      for ( int c = 0; c < cols_; c++ )
        Col( c ).Scale( a );
      return this;
    }

    /// <summary>Sets the elements the slices select to value.</summary>
    public DoubleMatrix Set( Slice rows, Slice cols, double value )
    {
      DoubleMatrix m = this[rows, cols];
      for ( int c = 0; c < m.Cols; c++ )
        for ( int r = 0; r < m.Rows; r++ )
          m[r, c] = value;
      return this;
    }

    /// <summary>False when any element is NaN or infinite.</summary>
    public bool IsNumeric()
    {
      for ( int c = 0; c < cols_; c++ )
        for ( int r = 0; r < rows_; r++ )
        {
          double x = this[r, c];
          if ( double.IsNaN( x ) || double.IsInfinity( x ) )
            return false;
        }
      return true;
    }

    /// <summary>A new matrix that is the transpose of this one.</summary>
    public DoubleMatrix Transpose()
    {
      var t = new DoubleMatrix( cols_, rows_ );
      for ( int c = 0; c < cols_; c++ )
        for ( int r = 0; r < rows_; r++ )
          t[c, r] = this[r, c];
      return t;
    }

    /// <summary>The n x n identity matrix.</summary>
    public static DoubleMatrix Identity( int n )
    {
      var m = new DoubleMatrix( n, n );
      for ( int i = 0; i < n; i++ )
        m[i, i] = 1.0;
      return m;
    }

    public static DoubleMatrix operator -( DoubleMatrix a, DoubleMatrix b ) => Zip( a, b, ( x, y ) => x - y );

    /// <summary>The matrix product.</summary>
    public static DoubleMatrix operator *( DoubleMatrix a, DoubleMatrix b ) => NMathFunctions.Product( a, b );

    /// <summary>The matrix-vector product.</summary>
    public static DoubleVector operator *( DoubleMatrix a, DoubleVector x ) => NMathFunctions.Product( a, x );


    private static DoubleMatrix Zip( DoubleMatrix a, DoubleMatrix b, Func<double, double, double> f )
    {
      if ( a.Rows != b.Rows || a.Cols != b.Cols )
        throw new MismatchedSizeException( "Matrix dimensions differ.", a.Rows, a.Cols, b.Rows, b.Cols );
      var m = new DoubleMatrix( a.Rows, a.Cols );
      for ( int c = 0; c < a.Cols; c++ )
        for ( int r = 0; r < a.Rows; r++ )
          m[r, c] = f( a[r, c], b[r, c] );
      return m;
    }

    /// <summary>One line a row, elements separated by tabs, each in the given format.</summary>
    public string ToTabDelimited( string format )
    {
      var sb = new StringBuilder();
      for ( int r = 0; r < rows_; r++ )
      {
        for ( int c = 0; c < cols_; c++ )
        {
          if ( c > 0 )
            sb.Append( '\t' );
          sb.Append( this[r, c].ToString( format, CultureInfo.CurrentCulture ) );
        }
        sb.Append( Environment.NewLine );
      }
      return sb.ToString();
    }

    public override string ToString()
    {
      var sb = new StringBuilder();
      sb.Append( rows_ ).Append( 'x' ).Append( cols_ ).Append( " [" );
      for ( int r = 0; r < rows_; r++ )
      {
        if ( r > 0 )
          sb.Append( ' ' );
        sb.Append( Row( r ).ToString() );
      }
      return sb.Append( ']' ).ToString();
    }
  }
}
