using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

	/// <summary>
	/// Student's t distribution.
	/// </summary>
	/// 
	/// <remarks>
	/// <para>
	/// As the degrees of freedom parameter increases, the Student's t
	/// distribution approximates the Normal distribution.
	///</para>
	///
	/// </remarks>
	/// 
	[Serializable]
	public class TDistribution : ProbabilityDistribution, IRandomVariableMoments
	{

		#region Constructors

		/// <summary>
		/// Initialize a t distribution with the specifed degrees of freedom.
		/// </summary>
		/// 
		/// <param name="df">degrees of freedom. </param> 
		///
		public TDistribution(double df)
		{
			DegreesOfFreedom = df;
		}

		/// <summary>
		/// Initialize a t distribution with one degree of freedom.
		/// </summary>
		/// 
		public TDistribution()
			: this(1)
		{}

		#endregion

		#region Properties

		/// <summary>
		/// Gets or sets the degrees of freedom.
		/// </summary>
		/// <value>The degrees of freedom.</value>
		public double DegreesOfFreedom
		{
			get { return degreesOfFreedom_; }
			set
			{
				// Zero or negative degrees of freedom would make the density and CDF formulas
				// meaningless, so both are rejected here; fractional values are allowed.
				if (value <= 0)
				{
					throw new InvalidArgumentException(
					  String.Format("Degrees of freedom, {0}, must be greater than zero.",value));
				}
				degreesOfFreedom_ = value;
			}
		}

		/// <summary>
		/// Returns the mean of the probability distribution.
		/// </summary>
		/// <value>The mean of the probability distribution.</value>
		public double Mean
		{
			get
			{
				// The mean is defined only for more than one degree of freedom; with df at or
				// below 1 the tails are too heavy and NaN is returned.
				if (degreesOfFreedom_ > 1)
				{
					return 0.0;
				}
				return Double.NaN;
			}

		}

		/// <summary>
		/// Returns the variance of the probability distribution.
		/// </summary>
		/// <value>The variance of the probability distribution.</value>
		public double Variance
		{
			get
			{
				if (degreesOfFreedom_ > 2)
				{
					// For df above 2 the variance is df/(df-2); for example df = 5 gives 5/3.
					return degreesOfFreedom_/(degreesOfFreedom_-2);
				}
				else if (degreesOfFreedom_ > 1)
				{
					// This branch covers 1 < df <= 2, where the variance is infinite.
					return Double.PositiveInfinity;
				}
				return Double.NaN;
			}

		}

		/// <summary>
		/// Returns the skewness of the probability distribution.
		/// </summary>
		/// <value>The skewness of the probability distribution.</value>
		public double Skewness
		{
			get
			{
				return 0.0;
			}

		}

		/// <summary>
		/// Returns the kurtosis of the probability distribution. 
		/// </summary>
		/// <value>The kurtosis of the probability distribution.</value>
		public double Kurtosis
		{
			get
			{
				// Excess kurtosis 6/(df-4) exists only above 4 degrees of freedom; for example df
				// = 10 gives 1.
				if (degreesOfFreedom_ > 4)
				{
					return 6.0/(degreesOfFreedom_-4);
				}
				return Double.NaN;
			}

		}

		#endregion

		#region Methods

		/// <summary>
		/// Student's t PDF.
		/// </summary>
		/// <param name="t">the quantile whose probability (density)
		///  is to be evaluated. </param> 
		///
		/// <returns>Student's t pdf.</returns>
		///
		public override double PDF(double t)
		{
			double nu = degreesOfFreedom_; // folllowing convention
			double num = Math.Pow(nu/(nu + t*t),((1.0+nu)/2.0));
			// The normalising constant sqrt(nu)*B(nu/2, 1/2) makes the density integrate to one.
			double den = Math.Sqrt(nu)*SpecialFunctions.Beta((0.5*nu),0.5);
			return num/den;
		}

		/// <summary>
		/// Student's t CDF.
		/// </summary>
		/// <param name="z">the point at which the t CDF is to be 
		/// evaluated. </param>
		///
		/// <returns>The probability that a single observation from a 
		/// t distribution will fall in the interval [-&infin;,z].</returns>
		///
		public override double CDF(double z)
		{
			double df = degreesOfFreedom_;
			double v1 = df/2;
			// x maps |z| into (0,1]; at z = 0, x is 1 and a is 0.5, the median.
			double x = df/(df + z*z);
			// The regularised incomplete beta gives the mass of both tails beyond |z|, so half of
			// it is one tail and a is the CDF at |z|.
			double a = 1.0 - 0.5 * SpecialFunctions.IncompleteBeta(v1,0.5,x);
			if (z >= 0)
			{
				return a;
			}
			else
			{
				// By symmetry the CDF at a negative z is one minus the CDF at |z|.
				return 1.0 - a;
			}
		}

		/// <summary>
		/// Student's t inverse CDF. 
		/// </summary>
		/// <param name="p">A probability. </param>
		///
		/// <returns>The value x such that the probability of an outcome
		/// less than x is p, as given by Student's t distribution.</returns>
		///
		public override double InverseCDF(double p)
		{
			// Probabilities outside [0,1] give NaN rather than an exception.
			if (p < 0.0 || p > 1.0)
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

			double z0 = 0;
			// For df at or below 2 the variance is not a usable scale, so sqrt(3) is used as the
			// step size for the bracket search.
			double stddev = degreesOfFreedom_ > 2 ? Math.Sqrt(Variance) : Math.Sqrt(3);
			// A wide step of 15 standard deviations keeps the search loops short; for df = 5 the
			// step is about 19.4.
			double incr = 15.0*stddev;

			// locate z1, z2 such that z1 < z0 < z2
			// p must be in interval (CDF(z1),CDF(z2))

			double z1, z2;
			double c1 = CDF(z0);

			if (c1 > p) // we need to search to left
			{
				// Step left from zero until the CDF drops to p or below, so the last step brackets
				// the root.
				while (c1 > p)
				{
					z0 = z0 - incr;
					c1 = CDF(z0);
				}
				z2 = z0 + incr;
				z1 = z0;
			}
			else
			{
				// Step right until the CDF reaches p; the root then lies between z0 - incr and z0.
				while (c1 < p)
				{
					z0 = z0 + incr;
					c1 = CDF(z0);
				}
				z2 = z0;
				z1 = z0 - incr;
			}

			// The bracket [z1, z2] holds p between CDF(z1) and CDF(z2), which the base-class
			// solver relies on.
			return InverseCdfUsingBracket(p, z1, z2);
		}

		#endregion

		#region Overrides of NamedProbabilityDistribution

		/// <summary>
		/// Returns a copy of this <see cref="TDistribution"/>.
		/// </summary>
		/// <returns>The cloned <see cref="TDistribution"/>.</returns>
		public override Object Clone()
		{
			return new TDistribution(degreesOfFreedom_);
		}

		/// <summary>
		/// Returns a string that represents the current Object.
		/// </summary>
		/// <returns>A representation of the Object state.</returns>
		public override String ToString()
		{
			return String.Format("T Distribution w/ {0} DF", degreesOfFreedom_);
		}

		#endregion

		#region Private Fields

		private double degreesOfFreedom_;

		#endregion

	} // End of class TDistribution

} // End of namespace CenterSpace.NMath.Stats
