// Stand-in for an outside library (the numeric core CenterSpace.NMath.Analysis), written from its
// callers in the program. Not the maker's code. The method is the textbook variable-order,
// quasi-constant step size family of backward differentiation formulas (BDF) and their
// numerical differentiation variants (NDF), kept in backward-difference form; MathNet.Numerics
// factors the Newton iteration matrix.
using System;
using System.Collections.Generic;
using CenterSpace.NMath.Core;
using MathNet.Numerics.LinearAlgebra;

namespace CenterSpace.NMath.Analysis
{
  /// <summary>
  /// Integrates y' = f(t, y) from the first to the last time of a time span, for stiff systems:
  /// implicit formulas of order 1 to 5 solved by a simplified Newton iteration with a
  /// finite-difference Jacobian, with the step size and order chosen to keep the local error
  /// within the tolerances.
  /// </summary>
  public class VariableOrderOdeSolver
  {
    /// <summary>Settings of a solve.</summary>
    public class Options
    {
      public Options() { }

      /// <summary>
      /// Absolute error tolerance, one value a component; a vector shorter than the state is
      /// repeated over it (its length must divide the state's). Default 1e-6 for every component.
      /// </summary>
      public DoubleVector AbsoluteTolerance { get; set; } = new DoubleVector( 1, 1e-6 );

      /// <summary>Relative error tolerance, for every component. Default 1e-3.</summary>
      public double RelativeTolerance { get; set; } = 1e-3;

      /// <summary>
      /// When the time span has only its two ends, the solution is reported at every step and
      /// at Refine - 1 evenly spaced points inside each step. Default 1.
      /// </summary>
      public int Refine { get; set; } = 1;

      /// <summary>Upper bound on the step size. Default (and at most) a tenth of the time span.</summary>
      public double MaxStepSize { get; set; } = double.PositiveInfinity;

      /// <summary>
      /// True for the backward differentiation formulas; false (the default) for the numerical
      /// differentiation formulas, which allow somewhat larger steps at the same accuracy.
      /// </summary>
      public bool UseBackwardDifferention { get; set; }
    }

    /// <summary>
    /// The solution: the output times, and one row of Y for each time with one column for each
    /// component of the state.
    /// </summary>
    public class Solution<TY>
    {
      internal Solution( DoubleVector t, TY y )
      {
        T = t;
        Y = y;
      }

      /// <summary>The output times.</summary>
      public DoubleVector T { get; }

      /// <summary>The state at the output times, one row a time.</summary>
      public TY Y { get; }
    }

    private const int MaxOrder = 5;
    private const int MaxNewtonIterations = 4;

    // κ of the numerical differentiation formulas, by order (the BDFs have κ = 0).
    private static readonly double[] NdfKappa = { -0.1850, -1.0 / 9.0, -0.0823, -0.0415, 0.0 };

    public VariableOrderOdeSolver() { }

    /// <summary>
    /// Solves y' = f(t, y), y(timeSpan[0]) = y0. With two times the solution is reported at the
    /// solver's steps (see <see cref="Options.Refine"/>); with more, at exactly those times, which
    /// must be monotonic. The last row of the solution is the state at the last time.
    /// </summary>
    public Solution<DoubleMatrix> Solve( Func<double, DoubleVector, DoubleVector> f,
      DoubleVector timeSpan, DoubleVector y0, Options options )
    {
      if ( f == null )
        throw new InvalidArgumentException( "The function must not be null." );
      if ( timeSpan == null || timeSpan.Length < 2 )
        throw new InvalidArgumentException( "The time span needs a start and an end time." );
      options = options ?? new Options();
      var run = new Run( f, timeSpan.ToArray(), y0.ToArray(), options );
      run.Integrate();
      return run.Result();
    }

    /// <summary>The state of one integration.</summary>
    private sealed class Run
    {
      private readonly Func<double, DoubleVector, DoubleVector> f_;
      private readonly double[] tspan_;
      private readonly int n_;
      private readonly double rtol_;
      private readonly double[] threshold_;
      private readonly double hmax_;
      private readonly int refine_;
      private readonly double[] kappa_ = new double[MaxOrder + 2];
      private readonly double[] gamma_ = new double[MaxOrder + 2];
      private readonly double[] alpha_ = new double[MaxOrder + 2];
      private readonly double[] errConst_ = new double[MaxOrder + 2];

