// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;

namespace CenterSpace.NMath.Core
{
  /// <summary>
  /// Backing storage shared by vectors and matrices: an array and the index of the first element
  /// of the vector or matrix that owns this block. Views over the same storage share the array.
  /// </summary>
  public class DoubleDataBlock
  {
    public double[] Data;
    public int Offset;

    public DoubleDataBlock( int length )
    {
      Data = new double[length];
      Offset = 0;
    }

    public DoubleDataBlock( double[] data, int offset )
    {
      Data = data ?? throw new ArgumentNullException( nameof( data ) );
      Offset = offset;
    }

  }

  /// <summary>Single-precision counterpart of <see cref="DoubleDataBlock"/>.</summary>
  public class FloatDataBlock
  {
    public float[] Data;
    public int Offset;

    public FloatDataBlock( int length )
    {
      Data = new float[length];
      Offset = 0;
    }

    public FloatDataBlock( float[] data, int offset )
    {
      Data = data ?? throw new ArgumentNullException( nameof( data ) );
      Offset = offset;
    }
  }
}
