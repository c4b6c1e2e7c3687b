using System;
using System.Linq;
using System.Text;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
	/// <summary>
	/// Encapsulates a two-sample t test for unpaired data.
	/// </summary>
	[Serializable]
	public class TwoSampleUnpairedTTest : ICloneable
	{

		/// <summary>
		/// Constructs a default unpaired T test.
		/// </summary>
		public TwoSampleUnpairedTTest()
			: this( 0.0, 1.0, 2, 0.0, 1.0, 2 ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="xbar1">Mean of first sample.</param>
		/// <param name="s1">Standard deviation of first sample.</param>
		/// <param name="n1">Number of observations in first sample.</param>
		/// <param name="xbar2">Mean of second sample.</param>
		/// <param name="s2">Standard deviation of second sample.</param>
		/// <param name="n2">Number of observations in second sample.</param>
		public TwoSampleUnpairedTTest( double xbar1, double s1, int n1,
																	 double xbar2, double s2, int n2 )
			: this( xbar1, s1, n1, xbar2, s2, n2, DefaultAlpha, DefaultType ) { }


		/// <summary>
		/// The static defaults are read only when a constructor runs. Changing them later does not
		/// affect existing instances.
		/// </summary>
		private static double defaultAlpha_ = 0.01;
		private static HypothesisType defaultType_ = HypothesisType.TwoSided;

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="xbar1">Mean of first sample.</param>
		/// <param name="s1">Standard deviation of first sample.</param>
		/// <param name="n1">Number of observations in first sample.</param>
		/// <param name="xbar2">Mean of second sample.</param>
		/// <param name="s2">Standard deviation of second sample.</param>
		/// <param name="n2">Number of observations in second sample.</param>
		/// <param name="alpha">Default significance level.</param>
		/// <param name="type">Default alternative hypothesis type.</param>
		public TwoSampleUnpairedTTest( double xbar1, double s1, int n1,
			double xbar2, double s2, int n2,
			double alpha, HypothesisType type )
		{
			xbar1_ = xbar1;
			s1_ = s1;
			n1_ = n1;
			xbar2_ = xbar2;
			s2_ = s2;
			n2_ = n2;
			alpha_ = alpha;
			type_ = type;
			// All derived properties are filled here. Invalid sample sizes or a zero standard
			// error make construction throw.
			compute();
		}

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Data for sample one.</param>
		/// <param name="data2">Data for sample two.</param>
		public TwoSampleUnpairedTTest( DoubleVector data1, DoubleVector data2 )
			: this( NMathFunctions.NaNMean( data1 ),
		 StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
		 StatsFunctions.NaNCount( data1 ),
		 NMathFunctions.NaNMean( data2 ),
		 StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
		 StatsFunctions.NaNCount( data2 ),
		 DefaultAlpha, DefaultType ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Data for sample one.</param>
		/// <param name="data2">Data for sample two.</param>
		/// <param name="alpha">Default significance level.</param>
		/// <param name="type">Default alternative hypothesis type.</param>
		public TwoSampleUnpairedTTest( DoubleVector data1, DoubleVector data2,
			double alpha, HypothesisType type )
			: this( NMathFunctions.NaNMean( data1 ),
		 StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
		 StatsFunctions.NaNCount( data1 ),
		 NMathFunctions.NaNMean( data2 ),
		 StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
		 StatsFunctions.NaNCount( data2 ),
		 alpha, type ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Array of data for sample one.</param>
		/// <param name="data2">Array of data for sample two.</param>
		public TwoSampleUnpairedTTest( double[] data1, double[] data2 )
			: this( StatsFunctions.NaNMean( data1 ),
		  StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data1 ),
		  StatsFunctions.NaNMean( data2 ),
		  StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data2 ),
		  DefaultAlpha, DefaultType ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Array of data for sample one.</param>
		/// <param name="data2">Array of data for sample two.</param>
		/// <param name="alpha">Default significance level.</param>
		/// <param name="type">Default alternative hypothesis type.</param>
		public TwoSampleUnpairedTTest( double[] data1, double[] data2,
			double alpha, HypothesisType type )
			: this( StatsFunctions.NaNMean( data1 ),
		  StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data1 ),
		  StatsFunctions.NaNMean( data2 ),
		  StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data2 ),
		  alpha, type ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Vector of data for sample one.</param>
		/// <param name="data2">Vector of data for sample two.</param>
		public TwoSampleUnpairedTTest( int[] data1, int[] data2 )
			: this( StatsFunctions.Mean( data1 ),
		StatsFunctions.StandardDeviation( data1, BiasType.Unbiased ),
		data1.Length,
		StatsFunctions.Mean( data2 ),
		StatsFunctions.StandardDeviation( data2, BiasType.Unbiased ),
		data2.Length,
		DefaultAlpha, DefaultType ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Vector of data for sample one.</param>
		/// <param name="data2">Vector of data for sample two.</param>
		/// <param name="alpha">Default significance level.</param>
		/// <param name="type">Default alternative hypothesis type.</param>
		public TwoSampleUnpairedTTest( int[] data1, int[] data2,
			double alpha, HypothesisType type )
			: this( StatsFunctions.Mean( data1 ),
		StatsFunctions.StandardDeviation( data1, BiasType.Unbiased ),
		data1.Length,
		StatsFunctions.Mean( data2 ),
		StatsFunctions.StandardDeviation( data2, BiasType.Unbiased ),
		data2.Length,
		alpha, type ) { }

		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Data for sample one.</param>
		/// <param name="data2">Data for sample two.</param>
		public TwoSampleUnpairedTTest( IDFColumn data1, IDFColumn data2 )
			: this( StatsFunctions.NaNMean( data1 ),
		  StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data1 ),
		  StatsFunctions.NaNMean( data2 ),
		  StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data2 ),
		  DefaultAlpha, DefaultType ) { }


		/// <summary>
		/// Constructs an unpaired T test from the given data.
		/// </summary>
		/// <param name="data1">Data for sample one.</param>
		/// <param name="data2">Data for sample two.</param>
		/// <param name="alpha">Default significance level.</param>
		/// <param name="type">Default alternative hypothesis type.</param>
		public TwoSampleUnpairedTTest( IDFColumn data1, IDFColumn data2,
			double alpha, HypothesisType type )
			: this( StatsFunctions.NaNMean( data1 ),
		  StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data1 ),
		  StatsFunctions.NaNMean( data2 ),
		  StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
		  StatsFunctions.NaNCount( data2 ),
		  alpha, type ) { }

		/// <summary>
		/// Statistical distribution used in the test. Only the read-only properties of
		/// the distribution should be used. Changing the distribution invalidates the 
		/// test.
		/// </summary>
		public TDistribution Distribution
		{
			// The returned object is the same instance used by compute(). Changing its degrees of
			// freedom desynchronizes it from the stored results until the next recompute.
			get { return distribution_; }
		}

		/// <summary>
		/// Number of degrees of freedom is the t distribution.
		/// </summary>
		public int DegreesOfFreedom
		{
			// The degrees of freedom are set from n1 + n2 - 2 as a whole number, so this cast
			// loses nothing.
			get { return (int)distribution_.DegreesOfFreedom; }
		}

		/// <summary>
		/// Significance level.
		/// </summary>
		public double Alpha
		{
			get { return alpha_; }
			// Setting alpha recomputes the critical values immediately. An alpha outside (0, 1) is
			// passed on unchecked to InverseCDF.
			set { alpha_ = value; compute(); }
		}

		/// <summary>
		/// Alternative hypothesis type.
		/// </summary>
		public HypothesisType Type
		{
			get { return type_; }
			// Setting the type triggers a recompute. An enum value other than the three handled
			// cases throws from compute(), after the new value has already been stored.
			set { type_ = value; compute(); }
		}

		/// <summary>
		/// Mean of first sample.
		/// </summary>
		public double Xbar1
		{
			get { return xbar1_; }
		}

		/// <summary>
		/// Standard deviation of first sample.
		/// </summary>
		public double S1
		{
			get { return s1_; }
		}

		/// <summary>
		/// Number of observations in first sample.
		/// </summary>
		public int N1
		{
			get { return n1_; }
		}

		/// <summary>
		/// Mean of second sample.
		/// </summary>
		public double Xbar2
		{
			get { return xbar2_; }
		}

		/// <summary>
		/// Standard deviation of second sample.
		/// </summary>
		public double S2
		{
			get { return s2_; }
		}

		/// <summary>
		/// Number of observations in second sample.
		/// </summary>
		public int N2
		{
			get { return n2_; }
		}


		/// <summary>
		/// Pooled standard error; the unbiased estimate of the common standard deviation.
		/// </summary>
		public double SPooled
		{
			get { return sp_; }
		}

		/// <summary>
		/// Test statistic.
		/// </summary>
		public double Statistic
		{
			get { return statistic_; }
		}

		/// <summary>
		/// Standard error of the mean.
		/// </summary>
		public double SEM
		{
			get { return sem_; }
		}

		/// <summary>
		/// Left critical value.
		/// </summary>
		public double LeftCriticalValue
		{
			get { return leftcv_; }
		}

		/// <summary>
		/// Right critical value.
		/// </summary>
		public double RightCriticalValue
		{
			get { return rightcv_; }
		}



		/// <summary>
		/// The lower confidence limit. Negative infinity if test is left-sided.
		/// </summary>
		public double LowerConfidenceLimit
		{
			get
			{
				if ( type_ == HypothesisType.Left )
				{
					return Double.NegativeInfinity;
				}
				else
				{
					// The lower limit uses rightcv_ in place of leftcv_. This gives the same
					// result only because the t distribution is symmetric, so -leftcv equals
					// rightcv.
					return xbar1_ - xbar2_ - rightcv_ * sem_;
				}
			}
		}

		/// <summary>
		/// The upper confidence limit. Positive infinity if test is right-sided.
		/// </summary>
		public double UpperConfidenceLimit
		{
			get
			{
				if ( type_ == HypothesisType.Right )
				{
					return Double.PositiveInfinity;
				}
				else
				{
					// The upper limit uses the same critical value for the same reason. In a
					// one-sided test, the finite limit therefore uses the one-tailed quantile at 1
					// - alpha.
					return xbar1_ - xbar2_ + rightcv_ * sem_;
				}
			}
		}

		/// <summary>
		/// The probability of lesser test statistic occurring randomly.
		/// </summary>
		public double LeftProbability
		{
			get { return pstat_; }
		}

		/// <summary>
		/// The probability of greater test statistic occurring randomly.
		/// </summary>
		public double RightProbability
		{
			// This is the complement of the lower tail. The two probabilities always sum to 1.
			get { return 1.0 - pstat_; }
		}

		/// <summary>
		/// The probability of this test statistic occurring randomly.
		/// </summary>
		public double P
		{
			get
			{
				switch ( type_ )
				{
					case HypothesisType.Left:
						return LeftProbability;
					case HypothesisType.Right:
						return RightProbability;
					case HypothesisType.TwoSided:
						// The two-sided p-value doubles the smaller tail. For example, pstat_ =
						// 0.98 gives a right tail of 0.02, so P = 0.04.
						return 2.0 * ( LeftProbability < RightProbability ? LeftProbability : RightProbability );
					default:
						throw new InvalidArgumentException( "Illegal TTestType" );
				}
			}
		}

		/// <summary>
		/// True if hypothesis should be rejected based on specified significance level.
		/// </summary>
		public bool Reject
		{
			// The comparison is strict, so a P exactly equal to alpha does not reject.
			get { return P < alpha_; }
		}

		/// <summary>
		/// Default significance level.
		/// </summary>
		public static double DefaultAlpha
		{
			get { return defaultAlpha_; }
			set { defaultAlpha_ = value; }
		}

		/// <summary>
		/// Default alternative hypothesis type.
		/// </summary>
		public static HypothesisType DefaultType
		{
			get { return defaultType_; }
			set { defaultType_ = value; }
		}


		/// <summary>
		/// Updates the mean, standard deviation and sizes of the two samples, updates 
		/// all properties, and then recomputes the test.
		/// </summary>
		/// <param name="xbar1">Mean of first sample.</param>
		/// <param name="s1">Standard deviation of first sample.</param>
		/// <param name="n1">Number of observations in first sample.</param>
		/// <param name="xbar2">Mean of second sample.</param>
		/// <param name="s2">Standard deviation of second sample.</param>
		/// <param name="n2">Number of observations in second sample.</param>
		public void Update( double xbar1, double s1, int n1,
		double xbar2, double s2, int n2 )
		{
			xbar1_ = xbar1;
			s1_ = s1;
			n1_ = n1;
			xbar2_ = xbar2;
			s2_ = s2;
			n2_ = n2;
			// All six inputs are assigned before compute() runs, so the test is never computed
			// from a mix of old and new values. If compute() throws, the new values stay stored
			// while the derived fields keep their previous results.
			compute();
		}

		/// <summary>
		/// Updates the samples and then recomputes the all properties using 
		/// the current parameters.
		/// </summary>
		/// <param name="data1">New data values for first sample.</param>
		/// <param name="data2">New data values for second sample.</param>
		public void Update( DoubleVector data1, DoubleVector data2 )
		{
			// The current alpha and type are kept, and only the sample summaries change.
			Update( NMathFunctions.NaNMean( data1 ),
			StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
			StatsFunctions.NaNCount( data1 ),
			NMathFunctions.NaNMean( data2 ),
			StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
			StatsFunctions.NaNCount( data2 ) );
		}

		/// <summary>
		/// Updates the samples and then recomputes the all properties using 
		/// the current parameters.
		/// </summary>
		/// <param name="data1">New data values for first sample.</param>
		/// <param name="data2">New data values for second sample.</param>
		public void Update( double[] data1, double[] data2 )
		{
			Update( StatsFunctions.NaNMean( data1 ),
						StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
						StatsFunctions.NaNCount( data1 ),
						StatsFunctions.NaNMean( data2 ),
						StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
						StatsFunctions.NaNCount( data2 ) );
		}

		/// <summary>
		/// Updates the samples and then recomputes the all properties using 
		/// the current parameters.
		/// </summary>
		/// <param name="data1">New data values for first sample.</param>
		/// <param name="data2">New data values for second sample.</param>
		public void Update( int[] data1, int[] data2 )
		{
			Update( StatsFunctions.Mean( data1 ),
					StatsFunctions.StandardDeviation( data1, BiasType.Unbiased ),
					data1.Length,
					StatsFunctions.Mean( data2 ),
					StatsFunctions.StandardDeviation( data2, BiasType.Unbiased ),
					data2.Length );
		}

		/// <summary>
		/// Updates the samples and then recomputes the all properties using 
		/// the current parameters.
		/// </summary>
		/// <param name="data1">New data values for first sample.</param>
		/// <param name="data2">New data values for second sample.</param>
		public void Update( IDFColumn data1, IDFColumn data2 )
		{
			Update( StatsFunctions.NaNMean( data1 ),
						StatsFunctions.NaNStandardDeviation( data1, BiasType.Unbiased ),
						StatsFunctions.NaNCount( data1 ),
						StatsFunctions.NaNMean( data2 ),
						StatsFunctions.NaNStandardDeviation( data2, BiasType.Unbiased ),
						StatsFunctions.NaNCount( data2 ) );
		}

		/// <summary>
		/// Deep copy construction.
		/// </summary>
		/// <returns>A deep copy.</returns>
		public object Clone()
		{
			// The default constructor is used so that construction succeeds, with n = 2 and s = 1.
			// Every stored input is then overwritten, and compute() rebuilds the derived fields
			// and sets the distribution's degrees of freedom on this copy's own distribution
			// object.
			TwoSampleUnpairedTTest test = new TwoSampleUnpairedTTest();
			test.alpha_ = alpha_;
			test.type_ = type_;
			test.xbar1_ = xbar1_;
			test.n1_ = n1_;
			test.s1_ = s1_;
			test.xbar2_ = xbar2_;
			test.n2_ = n2_;
			test.s2_ = s2_;
			// compute() may throw here if the copied inputs are invalid. That can only happen if
			// they were already invalid in the source object.
			test.compute();
			return test;
		}

		/// <summary>
		/// Textual summary of test results.
		/// </summary>
		/// <returns>A string containing a summary of the results of the test and the
		/// initial data.</returns>
		public override string ToString()
		{
			string nl = Environment.NewLine;
			StringBuilder sb = new StringBuilder();
			sb.Append( nl );
			sb.Append( "Two-Sample T Test (unpaired data)" + nl );
			sb.Append( "----------------" + nl );
			sb.Append( nl );
			sb.Append( "Sample Mean                   = " + xbar1_.ToString() + " and " + xbar2_.ToString() + nl );
			sb.Append( "Sample Standard Deviation     = " + s1_.ToString() + " and " + s2_.ToString() + nl );
			sb.Append( "Sample Size                   = " + n1_.ToString() + " and " + n2_.ToString() + nl );
			// The value printed here is the difference between the two sample means.
			sb.Append( "Sample Mean - Population Mean = " + ( xbar1_ - xbar2_ ).ToString() + nl );
			sb.Append( "Pooled Standard Error         = " + sp_.ToString() + nl );
			sb.Append( "Test Statistic                = " + statistic_.ToString()
			+ " distributed as t" + DegreesOfFreedom.ToString() + nl );
			sb.Append( nl );
			switch ( type_ )
			{
				case ( HypothesisType.Left ):
					sb.Append( "Left-Tailed T Test" + nl );
					sb.Append( "Alternative Hypothesis: H1: mu < mu0" + nl );
					sb.Append( "Null Hypothesis:        H0: mu >= mu0" + nl );
					break;
				case ( HypothesisType.Right ):
					sb.Append( "Right-Tailed T Test" + nl );
					sb.Append( "Alternative Hypothesis: H1: mu > mu0" + nl );
					sb.Append( "Null Hypothesis:        H0: mu <= mu0" + nl );
					break;
				case ( HypothesisType.TwoSided ):
					sb.Append( "Two-Tailed T Test" + nl );
					sb.Append( "Alternative Hypothesis: H1: mu != mu0" + nl );
					sb.Append( "Null Hypothesis:        H0: mu = mu0" + nl );
					break;
				default:
					throw new InvalidArgumentException( "Illegal TTestType" );
			}
			sb.Append( nl );
			// P and Reject are evaluated lazily, so the summary reflects the current alpha and
			// type.
			sb.Append( "P                             = " + P.ToString() + nl );
			sb.Append( "Hypothesis = " + ( Reject ? "Reject" : "Can not reject" ) + " at alpha = " + alpha_.ToString() + nl );
			// The label shows 1 - alpha as a fraction, for example 0.99 when alpha is 0.01.
			sb.Append( ( 1.0 - alpha_ ).ToString() + " Percent Confidence Interval = " + LowerConfidenceLimit.ToString()
			+ " to " + UpperConfidenceLimit.ToString() + nl );
			return sb.ToString();
		}

		private void compute()
		{
			// Each sample needs at least 2 observations for its standard deviation to be defined.
			// This also keeps n1 + n2 - 2 at 2 or more, so the division for sp can never be by
			// zero.
			if ( ( n1_ < 2 ) || ( n2_ < 2 ) )
			{
				throw new InvalidArgumentException( "Number of observations must be at least 2." );
			}
			double numerator_a = (double)( n1_ - 1 ) * s1_ * s1_;
			double numerator_b = (double)( n2_ - 1 ) * s2_ * s2_;
			// Pooled standard deviation: each sample's variance is weighted by its degrees of
			// freedom, and the sum is divided by the total degrees of freedom. For example, n1 =
			// 10, s1 = 2, n2 = 12, s2 = 3 gives (9*4 + 11*9) / 20 = 135 / 20 = 6.75, so sp is
			// about 2.598.
			sp_ = Math.Sqrt( ( numerator_a + numerator_b ) / ( (double)( n1_ + n2_ - 2 ) ) );
			// Standard error of the difference in means. Continuing the example, 2.598 * sqrt(1/10
			// + 1/12) = 2.598 * 0.4282, which is about 1.1125.
			sem_ = sp_ * Math.Sqrt( 1.0 / (double)n1_ + 1.0 / (double)n2_ );
			// This is zero only when both standard deviations are zero. The check must come before
			// the division on the next step, which would otherwise produce an infinite or NaN
			// statistic.
			if ( sem_ == 0.0 )
			{
				throw new InvalidArgumentException( "Standard error of mean is zero." );
			}
			// With means differing by 3 and sem = 1.1125, the statistic is about 2.70 on 20
			// degrees of freedom.
			statistic_ = ( xbar1_ - xbar2_ ) / sem_;
			// The degrees of freedom must be set before the CDF and InverseCDF calls below,
			// because both read them from the shared distribution.
			distribution_.DegreesOfFreedom = (double)( n1_ + n2_ - 2 );
			// pstat_ is the lower-tail probability of the statistic. LeftProbability,
			// RightProbability and P are all derived from it, so it must be recomputed whenever
			// the inputs change.
			pstat_ = distribution_.CDF( statistic_ );
			switch ( type_ )
			{
				case ( HypothesisType.Left ):
					// For one-sided tests, both critical values use the full alpha in a single
					// tail. Only the two-sided case splits alpha between the tails.
					leftcv_ = distribution_.InverseCDF( alpha_ );
					rightcv_ = distribution_.InverseCDF( 1.0 - alpha_ );
					break;
				case ( HypothesisType.Right ):
					leftcv_ = distribution_.InverseCDF( alpha_ );
					rightcv_ = distribution_.InverseCDF( 1.0 - alpha_ );
					break;
				case ( HypothesisType.TwoSided ):
					leftcv_ = distribution_.InverseCDF( alpha_ / 2.0 );
					rightcv_ = distribution_.InverseCDF( 1.0 - alpha_ / 2.0 );
					break;
				default:
					throw new InvalidArgumentException( "Illegal TTestType" );
			}
		}

		private double alpha_;  // significance level
		private HypothesisType type_;   // alternative hypothesis type (left, right, two-sided)
		private double xbar1_;  // sample mean of first sample
		private int n1_;        // number of observations in first sample
		private double s1_;     // sample standard devation of first sample
		private double xbar2_;  // sample mean of second sample
		private int n2_;        // number of observations in second sample
		private double s2_;     // sample standard devation of second sample
		private double sp_;     // pooled standard deviation
		private double statistic_;     // t statistic
		private double sem_;    // sample standard error of the mean
		private double leftcv_;  // left critical value
		private double rightcv_; // right critical value
		private double pstat_;  // probability of t stat occurring randomly
		private TDistribution distribution_ = new TDistribution();

	}  // class TwoSampleUnpairedTTest

}  // namespace CenterSpace.NMath.Stats
