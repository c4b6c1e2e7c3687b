// Stand-in for an outside library (the numeric core CenterSpace.NMath.Analysis), written from its
// callers in the statistics library. Not the maker's code. MathNet.Numerics' trust-region
// (dog-leg) minimizer does the work.
using System;
using CenterSpace.NMath.Core;
using MathNet.Numerics.LinearAlgebra;
using MathNet.Numerics.Optimization;
using MathNet.Numerics.Optimization.TrustRegion;

namespace CenterSpace.NMath.Analysis
{
  /// <summary>
  /// Minimizes ½‖f(x)‖² for a vector function f (non-linear least squares) with a trust-region
  /// method and a finite-difference Jacobian.
  /// </summary>
  public class TrustRegionMinimizer : ICloneable
  {
    /// <summary>The tolerance used when none is given.</summary>
    private const double DefaultTolerance = 1e-10;

    /// <summary>The iteration limit used when none is given.</summary>
    private const int DefaultMaxIterations = 1000;

    public TrustRegionMinimizer() : this( DefaultTolerance, DefaultMaxIterations ) { }

    public TrustRegionMinimizer( double tolerance ) : this( tolerance, DefaultMaxIterations ) { }

    public TrustRegionMinimizer( int maxIterations ) : this( DefaultTolerance, maxIterations ) { }

    public TrustRegionMinimizer( double tolerance, int maxIterations )
    {
      if ( tolerance <= 0 )
        throw new InvalidArgumentException( "The tolerance must be positive: " + tolerance );
      if ( maxIterations < 1 )
        throw new InvalidArgumentException( "The iteration limit must be positive: " + maxIterations );
      Tolerance = tolerance;
      MaxIterations = maxIterations;
    }

    /// <summary>Tolerance on the gradient, the step and the sum of squares.</summary>
    private double Tolerance { get; }

    public int MaxIterations { get; set; }

    /// <summary>The iterations the last <see cref="Minimize"/> used.</summary>
    public int Iterations { get; private set; }

    /// <summary>True when the last <see cref="Minimize"/> stopped at the iteration limit.</summary>
    public bool MaxIterationsMet { get; private set; }

    /// <summary>Why the last <see cref="Minimize"/> stopped (an <see cref="ExitCondition"/>).</summary>
    public object StopCriterion { get; private set; } = ExitCondition.None;

    /// <summary>
    /// Starting from x0, finds the x that minimizes ½‖f(x)‖². The function is evaluated at the
    /// returned point last.
    /// </summary>
    public DoubleVector Minimize( DoubleMultiVariableFunction f, DoubleVector x0 )
    {
      if ( x0.Length != f.XDimension )
        throw new MismatchedSizeException( "The start point does not fit the function.",
          f.XDimension, x0.Length );
      int m = f.YDimension;
      var y = new DoubleVector( m );

      // MathNet fits a model to observations; here the "model" is f itself at m dummy points and
      // the observations are zeros, so the residual sum of squares is ‖f(x)‖².
      Func<Vector<double>, Vector<double>, Vector<double>> model = ( p, ignored ) =>
      {
        f.Evaluate( MathNetBridge.FromMathNet( p ), ref y );
        return MathNetBridge.ToMathNet( y );
      };
      var xs = Vector<double>.Build.Dense( m, i => i );
      var zeros = Vector<double>.Build.Dense( m );
      var objective = ObjectiveFunction.NonlinearModel( model, xs, zeros );

      var solver = new TrustRegionDogLegMinimizer( Tolerance, Tolerance, Tolerance,
        1e-18, MaxIterations );
      try
      {
        NonlinearMinimizationResult result = solver.FindMinimum( objective, MathNetBridge.ToMathNet( x0 ) );
        Iterations = result.Iterations;
        StopCriterion = result.ReasonForExit;
        MaxIterationsMet = result.ReasonForExit == ExitCondition.ExceedIterations;
        DoubleVector x = MathNetBridge.FromMathNet( result.MinimizingPoint );
        f.Evaluate( x, ref y );
        return x;
      }
      catch ( MaximumIterationsException )
      {
        Iterations = MaxIterations;
        StopCriterion = ExitCondition.ExceedIterations;
        MaxIterationsMet = true;
        return (DoubleVector)x0.Clone();
      }
    }

    public object Clone()
    {
      return new TrustRegionMinimizer( Tolerance, MaxIterations );
    }
  }
}
