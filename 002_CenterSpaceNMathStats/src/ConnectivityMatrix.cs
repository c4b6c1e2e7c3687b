using System;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// A symmetric 0/1 matrix whose element [i, j] is 1 when items i and j fall in the same group.
  /// </summary>
  [Serializable]
  public class ConnectivityMatrix : DoubleSymmetricMatrix
  {
    /// <summary>
    /// Creates a connectivity matrix of the given order, all zero.
    /// </summary>
    public ConnectivityMatrix( int order )
      : base( order )
    {
    }
  }
}