      private readonly List<double> tout_ = new List<double>();
      private readonly List<double[]> yout_ = new List<double[]>();
      private int nextOut_ = 1;

      // Backward differences: dif_[j] is the (j+1)-th difference ∇^(j+1) y at the current point,
      // for the current step size.
      private double[][] dif_;

      public Run( Func<double, DoubleVector, DoubleVector> f, double[] tspan, double[] y0, Options o )
      {
        f_ = f;
        tspan_ = tspan;
        n_ = y0.Length;
        for ( int i = 1; i < tspan.Length; i++ )
          if ( Math.Sign( tspan[i] - tspan[i - 1] ) != Math.Sign( tspan[1] - tspan[0] ) ||
               tspan[i] == tspan[i - 1] )
            throw new InvalidArgumentException( "The times of the time span must be strictly monotonic." );

        rtol_ = o.RelativeTolerance;
        if ( !( rtol_ > 0 ) )
          throw new InvalidArgumentException( "The relative tolerance must be positive." );
        // A relative tolerance below about 100 machine epsilons cannot be met.
        rtol_ = Math.Max( rtol_, 100 * NMathFunctions.DoubleMachineEpsilon );

        DoubleVector atol = o.AbsoluteTolerance ?? new DoubleVector( 1, 1e-6 );
        if ( atol.Length == 0 || n_ % atol.Length != 0 )
          throw new MismatchedSizeException(
            "The absolute tolerances do not fit the state.", atol.Length, n_ );
        threshold_ = new double[n_];
        for ( int i = 0; i < n_; i++ )
        {
          double a = atol[i % atol.Length];
          if ( !( a > 0 ) )
            throw new InvalidArgumentException( "Absolute tolerances must be positive." );
          threshold_[i] = a / rtol_;
        }

        double span = Math.Abs( tspan[tspan.Length - 1] - tspan[0] );
        hmax_ = Math.Min( o.MaxStepSize > 0 ? o.MaxStepSize : double.PositiveInfinity, 0.1 * span );
        refine_ = Math.Max( 1, o.Refine );

        for ( int k = 1; k <= MaxOrder + 1; k++ )
        {
          kappa_[k] = o.UseBackwardDifferention || k > MaxOrder ? 0.0 : NdfKappa[k - 1];
          gamma_[k] = gamma_[k - 1] + 1.0 / k;
          alpha_[k] = ( 1 - kappa_[k] ) * gamma_[k];
          errConst_[k] = kappa_[k] * gamma_[k] + 1.0 / ( k + 1 );
        }

        t_ = tspan[0];
        y_ = (double[])y0.Clone();
        tout_.Add( t_ );
        yout_.Add( (double[])y_.Clone() );
      }

      private double t_;
      private double[] y_;

      private double[] F( double t, double[] y )
      {
        DoubleVector r = f_( t, new DoubleVector( y ) );
        if ( r == null || r.Length != n_ )
          throw new MismatchedSizeException( "The function returned a vector of the wrong length.",
            n_, r == null ? 0 : r.Length );
        return r.ToArray();
      }

      private double WeightedNorm( double[] v, double[] wt )
      {
        double m = 0;
        for ( int i = 0; i < n_; i++ )
          m = Math.Max( m, Math.Abs( v[i] ) / wt[i] );
        return m;
      }

      private double[] Weights( double[] y )
      {
        var w = new double[n_];
        for ( int i = 0; i < n_; i++ )
          w[i] = Math.Max( Math.Abs( y[i] ), threshold_[i] );
        return w;
      }

      /// <summary>Forward-difference Jacobian df/dy at (t, y), with f(t, y) = f0.</summary>
      private Matrix<double> Jacobian( double t, double[] y, double[] f0 )
      {
        var j = Matrix<double>.Build.Dense( n_, n_ );
        double sqrtEps = Math.Sqrt( NMathFunctions.DoubleMachineEpsilon );
        var yp = (double[])y.Clone();
        for ( int c = 0; c < n_; c++ )
        {
          double del = sqrtEps * Math.Max( Math.Abs( y[c] ), threshold_[c] );
          if ( y[c] < 0 )
            del = -del;
          yp[c] = y[c] + del;
          del = yp[c] - y[c];
          double[] fp = F( t, yp );
          yp[c] = y[c];
          for ( int r = 0; r < n_; r++ )
            j[r, c] = ( fp[r] - f0[r] ) / del;
        }
        return j;
      }

