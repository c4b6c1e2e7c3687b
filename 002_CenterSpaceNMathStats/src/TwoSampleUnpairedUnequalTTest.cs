using System;
using System.Text;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Test to determine if two samples have unequal means and variances.
  /// </summary>
  [Serializable]
  public class TwoSampleUnpairedUnequalTTest : ICloneable
  {
    // test-relevant data
    private double alpha_;
    private HypothesisType type_;
    private double xbar1_;
    private int n1_;
    private double s1_;
    private double xbar2_;
    private int n2_;
    private double s2_;
    private static double defaultAlpha_ = .01;
    private static HypothesisType defaultType_ = HypothesisType.TwoSided;

    // statistical test computed values
    private double statistic_;
    private double sem_;
    private double leftcv_;
    private double rightcv_;
    private double pstat_;
    private TDistribution distribution_ = new  TDistribution();

    /// <summary>
    /// Construct an unpaired t-test with placeholder data (means 0,
    /// standard deviations 1, sample sizes 2) and default significance
    /// and test type.
    /// </summary>
    public TwoSampleUnpairedUnequalTTest()
      : this(0, 1, 2, 0, 1, 2) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with default significance and test type.
    /// </summary>
    /// <param name="xbar1">Mean of the first set of data.</param>
    /// <param name="s1">Sample standard deviation of the firset set of data.</param>
    /// <param name="n1">Sample size of the first dataset.</param>
    /// <param name="xbar2">Mean of the second set of data.</param>
    /// <param name="s2">Sample standard deviation of the second set of data.</param>
    /// <param name="n2">Sample size of the second dataset.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(double xbar1, double s1, int n1,
      double xbar2, double s2, int n2)
      : this(xbar1, s1, n1, xbar2, s2, n2, defaultAlpha_, defaultType_) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with the given significance and test type.
    /// </summary>
    /// <param name="xbar1">Mean of the first set of data.</param>
    /// <param name="s1">Sample standard deviation of the firset set of data.</param>
    /// <param name="n1">Sample size of the first dataset.</param>
    /// <param name="xbar2">Mean of the second set of data.</param>
    /// <param name="s2">Sample standard deviation of the second set of data.</param>
    /// <param name="n2">Sample size of the second dataset.</param>
    /// <param name="alpha">Significance level of test.</param>
    /// <param name="type"><see cref="HypothesisType"/> for test.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(double xbar1, double s1, int n1,
      double xbar2, double s2, int n2, double alpha, HypothesisType type)
    {
      this.xbar1_ = xbar1;
      this.s1_ = s1;
      this.n1_ = n1;
      this.xbar2_ = xbar2;
      this.s2_ = s2;
      this.n2_ = n2;
      this.alpha_ = alpha;
      this.type_ = type;
      ComputeStatistics();
    }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with default significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(DoubleVector data1, DoubleVector data2)
      : this(NMathFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), NMathFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2),
        defaultAlpha_, defaultType_) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with the given significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <param name="alpha">Significance level of test.</param>
    /// <param name="type"><see cref="HypothesisType"/> for test.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(DoubleVector data1, DoubleVector data2,
      double alpha, HypothesisType type)
      : this(NMathFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), NMathFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2),
        alpha, type) { } 

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with default significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(double[] data1, double[] data2)
      : this(StatsFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), StatsFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2),
        defaultAlpha_, defaultType_) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with the given significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <param name="alpha">Significance level of test.</param>
    /// <param name="type"><see cref="HypothesisType"/> for test.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(double[] data1, double[] data2,
      double alpha, HypothesisType type)
      : this(StatsFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), StatsFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2),
        alpha, type) { } 
    
    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with default significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(int[] data1, int[] data2)
      : this(StatsFunctions.Mean(data1), 
             StatsFunctions.StandardDeviation(data1, BiasType.Unbiased),
             data1.Length, StatsFunctions.Mean(data2),
             StatsFunctions.StandardDeviation(data2, BiasType.Unbiased),
             data2.Length, defaultAlpha_, defaultType_) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with the given significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <param name="alpha">Significance level of test.</param>
    /// <param name="type"><see cref="HypothesisType"/> for test.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(int[] data1, int[] data2,
      double alpha, HypothesisType type)
      : this(StatsFunctions.Mean(data1),
             StatsFunctions.StandardDeviation(data1, BiasType.Unbiased),
             data1.Length, StatsFunctions.Mean(data2),
             StatsFunctions.StandardDeviation(data2, BiasType.Unbiased),
             data2.Length, alpha, type) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with default significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(IDFColumn data1, IDFColumn data2)
      : this(StatsFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), StatsFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2),
        defaultAlpha_, defaultType_) { }

    /// <summary>
    /// Construct an unpaired t-test between unequal variance and 
    /// mean samples with the given significance and test type.
    /// </summary>
    /// <param name="data1">First sample.</param>
    /// <param name="data2">Second sample.</param>
    /// <param name="alpha">Significance level of test.</param>
    /// <param name="type"><see cref="HypothesisType"/> for test.</param>
    /// <remarks> 
    /// Performs a test for the hypothesis that the means of two populations
    /// are not equal and their variances are not equal.
    /// </remarks>
    public TwoSampleUnpairedUnequalTTest(IDFColumn data1, IDFColumn data2,
      double alpha, HypothesisType type)
      : this(StatsFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), StatsFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2),
        alpha, type) { }

    /// <summary>
    /// The distribution to use to assess significance.
    /// </summary>
    public TDistribution Distribution
    {
      get { return this.distribution_; }
    }
    
    /// <summary>
    /// Degrees of freedom in the t-Distribution
    /// </summary>
    public double DegreesOfFreedom { get { return this.distribution_.DegreesOfFreedom; } }

    /// <summary>
    /// Level used to assess significance. Defaults to 
    /// <see cref="TwoSampleUnpairedUnequalTTest.DefaultAlpha"/>.
    /// </summary>
    public double Alpha
    {
      get { return alpha_; }
      set
      {
        // Setting alpha recomputes the critical values immediately. Values outside (0,1) reach
        // InverseCDF unchecked.
        alpha_ = value;
        ComputeStatistics();
      }
    }

    /// <summary>
    /// The type of hypothesis test to perform (left-tailed, right-tailed, 
    /// or two-sided). Defaults to <see cref="DefaultType"/>.
    /// </summary>
    public HypothesisType Type
    {
      get { return type_; }
      set
      {
        // Changing the type changes which quantiles are stored, so statistics are recomputed.
        type_ = value;
        ComputeStatistics();
      }
    }

    /// <summary>
    /// The mean of the first input data.
    /// </summary>
    public double Xbar1
    {
      get { return xbar1_; }
    }

    /// <summary>
    /// The sample standard deviation of the first input data.
    /// </summary>
    public double S1
    {
      get { return s1_; }
    }

    /// <summary>
    /// The sample size of the first input data.
    /// </summary>
    public int N1
    {
      get { return n1_; }
    }

    /// <summary>
    /// The mean of the second input data.
    /// </summary>
    public double Xbar2
    {
      get { return xbar2_; }
    }

    /// <summary>
    /// The sample standard deviation of the second input data.
    /// </summary>
    public double S2
    {
      get { return s2_; }
    }

    /// <summary>
    /// The sample size of the second input data.
    /// </summary>
    public int N2
    {
      get { return n2_; }
    }

    /// <summary>
    /// The unpaired t-test statistic.
    /// </summary>
    public double Statistic
    {
      get { return statistic_; }
    }

    /// <summary>
    /// Standard Error of the Mean for the Differences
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
    /// Lower confidence limit.
    /// </summary>
    public double LowerConfidenceLimit
    {
      get
      {
        // The limits use rightcv_ on both sides. For a symmetric t distribution the two-sided
        // leftcv_ equals -rightcv_.
        if (type_ == HypothesisType.Left) return Double.NegativeInfinity;
        else return xbar1_ - xbar2_ - rightcv_ * sem_;
      }
    }

    /// <summary>
    /// Upper confidence limit.
    /// </summary>
    public double UpperConfidenceLimit
    {
      get
      {
        // With the right-sided test the upper limit is unbounded. The lower limit uses the
        // one-sided quantile 1-alpha.
        if (type_ == HypothesisType.Right) return Double.PositiveInfinity;
        else return xbar1_ - xbar2_ + rightcv_ * sem_;
      }
    }

    /// <summary>
    /// Probability of being to the left of the local critical value.
    /// </summary>
    public double LeftProbability
    {
      get
      {
        return pstat_;
      }
    }

    /// <summary>
    /// Probability of being to the right of the right critical value.
    /// </summary>
    public double RightProbability
    {
      get
      {
        return 1.0 - pstat_;
      }
    }

    /// <summary>
    /// The p-value for the hypothesis test.
    /// </summary>
    public double PValue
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
            // The two-sided p-value is twice the smaller tail. Example: pstat 0.03 gives 2 * 0.03
            // = 0.06.
            double p = 2.0;
            p *= (LeftProbability < RightProbability) ? LeftProbability :
              RightProbability;
            return p;
          default:
            throw new InvalidArgumentException("Unknown Hypothesis test type.");
        }
      }
    }

    /// <summary>
    /// Returns true of the alternative hypothesis is supported by the test.
    /// </summary>
    public bool Reject
    {
      // The comparison is strict, so a p-value exactly equal to alpha does not reject.
      get { return (this.PValue < alpha_); }
    }

    /// <summary>
    /// Static default level used to assess significance. 
    /// </summary>
    public static double DefaultAlpha
    {
      get { return defaultAlpha_; }
      // Changing the static default affects only instances constructed afterwards. Existing
      // instances keep their own alpha.
      set { defaultAlpha_ = value; }
    }

    /// <summary>
    /// Static default hypothesis test type. 
    /// </summary>
    public static HypothesisType DefaultType
    {
      get { return defaultType_; }
      // Like DefaultAlpha, this only applies to later constructions.
      set { defaultType_ = value; }
    }
    /// <summary>
    /// Update the test with new data.
    /// </summary>
    /// <param name="xbar1">Mean of the first set of data.</param>
    /// <param name="s1">Sample standard deviation of the firset set of data.</param>
    /// <param name="n1">Sample size of the first dataset.</param>
    /// <param name="xbar2">Mean of the second set of data.</param>
    /// <param name="s2">Sample standard deviation of the second set of data.</param>
    /// <param name="n2">Sample size of the second dataset.</param>
    public void Update(double xbar1, double s1, int n1, double xbar2,
      double s2, int n2)
    {
      this.xbar1_ = xbar1;
      this.s1_ = s1;
      this.n1_ = n1;
      this.xbar2_ = xbar2;
      this.s2_ = s2;
      this.n2_ = n2;
      // Alpha and type are left unchanged by Update. Only the sample summaries are replaced before
      // recomputing.
      ComputeStatistics();
    }

    /// <summary>
    /// Update the test with new data.
    /// </summary>
    /// <param name="data1">First column of data.</param>
    /// <param name="data2">Second column of data.</param>
    public void Update(DoubleVector data1, DoubleVector data2)
    {
      // The NaN-aware functions skip NaN entries, so n is the count of non-NaN values rather than
      // the vector length.
      Update(NMathFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), NMathFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2));
      
    }

    /// <summary>
    /// Update the test with new data.
    /// </summary>
    /// <param name="data1">First column of data.</param>
    /// <param name="data2">Second column of data.</param>
    public void Update(double[] data1, double[] data2)
    {
      Update(StatsFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), StatsFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2));
    }

    /// <summary>
    /// Update the test with new data.
    /// </summary>
    /// <param name="data1">First column of data.</param>
    /// <param name="data2">Second column of data.</param>
    public void Update(int[] data1, int[] data2)
    {
      // Integer arrays cannot hold NaN, so the full length is the sample size.
      Update(StatsFunctions.Mean(data1), 
             StatsFunctions.StandardDeviation(data1, BiasType.Unbiased),
             data1.Length, StatsFunctions.Mean(data2), 
             StatsFunctions.StandardDeviation(data2, BiasType.Unbiased),
             data2.Length);
    }


    /// <summary>
    /// Update the test with new data.
    /// </summary>
    /// <param name="data1">First column of data.</param>
    /// <param name="data2">Second column of data.</param>
    public void Update(IDFColumn data1, IDFColumn data2)
    {
      Update(StatsFunctions.NaNMean(data1),
        StatsFunctions.NaNStandardDeviation(data1, BiasType.Unbiased),
        StatsFunctions.NaNCount(data1), StatsFunctions.NaNMean(data2),
        StatsFunctions.NaNStandardDeviation(data2, BiasType.Unbiased),
        StatsFunctions.NaNCount(data2));
    }

    /// <summary>
    /// Create a copy of this instance.
    /// </summary>
    public Object Clone()
    {
      // The default constructor's placeholder data (n=2, s=1) passes validation. Its results are
      // then overwritten and recomputed, and the copy gets its own distribution instance.
      TwoSampleUnpairedUnequalTTest copy = new TwoSampleUnpairedUnequalTTest();
      copy.alpha_ = this.alpha_;
      copy.type_ = this.type_;
      copy.xbar1_ = this.xbar1_;
      copy.n1_ = this.n1_;
      copy.s1_ = this.s1_;
      copy.xbar2_ = this.xbar2_;
      copy.n2_ = this.n2_;
      copy.s2_ = this.s2_;
      copy.ComputeStatistics();
      return copy;
    }

    /// <summary>
    /// Create a summary of the t-test results.
    /// </summary>
    public override string ToString()
    {
      string newline = System.Environment.NewLine;
      StringBuilder s = new StringBuilder();
      s.Append(newline);
      s.Append("Unpaired T-Test" + newline);
      s.Append("---------------" + newline);
      s.Append(newline);
      s.Append("Sample Means: " + xbar1_.ToString() + ", " +
        xbar2_.ToString() + newline);
      s.Append("Sample STDevs: " + s1_.ToString() + ", " +
        s2_.ToString() + newline);
      s.Append("Sample Sizes: " + n1_.ToString() + ", " +
        n2_.ToString() + newline);
      s.Append("Difference of Means: " + (xbar1_ - xbar2_).ToString() + newline);
      s.Append("Test Statistic: " + statistic_.ToString() + " with " +
        DegreesOfFreedom.ToString() + newline);
      s.Append(newline);
      switch (type_)
      {
        case HypothesisType.Left:
          s.Append("Hypothesis to Test: (xbar1-xbar2<0)" + newline);
          s.Append("Alternative hypothesis H0: (xbar1-xbar2>=0)" + newline);
          s.Append("One-sided Confidence Interval: (, Inf)" + newline);
          break;
        case HypothesisType.Right:
          s.Append("Hypothesis to Test: (xbar1-xbar2>0)" + newline);
          s.Append("Alternative hypothesis H0: (xbar1-xbar2>=0)" + newline);
          s.Append("One-sided Confidence Interval: (-Inf, )" + newline);
          break;
        case HypothesisType.TwoSided:
          s.Append("Hypothesis to Test: (xbar1-xbar2!=0)" + newline);
          s.Append("Alternative hypothesis H0: (xbar1-xbar2>=0)" + newline);
          s.Append("Two-sided Confidence Interval: (, )" + newline);
          break;
        default:
          throw new InvalidArgumentException("Unknown Hypothesis test type.");
      }
      // PValue and Reject are evaluated from the current type and alpha at the time of formatting.
      s.Append("Computed p: " + PValue.ToString() + newline);
      s.Append("Decision: Hypothesis Test " +
        ((Reject == true) ? "Rejected" : "Not Rejected") +
        " at significance level " + alpha_ + newline);
      s.Append((1.0 - alpha_).ToString() + "% Confidence Interval: (" +
        LowerConfidenceLimit.ToString() + ", " +
        UpperConfidenceLimit.ToString() + newline);
      return s.ToString();
    }

    private void ComputeStatistics()
    {
      // Each sample needs at least two points because n-1 is a divisor in the degrees of freedom.
      // Every constructor, Update and Clone pass through here, so bad sizes throw at construction
      // or update time.
      if (n1_ < 2 || n2_ < 2)
      {
        throw new InvalidArgumentException(
          "Two-Sample Unpaired Unequal T-Test: not enough data.");
      }
      
      // compute test statistics
      double var1 = s1_ * s1_ / n1_;
      double var2 = s2_ * s2_ / n2_;
      
      // Standard error of the difference of means, sqrt(s1^2/n1 + s2^2/n2). The variances are not
      // pooled.
      sem_ = Math.Sqrt(var1 + var2);
      // A zero standard error would make the statistic and the degrees of freedom divide by zero,
      // so two constant samples are rejected.
      if (sem_ == 0) throw new InvalidArgumentException("Zero variance data");
      statistic_ = (xbar1_ - xbar2_) / sem_;

      // Welch–Satterthwaite degrees of freedom, which is usually not an integer. Example: s1=2,
      // n1=5 gives var1=0.8; s2=3, n2=10 gives var2=0.9. Then (1.7)^2 / (0.64/4 + 0.81/9) = 2.89 /
      // 0.25 = 11.56.
      double ndegree = (var1 + var2) * (var1 + var2) /
        (var1 * var1 / ((double)(n1_ - 1)) + var2 * var2 / ((double)(n2_ - 1)));

      // The same TDistribution instance is reused and mutated, so an object obtained from
      // Distribution earlier reflects the new degrees of freedom.
      distribution_.DegreesOfFreedom = ndegree;

      // The lower-tail probability of the statistic does not depend on the hypothesis type. All
      // p-values and tail probabilities derive from it.
      pstat_ = this.distribution_.CDF(statistic_);
      // Both one-sided cases use the full alpha in each tail. Only the two-sided case splits
      // alpha, e.g. alpha 0.01 gives quantiles 0.005 and 0.995.
      switch (type_)
      {
        case HypothesisType.Left:
          leftcv_ = distribution_.InverseCDF(alpha_);
          rightcv_ = distribution_.InverseCDF(1.0 - alpha_ );
          break;
        case HypothesisType.Right:
          leftcv_ = distribution_.InverseCDF(alpha_ );
          rightcv_ = distribution_.InverseCDF(1.0 - alpha_);
          break;
        case HypothesisType.TwoSided:
          leftcv_ = distribution_.InverseCDF(alpha_ / 2.0);
          rightcv_ = distribution_.InverseCDF(1.0 - alpha_ / 2.0);
          break;
        default:
          throw new InvalidArgumentException("Unknown Hypothesis test type.");
      }    
    }
  }
}
