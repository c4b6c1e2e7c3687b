// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;

namespace CenterSpace.NMath.Core
{
  /// <summary>A vector of floats: a strided view over a <see cref="FloatDataBlock"/>.</summary>
  public class FloatVector
  {
    private FloatDataBlock block_;
    private int length_;
    private int stride_;

    public FloatVector( int length )
    {
      if ( length < 0 )
        throw new InvalidArgumentException( "Vector length must not be negative: " + length );
      block_ = new FloatDataBlock( length );
      length_ = length;
      stride_ = 1;
    }

    internal FloatVector( FloatDataBlock data, int length, int stride )
    {
      block_ = data;
      length_ = length;
      stride_ = stride;
    }

    public FloatDataBlock DataBlock => block_;
    public int Length => length_;
    public int Stride => stride_;

    public float this[int i]
    {
      get
      {
        CheckIndex( i );
        return block_.Data[block_.Offset + i * stride_];
      }
      set
      {
        CheckIndex( i );
        block_.Data[block_.Offset + i * stride_] = value;
      }
    }

    private void CheckIndex( int i )
    {
      if ( i < 0 || i >= length_ )
        throw new System.IndexOutOfRangeException( string.Format(
          "Index {0} is outside a vector of length {1}.", i, length_ ) );
    }

    internal float[] ToArray()
    {
      var a = new float[length_];
      for ( int i = 0; i < length_; i++ )
        a[i] = this[i];
      return a;
    }

    public static FloatVector operator *( FloatVector a, FloatVector b )
    {
      if ( a.Length != b.Length )
        throw new MismatchedSizeException( "Vector lengths differ.", a.Length, b.Length );
      var r = new FloatVector( a.Length );
      for ( int i = 0; i < a.Length; i++ )
        r[i] = a[i] * b[i];
      return r;
    }

    public static FloatVector operator /( FloatVector a, float b )
    {
      var r = new FloatVector( a.Length );
      for ( int i = 0; i < a.Length; i++ )
        r[i] = a[i] / b;
      return r;
    }
  }

  /// <summary>A column-major matrix of floats; columns taken with slices are views.</summary>
  public class FloatMatrix
  {
    private readonly FloatDataBlock block_;
    private readonly int rows_;
    private readonly int cols_;

    public FloatMatrix( int rows, int cols )
    {
      if ( rows < 0 || cols < 0 )
        throw new InvalidArgumentException( string.Format(
          "Matrix dimensions must not be negative: {0} x {1}.", rows, cols ) );
      block_ = new FloatDataBlock( rows * cols );
      rows_ = rows;
      cols_ = cols;
    }

    public int Rows => rows_;
    public int Cols => cols_;
    public float this[int r, int c]
    {
      get { return block_.Data[Index( r, c )]; }
      set { block_.Data[Index( r, c )] = value; }
    }

    /// <summary>A view of part of column c.</summary>
    public FloatVector this[Slice rows, int c]
    {
      get
      {
        Index( 0, c );
        int n = rows.Resolve( rows_ );
        return new FloatVector( new FloatDataBlock( block_.Data, c * rows_ + rows.Start ), n, rows.Stride );
      }
    }

    private int Index( int r, int c )
    {
      if ( r < 0 || ( r >= rows_ && rows_ > 0 ) || c < 0 || c >= cols_ )
        throw new System.IndexOutOfRangeException( string.Format(
          "Element ({0}, {1}) is outside a {2} x {3} matrix.", r, c, rows_, cols_ ) );
      return r + c * rows_;
    }

    public FloatMatrix Transpose()
    {
      var t = new FloatMatrix( cols_, rows_ );
      for ( int c = 0; c < cols_; c++ )
        for ( int r = 0; r < rows_; r++ )
          t[c, r] = this[r, c];
      return t;
    }
  }
}
