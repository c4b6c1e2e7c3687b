using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Analysis;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Performs a Trust Region Regression calculation
  /// </summary>
  [Serializable]
  public class TrustRegionParameterCalc : ILogisticRegressionCalc, ICloneable
  {

    #region constructors
    /// <summary>
    /// Constructs a default Logistic Regression calculator using
    /// the specified minimizer
    /// </summary>
    /// <param name="minimizer"></param>
    /// <see cref="TrustRegionMinimizer"/>
    public TrustRegionParameterCalc( TrustRegionMinimizer minimizer )
    {
      minimizer_ = minimizer;
    }

    /// <summary>
    /// Constructs a default Logistic Regression calculator using
    /// the default NMath minimization settings.
    /// </summary>
    /// <see cref="TrustRegionMinimizer()"/>
    public TrustRegionParameterCalc()
      : this( new TrustRegionMinimizer() )
    {
    }

    /// <summary>
    /// Constructs a default Logistic Regression calculator using
    /// the NMath minimization settings, with the specified tolerance.
    /// </summary>
    /// <param name="tolerance">tolerance</param>
    /// <see cref="TrustRegionMinimizer(double)"/>
    public TrustRegionParameterCalc( double tolerance )
      : this( new TrustRegionMinimizer( tolerance ) )
    {
    }

    /// <summary>
    /// Constructs a default Logistic Regression calculator using
    /// the NMath minimization settings, with the specified maximum number of iterations.
    /// </summary>
    /// <param name="maxIterations">maximum number of iterations</param>
    /// <see cref="TrustRegionMinimizer(int)"/>
    public TrustRegionParameterCalc( int maxIterations )
      : this( new TrustRegionMinimizer( maxIterations ) )
    {
    }

    /// <summary>
    /// Constructs a default Logistic Regression calculator using
    /// the NMath minimization settings, with the specified maximum number of
    /// iterations and tolerance.
    /// </summary>
    /// <param name="maxIterations">maximum number of iterations</param>
    /// <param name="tolerance">tolerance</param>
    /// <see cref="TrustRegionMinimizer(double, int)"/>
    public TrustRegionParameterCalc( int maxIterations, double tolerance )
      : this( new TrustRegionMinimizer( tolerance, maxIterations ) )
    {
    }
    #endregion

    #region properties
    /// <summary>
    /// Maximum number of iterations the 
    /// underlying <see cref="TrustRegionMinimizer">TrustRegionMinimizer</see>
    /// may take.
    /// </summary>
    public int MaxIterations
    {
      get { return minimizer_.MaxIterations; }
      set { minimizer_.MaxIterations = value; }
    }

    /// <summary>
    /// The number of iterations the
    /// underlying <see cref="TrustRegionMinimizer">TrustRegionMinimizer</see>
    /// performed.
    /// </summary>
    public int Iterations
    {
      get { return minimizer_.Iterations; }
    }

    /// <summary>
    /// The underlying <see cref="TrustRegionMinimizer">TrustRegionMinimizer</see>
    /// </summary>
    public TrustRegionMinimizer Minimizer { get { return minimizer_; } }

    /// <summary>
    /// Information (or Hat) matrix formed from optimized parameters
    /// </summary>
    public DoubleMatrix InformationMatrix
    {
      // Built lazily from the last fit and cached until the next CalculateParameters clears it.
      // Entry (i, j) is the sum over rows k of X[k,i]·X[k,j]·p_k·(1 − p_k). Returns null if no fit
      // has run yet.
      get
      {
        // If not already calculated
        if( infoMat_ == null )
        {
          if( X_ != null )
          {

            int r, c, k;
            c = X_.Cols;
            r = X_.Rows;

            // Allocate information matrix
            infoMat_ = new DoubleMatrix( c, c );

            // Calc information matrix
            for( int i = 0; i < c; i++ )
            {
              for( int j = 0; j < c; j++ )
              {
                for( k = 0; k < r; k++ )
                {
                  infoMat_[ i, j ] += X_[ k, i ] * X_[ k, j ] * pi_[ k ] * ( 1.0 - pi_[ k ] );
                }
              }
            }
          }
        }
        return infoMat_;
      }
    }
    #endregion


    #region ILogisticRegressionCalc Members

    /// <summary>
    /// True if the calculation converged to a solution
    /// </summary>
    public bool Converged
    {
      get
      {
        // No iterations means no fit, or a minimizer that stopped at once; both are reported as
        // not converged.
        if( minimizer_.Iterations != 0 )
        {
          return !minimizer_.MaxIterationsMet;
        }
        else
        {
          return false;
        }
      }
    }

    /// <summary>
    /// Indicates whether the logistic regression calculation was good,
    /// that is whether the calculation terminated as a result of the 
    /// things one would like it to terminate do to, rather than the things
    /// one really doesn't want it to terminate due to.
    /// </summary>
    public bool IsGood
    {
      get { return isGood_; }
    }

    /// <summary>
    /// Reports the status of the calculation
    /// </summary>
    public string CalculationMessage
    {
      get
      {
        return calcMessage_;
      }
    }

    /// <summary>
    /// Calculate logistic regression parameters with NMath's Trust Region minimization.
    /// </summary>
    /// <param name="X">Regression matrix</param>
    /// <param name="observations">Observation vector</param>
    /// <returns>Logistic regression parameter vector</returns>
    public DoubleVector CalculateParameters( DoubleMatrix X, DoubleVector observations )
    {
      // Keeps the matrix for the information matrix and clears the cache so an earlier fit's
      // matrix is never returned.
      X_ = X;
      infoMat_ = null;

      // Create new function object
      LogisticLikelihoodFunction lrf = new LogisticLikelihoodFunction( X, observations );

      // Initial parameter vector
      DoubleVector init = new DoubleVector( X.Cols );

      DoubleVector final = minimizer_.Minimize( lrf, init );

      // Only reaching the iteration limit marks the fit as not good; any other stop criterion
      // counts as good.
      if( minimizer_.MaxIterationsMet )
      {
        isGood_ = false;
      }
      else
      {
        isGood_ = true;
      }

      calcMessage_ = minimizer_.StopCriterion.ToString() ;

      // Holds the probabilities from the last Evaluate call, which need not be the call made at
      // the final parameters.
      pi_ = lrf.Probabilities;

      return final;
    }

    #endregion

    #region ICloneable Members

    /// <summary>
    /// Creates a copy of a <see cref="TrustRegionParameterCalc"/>.
    /// </summary>
    /// <returns>a new copy of a <see cref="TrustRegionParameterCalc"/></returns>
    public object Clone()
    {

      TrustRegionParameterCalc c = new TrustRegionParameterCalc( (TrustRegionMinimizer) minimizer_.Clone() );

      c.isGood_ = isGood_;
      c.infoMat_ = (infoMat_ == null) ? null : (DoubleMatrix) infoMat_.Clone();
      // calcMessage_ starts as an empty string, so this never runs on null.
      c.calcMessage_ = calcMessage_;

      if( pi_ != null )
      {
        c.pi_ = new double[ pi_.Length ];
        Array.Copy( pi_, c.pi_, pi_.Length );
      }

      if( X_ != null )
        c.X_ = (DoubleMatrix) X_.Clone();

      return c;
    }

    #endregion

    private bool isGood_;
    private double[] pi_;
    private DoubleMatrix infoMat_;
    private DoubleMatrix X_;

    private string calcMessage_ = "";

    private TrustRegionMinimizer minimizer_;
  }

}

