using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Base class of the continuous probability distributions: density, cumulative
	/// distribution and its inverse.
	/// </summary>
	[Serializable]
	public abstract class ProbabilityDistribution : ICloneable
	{

		#region Abstract Methods

		/// <summary>
		/// Probability density at x.
		/// </summary>
		public abstract double PDF(double x);

		/// <summary>
		/// Probability that an observation falls in the interval [-&infin;,x].
		/// </summary>
		public abstract double CDF(double x);

		/// <summary>
		/// The value x such that the probability of an outcome less than x is p.
		/// </summary>
		public abstract double InverseCDF(double p);

		/// <summary>
		/// Returns a copy of this distribution.
		/// </summary>
		public abstract Object Clone();

		#endregion

		#region Protected Methods

		/// <summary>
		/// Solves CDF(x) = p for x inside a bracket [lo, hi] whose CDF values enclose p.
		/// </summary>
		/// <remarks>
		/// Bisection keeps the root bracketed and halves the interval until it is as narrow
		/// as the doubles around the root allow, so a monotone CDF always gives its quantile.
		/// </remarks>
		/// <param name="p">A probability.</param>
		/// <param name="lo">Lower end of the bracket; CDF(lo) &lt;= p.</param>
		/// <param name="hi">Upper end of the bracket; CDF(hi) &gt;= p.</param>
		/// <returns>The quantile at p.</returns>
		protected double InverseCdfUsingBracket(double p, double lo, double hi)
		{
			if (lo > hi)
			{
				double t = lo;
				lo = hi;
				hi = t;
			}
			// The search stops at full double precision, or at a width far below the bracket's
			// own scale when the root lies at or near zero.
			double tolerance = 1e-17 * (hi - lo);
			while (hi - lo > tolerance && hi - lo > 2e-16 * (Math.Abs(lo) + Math.Abs(hi)))
			{
				double mid = 0.5 * (lo + hi);
				double c = CDF(mid);
				if (c < p)
				{
					lo = mid;
				}
				else if (c > p)
				{
					hi = mid;
				}
				else
				{
					return mid;
				}
			}
			return 0.5 * (lo + hi);
		}

		#endregion

	} // End of class ProbabilityDistribution

} // End of namespace CenterSpace.NMath.Stats
