// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using System;

namespace CenterSpace.NMath.Core
{
  /// <summary>Special functions; MathNet.Numerics does the work.</summary>
  public static class SpecialFunctions
  {
    /// <summary>The natural logarithm of the gamma function.</summary>
    public static double GammaLn( double x ) => MathNet.Numerics.SpecialFunctions.GammaLn( x );

    /// <summary>The beta function B(a, b).</summary>
    public static double Beta( double a, double b ) => MathNet.Numerics.SpecialFunctions.Beta( a, b );

    /// <summary>The regularized incomplete beta function I_x(a, b).</summary>
    public static double IncompleteBeta( double a, double b, double x ) =>
      MathNet.Numerics.SpecialFunctions.BetaRegularized( a, b, x );

    public static double Factorial( int n ) => MathNet.Numerics.SpecialFunctions.Factorial( n );

    public static double FactorialLn( int n ) => MathNet.Numerics.SpecialFunctions.FactorialLn( n );

    /// <summary>The binomial coefficient n over k.</summary>
    public static double Binomial( int n, int k ) => MathNet.Numerics.SpecialFunctions.Binomial( n, k );

    /// <summary>The natural logarithm of the binomial coefficient n over k.</summary>
    public static double BinomialLn( int n, int k ) => MathNet.Numerics.SpecialFunctions.BinomialLn( n, k );
  }

  /// <summary>A function of one real variable.</summary>
  public class OneVariableFunction
  {
    private readonly Func<double, double> function_;

    public OneVariableFunction( Func<double, double> function )
    {
      function_ = function ?? throw new InvalidArgumentException( "The function must not be null." );
    }

    internal Func<double, double> Function => function_;
  }

  /// <summary>
  /// Numerical integration of a function over a closed interval, to a relative tolerance.
  /// MathNet.Numerics' adaptive double-exponential rule does the work.
  /// </summary>
  public class RombergIntegrator
  {
    public RombergIntegrator() { }

    // The relative accuracy aimed for.
    private const double Tolerance = 1e-10;

    public double Integrate( OneVariableFunction f, double a, double b )
    {
      if ( a == b )
        return 0.0;
      // A first rough pass sets the scale for the absolute error MathNet asks for.
      double rough = MathNet.Numerics.Integrate.GaussLegendre( f.Function, a, b, 32 );
      double target = Math.Max( Math.Abs( rough ) * Tolerance, 1e-300 );
      return MathNet.Numerics.Integrate.OnClosedInterval( f.Function, a, b, target );
    }
  }

  /// <summary>
  /// A function from vectors of length XDimension to vectors of length YDimension. Derived
  /// classes override <see cref="Evaluate(DoubleVector, ref DoubleVector)"/>.
  /// </summary>
  public abstract class DoubleMultiVariableFunction
  {
    protected DoubleMultiVariableFunction( int xDimension, int yDimension )
    {
      XDimension = xDimension;
      YDimension = yDimension;
    }

    internal int XDimension { get; }

    internal int YDimension { get; }

    /// <summary>Writes f(x) into y, which the caller has sized to YDimension.</summary>
    public virtual void Evaluate( DoubleVector x, ref DoubleVector y )
    {
      throw new NMathException( GetType().Name + " does not define Evaluate." );
    }
  }

  /// <summary>An interval of the real line between two ends.</summary>
  public class Interval
  {
    /// <summary>Which ends the interval includes.</summary>
    public enum Type
    {
      Closed,
      Open,
      LeftOpen,
      RightOpen
    }

    public Interval( double min, double max, Type type )
    {
      Min = min;
      Max = max;
      IntervalType = type;
    }

    private double Min { get; }
    private double Max { get; }
    private Type IntervalType { get; }

    public override string ToString()
    {
      bool leftClosed = IntervalType == Type.Closed || IntervalType == Type.RightOpen;
      bool rightClosed = IntervalType == Type.Closed || IntervalType == Type.LeftOpen;
      return ( leftClosed ? "[" : "(" ) + Min + ", " + Max + ( rightClosed ? "]" : ")" );
    }
  }

  /// <summary>Settings of the numeric core; the statistics library's settings derive from it.</summary>
  public class NMathSettings
  {
    public NMathSettings() { }
  }
}