namespace App.Numerics
{
  /// <summary>
  /// The function value is the gradient of the logistic log-likelihood, X transposed times (y − p),
  /// one component per parameter; it is zero at the maximum-likelihood estimate.
  /// </summary>
  internal class LogisticLikelihoodFunction : DoubleMultiVariableFunction
  {
    public LogisticLikelihoodFunction( DoubleMatrix X, DoubleVector observations )
      : base( X.Cols, X.Cols )
    {
      pi_ = new double[ X.Rows ];
      X_ = X;
      observations_ = observations;
    }

    public double[] Probabilities
    {
      get { return pi_; }
    }

    public override void Evaluate( DoubleVector beta, ref DoubleVector likelihoodPartials )
    {
      int r = X_.Rows;

      double expr;
      for( int j = 0; j < r; j++ )
      {
        // Exp of a large linear predictor overflows to infinity, and infinity over infinity then
        // gives NaN for that row's probability.
        expr = System.Math.Exp( NMathFunctions.Dot( beta, X_.Row( j ) ) );
        // Logistic function, e.g. x·beta = 0 gives 0.5 and x·beta = ln 3 gives 0.75.
        pi_[ j ] = expr / ( 1.0 + expr );
      }

      for( int i = 0; i < likelihoodPartials.Length; i++ )
      {
        // The output vector is reused between calls, so each component is reset before it is
        // summed.
        likelihoodPartials[ i ] = 0.0;

        DoubleVector Xvi = X_.Col( i );
        for( int j = 0; j < r; j++ )
        {
          likelihoodPartials[ i ] += Xvi[ j ] *
                                     ( observations_[ j ] - pi_[ j ] );
        }
      }
    }

    private DoubleMatrix X_;
    private DoubleVector observations_;
    private double[] pi_;

  }

}
