// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;

namespace CenterSpace.NMath.Core
{
  /// <summary>Base of the exceptions that the numeric core throws.</summary>
  [Serializable]
  public class NMathException : Exception
  {
    public NMathException( string message ) : base( message ) { }
    public NMathException( string message, Exception inner ) : base( message, inner ) { }
  }

  /// <summary>An argument has a value that the call cannot use.</summary>
  [Serializable]
  public class InvalidArgumentException : NMathException
  {
    public InvalidArgumentException( string message ) : base( message ) { }
    public InvalidArgumentException( string message, Exception inner ) : base( message, inner ) { }
  }

  /// <summary>Vectors or matrices whose sizes do not fit together.</summary>
  [Serializable]
  public class MismatchedSizeException : NMathException
  {
    public MismatchedSizeException( string message ) : base( message ) { }

    public MismatchedSizeException( string message, int a, int b )
      : base( string.Format( "{0} ({1}, {2})", message, a, b ) ) { }

    public MismatchedSizeException( string message, int a, int b, int c )
      : base( string.Format( "{0} ({1}, {2}, {3})", message, a, b, c ) ) { }

    public MismatchedSizeException( string message, int a, int b, int c, int d )
      : base( string.Format( "{0} ({1} x {2}, {3} x {4})", message, a, b, c, d ) ) { }

    public MismatchedSizeException( string message, object a, object b )
      : base( string.Format( "{0} ({1}, {2})", message, Describe( a ), Describe( b ) ) ) { }

    private static string Describe( object o )
    {
      if ( o is DoubleMatrix m )
        return m.Rows + " x " + m.Cols;
      if ( o is DoubleVector v )
        return "length " + v.Length;
      return o?.ToString() ?? "null";
    }
  }

  /// <summary>An index outside the bounds of a vector, matrix or collection.</summary>
  [Serializable]
  public class IndexOutOfRangeException : NMathException
  {
    public IndexOutOfRangeException( string message ) : base( message ) { }
  }

  /// <summary>A matrix that has no inverse where one is needed.</summary>
  [Serializable]
  public class SingularMatrixException : NMathException
  {
    public SingularMatrixException( string message ) : base( message ) { }
  }

  /// <summary>Text that could not be read as the numbers it should hold.</summary>
  [Serializable]
  public class NMathFormatException : NMathException
  {
    public NMathFormatException( string message ) : base( message ) { }
  }
}
