using System;
using System.Linq;
using System.Text;
using System.Runtime.Serialization;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Hypothesis tests on a normal population with known standard deviation.
  /// </summary>
  /// <include file='examples.xml' path='docs/class[@name="OneSampleZTest"]/example_summary/*' />
  /// <remarks>
  /// <para>
  /// An <see cref="OneSampleZTest"/> tests a sample mean for equality to a hypothesized
  /// population mean when the population is assumed to have a normal distribution
  /// and a known standard deviation.  It tests the null hypothesis
  /// <c>mu = mu0</c> against the alternative hypothesis <c>mu > mu0</c>,
  /// <c>mu &lt; mu0</c>, or <c>mu != mu0</c>. It contains methods and fields
  /// to update the data, query several statistics about the data, and query statistics
  /// about the underlying normal distribution.
  /// </para>
  /// <para>
  /// The only input for <see cref="OneSampleZTest"/> is the sample mean.  For convenience,
  /// the constructor and update methods are overloaded to accept a <see cref="CenterSpace.NMath.Core.DoubleVector"/>
  /// or double array, which are used to compute the mean.
  /// </para>
  /// <para>
  /// By default the test is performed at a significance level of 0.01 and the
  /// hypothesis is two-sided, but the level and test type can be specified in
  /// the constructor along with the hypothesized mean (<c>mu0</c>).  Use the
  /// <see cref="Alpha"/> and <see cref="Type"/> properties to set the significance
  /// level and test type after construction. The <see cref="Reject"/> property
  /// is <c>true</c> if the null hypothesis should be rejected, and <c>false</c> otherwise.
  /// </para>
  /// <para>
  /// Several other properties are available for examining the results.
  /// The statistic under H0, <c>(xbar - mu0) / se</c> is given in
  /// <see cref="Statistic"/>.  The corresponding P-value is
  /// returned by the <see cref="P"/>
  /// property.  Recall that the P value is the probability of observing
  /// a statistic as extreme or more extreme than <see cref="Statistic"/>.
  /// Therefore if <see cref="P"/> is less than
  /// the significance level (<see cref="Alpha"/>) the null hypothesis (H0) should
  /// be rejected.
  /// </para>
  /// <para>
  /// The left-sided P value (where the <see cref="Type"/> is
  /// <see cref="HypothesisType.Left">HypothesisType.Left</see>) is given by the
  /// <see cref="LeftProbability"/> property. Similarly, the right-sided P value
  /// (where the <see cref="Type"/> is <see cref="HypothesisType.Right">HypothesisType.Right</see>) is given by the
  /// <see cref="RightProbability"/> property.
  /// </para>
  /// <para>
  /// For convenience, the normal distribution the test is performed on is given
  /// in the <see cref="Distribution"/> property.  And the <see cref="LeftCriticalValue"/>
  ///and <see cref="RightCriticalValue"/> properties return the critical values
  /// for the test.
  /// </para>
  /// </remarks>
  [Serializable]
  public class OneSampleZTest : ICloneable
  {
    #region Construction
    /// <summary>
    /// Construct a <see cref="OneSampleZTest"/> object.
    /// </summary>
    /// <remarks>
    /// Same as <see cref="OneSampleZTest(double xbar, int n, double mu0, double sigma)"/>,
    /// except that xbar is set to 0, n to 1, mu0 to 0, and sigma to 1.
    /// </remarks>
    public OneSampleZTest()
      : this(DefaultXBar, DefaultN, DefaultMu0, DefaultSigma)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <remarks>
    /// Same as <see cref="OneSampleZTest(double xbar, int n, double mu0, double sigma, double alpha, HypothesisType type)"/>,
    /// except that alpha is set to <see cref="DefaultAlpha"/>, and type to <see cref="DefaultType"/>.
    /// </remarks>
    /// <param name="xbar">mean of data.</param>
    /// <param name="n">number of data points.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public OneSampleZTest(double xbar, int n, double mu0, double sigma)
      : this(xbar, n, mu0, sigma, DefaultAlpha, DefaultType)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Constructs a OneSample one-sample Z test of the hypothesis that a population mean is
    /// equal to a particular value mu.
    /// The input is the hypothesized population mean <c>mu</c> (<paramref name="mu0"/>),
    /// population standard deviation (<paramref name="sigma"/>), and the mean of
    /// the sample.  A normally distributed population is assumed, and the z-test
    /// assumes knowledge of the population standard deviation (<c>sigma</c>).
    /// </para>
    /// </remarks>
    /// <param name="xbar">mean of data.</param>
    /// <param name="n">number of data points.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    /// <param name="alpha">significance level.</param>
    /// <param name="type">type of test.</param>
    public OneSampleZTest(double xbar, int n, double mu0, double sigma,
      double alpha, HypothesisType type)
    {
      // All inputs are assigned before UpdateP runs, because it reads every one of them. Moving
      // the call earlier would compute results from default field values.
      alpha_ = alpha;
      type_ = type;

      xbar_ = xbar;
      n_ = n;
      mu0_ = mu0;
      sigma_ = sigma;

      UpdateP();
    }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    /// <include file='examples.xml' path='docs/class[@name="OneSampleZTest"]/example/*' />
    public OneSampleZTest(DoubleVector data, double mu0, double sigma)
      : this(NMathFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    /// <param name="alpha">significance level.</param>
    /// <param name="type">type of test.</param>
    public OneSampleZTest(DoubleVector data, double mu0, double sigma,
      double alpha, HypothesisType type)
      : this(NMathFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma, alpha, type)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public OneSampleZTest(double[] data, double mu0, double sigma)
      : this(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    /// <param name="alpha">significance level.</param>
    /// <param name="type">type of test.</param>
    public OneSampleZTest(double[] data, double mu0, double sigma,
      double alpha, HypothesisType type)
      : this(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma, alpha, type)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public OneSampleZTest(int[] data, double mu0, double sigma)
      : this(StatsFunctions.Mean(data), data.Length, mu0, sigma)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    /// <param name="alpha">significance level.</param>
    /// <param name="type">type of test.</param>
    public OneSampleZTest(int[] data, double mu0, double sigma,
      double alpha, HypothesisType type)
      : this(StatsFunctions.Mean(data), data.Length, mu0, sigma, alpha, type)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public OneSampleZTest(IDFColumn data, double mu0, double sigma)
      : this(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma)
    { }

    /// <summary>
    /// Construct a <c>OneSampleZTest</c> object.
    /// </summary>
    /// <param name="data">Sample mean is computed from <paramref name="data"/>.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    /// <param name="alpha">significance level.</param>
    /// <param name="type">type of test.</param>
    public OneSampleZTest(IDFColumn data, double mu0, double sigma,
      double alpha, HypothesisType type)
      : this(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma, alpha, type)
    { }

    #region Static Property variables

    private static double DefaultXBar = 0.0;

    /// <summary>
    /// n defaults to 1 and sigma to 1 so that the parameterless constructor passes the checks in
    /// UpdateP and yields sem = 1.
    /// </summary>
    private static int DefaultN = 1;

    private static double DefaultMu0 = 0.0;

    private static double DefaultSigma = 1.0;

    /// <summary>
    /// These defaults are static and shared by every instance. Changing DefaultAlpha or DefaultType
    /// affects every later construction that omits those arguments, but leaves existing objects
    /// unchanged.
    /// </summary>
    private static double defaultAlpha_ = 0.01;

    private static HypothesisType defaultType_ = HypothesisType.TwoSided;

    #endregion

    /// <summary>
    /// Cached results such as the statistic, sem and the critical values are recomputed after
    /// deserialization from the stored inputs. This also applies the same n and sigma checks, so
    /// invalid stored inputs throw at this point.
    /// </summary>
    [OnDeserialized]
    public void OnDeserialized(StreamingContext ctx)
    {
      UpdateP();
    }
    #endregion

    #region Object Properties

    /// <summary>
    /// The underlying normal distribution  for the test.
    /// </summary>
    public NormalDistribution Distribution
    {
      get { return distribution_; }
    }
    /// <summary>
    /// The standard normal distribution is fixed for every instance. Only the statistic is
    /// rescaled, never the distribution itself.
    /// </summary>
    private NormalDistribution distribution_ = new NormalDistribution(0, 1);

    /// <summary>
    /// The significance level.
    /// </summary>
    /// <remarks>
    /// Setting the significance level updates the value of <see cref="P"/>.
    /// </remarks>
    public double Alpha
    {
      get { return alpha_; }
      set
      {
        // The new alpha is stored before recomputation. If UpdateP throws, the new value remains
        // in place.
        alpha_ = value;
        UpdateP();
      }
    }
    private double alpha_;

    /// <summary>
    /// Type of hypothesis to test.
    /// </summary>
    /// <remarks>
    /// Setting the type updates the value of <see cref="P"/>.
    /// </remarks>
    public HypothesisType Type
    {
      get { return type_; }
      set
      {
        // The new type is stored before recomputation, so an unrecognized type is kept even though
        // the recalculation throws.
        type_ = value;
        UpdateP();
      }
    }
    private HypothesisType type_;

    /// <summary>
    /// Sample mean.
    /// </summary>
    public double Xbar
    {
      get { return xbar_; }
    }
    private double xbar_;

    /// <summary>
    /// Number of elements in the data.
    /// </summary>
    public int N
    {
      get { return n_; }
    }
    private int n_;

    /// <summary>
    /// Hypothesized population mean.
    /// </summary>
    public double Mu0
    {
      get { return mu0_; }
    }
    private double mu0_;

    /// <summary>
    /// Population standard deviation.
    /// </summary>
    public double Sigma
    {
      get { return sigma_; }
    }
    private double sigma_;

    /// <summary>
    /// The statistic: <c>(xbar - mu0) / se</c>.
    /// </summary>
    public double Statistic
    {
      get { return statistic_; }
    }
    private double statistic_;

    /// <summary>
    /// Standard error of the mean.
    /// </summary>
    public double SEM
    {
      get { return sem_; }
    }
    private double sem_;

    /// <summary>
    /// Critical value for the test.
    /// </summary>
    /// <seealso cref="RightCriticalValue"/>
    public double LeftCriticalValue
    {
      get { return leftcv_; }
    }
    private double leftcv_;

    /// <summary>
    /// Critical value for the test.
    /// </summary>
    /// <seealso cref="LeftCriticalValue"/>
    public double RightCriticalValue
    {
      get { return rightcv_; }
    }
    private double rightcv_;

    /// <summary>
    /// Alpha percentage lower confidence limit.
    /// </summary>
    /// <seealso cref="UpperConfidenceLimit"/>
    public double LowerConfidenceLimit
    {
      get
      {
        // A left-sided test bounds the mean only from above, so it has no finite lower limit.
        if (type_ == HypothesisType.Left)
          return Double.NegativeInfinity;

        // The limit is taken as xbar minus the right critical value times sem. This relies on the
        // standard normal being symmetric, so rightcv_ equals -leftcv_. For example, xbar = 10.5,
        // sem = 1 and a two-sided alpha of 0.01 give about 10.5 - 2.576 = 7.92.
        return xbar_ - rightcv_ * sem_;
      }
    }

    /// <summary>
    /// (1 - alpha) percentage upper confidence limit.
    /// </summary>
    /// <seealso cref="LowerConfidenceLimit"/>
    public double UpperConfidenceLimit
    {
      get
      {
        // A right-sided test bounds the mean only from below, so it has no finite upper limit.
        if (type_ == HypothesisType.Right)
          return Double.PositiveInfinity;

        return xbar_ + rightcv_ * sem_;
      }
    }

    /// <summary>
    /// The probability of getting a less extreme statistic.
    /// </summary>
    /// <seealso cref="RightProbability"/>
    /// <seealso cref="P"/>
    public double LeftProbability
    {
      get { return pstat_; }
    }
    private double pstat_;

    /// <summary>
    /// The probability of getting a more extreme statistic.
    /// </summary>
    /// <seealso cref="LeftProbability"/>
    /// <seealso cref="P"/>
    public double RightProbability
    {
      // This is the complement of the cached left tail, so the two probabilities always sum to 1.
      get { return 1.0 - pstat_; }
    }

    /// <summary>
    /// The P value for the hypothesis testing.
    /// </summary>
    /// <remarks>
    /// If <see cref="Type"/> is <see cref="HypothesisType.Left">HypothesisType.Left</see>,
    /// then <see cref="P"/> is set to <see cref="LeftProbability"/>. If
    /// <see cref="Type"/> is <see cref="HypothesisType.Right">HypothesisType.Right</see>
    /// then <see cref="P"/> is set to <see cref="RightProbability"/>.  Set
    /// <see cref="P"/> to twice the smaller of <see cref="LeftProbability"/> and
    /// <see cref="RightProbability"/> if <see cref="Type"/> is
    /// <see cref="HypothesisType.TwoSided"/>.
    /// </remarks>
    /// <seealso cref="LeftProbability"/>
    /// <seealso cref="RightProbability"/>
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
            // Twice the smaller tail gives the two-sided P value. For example, tails of 0.69 and
            // 0.31 give P = 0.62. The result stays at most 1 because the smaller tail is at most
            // 0.5.
            return 2.0 * (LeftProbability < RightProbability ? LeftProbability : RightProbability);
        }

        // Only values outside the three known enum members reach this point. Such a value is
        // already rejected earlier by the switch in UpdateP, so normally this line is never hit.
        throw new InvalidArgumentException("Unrecognized Hypothesis Testing Type");
      }
    }

    /// <summary>
    /// True if <see cref="P"/> is small enough to reject H0.
    /// </summary>
    /// <remarks>
    /// Returns <c>true</c> if <see cref="P"/> is less than the significance level <see cref="Alpha"/>.
    /// </remarks>
    public bool Reject
    {
      // Reject uses a strict comparison, so a P exactly equal to alpha leads to accepting H0.
      get { return P < alpha_; }
    }
    #endregion

    #region Static Properties

    /// <summary>
    /// Default significance level (<see cref="Alpha"/>) used in constructors.
    /// </summary>
    public static double DefaultAlpha
    {
      // The setter performs no range check. Any value is accepted and is only passed to InverseCDF
      // when a test is built.
      get { return defaultAlpha_; }
      set { defaultAlpha_ = value; }
    }

    /// <summary>
    /// Default hypothesis type (<see cref="Type"/>) used in constructors.
    /// </summary>
    public static HypothesisType DefaultType
    {
      get { return defaultType_; }
      set { defaultType_ = value; }
    }

    #endregion

    #region Public Methods
    /// <summary>
    /// Update statistic values using new data (as mean and number of observations).
    /// </summary>
    /// <remarks>
    /// <para>
    /// Update the hypothesis test to use new data (which need not
    /// have the same dimensions as the old data).  All data members and properties
    /// are updated to reflect the new data.
    /// </para>
    /// <para>
    /// The input to the <c>Update</c> methods is the sample mean.
    /// The <c>Update</c> methods that take an array and a vector input compute
    /// the mean of the input in order to update values.  An exception is thrown
    /// if the input data is empty.
    /// </para>
    /// <para>
    /// Two overloads of the <c>Update</c> methods are a convenience for updating values
    /// when a new hypothesized mean or population standard
    /// deviation is to be tested against the same data.
    /// </para>
    /// </remarks>
    /// <param name="xbar">New data mean.</param>
    /// <param name="n">New number of observations.</param>
    public void Update(double xbar, int n)
    {
      // Mean and count are replaced together with mu0 and sigma kept, so new data can be tested
      // against the same hypothesis.
      xbar_ = xbar;
      n_ = n;
      UpdateP();
    }

    /// <summary>
    /// Update statistic values using new data (as a vector).
    /// </summary>
    /// <param name="data">New sample.</param>
    public void Update(DoubleVector data)
    {
      Update(NMathFunctions.NaNMean(data), StatsFunctions.NaNCount(data));
    }

    /// <summary>
    /// Update statistic values using new data (as an array).
    /// </summary>
    /// <param name="data">New sample.</param>
    public void Update(double[] data)
    {
      Update(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data));
    }

    /// <summary>
    /// Update statistic values using new data (as an array).
    /// </summary>
    /// <param name="data">New sample.</param>
    public void Update(int[] data)
    {
      // Integer data have no NaN to skip, so the full array length is used as n. An empty array
      // yields n of zero and is rejected in UpdateP.
      Update(StatsFunctions.Mean(data), data.Length);
    }

    /// <summary>
    /// Update statistic values using new data (as an IDFColumn).
    /// </summary>
    /// <param name="data">New sample.</param>
    public void Update(IDFColumn data)
    {
      Update(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data));
    }

    /// <summary>
    /// Update statistic values using new hypothesized mean (<paramref name="mu0"/>) and population
    /// standard deviation (<paramref name="sigma"/>).
    /// </summary>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public void Update(double mu0, double sigma)
    {
      // The data stay as they are while the hypothesis changes. The checks in UpdateP apply to the
      // new sigma as well.
      mu0_ = mu0;
      sigma_ = sigma;
      UpdateP();
    }

    /// <summary>
    /// Update statistic values using new data (as mean and number of observations),
    /// hypothesized mean (<paramref name="mu0"/>) and population standard deviation (<paramref name="sigma"/>).
    /// </summary>
    /// <param name="xbar">New data mean.</param>
    /// <param name="n">New number of observations.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public void Update(double xbar, int n, double mu0, double sigma)
    {
      xbar_ = xbar;
      n_ = n;
      mu0_ = mu0;
      sigma_ = sigma;
      UpdateP();
    }

    /// <summary>
    /// Update statistic values using new data (as a vector), hypothesized mean mu (<paramref name="mu0"/>)
    /// and population standard deviation (<paramref name="sigma"/>).
    /// </summary>
    /// <param name="data">New sample.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public void Update(DoubleVector data, double mu0, double sigma)
    {
      Update(NMathFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma);
    }

    /// <summary>
    /// Update statistic values using new data (as an array), hypothesized mean mu (<paramref name="mu0"/>)
    /// and population standard deviation (<paramref name="sigma"/>).
    /// </summary>
    /// <param name="data">New sample.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public void Update(double[] data, double mu0, double sigma)
    {
      Update(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma);
    }

    /// <summary>
    /// Update statistic values using new data (as an array), hypothesized mean mu (<paramref name="mu0"/>)
    /// and population standard deviation (<paramref name="sigma"/>).
    /// </summary>
    /// <param name="data">New sample.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public void Update(int[] data, double mu0, double sigma)
    {
      Update(StatsFunctions.Mean(data), data.Length, mu0, sigma);
    }

    /// <summary>
    /// Update statistic values using new data (as an IDFColumn), hypothesized mean mu (<paramref name="mu0"/>)
    /// and population standard deviation (<paramref name="sigma"/>).
    /// </summary>
    /// <param name="data">New sample.</param>
    /// <param name="mu0">hypothesized mean.</param>
    /// <param name="sigma">population standard deviation.</param>
    public void Update(IDFColumn data, double mu0, double sigma)
    {
      Update(StatsFunctions.NaNMean(data), StatsFunctions.NaNCount(data), mu0, sigma);
    }
    #endregion

    #region ICloneable Members

    /// <summary>
    /// Return a deep copy of a <see cref="OneSampleZTest"/> object.
    /// </summary>
    /// <returns>A deep copy of a <see cref="OneSampleZTest"/>, converted to a
    /// <see cref="Object"/>, of a <see cref="OneSampleZTest"/>.</returns>
    public object Clone()
    {
      // The parameterless constructor produces a valid starting object. Its fields are then
      // overwritten and recomputed, so the copy never runs the full constructor with the source's
      // values.
      OneSampleZTest result = new OneSampleZTest();
      result.alpha_ = alpha_;
      result.type_ = type_;
      result.xbar_ = xbar_;
      result.n_ = n_;
      result.sigma_ = sigma_;
      result.mu0_ = mu0_;
      // Derived fields are recomputed rather than copied, so the copy's cached results follow from
      // its own inputs.
      result.UpdateP();

      return result;
    }
    #endregion

    /// <summary>
    /// Creates a <see cref="System.String"/> representation of the zTest, including
    /// the underlying normal distribution, to the precision of
    /// the current formatting settings.
    /// </summary>
    /// <include file='examples.xml' path='docs/class[@name="OneSampleZTest"]/toStringExample/*' />
    public override string ToString()
    {
      string nl = Environment.NewLine;

      StringBuilder sb = new StringBuilder();

      sb.Append(nl);
      sb.Append("One Sample Z Test" + nl);
      // The text always describes the standard normal, which matches distribution_ since that
      // field is never reassigned.
      sb.Append("Normal Distribution (mean = 0, sd = 1)" + nl);
      sb.Append(nl);
      sb.Append("xbar           = " + xbar_.ToString() + nl);
      sb.Append("N              = " + n_.ToString() + nl);
      sb.Append("mu0            = " + mu0_.ToString() + nl);
      sb.Append("sigma          = " + sigma_.ToString() + nl);
      sb.Append("Statistic      = " + statistic_.ToString() + nl);
      sb.Append(nl);

      // An unrecognized type throws here, just as it does in UpdateP and P.
      switch (type_)
      {
        case HypothesisType.Left:
          sb.Append("Type of Test:  Left-sided test" + nl);
          sb.Append("Left P value:  " + nl);
          sb.Append("Right P value: " + nl);
          break;

        case HypothesisType.Right:
          sb.Append("Type of Test:  Right-sided test" + nl);
          sb.Append("Left P value:  " + nl);
          sb.Append("Right P value: " + nl);
          break;

        case HypothesisType.TwoSided:
          sb.Append("Type of Test:  Two-sided test" + nl);
          sb.Append("Left P value:  " + nl);
          sb.Append("Right P value: " + nl);
          break;

        default:
          throw new InvalidArgumentException("Unrecognized Hypothesis Testing Type");
      }
      sb.Append("P value:       " + P.ToString() + nl);
      sb.Append("Conclusion:    " + (Reject ? "Reject H0: mu = " : "Accept H0: mu = ") + mu0_.ToString() + nl);
      sb.Append((1.0 - alpha_).ToString() + " Confidence Interval:  ("
        + LowerConfidenceLimit.ToString() + ", "
        + UpperConfidenceLimit.ToString() + nl);

      return sb.ToString();
    }

    private void UpdateP()
    {
      // This check runs before the square root. With n of zero the standard error would be
      // infinite, and with a negative n it would be NaN. The NaN-skipping overloads can reach zero
      // here when every element is NaN, so this is where empty input surfaces as an exception.
      if (n_ < 1)
        throw new InvalidArgumentException("Data vector must have 1 or more elements.");

      // Standard error of the mean is sigma / sqrt(n). For example, sigma = 2 and n = 4 give sem =
      // 2 / 2 = 1.
      sem_ = sigma_ / Math.Sqrt(n_);

      // A sigma of zero gives a zero standard error and so a division by zero in the statistic.
      // The test refuses that case instead of reporting an infinite statistic. A NaN sigma does
      // not equal zero and passes this check.
      if (sem_ == 0.0)
        throw new InvalidArgumentException("Standard error of the mean (sem) is 0.");

      // Statistic is the standardized distance of the sample mean from mu0. For example, xbar =
      // 10.5, mu0 = 10 and sem = 1 give 0.5. The standard normal CDF of that value is about 0.69,
      // so RightProbability is about 0.31.
      statistic_ = (xbar_ - mu0_) / sem_;
      // LeftProbability, RightProbability and P are all derived from this one cached CDF value.
      // Any step that changes the statistic must therefore go through this method before P or
      // Reject is read again.
      pstat_ = distribution_.CDF(statistic_);

      // Critical values depend only on alpha and the test type, not on the data. They still have
      // to be refreshed whenever Alpha or Type changes, which is why both setters call this
      // method.
      switch (type_)
      {
        // Both one-sided cases fill both critical values, so LeftCriticalValue and
        // RightCriticalValue are always populated whatever the type.
        case HypothesisType.Left:
          leftcv_ = distribution_.InverseCDF(alpha_);
          rightcv_ = distribution_.InverseCDF(1 - alpha_);
          break;

        case HypothesisType.Right:
          leftcv_ = distribution_.InverseCDF(alpha_);
          rightcv_ = distribution_.InverseCDF(1 - alpha_);
          break;

        // In a two-sided test alpha is split between the two tails. At the default alpha of 0.01
        // this gives about -2.576 and +2.576, while a one-sided test at the same alpha gives about
        // -2.326 and +2.326.
        case HypothesisType.TwoSided:
          leftcv_ = distribution_.InverseCDF(alpha_ / 2.0);
          rightcv_ = distribution_.InverseCDF(1 - alpha_ / 2.0);
          break;

        default:
          throw new InvalidArgumentException("Unrecognized Hypothesis Testing Type");
      }
    }
  }
}