      /// <summary>Rescales the first k backward differences from step h to step h·ratio.</summary>
      private void ChangeStep( int k, double ratio )
      {
        // D_new = D · R(ratio) · U, with R(i, j) = Π_{m=1..i} (m - 1 - j·ratio) / m and U = R(1).
        var r = new double[k, k];
        var u = new double[k, k];
        for ( int j = 0; j < k; j++ )
        {
          double pr = 1, pu = 1;
          for ( int i = 0; i < k; i++ )
          {
            pr *= ( i - ( j + 1 ) * ratio ) / ( i + 1 );
            pu *= ( i - ( j + 1 ) ) / (double)( i + 1 );
            r[i, j] = pr;
            u[i, j] = pu;
          }
        }
        var ru = new double[k, k];
        for ( int i = 0; i < k; i++ )
          for ( int j = 0; j < k; j++ )
          {
            double s = 0;
            for ( int m = 0; m < k; m++ )
              s += r[i, m] * u[m, j];
            ru[i, j] = s;
          }
        var tmp = new double[k];
        for ( int c = 0; c < n_; c++ )
        {
          for ( int j = 0; j < k; j++ )
          {
            double s = 0;
            for ( int i = 0; i < k; i++ )
              s += dif_[i][c] * ru[i, j];
            tmp[j] = s;
          }
          for ( int j = 0; j < k; j++ )
            dif_[j][c] = tmp[j];
        }
      }

