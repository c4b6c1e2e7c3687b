using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Lognormal distribution: X is lognormal when ln(X) is normal with mean mu and
	/// standard deviation sigma.
	/// </summary>
	/// <remarks>
	/// One class serves both spellings used by the program (LognormalDistribution and
	/// LogNormalDistribution), since Visual Basic names are not case-sensitive.
	/// </remarks>
	[Serializable]
	public class LognormalDistribution : ProbabilityDistribution
	{

		#region Constructors

		/// <summary>
		/// Initialize a lognormal distribution.
		/// </summary>
		/// <param name="mu">mean of ln(X).</param>
		/// <param name="sigma">standard deviation of ln(X).</param>
		public LognormalDistribution(double mu, double sigma)
		{
			mu_ = mu;
			sigma_ = sigma;
			normal_ = new NormalDistribution(mu, sigma * sigma);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Lognormal PDF.
		/// </summary>
		public override double PDF(double x)
		{
			if (x <= 0)
			{
				return 0.0;
			}
			return normal_.PDF(Math.Log(x)) / x;
		}

		/// <summary>
		/// Lognormal CDF.
		/// </summary>
		/// <returns>The probability that a single observation falls in the
		/// interval [-&infin;,x].</returns>
		public override double CDF(double x)
		{
			if (x <= 0)
			{
				return 0.0;
			}
			return normal_.CDF(Math.Log(x));
		}

		/// <summary>
		/// Lognormal inverse CDF.
		/// </summary>
		/// <param name="p">A probability.</param>
		/// <returns>The value x such that the probability of an outcome
		/// less than x is p.</returns>
		public override double InverseCDF(double p)
		{
			// exp maps the normal quantiles, including -infinity at p = 0, onto [0, infinity].
			return Math.Exp(normal_.InverseCDF(p));
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Returns a copy of this <see cref="LognormalDistribution"/>.
		/// </summary>
		public override Object Clone()
		{
			return new LognormalDistribution(mu_, sigma_);
		}

		#endregion

		#region Private Fields

		private double mu_;
		private double sigma_;
		private NormalDistribution normal_;

		#endregion

	} // End of class LognormalDistribution

} // End of namespace CenterSpace.NMath.Stats
