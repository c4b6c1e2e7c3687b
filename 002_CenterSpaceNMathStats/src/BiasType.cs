using System;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// The divisor used for variances and related statistics.
  /// </summary>
  /// <remarks>
  /// Several names stand for the same choice: <c>Biased</c>, <c>ML</c> and <c>Uncorrected</c>
  /// divide by n; <c>Unbiased</c> divides by n - 1. Code that tests for any one of the names
  /// therefore sees the others as equal to it.
  /// </remarks>
  public enum BiasType
  {
    /// <summary>
    /// Divide by n (the maximum likelihood estimate).
    /// </summary>
    Biased = 0,

    /// <summary>
    /// Maximum likelihood; the same as <c>Biased</c>.
    /// </summary>
    ML = Biased,

    /// <summary>
    /// Not corrected for bias; the same as <c>Biased</c>.
    /// </summary>
    Uncorrected = Biased,

    /// <summary>
    /// Divide by n - 1.
    /// </summary>
    Unbiased = 1
  }
}
