using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Chi-square distribution, the distribution of a sum of squares of independent
	/// standard normal variables.
	/// </summary>
	[Serializable]
	public class ChiSquareDistribution : ProbabilityDistribution
	{

		#region Constructors

		/// <summary>
		/// Initialize a chi-square distribution with the specified degrees of freedom.
		/// </summary>
		/// <param name="df">degrees of freedom.</param>
		public ChiSquareDistribution(int df)
		{
			df_ = df;
		}

		#endregion

		#region Methods

		/// <summary>
		/// Chi-square PDF.
		/// </summary>
		public override double PDF(double x)
		{
			if (x < 0)
			{
				return 0.0;
			}
			double k = 0.5 * df_;
			return Math.Exp((k - 1) * Math.Log(x) - 0.5 * x - k * Math.Log(2.0) - SpecialFunctions.GammaLn(k));
		}

		/// <summary>
		/// Chi-square CDF.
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
			// The regularised lower incomplete gamma P(df/2, x/2) is the chi-square CDF.
			return StatsFunctions.IncompleteGamma(0.5 * df_, 0.5 * x);
		}

		/// <summary>
		/// Chi-square inverse CDF.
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
			// Start from the mean, df, and double until the upper end brackets p.
			double hi = Math.Max(1.0, df_);
			while (CDF(hi) < p)
			{
				hi *= 2.0;
			}
			return InverseCdfUsingBracket(p, 0.0, hi);
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Returns a copy of this <see cref="ChiSquareDistribution"/>.
		/// </summary>
		public override Object Clone()
		{
			return new ChiSquareDistribution(df_);
		}

		#endregion

		#region Private Fields

		private int df_;

		#endregion

	} // End of class ChiSquareDistribution

} // End of namespace CenterSpace.NMath.Stats
