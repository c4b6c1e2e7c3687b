using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Continuous uniform distribution on the interval [lower limit, upper limit].
	/// </summary>
	[Serializable]
	public class UniformDistribution : ProbabilityDistribution
	{

		#region Constructors

		/// <summary>
		/// Initialize a uniform distribution between the specified limits.
		/// </summary>
		/// <param name="lowerLimit">lower limit of the distribution.</param>
		/// <param name="upperLimit">upper limit of the distribution.</param>
		public UniformDistribution(double lowerLimit, double upperLimit)
		{
			a_ = Math.Min(lowerLimit, upperLimit);
			b_ = Math.Max(lowerLimit, upperLimit);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Uniform PDF.
		/// </summary>
		public override double PDF(double x)
		{
			if (x < a_ || x > b_)
			{
				return 0.0;
			}
			return 1.0 / (b_ - a_);
		}

		/// <summary>
		/// Uniform CDF.
		/// </summary>
		/// <returns>The probability that a single observation falls in the
		/// interval [-&infin;,x].</returns>
		public override double CDF(double x)
		{
			if (x < a_)
			{
				return 0.0;
			}
			if (x >= b_)
			{
				return 1.0;
			}
			return (x - a_) / (b_ - a_);
		}

		/// <summary>
		/// Uniform inverse CDF.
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
			return a_ + p * (b_ - a_);
		}

		#endregion

		#region Overrides

		/// <summary>
		/// Returns a copy of this <see cref="UniformDistribution"/>.
		/// </summary>
		public override Object Clone()
		{
			return new UniformDistribution(a_, b_);
		}

		#endregion

		#region Private Fields

		private double a_;
		private double b_;

		#endregion

	} // End of class UniformDistribution

} // End of namespace CenterSpace.NMath.Stats
