using System;
using System.Collections;
using System.Text;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
    /// <summary>
    /// Performs a two-sample paired t hypothesis test.
    /// </summary>
    [Serializable]
    public class TwoSamplePairedTTest : ICloneable
    {
        // Constructors
        /// <summary>
        ///  Construct a two-sample paired t hypothesis test with a sample mean
        ///  of 0, a sample standard deviation of 1 and a sample size of 2.
        /// </summary>
        public TwoSamplePairedTTest()
            : this( initXbar, initS, initN )
        {
        }

        /// <summary>
        ///  Construct a two-sample paired t hypothesis test from sample
        ///  statistics.
        /// </summary>
        /// <param name="xbar">The sample mean.</param>
        /// <param name="s">The sample standard deviation.</param>
        /// <param name="n">The sample size.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor are sample mean {<paramref
        ///  name="xbar"/>}, sample standard deviation {<paramref name="s"/>},
        ///  and a sample size <paramref name="n"/>.  They represent sample
        ///  point statistics from a normally distributed population.  
        /// </para>
        /// <para>
        ///  This constructor assumes a 1% significance level
        ///  ({<see cref="DefaultAlpha"/>}), and assumes a two-sided
        ///  alternative ({<see cref="DefaultType"/>}).
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( double xbar, double s, int n )
            : this( xbar, s, n, DefaultAlpha, DefaultType )
        {
        }

        /// <summary>
        /// Construct a two-sample paired t hypothesis test from sample
        /// statistics.
        /// </summary>
        /// <param name="xbar">The sample mean.</param>
        /// <param name="s">The sample standard deviation.</param>
        /// <param name="n">The sample size.</param>
        /// <param name="alpha">The significance level.</param>
        /// <param name="type">The alternative type.</param>
        /// <remarks>
        /// <para>
        /// The input data to this constructor are sample mean {<paramref
        /// name="xbar"/>}, sample standard deviation {<paramref name="s"/>},
        /// and a sample size <paramref name="n"/>.  They represent sample
        /// point statistics from a normally distributed population.  
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( double xbar, double s, int n, double alpha,
            HypothesisType type )
        {
            // Everything is delegated to a one-sample t test on the differences against a fixed
            // mean of zero. A paired test is a one-sample test of those differences, so xbar and s
            // here describe the differences themselves.
            test_ = new OneSampleTTest( xbar, s, n, testMean, alpha, type );
        }

        /// <summary>
        ///  Construct a two-sample paired t hypothesis test from sample
        ///  statistics.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.  The pairwise differences of
        ///  the samples are tested against a mean of zero.
        /// </para>
        /// <para>
        ///  This constructor assumes a 1% significance level
        ///  ({<see cref="DefaultAlpha"/>}), and assumes a two-sided
        ///  alternative ({<see cref="DefaultType"/>}).
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( DoubleVector data1, DoubleVector data2 )
            : this( data1, data2, DefaultAlpha, DefaultType )
        {
        }

        /// <summary>
        /// Construct a two-sample paired t hypothesis test from sample
        /// statistics.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        /// <param name="alpha">The significance level.</param>
        /// <param name="type">The alternative type.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.  The pairwise differences of
        ///  the samples are tested against a mean of zero.
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( DoubleVector data1, DoubleVector data2,
            double alpha, HypothesisType type )
        {
            // Missing pairs are removed before the one-sample test is built, so N may be smaller
            // than either input length.
            test_ = new OneSampleTTest( PairwiseDifferences( data1, data2 ),
                testMean, alpha, type );
        }

        /// <summary>
        ///  Construct a two-sample paired t hypothesis test from sample
        ///  statistics.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.  The pairwise differences of
        ///  the samples are tested against a mean of zero.
        /// </para>
        /// <para>
        ///  This constructor assumes a 1% significance level
        ///  ({<see cref="DefaultAlpha"/>}), and assumes a two-sided
        ///  alternative ({<see cref="DefaultType"/>}).
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( double[] data1, double[] data2 )
            : this( data1, data2, DefaultAlpha, DefaultType )
        {
        }

        /// <summary>
        /// Construct a two-sample paired t hypothesis test from sample
        /// statistics.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        /// <param name="alpha">The significance level.</param>
        /// <param name="type">The alternative type.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.  The pairwise differences of
        ///  the samples are tested against a mean of zero.
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( double[] data1, double[] data2,
            double alpha, HypothesisType type )
        {
            test_ = new OneSampleTTest( PairwiseDifferences( data1, data2 ),
                testMean, alpha, type );
        }

        /// <summary>
        ///  Construct a two-sample paired t hypothesis test from sample
        ///  statistics.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.  The pairwise differences of
        ///  the samples are tested against a mean of zero.
        /// </para>
        /// <para>
        ///  This constructor assumes a 1% significance level
        ///  ({<see cref="DefaultAlpha"/>}), and assumes a two-sided
        ///  alternative ({<see cref="DefaultType"/>}).
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( int[] data1, int[] data2 )
            : this( data1, data2, DefaultAlpha, DefaultType )
        {
        }

        /// <summary>
        /// Construct a two-sample paired t hypothesis test from sample
        /// statistics.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        /// <param name="alpha">The significance level.</param>
        /// <param name="type">The alternative type.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.  The pairwise differences of
        ///  the samples are tested against a mean of zero.
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( int[] data1, int[] data2,
            double alpha, HypothesisType type )
        {
            test_ = new OneSampleTTest( PairwiseDifferences( data1, data2 ),
                testMean, alpha, type );
        }

        /// <summary>
        ///  Construct a two-sample paired t hypothesis test from sample
        ///  statistics.
        /// </summary>
        /// <param name="data1">The first data set - as an IDFColumn.</param>
        /// <param name="data2">The second data set - as an IDFColumn.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.
        /// </para>
        /// <para>
        ///  This constructor assumes a 1% significance level
        ///  ({<see cref="DefaultAlpha"/>}), and assumes a two-sided
        ///  alternative ({<see cref="DefaultType"/>}).
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( IDFColumn data1, IDFColumn data2 )
            : this( data1, data2, DefaultAlpha, DefaultType )
        {
        }

        /// <summary>
        /// Construct a two-sample paired t hypothesis test from sample
        /// statistics.
        /// </summary>
        /// <param name="data1">The first data set - as an IDFColumn.</param>
        /// <param name="data2">The second data set - as an IDFColumn.</param>
        /// <param name="alpha">The significance level.</param>
        /// <param name="type">The hypothesis which defines the rejection region.</param>
        /// <remarks>
        /// <para>
        ///  The input data to this constructor is assumed to be samples of
        ///  normally distributed populations.
        /// </para>
        /// </remarks>
        public TwoSamplePairedTTest( IDFColumn data1, IDFColumn data2,
            double alpha, HypothesisType type )
        {
            test_ = new OneSampleTTest( PairwiseDifferences( data1, data2 ),
                testMean, alpha, type );
        }

        /// <summary>
        /// These defaults give a valid starting state for the parameterless constructor: a mean of
        /// 0, an SD of 1 and n = 2, the smallest n that still leaves one degree of freedom.
        /// </summary>
        private static readonly double initXbar = 0.0;
        private static readonly double initS = 1.0;
        private static readonly int initN = 2;

        /// <summary>
        /// This is mutable static state shared by every instance, so changing DefaultAlpha or
        /// DefaultType affects every later construction that uses the default constructors.
        /// </summary>
        private static double defaultAlpha = 0.01;

        /// <summary>
        /// The null hypothesis is always that the mean difference is zero. No constructor or setter
        /// changes this value.
        /// </summary>
        private static readonly double testMean = 0.0;

        private static HypothesisType defaultType = HypothesisType.TwoSided;

        // Properties
        /// <summary>
        /// Returns the Student t-distribution.
        /// </summary>
        /// <value>
        /// The student t-dist of the two-sample paired t-test.
        /// </value>
        public TDistribution Distribution
        {
            get { return test_.Distribution; }
        }
    
        /// <summary>
        ///  Returns the degrees of freedom of the two-sample paired t-test.
        /// </summary>
        /// <value>
        /// The degrees of freedom of the two-sample paired t-test.
        /// </value>
        public int DegreesOfFreedom
        {
            get { return test_.DegreesOfFreedom; }
        }

        /// <summary>
        /// Gets and sets the significance level of the test.
        /// </summary>
        /// <value>
        /// The significance level of the test.
        /// </value>
        /// <remarks>
        ///  The set method throws an exception if the significance level is not valid.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        ///  The significance level must in the interval (0,1).
        /// </exception>
        public double Alpha 
        {
            get { return test_.Alpha; }
            // Validation of the level is left to the wrapped test. This class does no range check
            // of its own.
            set { test_.Alpha = value; }
        }

        /// <summary>
        ///  Gets or sets the hypothesis type of the test.
        /// </summary>
        /// <value>
        ///  The hypothesis type of the test.
        /// </value>
        public HypothesisType Type
        {
            get { return test_.Type; }
            set { test_.Type = value; }
        }

        /// <summary>
        /// Gets the sample mean.
        /// </summary>
        /// <value>
        /// The sample mean.
        /// </value>
        public double Xbar
        {
            get { return test_.Xbar; }
        }

        /// <summary>
        /// Gets the sample standard deviation.
        /// </summary>
        /// <value>
        /// The sample standard deviation.
        /// </value>
        public double S
        {
            get { return test_.SampleStdDev; }
        }

        /// <summary>
        /// Gets the sample size.
        /// </summary>
        /// <value>
        /// The sample size.
        /// </value>
        public int N
        {
            get { return test_.SampleSize; }
        }
        
        /// <summary>
        /// Gets the value of the test statistic.
        /// </summary>
        /// <value>
        ///  The value of the test statistic.
        /// </value>
        public double Statistic 
        {
            get { return test_.Statistic; }
        }

        /// <summary>
        /// Gets the sample standard error of the mean.
        /// </summary>
        /// <value>
        ///  The standard error of the mean.
        /// </value>
        public double SEM 
        {
            get { return test_.SEM; }
        }

        /// <summary>
        /// Gets the test critical value for the left test
        /// <latex>$a$</latex> and 0 &lt; <latex>$a$</latex>
        /// &lt; 1.  Returns <latex>$t_{a}$</latex> such that the probability
        /// that an observation from a Student's t distribution with N - 1
        /// degrees of freedom will be less than the value of
        /// <latex>$t_{a}$</latex> is 100(1 - <latex>$a$</latex>) percent.
        /// </summary>
        /// <value>
        ///  The left critical probability of the test statistic.
        /// </value>
        public double LeftCriticalValue 
        {
            get { return test_.LeftCriticalValue; }
        }

        /// <summary>
        /// Gets the test critical value for the right test
        /// <latex>$a$</latex> and 0 &lt; <latex>$a$</latex>
        /// &lt; 1.  Returns <latex>$t_{a}$</latex> such that the probability
        /// that an observation from a Student's t distribution with N - 1
        /// degrees of freedom will be greater than the value of
        /// <latex>$t_{a}$</latex> is 100(1 - <latex>$a$</latex>) percent.
        /// </summary>
        /// <value>
        ///  The right critical probability of the test statistic.
        /// </value>
        public double RightCriticalValue 
        {
            get { return test_.RightCriticalValue; }
        }

        /// <summary>
        /// Gets the lower confidence limit for the mean.
        /// </summary>
        /// <value>
        ///  The lower confidence limit for the mean.
        /// </value>
        public double LowerConfidenceLimit 
        {
            get { return test_.LowerConfidenceLimit; }
        }

        /// <summary>
        /// Gets the upper confidence limit for the mean.
        /// </summary>
        /// <value>
        ///  The upper confidence limit for the mean.
        /// </value>
        public double UpperConfidenceLimit 
        {
            get { return test_.UpperConfidenceLimit; }
        }

        /// <summary>
        /// Gets the probability of the null hypothesis less than the value of the
        /// statisitc.
        /// </summary>
        /// <value>
        ///  The probability of the left test.
        /// </value>
        public double LeftProbability 
        {
            get { return test_.LeftProbability; }
        }

        /// <summary>
        /// Gets the probability of the null hypothesis being greater than the value of the
        /// statisitc
        /// </summary>
        /// <value>
        ///  The probability of the right test.
        /// </value>
        public double RightProbability
        { 
            get { return test_.RightProbability; }
        }

        /// <summary>
        ///  Gets the p-value of the t hypothesis test.
        /// </summary>
        /// <value>
        ///  The p-value of the test.
        /// </value>
        public double P 
        {
            get { return test_.PValue; }
        }

        /// <summary>
        /// Gets a value indicating whether the test rejects the null hypothesis.
        /// </summary>
        /// <value>
        ///  A public bool variable that indicates whether the statistic is 
        ///  significant.
        /// </value>
        public bool Reject 
        {
            get { return test_.Reject; }
        }

        /// <summary>
        ///  Gets and sets the default significance level of the test used in the
        ///  constructors.
        /// </summary>
        /// <value>
        /// The significance level of the test.
        /// </value>
        /// <exception cref="InvalidArgumentException">
        ///   Implicitly, the significance level must be between
        ///   0 and 1, exclusive.
        /// </exception>
        public static double DefaultAlpha
        {
            get { return defaultAlpha; }
            // No range check happens here; an out-of-range value only fails once a constructor
            // passes it on to the wrapped test.
            set { defaultAlpha = value; }
        }
        
        /// <summary>
        ///  Gets and sets the default type of the test used in the
        ///  constructors.
        /// </summary>
        /// <value>
        ///  The hypothesis type of the test.
        /// </value>
        public static HypothesisType DefaultType
        {
            get { return defaultType; }
            set { defaultType = value; }
        }


        // Methods
        /// <summary>
        ///  Updates the hypothesis test.
        /// </summary>
        /// <param name="xbar">The sample mean.</param>
        /// <param name="s">The sample standard deviation.</param>
        /// <param name="n">The sample size.</param>
        public void Update( double xbar, double s, int n )
        {
            test_.Update( xbar, s, n );
        }

        /// <summary>
        ///  Updates the hypothesis test.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        public void Update( DoubleVector data1, DoubleVector data2 )
        {
            // The differences are recomputed from scratch on each update, using the same
            // missing-pair rules as the constructors, and the current Alpha and Type stay as they
            // are.
            test_.Update( PairwiseDifferences( data1, data2 ) );
        }

        /// <summary>
        ///  Updates the hypothesis test.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        public void Update( double[] data1, double[] data2 )
        {
            test_.Update( PairwiseDifferences( data1, data2 ) );
        }

        /// <summary>
        ///  Updates the hypothesis test.
        /// </summary>
        /// <param name="data1">The first data set.</param>
        /// <param name="data2">The second data set.</param>
        public void Update( int[] data1, int[] data2 )
        {
            test_.Update( PairwiseDifferences( data1, data2 ) );
        }

        /// <summary>
        ///  Updates the hypothesis test.
        /// </summary>
        /// <param name="data1">The first data set - as an IDFColumn.</param>
        /// <param name="data2">The second data set - as an IDFColumn.</param>
        public void Update( IDFColumn data1, IDFColumn data2 )
        {
            test_.Update( PairwiseDifferences( data1, data2 ) );
        }

        // Implement ICloneable
        /// <summary>
        /// Returns a deep copy of the t-test.
        /// </summary>
        /// <returns>
        /// A deep copy of the t-test, boxed.
        /// </returns>
        public object Clone()
        {
            // The default constructor first builds a placeholder test, which is then replaced by a
            // clone of this test's state. The copy therefore shares no OneSampleTTest instance
            // with the original.
            return new TwoSamplePairedTTest() { test_ = (OneSampleTTest)test_.Clone() };
        }

        // Reporting
        /// <summary>
        ///  Returns the hypothesis test as a string.
        /// </summary>
        /// <remarks>
        /// <para>
        ///  Returns a string representation of a hypothesis test, including
        ///  the sample statistics, the value of the test statistic, and the
        ///  test's p-value.
        /// </para>
        /// </remarks>
        /// <returns>
        /// The hypothesis test as a string.
        /// </returns>
        public override string ToString()
        {
            string line = Environment.NewLine;

            StringBuilder results = new StringBuilder();

            results.Append( line ); 
            results.Append( NMathStatsResources.DependentRandomSamples + line ); 
            results.Append( NMathStatsResources.NormallyDistributedPop + line );
            results.Append( line );
            results.Append( NMathStatsResources.SampleMean + test_.Xbar.ToString() + line );
            results.Append( NMathStatsResources.SampleStd + test_.SampleStdDev.ToString() + line );
            results.Append( NMathStatsResources.SampleSize + test_.SampleSize.ToString() + line );
            results.Append( NMathStatsResources.TStatistic + test_.Statistic.ToString() + 
                NMathStatsResources.DegreesOfFreedom + test_.DegreesOfFreedom.ToString() + line);
            results.Append( line );

            // Each alternative prints its own hypothesis text and critical-value label. Any other
            // enum value has no report layout, so it throws instead of producing a partial report.
            switch( test_.Type )
            {
                case HypothesisType.Left:
                    results.Append( NMathStatsResources.HypothesesLeft + line );
                    results.Append( NMathStatsResources.AgainstMean + line );
                    results.Append( NMathStatsResources.LeftCriticalValue + line );
                    break;
                case HypothesisType.Right:
                    results.Append( NMathStatsResources.HypothesesRight + line );
                    results.Append( NMathStatsResources.AgainstMean + line );
                    results.Append( NMathStatsResources.RightCriticalValue + line );
                    break;
                case HypothesisType.TwoSided:
                    results.Append( NMathStatsResources.HypothesesTwoSided + line );
                    results.Append( NMathStatsResources.AgainstMean + line );
                    results.Append( NMathStatsResources.TwoSidedCriticalValue + line );
                    break;
                default:
                    throw new InvalidArgumentException( NMathStatsResources.InvalidArgAlt );
            }

            results.Append( NMathStatsResources.PValue + test_.PValue.ToString() + line );
            // The decision text comes from the same Reject flag that callers see, which keeps the
            // report consistent with the property.
            results.Append( this.Reject ? NMathStatsResources.RejectHyp : NMathStatsResources.AcceptHyp );
            results.Append( NMathStatsResources.AtSigLevel
                + test_.Alpha.ToString() + line );

            // The confidence level is printed as 1 - alpha, so the default 0.01 prints 0.99.
            results.Append( (1.0 - test_.Alpha).ToString() + 
                NMathStatsResources.ConfidenceLimits + test_.LowerConfidenceLimit.ToString() +
                NMathStatsResources.And + test_.UpperConfidenceLimit.ToString() + line );
            return results.ToString();
        }


        // Helpers
        private DoubleVector PairwiseDifferences( double[] data1, double[] data2 )
        {
            // Pairs are matched by index, so only the first min(data1.Length, data2.Length)
            // positions are used and any tail of the longer array is silently dropped. With
            // lengths 5 and 3, only indices 0..2 are compared.
            int minLength = (data1.Length < data2.Length) ? data1.Length
                : data2.Length;
            
            ArrayList pairs = new ArrayList();
            
            for(int i = 0; i < minLength; i++)
            {
                // A pair is kept only when both values are present; a NaN on either side drops the
                // whole pair rather than just the one value, which keeps the two samples aligned.
                // For {1, NaN, 4} and {2, 3, 1} the differences are {-1, 3}.
                if( !double.IsNaN( data1[i] ) && !double.IsNaN( data2[i] ) )
                    pairs.Add( i );
            }

            // An empty result would leave the one-sample test with no data, so an all-NaN or
            // zero-length input fails here instead. This also covers an empty array, since
            // minLength is then 0.
            if( pairs.Count == 0 )
                throw new InvalidArgumentException( NMathStatsResources.NoNonMissingVals );

            DoubleVector diffs = new DoubleVector( pairs.Count );

            // The stored indices refer to the original arrays, so data1 and data2 are read at the
            // same position and the subtraction order is data1 minus data2. Swapping the arguments
            // flips the sign of every difference and of the statistic.
            for( int i = 0; i < pairs.Count; i++ )
                diffs[i] = data1[(int)pairs[i]] - data2[(int)pairs[i]];

            return diffs;
        }

        private DoubleVector PairwiseDifferences( int[] data1, int[] data2 )
        {
            int minLength = (data1.Length < data2.Length) ? data1.Length
                : data2.Length;

            // Integer arrays cannot hold NaN, so no pairs are filtered out and the only empty case
            // is a zero shared length.
            if( minLength == 0 )
                throw new InvalidArgumentException( NMathStatsResources.ZeroLenIntVec );
            
            DoubleVector diffs = new DoubleVector( minLength );
            
            // The subtraction runs in int before the cast, so a difference outside the int range
            // wraps around before it becomes a double. int.MaxValue - (-1) yields int.MinValue,
            // not 2147483648.0.
            for( int i = 0; i < minLength; i++ )
                diffs[i] = (double)(data1[i] - data2[i]);
                    
            return diffs;
        }

        private DoubleVector PairwiseDifferences( DoubleVector data1, DoubleVector data2 )
        {
            int minLength = (data1.Length < data2.Length) ? data1.Length
                : data2.Length;

            ArrayList pairs = new ArrayList();
            
            for(int i = 0; i < minLength; i++)
            {
                // The nested checks keep a pair only when neither side is NaN, the same rule as
                // the double[] overload.
                if( !double.IsNaN( data1[i] ) )
                    if( !double.IsNaN( data2[i] ) )
                        pairs.Add( i );
            }

            if( pairs.Count == 0 )
                throw new InvalidArgumentException( NMathStatsResources.NoNonMissingVals );

            DoubleVector diffs = new DoubleVector( pairs.Count );

            for( int i = 0; i < pairs.Count; i++ )
            {
                diffs[i] = data1[(int)pairs[i]] - data2[(int)pairs[i]];
            }

            return diffs;
        }

        private DoubleVector PairwiseDifferences( IDFColumn data1, IDFColumn data2 )
        {
            // Columns are matched by row index up to the shorter Count; rows past that point in
            // the longer column are ignored.
            int minLength = (data1.Count < data2.Count) ? data1.Count : data2.Count;

            ArrayList pairs = new ArrayList();
            
            for(int i = 0; i < minLength; i++)
            {
                // Missing values are found through the column's own IsMissing test rather than by
                // a NaN check, so whatever the column treats as missing is dropped pairwise here.
                if( !data1.IsMissing( i ) )
                    if( !data2.IsMissing( i ) )
                        pairs.Add( i );
            }

            if( pairs.Count == 0 )
                throw new InvalidArgumentException( NMathStatsResources.NoNonMissingVals );

            DoubleVector diffs = new DoubleVector( pairs.Count );
            // A FormatException from converting a non-numeric cell is turned into the library's
            // InvalidArgumentException, so callers deal with one exception type for bad column
            // data. Other exception types pass through unchanged.
            try
            {
                for( int i = 0; i < pairs.Count; i++ )
                {
                    diffs[i] = StatsFunctions.ConvertToDouble( data1[(int)pairs[i]] ) - 
                        StatsFunctions.ConvertToDouble( data2[(int)pairs[i]] );
                }
            }
            catch( FormatException )
            {
                throw new InvalidArgumentException( NMathStatsResources.IDFColNonNumeric );
            }
            return diffs;
        }

        // Data
        private OneSampleTTest test_;
    }
}
