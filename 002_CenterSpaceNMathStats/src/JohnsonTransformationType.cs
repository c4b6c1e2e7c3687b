using System;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// The families of the Johnson system of distributions.
  /// </summary>
  public enum JohnsonTransformationType
  {
    /// <summary>
    /// Lognormal family.
    /// </summary>
    SL,

    /// <summary>
    /// Unbounded family.
    /// </summary>
    SU,

    /// <summary>
    /// Bounded family.
    /// </summary>
    SB,

    /// <summary>
    /// Normal family.
    /// </summary>
    SN
  }
}
