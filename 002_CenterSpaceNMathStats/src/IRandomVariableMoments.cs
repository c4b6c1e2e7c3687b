using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

  /// <summary>
  /// A random variable's underlying distribution can be explicit or it can 
  /// be defined by a random sample. Some distributions (like the standard 
  /// normal distribution) have a well defined mean, variance distribution, 
  /// etc. Other random variables may have these moments defined by the
  /// distribution's parameters. The parameters of the distribution may be
  /// determined by statistical analysis of a random sample from the random
  /// variable.
  /// </summary>
  /// <remarks>
  /// <para>For more information on random variables see 
  /// <see cref="RandomVariable"/> class. For more information on random samples
  /// see the <see href="../../NMathCSharpUsersGuide.pdf">NMath C# User's 
  /// Guide</see> and the <see cref="DoubleVector"/> class.</para>
  /// </remarks>
  public interface IRandomVariableMoments
  {
    /// <summary>
    /// The mean (first moment) of the distribution.
    /// </summary>
    /// <value>
    /// The mean is a measure of the center of a distribution. It is the first 
    /// moment about the origin. Given a discrete distribution with equally 
    /// likely observations, the calculation of the mean for a distribution is:
    /// <code language="lang-csharp">
    /// double mean = 0;
    ///
    /// for (int i = 0; i &lt; N; i++)
    /// {
    ///  mean += x[i];
    /// }
    ///
    /// mean /= N;
    /// </code>
    /// Where <c>x[i]</c> is a sequence of observations of the random variable.
    /// </value>
    double Mean { get; }

    /// <summary>
    /// The variance (second moment about the mean) of the distribution
    /// </summary>
    /// <value>
    /// <para>The variance is the second moment about the mean. The mean 
    /// describes the central position of the distribution, while the variance 
    /// describes the spread of the distribution around its central position. 
    /// Given a discrete distribution with equally likely observations, the
    /// calculation of the variance for a distribution with known 
    /// variation from the mean is:</para>
    /// <code language="lang-csharp">
    /// double var = 0;
    ///
    /// for (int i = 0; i &lt; N; i++)
    /// {
    ///  double dist = Math.Abs( x[i] - Mean );
    ///  var += dist * dist;
    /// }
    ///
    /// var /= ( N - 1 );
    /// </code>
    /// <para>Where <c>x[i]</c> is a sequence of observations of the random
    /// variable.</para>
    /// </value>
    double Variance { get; }

    /// <summary>
    /// The kurtosis (fourth moment about the mean) of the distribution.
    /// </summary>
    /// <value>
    /// <para>The kurtosis describes how peaked the distribution is compared to
    /// a normal distribution. The normal distribution has a defined kurtosis. 
    /// Distributions with a higher peak have higher kurtosis than the normal.
    /// Distributions with a lower kurtosis are less peaked than the normal.
    /// Given a discrete distribution with equally likely observations, the
    /// calculation of the kurtosis for a distribution is:</para>
    /// <code language="lang-csharp">
    /// double kurt = 0;
    ///
    /// for (int i = 0; i &lt; N; i++)
    /// {
    ///  double dist = x[i] - Mean;
    ///  kurt += dist * dist * dist * dist;
    /// }
    ///
    /// kurt /= N;
    ///
    /// double std = ( Math.Sqrt( var ) );
    ///
    /// kurt /= ( std * std * std * std );
    /// </code>
    /// <para>Where <c>x[i]</c> is a sequence of observations of the random
    /// variable, and <c>var</c> is the variance of the distribution as given by
    /// <see cref="Variance"/>.</para>
    /// </value>
    double Kurtosis { get; }

    /// <summary>
    /// The skewness (third moment about the mean) of the distribution.
    /// </summary>
    /// <value>
    /// <para>The skewness describes whether the distribution is concentrated 
    /// on the right or the left of the peak. The normal distribution has a 
    /// zero skew. Distributions that are right-concentrated (negative 
    /// skewed) have longer tails on the left. Distributions that are 
    /// left-concentrated (positive skewed) have longer tails on the right. 
    /// Given a discrete distribution with equally likely observations, the
    /// calculation of the skewness for a distribution with known variation from
    /// the mean is:</para>
    /// <code language="lang-csharp">
    /// double skew = 0;
    /// 
    /// for (int i = 0; i &lt; N; i++)
    /// {
    ///  double dist = x[i] - Mean;
    ///  skew += dist * dist * dist;
    /// }
    /// 
    /// skew /= N;
    /// 
    /// double std = ( Math.Sqrt( var ) );
    /// 
    /// skew /= ( std * std * std );
    /// </code>
    /// <para>Where <c>x[i]</c> is a sequence of observations of the random
    /// variable, and <c>var</c> is the variance of the distribution as given by
    /// <see cref="Variance"/>.</para>
    /// </value>
    double Skewness { get; }

  }

}
