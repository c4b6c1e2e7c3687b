// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code. MathNet.Numerics'
// Mersenne twister makes the numbers.
using System;
using MathNet.Numerics.Random;

namespace CenterSpace.NMath.Core
{
  /// <summary>Base of the random number generators: uniform doubles in [0, 1).</summary>
  public abstract class RandomNumberGenerator
  {
    private readonly System.Random source_;

    protected RandomNumberGenerator( System.Random source )
    {
      source_ = source;
    }

    /// <summary>The next uniform double in [0, 1).</summary>
    public virtual double NextDouble()
    {
      return source_.NextDouble();
    }
  }

  /// <summary>A Mersenne twister generator.</summary>
  public class RandGenMTwist : RandomNumberGenerator
  {
    /// <summary>Seeded from the clock and a counter.</summary>
    public RandGenMTwist() : base( new MersenneTwister( RandomSeed.Robust() ) ) { }

    public RandGenMTwist( int seed ) : base( new MersenneTwister( seed ) ) { }
  }

  /// <summary>Uniformly distributed doubles between a lower and an upper bound.</summary>
  public class RandGenUniform : RandomNumberGenerator
  {
    private readonly double lower_;
    private readonly double upper_;

    /// <summary>Seeded from the clock and a counter.</summary>
    public RandGenUniform( double lower, double upper )
      : base( new MersenneTwister( RandomSeed.Robust() ) )
    {
      lower_ = lower;
      upper_ = upper;
    }

    /// <summary>The same seed gives the same sequence.</summary>
    public RandGenUniform( double lower, double upper, int seed )
      : base( new MersenneTwister( seed ) )
    {
      lower_ = lower;
      upper_ = upper;
    }

    /// <summary>The next uniform double between the bounds.</summary>
    public double Next()
    {
      return lower_ + ( upper_ - lower_ ) * NextDouble();
    }
  }
}
