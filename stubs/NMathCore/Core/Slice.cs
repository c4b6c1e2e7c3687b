// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;

namespace CenterSpace.NMath.Core
{
  /// <summary>Marks an open end of a <see cref="Range"/>.</summary>
  public enum Position
  {
    End
  }

  /// <summary>
  /// A start index, an element count and a stride that select elements of a vector, or rows or
  /// columns of a matrix. A slice whose count is open (<see cref="NumElements"/> is -1) runs to
  /// the last element of whatever it is applied to; <see cref="All"/> is such a slice from 0.
  /// </summary>
  public class Slice : ICloneable
  {
    private int start_;
    private int numElements_;
    private int stride_;

    /// <summary>Every element.</summary>
    public static Slice All => new Slice( 0, -1, 1 );

    public Slice( int start, int numElements ) : this( start, numElements, 1 ) { }

    public Slice( int start, int numElements, int stride )
    {
      Set( start, numElements, stride );
    }

    protected Slice() { }

    public int Start => start_;

    /// <summary>The number of elements, or -1 when the slice runs to the end.</summary>
    public int NumElements => numElements_;

    public int Stride => stride_;

    internal bool IsOpen => numElements_ < 0;

    public void Set( int start, int numElements, int stride )
    {
      if ( start < 0 )
        throw new InvalidArgumentException( "Slice start must not be negative: " + start );
      if ( stride < 1 )
        throw new InvalidArgumentException( "Slice stride must be positive: " + stride );
      start_ = start;
      numElements_ = numElements < 0 ? -1 : numElements;
      stride_ = stride;
    }

    /// <summary>The first index selected from something of the given length.</summary>
    public int Begin( int length )
    {
      return start_;
    }

    /// <summary>The number of indices selected from something of the given length.</summary>
    public int Length( int length )
    {
      if ( !IsOpen )
        return numElements_;
      if ( start_ >= length )
        return 0;
      return ( length - start_ + stride_ - 1 ) / stride_;
    }

    /// <summary>The last index selected from something of the given length.</summary>
    internal int End( int length )
    {
      return start_ + ( Length( length ) - 1 ) * stride_;
    }

    /// <summary>Checks that the slice fits inside something of the given length.</summary>
    internal int Resolve( int length )
    {
      int n = Length( length );
      if ( n > 0 && ( start_ >= length || End( length ) >= length ) )
        throw new IndexOutOfRangeException( string.Format(
          "Slice (start {0}, count {1}, stride {2}) does not fit in length {3}.",
          start_, n, stride_, length ) );
      return n;
    }

    public virtual object Clone()
    {
      return new Slice( start_, numElements_, stride_ );
    }

    public override string ToString()
    {
      return string.Format( "Slice({0}, {1}, {2})", start_,
        IsOpen ? "end" : numElements_.ToString(), stride_ );
    }
  }

  /// <summary>
  /// A selection given by a start index and an <b>inclusive</b> end index (or
  /// <see cref="Position.End"/> for the last element), with a stride. A range is a slice.
  /// </summary>
  public class Range : Slice
  {
    /// <summary>Every element.</summary>
    public new static Range All => new Range( 0, Position.End, 1 );

    public Range( int start, int end ) : this( start, end, 1 ) { }

    public Range( int start, int end, int stride )
    {
      if ( stride < 1 )
        throw new InvalidArgumentException( "Range stride must be positive: " + stride );
      int count = end < start ? 0 : ( end - start ) / stride + 1;
      base.Set( start, count, stride );
    }

    public Range( int start, Position end ) : this( start, end, 1 ) { }

    public Range( int start, Position end, int stride )
    {
      Set( start, end, stride );
    }

    public void Set( int start, Position end, int stride )
    {
      base.Set( start, -1, stride );
    }

    public override object Clone()
    {
      var r = new Range( 0, 0 );
      ( (Slice)r ).Set( Start, NumElements, Stride );
      return r;
    }
  }

  /// <summary>A pair of integer indices.</summary>
  public struct IntPair
  {
    public int I;
    public int J;

    public IntPair( int i, int j )
    {
      I = i;
      J = j;
    }

    public override string ToString()
    {
      return "(" + I + ", " + J + ")";
    }
  }
}
