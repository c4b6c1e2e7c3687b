using System;
using System.Text;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats {

  /// <summary>
  /// Straightforward one-sample, one- and two-sided t-tests on mean.
  /// </summary>
  [Serializable]
  public class OneSampleTTest : ICloneable {

    private static double defAlpha_ = 0.01;
    private static HypothesisType defType_ = HypothesisType.TwoSided;

    private double alpha_;
    private HypothesisType type_;
    private double xbar_;
    private int n_;
    private double s_;
    private double mu0_;
    private double statistic_;
    private double sem_;
    private double leftcv_;
    private double rightcv_;
    private double pstat_;
    private TDistribution distribution_ = new TDistribution();

    #region Constructors

    /// <summary>
    /// Constructs a default test.
    /// </summary>
    /// <remarks>
    /// The sample mean is 0, standard deviation is 1, sample size is 2, and
    /// <c>mu0</c> is 0.  The default level of confidence set for
    /// hypothesis tests, <c>OneSampleTTest.DefaultAlpha</c>, is used,
    /// as is the default alternative hypothesis,
    /// <see cref="HypothesisType"/> <c>OneSampleTTest.DefaultType</c>,
    /// which is <c>TwoSided</c>.
    /// </remarks>
    public OneSampleTTest()
      : this( 0.0, 1.0, 2, 0.0 ) {
    }

    /// <summary>
    /// Constructs a test with given sample mean, standard deviation, sample
    /// size, and <c>mu0</c> parameters.
    /// </summary>
    /// <param name="xbar">The sample mean.</param>
    /// <param name="s">The sample standard deviation.</param>
    /// <param name="n">The sample size, a positive integer.</param>
    /// <param name="mu0">The hypothesized mean.</param>
    /// <remarks>
    /// The default level of confidence set for hypothesis tests,
    /// <c>OneSampleTTest.DefaultAlpha</c>, is used, as is
    /// the default alternative hypothesis,
    /// <see cref="HypothesisType"/> <c>OneSampleTTest.DefaultType</c>,
    /// which is <c>TwoSided</c>.
    /// </remarks>
    public OneSampleTTest( double xbar, double s, int n, double mu0 )
      : this( xbar, s, n, mu0, defAlpha_, defType_ ) {
    }

    /// <summary>
    /// Constructs a test with given sample mean, standard deviation, sample
    /// size, <c>mu0</c>, confidence level, and alternative hypothesis
    /// parameters.
    /// </summary>
    /// <param name="xbar">The sample mean.</param>
    /// <param name="s">The sample standard deviation.</param>
    /// <param name="n">The sample size, a positive integer.</param>
    /// <param name="mu0">The hypothesized mean.</param>
    /// <param name="alpha">The desired confidence level.</param>
    /// <param name="type">
    ///   The alternative hypothesis: <c>Left</c>, <c>Right</c>, or 
    ///   <c>TwoSided</c>.
    /// </param>
    public OneSampleTTest( double xbar, double s, int n, double mu0, double alpha,
      HypothesisType type ) {
      // All inputs are stored before Init, because Init reads every one of them and throws if n <
      // 2 or the SEM is zero.
      xbar_ = xbar;
      s_ = s;
      n_ = n;
      mu0_ = mu0;
      alpha_ = alpha;
      type_ = type;
      Init();
    }

    /// <summary>
    /// Constructs a one sample t-test with given data and <c>mu0</c>
    /// parameters.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <remarks>
    /// The default level of confidence set for hypothesis tests,
    /// <c>OneSampleTTest.DefaultAlpha</c>, is used, as is the default 
    /// alternative hypothesis, 
    /// <see cref="HypothesisType"/> <c>OneSampleTTest.DefaultType</c>,
    /// which is <c>TwoSided</c>.
    /// </remarks>
    public OneSampleTTest( DoubleVector data, double mu0 )
      : this( NMathFunctions.NaNMean( data ), StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased ),
      StatsFunctions.NaNCount( data ), mu0, defAlpha_, defType_ ) {
    }

    /// <summary>
    /// Constructs a one sample t-test with given data, <c>mu0</c>, confidence level,
    /// and alternative hypothesis parameters.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <param name="alpha">The desired confidence level.</param>
    /// <param name="type">
    ///   The alternative hypothesis: <c>Left</c>, <c>Right</c>, or
    ///   <c>TwoSided</c>.
    /// </param>
    public OneSampleTTest( DoubleVector data, double mu0,
      double alpha, HypothesisType type )
      : this( NMathFunctions.NaNMean( data ), StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased ),
      StatsFunctions.NaNCount( data ), mu0, alpha, type ) {
    }


    /// <summary>
    /// Constructs a one sample t-test with given data and <c>mu0</c>
    /// parameters.
    /// </summary>
    /// <param name="data">A <c>double[]</c>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <remarks>
    /// The default level of confidence set for hypothesis tests,
    /// <c>OneSampleTTest.DefaultAlpha</c>, is used, as is the default alternative
    /// hypothesis, <see cref="HypothesisType"/>
    /// <c>OneSampleTTest.DefaultType</c>, which is <c>TwoSided</c>.
    /// <para>
    /// NaNs in the data are ignored.
    /// </para>
    /// </remarks>
    public OneSampleTTest( double[] data, double mu0 )
      : this( StatsFunctions.NaNMean( data ), StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased ),
      StatsFunctions.NaNCount( data ), mu0, defAlpha_, defType_ ) {
    }

    /// <summary>
    /// Constructs a one sample t-test with given data, <c>mu0</c>, confidence level
    /// and alternative hypothesis parameters.
    /// </summary>
    /// <param name="data">A <c>double[]</c>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <param name="alpha">The desired confidence level.</param>
    /// <param name="type">
    ///   The alternative hypothesis: <c>Left</c>, <c>Right</c>, or
    ///   <c>TwoSided</c>.
    /// </param>
    /// <remarks>
    /// NaNs in the data are ignored.
    /// </remarks>
    public OneSampleTTest( double[] data, double mu0, double alpha,
      HypothesisType type )
      : this( StatsFunctions.NaNMean( data ), StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased ),
      StatsFunctions.NaNCount( data ), mu0, alpha, type ) {
    }

    /// <summary>
    /// Constructs a one sample t-test with given data and <c>mu0</c>
    /// parameters.
    /// </summary>
    /// <param name="data">An <c>int[]</c>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <remarks>
    /// The default level of confidence set for hypothesis tests,
    /// <c>OneSampleTTest.DefaultAlpha</c>, is used, as is
    /// the default alternative hypothesis,
    /// <see cref="HypothesisType"/> <c>OneSampleTTest.DefaultType</c>,
    /// which is <c>TwoSided</c>.
    /// </remarks>
    public OneSampleTTest( int[] data, double mu0 )
      : this( StatsFunctions.Mean( data ), StatsFunctions.StandardDeviation( data, BiasType.Unbiased ),
      data.Length, mu0, defAlpha_, defType_ ) {
    }

    /// <summary>
    /// Constructs a one sample t-test with given data, <c>mu0</c>, confidence level,
    /// and alternative hypothesis parameters.
    /// </summary>
    /// <param name="data">An <c>int[]</c>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <param name="alpha">The desired confidence level.</param>
    /// <param name="type">
    ///   The alternative hypothesis: <c>Left</c>, <c>Right</c>, or
    ///   <c>TwoSided</c>.
    /// </param>
    public OneSampleTTest( int[] data, double mu0, double alpha,
      HypothesisType type )
      : this( StatsFunctions.Mean( data ), StatsFunctions.StandardDeviation( data, BiasType.Unbiased ),
      data.Length, mu0, alpha, type ) {
    }

    /// <summary>
    /// Constructs a one sample t-test with given data and <c>mu0</c>
    /// parameter.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <remarks>
    /// The default level of confidence set for hypothesis tests,
    /// <c>OneSampleTTest.DefaultAlpha</c>, is used, as is 
    /// the default alternative hypothesis, 
    /// <see cref="HypothesisType"/> <c>OneSampleTTest.DefaultType</c>,
    /// which is <c>TwoSided</c>.  
    /// <para>
    /// NaNs are ignored.
    /// </para>
    /// </remarks>
    public OneSampleTTest( IDFColumn data, double mu0 )
      : this( StatsFunctions.NaNMean( data ), StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased ),
      StatsFunctions.NaNCount( data ), mu0, defAlpha_, defType_ ) {
    }

    /// <summary>
    /// Constructs a one sample t-test with given data, <c>mu0</c>,
    /// confidence level, and alternative hypothesis parameters.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/>.</param>
    /// <param name="mu0">The hypothesized mean.</param>    
    /// <param name="alpha">The desired confidence level.</param>
    /// <param name="type">
    ///   The alternative hypothesis: <c>Left</c>, <c>Right</c>, or
    ///   <c>TwoSided</c>.
    /// </param>
    /// <remarks>
    /// NaNs are ignored.
    /// </remarks>
    public OneSampleTTest( IDFColumn data, double mu0,
      double alpha, HypothesisType type )
      : this( StatsFunctions.NaNMean( data ), StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased ),
      StatsFunctions.NaNCount( data ), mu0, alpha, type ) {
    }

    #endregion  // Constructors

    #region Public Properties

    /// <summary>
    /// Gets the <see cref="TDistribution"/> used.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public TDistribution Distribution {
      // The same instance is reconfigured by every Init, so its degrees of freedom track the
      // current sample size.
      get { return distribution_; }
    }

    /// <summary>
    /// Gets the degrees of freedom of the test.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public int DegreesOfFreedom {
      // The distribution's degrees of freedom are always set from n_ - 1, an integer, so the cast
      // loses nothing.
      get { return (int)distribution_.DegreesOfFreedom; }
    }

    /// <summary>
    /// Gets or sets the test's level of confidence.
    /// </summary>
    public double Alpha {
      set {
        // Critical values and Reject depend on alpha, so the cached results are recomputed on
        // every set.
        alpha_ = value;
        Init();
      }
      get { return alpha_; }
    }

    /// <summary>
    /// Gets or sets the test's alternative hypothesis.
    /// </summary>
    public HypothesisType Type {
      set {
        // The critical values depend on the alternative, so they are recomputed on every set.
        type_ = value;
        Init();
      }
      get { return type_; }
    }

    /// <summary>
    /// Gets the test's sample mean.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double Xbar {
      get { return xbar_; }
    }

    /// <summary>
    /// Gets the test's sample standard deviation.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double SampleStdDev {
      get { return s_; }
    }

    /// <summary>
    /// Gets the test's sample size.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public int SampleSize {
      get { return n_; }
    }

    /// <summary>
    /// Gets the test's null hypothesis mean, <c>mu0</c>.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double Mu0 {
      get { return mu0_; }
    }

    /// <summary>
    /// Gets the test statistic.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double Statistic {
      get { return statistic_; }
    }

    /// <summary>
    /// Gets the test's standard error of the mean.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double SEM {
      get { return sem_; }
    }

    /// <summary>
    /// Gets the left critical value.
    /// </summary>
    public double LeftCriticalValue {
      get { return leftcv_; }
    }

    /// <summary>
    /// Gets the right critical value.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double RightCriticalValue {
      get { return rightcv_; }
    }

    /// <summary>
    /// Gets the lower confidence limit.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double LowerConfidenceLimit {
      get {
        // A left-sided test bounds the mean only from above, so the lower limit is unbounded.
        // Otherwise rightcv_ is used with a minus sign, because the t distribution is symmetric
        // and rightcv_ equals -leftcv_.
        if( type_ == HypothesisType.Left ) {
          return Double.NegativeInfinity;
        }
        else {
          return xbar_ - rightcv_ * sem_;
        }
      }
    }

    /// <summary>
    /// Gets the upper confidence limit.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double UpperConfidenceLimit {
      get {
        // A right-sided test bounds the mean only from below. For TwoSided the half-width is t at
        // 1 - alpha/2 times the SEM. For example, 2.95 * 0.5 is about 1.47.
        if( type_ == HypothesisType.Right ) {
          return Double.PositiveInfinity;
        }
        else {
          return xbar_ + rightcv_ * sem_;
        }
      }
    }

    /// <summary>
    /// Gets the probability in the left tail.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double LeftProbability {
      get { return pstat_; }
    }

    /// <summary>
    /// Gets the probability in the right tail.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double RightProbability {
      get { return 1 - pstat_; }
    }

    /// <summary>
    /// Gets the p-value of the test.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// </remarks>
    public double PValue {
      get {
        switch( type_ ) {
          case HypothesisType.Left: return LeftProbability;
          case HypothesisType.Right: return RightProbability;
          case HypothesisType.TwoSided:
            // The two-sided p-value is twice the smaller tail. For example, pstat_ = 0.03 gives 2
            // * 0.03 = 0.06. With pstat_ = 0.5 it is 1.0.
            return 2.0 * (LeftProbability < RightProbability
              ? LeftProbability
              : RightProbability);
          default:
            throw new InvalidArgumentException( ExceptionMessages.INVALID_HYPOTHESIS_TYPE );
        }
      }
    }

    /// <summary>
    /// Returns <c>true</c> if and only if the null hypothesis should be
    /// rejected.
    /// </summary>
    /// <remarks>
    /// This property is read-only.
    /// <para>
    /// Whether the null hypothesis should be rejected is determined by
    /// comparing the <see cref="PValue"/> with the level of confidence,
    /// <see cref="Alpha"/>.
    /// </para>
    /// </remarks>    
    public bool Reject {
      // The comparison is strict, so a p-value exactly equal to alpha does not reject.
      get { return PValue < alpha_; }
    }

    /// <summary>
    /// Gets or sets the default confidence level used in hypothesis tests.
    /// </summary>
    /// <remarks>
    /// The default is 0.01.
    /// </remarks>
    public static double DefaultAlpha {
      // Shared by all instances. A change only affects tests later built with the constructors
      // that omit alpha.
      set { defAlpha_ = value; }
      get { return defAlpha_; }
    }

    /// <summary>
    /// Gets or sets the alternative hypothesis used in hypothesis tests.
    /// </summary>
    /// <remarks>
    /// The default is <c>HypothesisType.TwoSided</c>.
    /// </remarks>
    public static HypothesisType DefaultType {
      // Shared by all instances. A change only affects tests later built with the constructors
      // that omit the alternative.
      set { defType_ = value; }
      get { return defType_; }
    }

    #endregion  // Public Properties

    #region Public Methods

    /// <summary>
    /// Updates the parameters of the test with the given sample mean, standard
    /// deviation, and sample size parameters.
    /// </summary>
    /// <param name="xbar">The sample mean.</param>
    /// <param name="s">The sample standard deviation.</param>
    /// <param name="n">The sample size, a positive integer.</param>
    public void Update( double xbar, double s, int n ) {
      xbar_ = xbar;
      s_ = s;
      n_ = n;
      Init();
    }

    /// <summary>
    /// Updates the null hypothesis with the given <c>mu0</c> parameter.
    /// </summary>
    /// <param name="mu0">The null hypothesized mean.</param>
    public void Update( double mu0 ) {
      mu0_ = mu0;
      Init();
    }

    /// <summary>
    /// Updates the parameters of the test with the given sample mean, standard
    /// deviation, sample size and <c>mu0</c> parameters.
    /// </summary>
    /// <param name="xbar">The sample mean.</param>
    /// <param name="s">The sample standard deviation.</param>
    /// <param name="n">The sample size, a positive integer.</param>
    /// <param name="mu0">The null hypothesized mean.</param>
    public void Update( double xbar, double s, int n, double mu0 ) {
      // mu0 is stored before the call, because that Update ends in Init, which reads mu0_.
      // Reversing the order would compute with the old hypothesized mean.
      mu0_ = mu0;
      Update( xbar, s, n );
    }

    /// <summary>
    /// Updates the test with given data.
    /// </summary>
    /// <param name="data">A <c>double[]</c>.</param>
    /// <remarks>
    /// NaNs are ignored.
    /// </remarks>
    public void Update( double[] data ) {
      // n_ counts only non-NaN values, so the mean, standard deviation and size all describe the
      // same subset.
      xbar_ = StatsFunctions.NaNMean( data );
      s_ = StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased );
      n_ = StatsFunctions.NaNCount( data );
      Init();
    }

    /// <summary>
    /// Updates the test with given data and <c>mu0</c> parameters.
    /// </summary>
    /// <param name="data">A <c>double[]</c>.</param>
    /// <param name="mu0">The null hypothesized mean.</param>
    /// <remarks>
    /// NaNs are ignored.
    /// </remarks>
    public void Update( double[] data, double mu0 ) {
      // Set before delegating, so the Init inside Update(data) sees the new mu0.
      mu0_ = mu0;
      Update( data );
    }

    /// <summary>
    /// Updates the test with given data.
    /// </summary>
    /// <param name="data">An <c>int[]</c>.</param>    
    public void Update( int[] data ) {
      // int data cannot contain NaN, so the plain mean and the full length are used, unlike the
      // double overloads.
      xbar_ = StatsFunctions.Mean( data );
      s_ = StatsFunctions.StandardDeviation( data, BiasType.Unbiased );
      n_ = data.Length;
      Init();
    }

    /// <summary>
    /// Updates the test with given data and <c>mu0</c> parameters.
    /// </summary>
    /// <param name="data">An <c>int[]</c>.</param>
    /// <param name="mu0">The null hypothesized mean.</param>
    public void Update( int[] data, double mu0 ) {
      // Set before delegating, so the Init inside Update(data) sees the new mu0.
      mu0_ = mu0;
      Update( data );
    }
    
    /// <summary>
    /// Updates the test with the given data.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/>.</param>
    public void Update( DoubleVector data ) {
      xbar_ = NMathFunctions.NaNMean( data );
      s_ = StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased );
      n_ = StatsFunctions.NaNCount( data );
      Init();
    }

    /// <summary>
    /// Updates the test with the given data and hypothesized mean.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/>.</param>
    /// <param name="mu0">The null hypothesized mean.</param>    
    public void Update( DoubleVector data, double mu0 ) {
      // Set before delegating, so the Init inside Update(data) sees the new mu0.
      mu0_ = mu0;
      Update( data );
    }

    /// <summary>
    /// Updates the test with the given data.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/>.</param>
    /// <remarks>
    /// NaNs are ignored.
    /// </remarks>
    public void Update( IDFColumn data ) {
      xbar_ = StatsFunctions.NaNMean( data );
      s_ = StatsFunctions.NaNStandardDeviation( data, BiasType.Unbiased );
      n_ = StatsFunctions.NaNCount( data );
      Init();
    }

    /// <summary>
    /// Updates the test with the given data and hypothesized mean.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/>.</param>
    /// <param name="mu0">The null hypothesized mean.</param>    
    /// <remarks>
    /// NaNs are ignored.
    /// </remarks>
    public void Update( IDFColumn data, double mu0 ) {
      // Set before delegating, so the Init inside Update(data) sees the new mu0.
      mu0_ = mu0;
      Update( data );
    }

    /// <summary>
    /// Clone a <c>OneSampleTTest</c>.
    /// </summary>
    /// <returns>
    /// A deep copy of a <c>OneSampleTTest</c> object.
    /// </returns>
    public object Clone() {      
      // The default constructor runs Init on 0, 1, 2, 0, which always passes. It also gives the
      // copy its own TDistribution through the field initializer. The copied fields are then
      // recomputed by the second Init.
      OneSampleTTest c = new OneSampleTTest();
      c.alpha_ = alpha_;
      c.type_ = type_;
      c.xbar_ = xbar_;
      c.n_ = n_;
      c.s_ = s_;
      c.mu0_ = mu0_;
      c.Init();
      return c;
    }

    public override string ToString() {
      string nl = Environment.NewLine;
      StringBuilder buf = new StringBuilder();

      buf.Append( nl );
      buf.Append("   One-Sample T-Test on Mean" + nl);
      buf.Append( "Y is a sample from a normal distribution with parameters" + nl );
      buf.Append( nl );
      buf.Append("  sample mean:      " + xbar_.ToString() + nl );
      buf.Append("  standard dev.:    " + s_.ToString() + nl );
      buf.Append("  sample size:      " + n_.ToString() + nl );
      buf.Append("  hypothesized mean " + mu0_.ToString() + nl );
      buf.Append("T = " + statistic_.ToString() + " with " + 
        DegreesOfFreedom.ToString() + nl );
      buf.Append( nl );
      switch( type_ ) {
        case HypothesisType.Left:
          buf.Append( "For a hypothesis test with alternative hypothesis" + nl );
          buf.Append( "  H_1 :  mu  < mu0 " + nl);
          buf.Append( "versus the null hypothesis" + nl);
          buf.Append("  H_0 :  mu >= mu0 " + nl);
          break;
        case HypothesisType.Right:
          buf.Append( "For a hypothesis test with alternative hypothesis" + nl );
          buf.Append( "  H_1 :  mu  > mu0 " + nl);
          buf.Append( "versus the null hypothesis" + nl);
          buf.Append("  H_0 :  mu <= mu0 " + nl);
          break;
        case HypothesisType.TwoSided:
          buf.Append( "For a hypothesis test with alternative hypothesis" + nl );
          buf.Append( "  H_1 :  mu =/= mu0 " + nl);
          buf.Append( "versus the null hypothesis" + nl);
          buf.Append("  H_0 :  mu =  mu0 " + nl);
          break;
        default:
          // An out-of-range Type throws here as well, so formatting never reports an unlabeled
          // test.
          throw new InvalidArgumentException( ExceptionMessages.INVALID_HYPOTHESIS_TYPE );
      }
      buf.Append("the p-value is " + PValue.ToString() + nl );
      buf.Append( (Reject
          ? "Reject"
          : "Do not reject")
        + "  H_0 at the alpha = " + alpha_.ToString() + nl );    
      // The printed level is 1 - alpha. For example, alpha = 0.01 prints 0.99. One-sided tests
      // show an infinite bound on the open side.
      buf.Append( (1 - alpha_).ToString() + " confidence interval is  (" +
        LowerConfidenceLimit.ToString() + ", " + 
        UpperConfidenceLimit.ToString() + nl );       
      return buf.ToString();
    }
    #endregion  // Public Methods

    #region Private Methods

    /// <summary>
    /// Recomputes every cached result (SEM, statistic, left-tail probability and critical values)
    /// from the current fields, so every setter and Update must assign its fields before calling
    /// it. For example, s = 2, n = 16 gives sem = 0.5; with xbar = 10.5 and mu0 = 10 the statistic
    /// is 1.0 with 15 degrees of freedom.
    /// </summary>
    private void Init() {
      // At least two observations are required, because the degrees of freedom are n - 1 and an
      // unbiased standard deviation needs two values. After NaNs are dropped from data, fewer than
      // two remaining values ends up here and throws.
      if( n_ < 2 ) {
        throw new InvalidArgumentException( ExceptionMessages.N_2_SAMPLE_SIZE );
      }

      sem_ = s_ / Math.Sqrt( n_ );
      // A zero standard deviation, such as a sample of identical values, would make the statistic
      // a division by zero, so it is rejected instead.
      if( sem_ == 0.0 ) {
        throw new InvalidArgumentException( ExceptionMessages.ZERO_SEM );
      }
      statistic_ = (xbar_ - mu0_) / sem_;

      distribution_.DegreesOfFreedom = n_ - 1;
      // pstat_ is the probability in the left tail at the statistic. The right tail and the
      // p-value are derived from it, not stored.
      pstat_ = distribution_.CDF( statistic_ );

      // Left and Right produce the same one-tailed quantiles at alpha and 1 - alpha. Only TwoSided
      // splits alpha between the tails. For example, alpha = 0.01 two-sided uses the 0.005 and
      // 0.995 quantiles.
      switch( type_ ) {
        case HypothesisType.Left:
          leftcv_ = distribution_.InverseCDF( alpha_ );          
          rightcv_ = distribution_.InverseCDF( 1 - alpha_ );
          break;
        case HypothesisType.Right:
          leftcv_ = distribution_.InverseCDF( alpha_ );          
          rightcv_ = distribution_.InverseCDF( 1 - alpha_ );
          break;
        case HypothesisType.TwoSided:
          leftcv_ = distribution_.InverseCDF( alpha_ / 2 );          
          rightcv_ = distribution_.InverseCDF( 1 - alpha_ / 2 );
          break;
        default:
          // Any value outside the three enum members fails here, so an invalid Type never leaves
          // stale critical values in use.
          throw new InvalidArgumentException( ExceptionMessages.INVALID_HYPOTHESIS_TYPE );
      }      
    }
    #endregion  // Private Methods
  }
}
