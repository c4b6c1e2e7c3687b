using System;

namespace CenterSpace.NMath.Stats
{

  /// <summary>
  /// Vector sorting algorithms.
  /// </summary>
  public enum SortingType
  {
    /// <summary>
    /// Sorts the vector values in ascending order.
    /// </summary>
    Ascending,

    /// <summary>
    /// Sorts the vector values in descending order.
    /// </summary>
    Descending
  }

}
