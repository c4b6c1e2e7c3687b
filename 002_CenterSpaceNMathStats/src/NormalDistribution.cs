using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Normal (Gaussian) distribution with a given mean and variance.
	/// </summary>
	[Serializable]
	public class NormalDistribution : ProbabilityDistribution
	{

		#region Constructors

		/// <summary>
		/// Initialize a normal distribution with the given mean and variance.
		/// </summary>
		/// <param name="mean">The mean.</param>
		/// <param name="variance">The variance (not the standard deviation).</param>
		public NormalDistribution(double mean, double variance)
		{
			mean_ = mean;
			variance_ = variance;
			sigma_ = Math.Sqrt(variance);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Normal PDF.
		/// </summary>
		public override double PDF(double x)
		{
			double z = (x - mean_) / sigma_;
			return Math.Exp(-0.5 * z * z) / (sigma_ * Math.Sqrt(2.0 * Math.PI));
		}

		/// <summary>
		/// Normal CDF.
		/// </summary>
		/// <returns>The probability that a single observation falls in the
		/// interval [-&infin;,x].</returns>
		public override double CDF(double x)
		{
			double z = (x - mean_) / sigma_;
			if (Double.IsNaN(z))
			{
				return Double.NaN;
			}
			else if (Double.IsInfinity(z))
			{
				return z > 0 ? 1.0 : 0.0;
			}
			// P(1/2, z^2/2) is the mass of the interval [-|z|, |z|]; each tail is half of its
			// complement, which keeps the far tails accurate.
			double tail = 0.5 * StatsFunctions.IncompleteGammaComplement(0.5, 0.5 * z * z);
			return z < 0 ? tail : 1.0 - tail;
		}

		/// <summary>
		/// Normal inverse CDF.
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
				return Double.NegativeInfinity;
			}
			else if (p == 1.0)
			{
				return Double.PositiveInfinity;
			}
			// Forty standard deviations hold every probability a double can tell from 0 or 1.
			return InverseCdfUsingBracket(p, mean_ - 40.0 * sigma_, mean_ + 40.0 * sigma_);
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Returns a copy of this <see cref="NormalDistribution"/>.
		/// </summary>
		public override Object Clone()
		{
			return new NormalDistribution(mean_, variance_);
		}

		#endregion

		#region Private Fields

		private double mean_;
		private double variance_;
		private double sigma_;

		#endregion

	} // End of class NormalDistribution

} // End of namespace CenterSpace.NMath.Stats
