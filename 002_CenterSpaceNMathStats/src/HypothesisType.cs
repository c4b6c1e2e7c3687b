using System;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// The alternative hypothesis of a statistical test.
  /// </summary>
  public enum HypothesisType
  {
    /// <summary>
    /// Left-tailed test: the alternative is that the statistic is smaller than under the null
    /// hypothesis.
    /// </summary>
    Left,

    /// <summary>
    /// Right-tailed test: the alternative is that the statistic is larger than under the null
    /// hypothesis.
    /// </summary>
    Right,

    /// <summary>
    /// Two-sided test: the alternative is that the statistic differs in either direction.
    /// </summary>
    TwoSided
  }
}