      public void Integrate()
      {
        double t0 = tspan_[0], tfinal = tspan_[tspan_.Length - 1];
        double tdir = Math.Sign( tfinal - t0 );
        double eps = NMathFunctions.DoubleMachineEpsilon;

        double[] f0 = F( t_, y_ );
        Matrix<double> jac = Jacobian( t_, y_, f0 );
        bool jacCurrent = true;

        // Initial step from the size of y' relative to the weights.
        double absh = Math.Min( hmax_, Math.Abs( tspan_[1] - t0 ) );
        double rh = 1.25 * WeightedNorm( f0, Weights( y_ ) ) / Math.Sqrt( rtol_ );
        if ( absh * rh > 1 )
          absh = 1 / rh;
        absh = Math.Max( absh, 16 * eps * Math.Abs( t_ ) );

        int k = 1;
        dif_ = new double[MaxOrder + 2][];
        for ( int j = 0; j < dif_.Length; j++ )
          dif_[j] = new double[n_];
        for ( int i = 0; i < n_; i++ )
          dif_[0][i] = absh * tdir * f0[i];

        double abshLast = absh;
        int stepsAtThisStep = 0; // steps taken since the step size or order last changed
        MathNet.Numerics.LinearAlgebra.Factorization.LU<double> lu = null;
        double luFor = double.NaN;
        int luOrder = -1;
        double rate = 0;         // convergence rate of the Newton iteration, kept between steps
        bool haveRate = false;
        bool done = false;

        var yPred = new double[n_];
        var psi = new double[n_];
        var d = new double[n_];
        var ynew = new double[n_];
        var wte = new double[n_];

        while ( !done )
        {
          double hmin = 16 * eps * Math.Abs( t_ );
          absh = Math.Min( hmax_, Math.Max( hmin, absh ) );
          // Stretch or shrink the step to land on the final time.
          double remaining = Math.Abs( tfinal - t_ );
          if ( 1.1 * absh >= remaining )
          {
            if ( remaining <= hmax_ )
            {
              absh = remaining;
              done = true;
            }
            else
            {
              absh = 0.5 * remaining;
            }
          }
          if ( absh != abshLast )
          {
            ChangeStep( k, absh / abshLast );
            abshLast = absh;
            stepsAtThisStep = 0;
          }

          int failures = 0;
          double tnew, err;
          while ( true )
          {
            tnew = done ? tfinal : t_ + tdir * absh;
            double h = tnew - t_;

            // Predictor, and the part of the corrector that the past fixes.
            for ( int i = 0; i < n_; i++ )
            {
              double p = y_[i], s = 0;
              for ( int j = 0; j < k; j++ )
              {
                p += dif_[j][i];
                s += gamma_[j + 1] * dif_[j][i];
              }
              yPred[i] = p;
              psi[i] = s / alpha_[k];
            }
            double hOverAlpha = h / alpha_[k];
            if ( lu == null || luFor != hOverAlpha || luOrder != k )
            {
              Matrix<double> miter = Matrix<double>.Build.DenseIdentity( n_ ) - hOverAlpha * jac;
              lu = miter.LU();
              luFor = hOverAlpha;
              luOrder = k;
              haveRate = false;
            }

            // Simplified Newton iteration on d = ynew - yPred.
            Array.Clear( d, 0, n_ );
            Array.Copy( yPred, ynew, n_ );
            double[] wt = Weights( yPred );
            double minNorm = 100 * eps * WeightedNorm( yPred, wt );
            double oldNorm = 0;
            bool converged = false;
            for ( int iter = 1; iter <= MaxNewtonIterations; iter++ )
            {
              double[] fy = F( tnew, ynew );
              var rhs = Vector<double>.Build.Dense( n_ );
              for ( int i = 0; i < n_; i++ )
                rhs[i] = hOverAlpha * fy[i] - psi[i] - d[i];
              Vector<double> del = lu.Solve( rhs );
              double newNorm = 0;
              for ( int i = 0; i < n_; i++ )
              {
                newNorm = Math.Max( newNorm, Math.Abs( del[i] ) / wt[i] );
                d[i] += del[i];
                ynew[i] = yPred[i] + d[i];
              }
              if ( double.IsNaN( newNorm ) || double.IsInfinity( newNorm ) )
                break;
              if ( newNorm <= minNorm )
              {
                converged = true;
                break;
              }
              if ( iter == 1 )
              {
                if ( haveRate && newNorm * rate / ( 1 - rate ) <= 0.05 * rtol_ )
                {
                  converged = true;
                  break;
                }
                rate = haveRate ? rate : 0;
              }
              else
              {
                if ( newNorm > 0.9 * oldNorm )
                  break;
                rate = Math.Max( 0.9 * rate, newNorm / oldNorm );
                haveRate = true;
                double errIt = newNorm * rate / ( 1 - rate );
                if ( errIt <= 0.05 * rtol_ )
                {
                  converged = true;
                  break;
                }
                if ( 0.5 * rtol_ < errIt * Math.Pow( rate, MaxNewtonIterations - iter ) )
                  break;
              }
              oldNorm = newNorm;
            }

            if ( !converged )
            {
              // First refresh the Jacobian, then cut the step.
              haveRate = false;
              if ( !jacCurrent )
              {
                jac = Jacobian( t_, y_, F( t_, y_ ) );
                jacCurrent = true;
                lu = null;
                continue;
              }
              if ( absh <= hmin )
                throw new NMathException( string.Format(
                  "The ODE solver cannot converge at t = {0}: the step size fell below {1}.", t_, hmin ) );
              double cut = Math.Max( 0.3 * absh, hmin );
              ChangeStep( k, cut / absh );
              absh = abshLast = cut;
              done = false;
              stepsAtThisStep = 0;
              continue;
            }

            // Local error estimate from the (k+1)-th difference, which is d.
            for ( int i = 0; i < n_; i++ )
              wte[i] = Math.Max( Math.Max( Math.Abs( y_[i] ), Math.Abs( ynew[i] ) ), threshold_[i] );
            err = WeightedNorm( d, wte ) * errConst_[k];
            if ( err <= rtol_ )
              break;

            // Error test failed: a smaller step, and perhaps a lower order.
            if ( absh <= hmin )
              throw new NMathException( string.Format(
                "The ODE solver cannot meet the tolerances at t = {0}: the step size fell below {1}.", t_, hmin ) );
            failures++;
            double newAbsh;
            if ( failures == 1 )
            {
              double temp = 1.2 * Math.Pow( err / rtol_, 1.0 / ( k + 1 ) );
              double hopt = temp > 0.1 ? absh / temp : 10 * absh;
              if ( k > 1 )
              {
                var km = new double[n_];
                for ( int i = 0; i < n_; i++ )
                  km[i] = dif_[k - 1][i] + d[i];
                double errKm1 = WeightedNorm( km, wte ) * errConst_[k - 1];
                double tk = 1.3 * Math.Pow( errKm1 / rtol_, 1.0 / k );
                double hkm1 = tk > 0.1 ? absh / tk : 10 * absh;
                if ( hkm1 > hopt )
                {
                  hopt = Math.Min( absh, hkm1 );
                  k--;
                }
              }
              newAbsh = Math.Max( hmin, Math.Min( hopt, absh ) );
            }
            else
            {
              newAbsh = Math.Max( hmin, 0.5 * absh );
              if ( failures >= 3 )
                k = 1;
            }
            ChangeStep( k, newAbsh / absh );
            absh = abshLast = newAbsh;
            done = false;
            stepsAtThisStep = 0;
          }

          // Accept the step: update the backward differences and the output.
          double hTaken = tnew - t_;
          for ( int i = 0; i < n_; i++ )
          {
            dif_[k + 1][i] = d[i] - dif_[k][i];
            dif_[k][i] = d[i];
          }
          for ( int j = k - 1; j >= 0; j-- )
            for ( int i = 0; i < n_; i++ )
              dif_[j][i] += dif_[j + 1][i];
          double tOld = t_;
          t_ = tnew;
          Array.Copy( ynew, y_, n_ );
          jacCurrent = false;
          stepsAtThisStep++;
          Output( tOld, hTaken, k );

          if ( done )
            break;

          // After k + 1 steps at this size and order, pick the order whose error estimate allows
          // the largest step, and take it if it is larger than the present one.
          if ( stepsAtThisStep >= k + 2 )
          {
            double[] w = Weights( y_ );
            double temp = 1.2 * Math.Pow( err / rtol_, 1.0 / ( k + 1 ) );
            double hopt = temp > 0.1 ? absh / temp : 10 * absh;
            int kopt = k;
            if ( k > 1 )
            {
              double errKm1 = WeightedNorm( dif_[k - 1], w ) * errConst_[k - 1];
              double tk = 1.3 * Math.Pow( errKm1 / rtol_, 1.0 / k );
              double hkm1 = tk > 0.1 ? absh / tk : 10 * absh;
              if ( hkm1 > hopt )
              {
                hopt = hkm1;
                kopt = k - 1;
              }
            }
            if ( k < MaxOrder )
            {
              double errKp1 = WeightedNorm( dif_[k + 1], w ) * errConst_[k + 1];
              double tk = 1.4 * Math.Pow( errKp1 / rtol_, 1.0 / ( k + 2 ) );
              double hkp1 = tk > 0.1 ? absh / tk : 10 * absh;
              if ( hkp1 > hopt )
              {
                hopt = hkp1;
                kopt = k + 1;
              }
            }
            if ( hopt > absh )
            {
              // The top of the loop rescales the differences from abshLast to absh.
              absh = hopt;
              if ( k != kopt )
              {
                k = kopt;
                stepsAtThisStep = 0;
              }
            }
          }
        }
      }

