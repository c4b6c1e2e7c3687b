// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace CenterSpace.NMath.Core
{
  /// <summary>
  /// A vector of doubles: a strided view over a <see cref="DoubleDataBlock"/>. Element i lives at
  /// <c>DataBlock.Data[DataBlock.Offset + i * Stride]</c>. Slices, and the rows, columns and
  /// diagonal of a matrix, are vectors that share storage with their source, so writing into them
  /// writes through.
  /// </summary>
  public class DoubleVector : ICloneable, IEnumerable<double>
  {
    private DoubleDataBlock block_;
    private int length_;
    private int stride_;

    /// <summary>An empty vector; <see cref="Resize"/> gives it elements.</summary>
    public DoubleVector() : this( 0 ) { }

    /// <summary>A vector of the given length, filled with zeros.</summary>
    public DoubleVector( int length )
    {
      if ( length < 0 )
        throw new InvalidArgumentException( "Vector length must not be negative: " + length );
      block_ = new DoubleDataBlock( length );
      length_ = length;
      stride_ = 1;
    }

    /// <summary>A vector of the given length with every element set to value.</summary>
    public DoubleVector( int length, double value ) : this( length )
    {
      for ( int i = 0; i < length; i++ )
        block_.Data[i] = value;
    }

    /// <summary>A vector holding a copy of the given values.</summary>
    public DoubleVector( params double[] data )
    {
      if ( data == null )
        throw new InvalidArgumentException( "Vector data must not be null." );
      block_ = new DoubleDataBlock( (double[])data.Clone(), 0 );
      length_ = data.Length;
      stride_ = 1;
    }

    /// <summary>A view of length elements of the block, from its offset, stride apart.</summary>
    internal DoubleVector( DoubleDataBlock data, int length, int stride )
    {
      block_ = data ?? throw new InvalidArgumentException( "Data block must not be null." );
      length_ = length;
      stride_ = stride;
    }

    public DoubleDataBlock DataBlock => block_;

    public int Length => length_;

    public int Stride => stride_;

    public double this[int i]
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

    /// <summary>A view of the elements the slice selects; setting copies the values in.</summary>
    public DoubleVector this[Slice s]
    {
      get
      {
        int n = s.Resolve( length_ );
        return new DoubleVector( new DoubleDataBlock( block_.Data,
          block_.Offset + s.Start * stride_ ), n, s.Stride * stride_ );
      }
      set
      {
        this[s].CopyFrom( value );
      }
    }

    private void CheckIndex( int i )
    {
      if ( i < 0 || i >= length_ )
        throw new System.IndexOutOfRangeException( string.Format(
          "Index {0} is outside a vector of length {1}.", i, length_ ) );
    }

    /// <summary>Copies the elements of v into this vector; the lengths must agree.</summary>
    internal void CopyFrom( DoubleVector v )
    {
      if ( v.Length != length_ )
        throw new MismatchedSizeException( "Vector lengths differ.", length_, v.Length );
      // Through a temporary, so overlapping views of one array copy correctly.
      double[] tmp = v.ToArray();
      for ( int i = 0; i < length_; i++ )
        block_.Data[block_.Offset + i * stride_] = tmp[i];
    }

    /// <summary>The elements as a new array.</summary>
    public double[] ToArray()
    {
      var a = new double[length_];
      int k = block_.Offset;
      for ( int i = 0; i < length_; i++, k += stride_ )
        a[i] = block_.Data[k];
      return a;
    }

    /// <summary>A copy with its own compact storage.</summary>
    public object Clone()
    {
      return new DoubleVector( ToArray() );
    }

    /// <summary>Makes sure this vector holds its own storage, shared with nothing.</summary>
    public DoubleVector DeepenThisCopy()
    {
      block_ = new DoubleDataBlock( ToArray(), 0 );
      stride_ = 1;
      return this;
    }

    /// <summary>Changes the length in place, keeping the leading elements; new ones are zero.</summary>
    public DoubleVector Resize( int n )
    {
      if ( n < 0 )
        throw new InvalidArgumentException( "Vector length must not be negative: " + n );
      var data = new double[n];
      int keep = Math.Min( n, length_ );
      int k = block_.Offset;
      for ( int i = 0; i < keep; i++, k += stride_ )
        data[i] = block_.Data[k];
      block_ = new DoubleDataBlock( data, 0 );
      length_ = n;
      stride_ = 1;
      return this;
    }

    /// <summary>Changes the length in place and sets every element to zero.</summary>
    public void ResizeAndClear( int n )
    {
      if ( n < 0 )
        throw new InvalidArgumentException( "Vector length must not be negative: " + n );
      block_ = new DoubleDataBlock( n );
      length_ = n;
      stride_ = 1;
    }

    /// <summary>Multiplies every element by a, in place.</summary>
    public DoubleVector Scale( double a )
    {
      int k = block_.Offset;
      for ( int i = 0; i < length_; i++, k += stride_ )
        block_.Data[k] *= a;
      return this;
    }

    /// <summary>Sets the elements the slice selects to value.</summary>
    public DoubleVector Set( Slice s, double value )
    {
      DoubleVector v = this[s];
      for ( int i = 0; i < v.Length; i++ )
        v[i] = value;
      return this;
    }

    /// <summary>The Euclidean norm.</summary>
    public double TwoNorm()
    {
      return Math.Sqrt( TwoNormSquared() );
    }

    /// <summary>The sum of the squared elements.</summary>
    public double TwoNormSquared()
    {
      double s = 0;
      int k = block_.Offset;
      for ( int i = 0; i < length_; i++, k += stride_ )
        s += block_.Data[k] * block_.Data[k];
      return s;
    }

    /// <summary>result = a - b, element by element.</summary>
    public static void Subtract( DoubleVector a, DoubleVector b, DoubleVector result )
    {
      CheckSame( a, b );
      CheckSame( a, result );
      for ( int i = 0; i < a.Length; i++ )
        result[i] = a[i] - b[i];
    }

    public IEnumerator<double> GetEnumerator()
    {
      int k = block_.Offset;
      for ( int i = 0; i < length_; i++, k += stride_ )
        yield return block_.Data[k];
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    public override string ToString()
    {
      return ToString( "G" );
    }

    /// <summary>The elements in brackets, separated by spaces, each in the given format.</summary>
    public string ToString( string format )
    {
      var sb = new StringBuilder( "[" );
      for ( int i = 0; i < length_; i++ )
      {
        if ( i > 0 )
          sb.Append( ' ' );
        sb.Append( this[i].ToString( format, CultureInfo.CurrentCulture ) );
      }
      return sb.Append( ']' ).ToString();
    }

    #region Element-wise operators

    private static void CheckSame( DoubleVector a, DoubleVector b )
    {
      if ( a.Length != b.Length )
        throw new MismatchedSizeException( "Vector lengths differ.", a.Length, b.Length );
    }

    private static DoubleVector Map( DoubleVector a, Func<double, double> f )
    {
      var r = new DoubleVector( a.Length );
      double[] d = r.block_.Data;
      int k = a.block_.Offset;
      for ( int i = 0; i < a.Length; i++, k += a.stride_ )
        d[i] = f( a.block_.Data[k] );
      return r;
    }

    private static DoubleVector Zip( DoubleVector a, DoubleVector b, Func<double, double, double> f )
    {
      CheckSame( a, b );
      var r = new DoubleVector( a.Length );
      double[] d = r.block_.Data;
      for ( int i = 0; i < a.Length; i++ )
        d[i] = f( a[i], b[i] );
      return r;
    }

    internal static DoubleVector Apply( DoubleVector a, Func<double, double> f ) => Map( a, f );

    public static DoubleVector operator +( DoubleVector a, DoubleVector b ) => Zip( a, b, ( x, y ) => x + y );
    public static DoubleVector operator -( DoubleVector a, DoubleVector b ) => Zip( a, b, ( x, y ) => x - y );
    public static DoubleVector operator *( DoubleVector a, DoubleVector b ) => Zip( a, b, ( x, y ) => x * y );
    public static DoubleVector operator /( DoubleVector a, DoubleVector b ) => Zip( a, b, ( x, y ) => x / y );

    public static DoubleVector operator +( double a, DoubleVector b ) => Map( b, x => a + x );
    public static DoubleVector operator -( DoubleVector a, double b ) => Map( a, x => x - b );
    public static DoubleVector operator *( DoubleVector a, double b ) => Map( a, x => x * b );
    public static DoubleVector operator *( double a, DoubleVector b ) => Map( b, x => a * x );
    public static DoubleVector operator /( DoubleVector a, double b ) => Map( a, x => x / b );
    public static DoubleVector operator /( double a, DoubleVector b ) => Map( b, x => a / x );

    #endregion
  }
}
