using System;
using System.Text;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Two-sample F-Test.
	/// <para>
	/// Does a test for the ratio of variances from two independent samples.
	/// </para>
	/// </summary>
	/// 
	/// <remarks>
	/// <para>
	/// Given sample variances s1^2 and s2^2,
	/// the test statistic is:
	/// 
	/// <para>f = s1^2 / s2^2.</para>
	/// 
	/// This test assumes that the sample variables are normally
	/// distributed and that the two samples are independent.
	/// </para>
	/// </remarks>
	///
	[Serializable]
	public class TwoSampleFTest : ICloneable
	{

		#region Constructors

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with default standard deviations and sample sizes.
		/// </summary>
		/// 
		public TwoSampleFTest()
			: this(defaultStandardDeviation_, defaultSampleSize_,
			defaultStandardDeviation_, defaultSampleSize_)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with standard deviations and sample sizes.
		/// </summary>
		/// 
		/// <param name="s1">the unbiased standard deviation of the first
		/// sample.</param>
		/// <param name="n1">the number of items in the first sample.</param>
		/// <param name="s2">the unbiased standard deviation of the second
		/// sample.</param>
		/// <param name="n2">the number of items  in the second sample.</param>
		///
		public TwoSampleFTest(double s1, int n1, double s2, int n2)
			: this(s1, n1, s2, n2, defaultAlpha_, defaultType_)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// </summary>
		/// 
		/// <param name="s1">the unbiased standard deviation of the first
		/// sample.</param>
		/// <param name="n1">the number of items in the first sample.</param>
		/// <param name="s2">the unbiased standard deviation of the second
		/// sample.</param>
		/// <param name="n2">the number of items in the second sample.</param>
		/// <param name="alpha">significance level of an hypothesis test;
		/// a probability that corresponds to the confidence level.</param>
		/// <param name="type">the type of hypothesis to test:
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Left"/>,
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Right"/>, or
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.TwoSided"/>.</param>
		///
		public TwoSampleFTest(double s1, int n1, double s2, int n2, double alpha,
		  HypothesisType type)
		{
			s1_ = s1;
			n1_ = n1;
			s2_ = s2;
			n2_ = n2;
			alpha_ = alpha;
			type_ = type;
			// setup validates the inputs and fills the statistic, probability and critical values,
			// so the object is never left with stale results.
			setup();
		}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with data vectors.
		/// </summary>
		/// 
		/// <param name="data1">The first data sample, contained in a
		/// DoubleVector.</param>
		/// <param name="data2">The second data sample, contained in a
		/// DoubleVector.</param>
		/// 
		public TwoSampleFTest(DoubleVector data1, DoubleVector data2)
			: this(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			StatsFunctions.NaNCount(data1),
			StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			StatsFunctions.NaNCount(data2), defaultAlpha_, defaultType_)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with data vectors.
		/// </summary>
		/// <param name="data1">The first data sample, contained in a
		/// DoubleVector.</param>
		/// <param name="data2">The second data sample, contained in a
		/// DoubleVector.</param>
		/// <param name="alpha">significance level of an hypothesis test;
		/// a probability that corresponds to the confidence level</param>
		/// <param name="type">the type of hypothesis to test:
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Left"/>,
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Right"/>, or
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.TwoSided"/>.</param>/// 
		public TwoSampleFTest(DoubleVector data1, DoubleVector data2,
		  double alpha, HypothesisType type)
			: this(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			StatsFunctions.NaNCount(data1),
			StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			StatsFunctions.NaNCount(data2), alpha, type)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with data arrays.
		/// </summary>
		/// 
		/// <param name="data1">The first data sample.</param>
		/// <param name="data2">The second data sample.</param>
		/// 
		public TwoSampleFTest(double[] data1, double[] data2)
			: this(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			StatsFunctions.NaNCount(data1),
			StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			StatsFunctions.NaNCount(data2), defaultAlpha_, defaultType_)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with data arrays.
		/// </summary>
		/// 
		/// <param name="data1">The first data sample.</param>
		/// <param name="data2">The second data sample.</param>
		/// <param name="alpha">significance level of an hypothesis test;
		/// a probability that corresponds to the confidence level.</param>
		/// <param name="type">the type of hypothesis to test:
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Left"/>,
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Right"/>, or
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.TwoSided"/>.</param>/// 
		public TwoSampleFTest(int[] data1, int[] data2, double alpha,
		  HypothesisType type)
			: this(StatsFunctions.StandardDeviation(data1, BiasType.Unbiased), data1.Length,
			StatsFunctions.StandardDeviation(data2, BiasType.Unbiased), data2.Length, alpha, type)
		{}


		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with data arrays.
		/// </summary>
		/// 
		/// <param name="data1">The first data sample.</param>
		/// <param name="data2">The second data sample.</param>
		/// 
		public TwoSampleFTest(int[] data1, int[] data2)
			: this(StatsFunctions.StandardDeviation(data1, BiasType.Unbiased), data1.Length,
			StatsFunctions.StandardDeviation(data2, BiasType.Unbiased), data2.Length,
			defaultAlpha_, defaultType_)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with data arrays.
		/// </summary>
		/// 
		/// <param name="data1">The first data sample.</param>
		/// <param name="data2">The second data sample.</param>
		/// <param name="alpha">significance level of an hypothesis test;
		/// a probability that corresponds to the confidence level.</param>
		/// <param name="type">the type of hypothesis to test:
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Left"/>,
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Right"/>, or
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.TwoSided"/>.</param>/// 
		public TwoSampleFTest(double[] data1, double[] data2,
		  double alpha, HypothesisType type)
			: this(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			StatsFunctions.NaNCount(data1),
			StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			StatsFunctions.NaNCount(data2), alpha, type)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with an IDataFrameColumns.
		/// </summary>
		/// 
		/// <param name="data1">The first data sample, contained in a
		/// IDFColumn.</param>
		/// <param name="data2">The second data sample, contained in a
		/// IDFColumn.</param>
		/// 
		public TwoSampleFTest(IDFColumn data1, IDFColumn data2)
			: this(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			StatsFunctions.NaNCount(data1),
			StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			StatsFunctions.NaNCount(data2), defaultAlpha_, defaultType_)
		{}

		/// <summary>
		/// Constructs and initializes a new <see cref="TwoSampleFTest"/>
		/// with an IDataFrameColumns.
		/// </summary>
		/// <param name="data1">The first data sample, contained in a
		/// IDFColumn.</param>
		/// <param name="data2">The second data sample, contained in a
		/// IDFColumn.</param>
		/// <param name="alpha">significance level of an hypothesis test;
		/// a probability that corresponds to the confidence level</param>
		/// <param name="type">the type of hypothesis to test:
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Left"/>,
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.Right"/>, or
		/// <see cref="CenterSpace.NMath.Stats.HypothesisType.TwoSided"/>.</param>/// 
		public TwoSampleFTest(IDFColumn data1, IDFColumn data2,
		  double alpha, HypothesisType type)
			: this(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			StatsFunctions.NaNCount(data1),
			StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			StatsFunctions.NaNCount(data2), alpha, type)
		{}
		#endregion

		#region Serialization

		/// <summary>
		/// Initializes the non-serialized data members.
		/// </summary>
		/// 
		/// <param name="ctx">A valid StreamingContext object.</param>
		/// 
		[System.Runtime.Serialization.OnDeserialized]
		public void OnDeserialized(System.Runtime.Serialization.StreamingContext ctx)
		{
			// Rebuild the statistic and critical values from the stored inputs after
			// deserialization.
			setup();
		}

		#endregion

		private static double defaultStandardDeviation_ = 1.0;
		/// <summary>
		/// Two is the smallest sample size setup accepts, since each sample needs at least one
		/// degree of freedom.
		/// </summary>
		private static int defaultSampleSize_ = 2;
		/// <summary>
		/// These statics are shared by all instances; changing DefaultAlpha or DefaultType affects
		/// every later construction that uses defaults.
		/// </summary>
		private static double defaultAlpha_ = 0.01;
		private static HypothesisType defaultType_ = HypothesisType.TwoSided;

		#region Properties

		/// <summary>
		/// Returns the F Distribution associated with this hypothesis test.
		/// </summary>
		/// <value>The F distribution.</value>
		public FDistribution Distribution
		{
			get
			{
				return distribution_;
			}
		}

		/// <summary>
		/// Returns the first number of degrees of freedom of the F
		/// distribution assocaited with this hypothesis test.
		/// </summary>
		/// <value>The first number of degrees of freedom.</value>
		///
		public int DegreesOfFreedom1
		{
			get
			{
				return distribution_.DegreesOfFreedom1;
			}
		}

		/// <summary>
		/// Returns the second number of degrees of freedom of the F
		/// distribution assocaited with this hypothesis test.
		/// </summary>
		/// <value>The second number of degrees of freedom.</value>
		///
		public int DegreesOfFreedom2
		{
			get
			{
				return distribution_.DegreesOfFreedom2;
			}
		}

		/// <summary>
		/// Gets or sets significance level of an hypothesis test; a probability 
		/// that corresponds to the confidence level.
		/// </summary>
		/// <value>The significance level of an hypothesis test.</value>
		///
		public double Alpha
		{
			get
			{
				return alpha_;
			}
			set
			{
				alpha_ = value;
				// Critical values depend on alpha, so they are recomputed at once.
				setup();
			}
		}

		/// <summary>
		/// Gets or sets the type of hypothesis to test.
		/// </summary>
		/// <value>The type of hypothesis to test.</value>
		/// <seealso cref="HypothesisType"/>
		///
		public HypothesisType Type
		{
			get
			{
				return type_;
			}
			set
			{
				type_ = value;
				// The tails used for the critical values depend on the type, so they are
				// recomputed at once.
				setup();
			}
		}

		/// <summary>
		/// Returns the unbiased standard deviation of the first sample.
		/// </summary>
		/// <value>The unbiased standard deviation of the first sample.</value>
		///
		public double S1
		{
			get
			{
				return s1_;
			}
		}

		/// <summary>
		/// Returns the number of items in the first sample.
		/// </summary>
		/// <value>The number of items in the first sample.</value>
		///
		public int N1
		{
			get
			{
				return n1_;
			}
		}

		/// <summary>
		/// Returns the unbiased standard deviation of the second sample.
		/// </summary>
		/// <value>The unbiased standard deviation of the second sample.</value>
		///
		public double S2
		{
			get
			{
				return s2_;
			}
		}

		/// <summary>
		/// Returns the number of items in the second sample.
		/// </summary>
		/// <value>The number of items in the second sample.</value>
		///
		public int N2
		{
			get
			{
				return n2_;
			}
		}

		/// <summary>
		/// Returns the value of this hypothesis test's F statistic.
		/// </summary>
		/// <value>The value of this hypothesis test's F statistic.</value>/// 
		public double Statistic
		{
			get
			{
				return statistic_;
			}
		}

		/// <summary>
		/// Returns the left critical value for the given hypothesis
		/// test and confidence level.
		/// </summary>
		/// <value>The left critical value.</value>
		public double LeftCriticalValue
		{
			get
			{
				return leftcv_;
			}
		}

		/// <summary>
		/// Returns the right critical value for the given hypothesis
		/// test and confidence level.
		/// </summary>
		/// <value>The right critical value.</value>
		public double RightCriticalValue
		{
			get
			{
				return rightcv_;
			}
		}

		/// <summary>
		/// Returns the lower confidence limit for the given hypothesis
		/// test and confidence level.  If the given hypothesis test is
		/// type <see cref="HypothesisType.Left"/>, then it returns <c>0</c>.
		/// </summary>
		/// <value>The lower confidence limit.</value>
		public double LowerConfidenceLimit
		{
			get
			{
				if (type_ == HypothesisType.Left)
					return 0;
				// Dividing the statistic by the upper critical value gives the lower limit for the
				// variance ratio.
				return statistic_ / rightcv_;
			}
		}

		/// <summary>
		/// Returns the upper confidence limit for the given hypothesis
		/// test and confidence level.
		/// </summary>
		public double UpperConfidenceLimit
		{
			get
			{
				if (type_ == HypothesisType.Right)
					return Double.PositiveInfinity;
				// With a left-tailed test leftcv_ comes from alpha, and dividing by it gives the
				// upper limit for the ratio.
				return statistic_ / leftcv_;
			}
		}


		/// <summary>
		/// Returns the left tail probability. 
		/// </summary>
		/// <remarks>
		/// Described as the probability of obtaining a test statistic at least as
		/// extreme as the one that was actually observed, assuming that the null 
		/// hypothesis is true.
		/// </remarks>
		/// <value>The left tail probability.</value>
		public double LeftProbability
		{
			get
			{
				return pstat_;
			}
		}

		/// <summary>
		/// Returns the right tail probability. 
		/// </summary>
		/// <see cref="LeftProbability"/>
		/// <value>The right tail probability.</value>
		public double RightProbability
		{
			get
			{
				// pstat_ is the CDF at the statistic, so this is the upper tail mass.
				return 1 - pstat_;
			}
		}
		/// <summary>
		/// Returns the probability.
		/// </summary>
		/// <remarks>
		/// Gets the probability (p-value), which is defined as the probability 
		/// of obtaining a test statistic at least as extreme as the one that 
		/// was actually observed, assuming that the null hypothesis is true.
		/// </remarks>
		public double P
		{
			get
			{
				switch (type_)
				{
				case HypothesisType.Left:
					return LeftProbability;

				case HypothesisType.Right:
					return RightProbability;

				case HypothesisType.TwoSided:
					// The two-sided p-value doubles the smaller tail; for tails 0.03 and 0.97 it
					// is 0.06.
					return 2
					  * (LeftProbability < RightProbability
						 ? LeftProbability : RightProbability);

				default:
					throw new InvalidArgumentException("Invalid HypothesisType.");
				}
			}
		}

		/// <summary>
		/// Returns whether the test rejects the hypothesis. 
		/// </summary>
		/// <value>Whether the test rejects the hypothesis.</value>
		///
		public bool Reject
		{
			get
			{
				// Rejection is strict: a p-value exactly equal to alpha does not reject.
				return P < alpha_;
			}
		}


		/// <summary>
		/// Gets or sets the default Alpha value.
		/// </summary>
		/// <value>The default Alpha value.</value>
		public static double DefaultAlpha
		{
			get
			{
				return defaultAlpha_;
			}
			set
			{
				defaultAlpha_ = value;
			}
		}

		/// <summary>
		/// Gets or sets the default HypothesisType.
		/// </summary>
		/// <value>The default HypothesisType.</value>
		public static HypothesisType DefaultType
		{
			get
			{
				return defaultType_;
			}
			set
			{
				defaultType_ = value;
			}
		}
		#endregion

		#region Update

		/// <summary>
		/// Updates the instance with changed standard deviations and 
		/// sample sizes.
		/// </summary>
		/// 
		/// <param name="s1">the unbiased standard deviation of the first
		/// sample.</param>
		/// <param name="n1">the number of items in the first sample.</param>
		/// <param name="s2">the unbiased standard deviation of the second
		/// sample.</param>
		/// <param name="n2">the number of items  in the second sample.</param>
		///
		public void Update(double s1, int n1, double s2, int n2)
		{
			s1_ = s1;
			n1_ = n1;
			s2_ = s2;
			n2_ = n2;
			setup();
		}

		/// <summary>
		/// Updates the instance data vectors.
		/// </summary>
		public void Update(DoubleVector data1, DoubleVector data2)
		{
			Update(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
			  StatsFunctions.NaNCount(data1),
			  StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
			  StatsFunctions.NaNCount(data2));
		}

		/// <summary>
		/// Updates the instance with data arrays.
		/// </summary>
		public void Update(double[] data1, double[] data2)
		{
			Update(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
				StatsFunctions.NaNCount(data1),
				StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
				StatsFunctions.NaNCount(data2));
		}

		/// <summary>
		/// Updates the instance with data arrays.
		/// </summary>
		public void Update(int[] data1, int[] data2)
		{
			Update(StatsFunctions.StandardDeviation(data1, BiasType.Unbiased), data1.Length,
				StatsFunctions.StandardDeviation(data2, BiasType.Unbiased), data2.Length);
		}

		/// <summary>
		/// Updates the instance with an IDataFrameColumn.
		/// </summary>
		/// <param name="data1">The first data sample, contained in a
		/// IDFColumn.</param>
		/// <param name="data2">The second data sample, contained in a
		/// IDFColumn.</param>
		public void Update(IDFColumn data1, IDFColumn data2)
		{
			Update(StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased), StatsFunctions.NaNCount(data1), StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased), StatsFunctions.NaNCount(data2));
		}

		#endregion
		#region Overrides of Object

		/// <summary>
		/// Returns a copy of this <see cref="TwoSampleFTest" />.
		/// </summary>
		/// <returns>A copy of this <see cref="TwoSampleFTest" />.</returns>
		public object Clone()
		{
			// The default constructor builds a valid object and its own FDistribution, so the copy
			// shares no distribution with this one.
			TwoSampleFTest other = new TwoSampleFTest();
			other.alpha_ = alpha_;
			other.type_ = type_;
			other.n1_ = n1_;
			other.s1_ = s1_;
			other.n2_ = n2_;
			other.s2_ = s2_;
			// setup recomputes the statistic and critical values for the copied inputs.
			other.setup();
			return other;
		}

		/// <summary>
		/// Returns a string representation of this <see cref="TwoSampleFTest" />.
		/// </summary>
		/// <returns>A string representation of this 
		/// <see cref="TwoSampleFTest" />.</returns>
		public override String ToString()
		{
			String newl = Environment.NewLine;
			StringBuilder buf = new StringBuilder();

			// Use an 80 element '-' divider for headers. 
			//            1         2         3         4         5         6         7         8
			//   12345678901234567890123456789012345678901234567890123456789012345678901234567890
			buf.Append(newl);
			buf.Append("Two-Sample F-Test" + newl);
			buf.Append("--------------------------------------------------------------------------------" + newl);
			buf.Append(newl);

			buf.Append(" n_1, n_2 = " + n1_.ToString() + ", " + n2_.ToString() + newl);
			buf.Append(" s_1, s_2 = " + s1_.ToString() + ", " + s2_.ToString() + newl);
			buf.Append(" s_1^2, s_2^2 = " + ( s1_ * s1_ ).ToString() + ", " + ( s2_ * s2_ ).ToString() + newl);

			buf.Append(" f     = " + statistic_.ToString() + " , df_1 = " + distribution_.DegreesOfFreedom1.ToString() + " , df_2 = " + distribution_.DegreesOfFreedom2.ToString() + newl);
			buf.Append(newl);

			switch (type_)
			{
			case HypothesisType.Left:
				buf.Append("Hypothesis: (s_1^2 / s_2^2) <  1" + newl);
				buf.Append(" Statistic: f = s_1^2 / s_2^2" + newl);
				buf.Append("        CV: f < left critical value" + newl);
				break;

			case HypothesisType.Right:
				buf.Append("Hypothesis: (s_1^2 / s_2^2) >  1" + newl);
				buf.Append(" Statistic: f = s_1^2 / s_2^2" + newl);
				buf.Append("        CV: f > right critical value" + newl);
				break;

			case HypothesisType.TwoSided:
				buf.Append("Hypothesis: (s_1^2 / s_2^2) != 1" + newl);
				buf.Append(" Statistic: f = s_1^2 / s_2^2" + newl);
				buf.Append("        CV: f outside the critical values" + newl);
				break;

			default:
				throw new InvalidArgumentException("Invalid HypothesisType.");
			}

			buf.Append("         p: " + P.ToString() + newl);
			// The reject text and the p-value both come from P, so they always agree with the
			// current type.
			buf.Append(( Reject ? "The hypothesis is rejected" : "The hypothesis is not rejected" ) +
			  " at significance level " + alpha_.ToString() + newl);

			buf.Append((1 - alpha_).ToString() + " Confidence Interval: " +
			  LowerConfidenceLimit.ToString() + "," +
			  UpperConfidenceLimit.ToString() + newl);

			return buf.ToString();
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Computes the test statistic, its probability and the critical
		/// values from the sample standard deviations and sizes.
		/// </summary>
		///
		private void setup()
		{
			// A sample of fewer than 2 points would give zero or negative degrees of freedom.
			if (n1_ < 2 || n2_ < 2)
			{
				throw new InvalidArgumentException(
				  "Sample size must be greater than or equal to 2");
			}

			// Only s2 is checked because it is the divisor; s1 = 0 gives a statistic of zero.
			if (s2_ == 0)
			{
				throw new InvalidArgumentException(
				  "Second sample standard deviation cannot be zero.");
			}

			// The ratio uses variances, so the standard deviations are squared; s1 = 2, s2 = 1
			// gives f = 4.
			statistic_ = ( s1_ * s1_ ) / ( s2_ * s2_ );

			// Degrees of freedom are sample sizes minus one; n1 = 10, n2 = 8 gives F(9, 7).
			distribution_.DegreesOfFreedom1 = n1_ - 1;
			distribution_.DegreesOfFreedom2 = n2_ - 1;

			pstat_ = distribution_.CDF(statistic_);

			switch (type_)
			{
			case HypothesisType.Left:
				// One-sided tests put all of alpha in one tail; both critical values are still
				// filled so either confidence limit can use them.
				leftcv_ = distribution_.InverseCDF(alpha_);
				rightcv_ = distribution_.InverseCDF(1 - alpha_);
				break;

			case HypothesisType.Right:
				leftcv_ = distribution_.InverseCDF(alpha_);
				rightcv_ = distribution_.InverseCDF(1 - alpha_);
				break;

			case HypothesisType.TwoSided:
				// Two-sided tests split alpha, for example 0.01 into 0.005 in each tail.
				leftcv_ = distribution_.InverseCDF(alpha_ / 2);
				rightcv_ = distribution_.InverseCDF(1 - alpha_ / 2);
				break;

			default:
				throw new InvalidArgumentException("Invalid HypothesisType.");
			}
		}

		#endregion

		#region Private Fields

		private double alpha_;               // significance level
		private HypothesisType type_;        // type of test

		// first sample
		private double s1_;           // unbiased standard deviation
		private int n1_;              // number of data points
		// second sample
		private double s2_;           // unbiased standard deviation
		private int n2_;              // number of data points

		// test statistic
		private double statistic_;    // F statistic
		private double leftcv_;       // critical value
		private double rightcv_;      // critical value
		private double pstat_;        // probability of F statistic

		/// <summary>
		/// This instance is owned by the test and reset by setup on every change, so it is not
		/// shared with callers beyond the Distribution getter.
		/// </summary>
		private FDistribution distribution_ = new FDistribution(2, 2);
		#endregion

	} // End of class TwoSampleFTest
} // End of namespace CenterSpace.NMath.Stats