      /// <summary>
      /// The state at time t inside the step just taken, from the backward differences at its end
      /// (Newton's backward interpolation polynomial).
      /// </summary>
      private double[] Interpolate( double t, double h, int k )
      {
        double s = ( t - t_ ) / h;
        var y = (double[])y_.Clone();
        double c = 1;
        for ( int j = 0; j < k; j++ )
        {
          c *= ( s + j ) / ( j + 1 );
          for ( int i = 0; i < n_; i++ )
            y[i] += c * dif_[j][i];
        }
        return y;
      }

      private void Output( double tOld, double h, int k )
      {
        if ( tspan_.Length == 2 )
        {
          for ( int r = 1; r < refine_; r++ )
          {
            double t = tOld + h * r / refine_;
            tout_.Add( t );
            yout_.Add( Interpolate( t, h, k ) );
          }
          tout_.Add( t_ );
          yout_.Add( (double[])y_.Clone() );
          return;
        }
        double dir = Math.Sign( h );
        while ( nextOut_ < tspan_.Length && dir * ( tspan_[nextOut_] - t_ ) <= 0 )
        {
          double t = tspan_[nextOut_];
          tout_.Add( t );
          yout_.Add( t == t_ ? (double[])y_.Clone() : Interpolate( t, h, k ) );
          nextOut_++;
        }
      }

      public Solution<DoubleMatrix> Result()
      {
        var t = new DoubleVector( tout_.ToArray() );
        var y = new DoubleMatrix( tout_.Count, n_ );
        for ( int r = 0; r < tout_.Count; r++ )
          for ( int c = 0; c < n_; c++ )
            y[r, c] = yout_[r][c];
        return new Solution<DoubleMatrix>( t, y );
      }
    }
  }
}
