using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Fisher's F distribution, the distribution of the ratio of two independent
	/// chi-square variables, each divided by its degrees of freedom.
	/// </summary>
	[Serializable]
	public class FDistribution : ProbabilityDistribution
	{

		#region Constructors

		/// <summary>
		/// Initialize an F distribution with the specified degrees of freedom.
		/// </summary>
		/// <param name="df1">degrees of freedom of the numerator.</param>
		/// <param name="df2">degrees of freedom of the denominator.</param>
		public FDistribution(int df1, int df2)
		{
			DegreesOfFreedom1 = df1;
			DegreesOfFreedom2 = df2;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the degrees of freedom of the numerator.
		/// </summary>
		public int DegreesOfFreedom1
		{
			get { return df1_; }
			set { df1_ = value; }
		}

		/// <summary>
		/// Gets or sets the degrees of freedom of the denominator.
		/// </summary>
		public int DegreesOfFreedom2
		{
			get { return df2_; }
			set { df2_ = value; }
		}

		#endregion

		#region Methods

		/// <summary>
		/// F PDF.
		/// </summary>
		public override double PDF(double x)
		{
			if (x < 0)
			{
				return 0.0;
			}
			double d1 = df1_, d2 = df2_;
			// Formed through logarithms to avoid overflow for large degrees of freedom.
			double logDensity = 0.5 * d1 * Math.Log(d1 / d2) + (0.5 * d1 - 1) * Math.Log(x)
			  - 0.5 * (d1 + d2) * Math.Log(1 + d1 * x / d2) - Math.Log(SpecialFunctions.Beta(0.5 * d1, 0.5 * d2));
			return Math.Exp(logDensity);
		}

		/// <summary>
		/// F CDF.
		/// </summary>
		/// <returns>The probability that a single observation falls in the
		/// interval [-&infin;,x].</returns>
		public override double CDF(double x)
		{
			if (Double.IsNaN(x))
			{
				return Double.NaN;
			}
			if (x <= 0)
			{
				return 0.0;
			}
			if (Double.IsPositiveInfinity(x))
			{
				return 1.0;
			}
			double d1 = df1_, d2 = df2_;
			// The regularised incomplete beta at d1 x / (d1 x + d2) is the F CDF.
			return SpecialFunctions.IncompleteBeta(0.5 * d1, 0.5 * d2, d1 * x / (d1 * x + d2));
		}

		/// <summary>
		/// F inverse CDF.
		/// </summary>
		/// <param name="p">A probability.</param>
		/// <returns>The value x such that the probability of an outcome
		/// less than x is p.</returns>
		public override double InverseCDF(double p)
		{
			if (p < 0.0 || p > 1.0 || Double.IsNaN(p))
			{
				return Double.NaN;
			}
			else if (p == 0.0)
			{
				return 0.0;
			}
			else if (p == 1.0)
			{
				return Double.PositiveInfinity;
			}
			// Double the upper end until it brackets p.
			double hi = 1.0;
			while (CDF(hi) < p)
			{
				hi *= 2.0;
			}
			return InverseCdfUsingBracket(p, 0.0, hi);
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Returns a copy of this <see cref="FDistribution"/>.
		/// </summary>
		public override Object Clone()
		{
			return new FDistribution(df1_, df2_);
		}

		#endregion

		#region Private Fields

		private int df1_;
		private int df2_;

		#endregion

	} // End of class FDistribution

} // End of namespace CenterSpace.NMath.Stats
