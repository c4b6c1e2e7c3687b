using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
	/// <summary>
	/// Triangular Distribution.
	/// <para></para>
	/// <para>
	/// The random variable <code>X</code> has the triangular distribution
	/// if <code>X</code> has one of the three different densities below,
	/// depending on where <code>x</code> lies.
	/// </para>
	/// <para>
	/// <img src = "images/triangular_equation.gif">
	/// </para>
	/// 
	/// </summary>
	///
	/// <remarks>
	/// The two-parameter triangular distribution is sometimes reduced to
	/// one parameter by arbitrarily setting<code> b</code> to <code>1</code>.
	/// To accommodate this, the convenience constructor
	/// <see cref="TriangularDistribution()"/> creates a one-parameter
	/// triangular distribution with density
	/// <img src = "images/triangular_equation_a.gif">
	///
	/// .
	/// </remarks>
	///
	[Serializable]
	public class TriangularDistribution : ProbabilityDistribution, IRandomVariableMoments
	{
		#region Constructors

		/// <summary>
		/// Initializes a new <see cref="TriangularDistribution"/> with
		/// specified lower and upper limits.
		/// </summary>
		/// <remarks>
		/// Creates a symmetric distribution with the mode in the center.
		/// </remarks>
		/// <param name="lowerLimit">lower limit of the distribution.</param>
		/// <param name="upperLimit">upper limit of the distribution.</param>
		/// <exception cref="InvalidArgumentException">Thrown when
		/// the lower limit is equal to the upper limit.</exception>
		///
		public TriangularDistribution(double lowerLimit, double upperLimit)
		{
			// Without a mode the distribution is symmetric, with the mode at the midpoint of the
			// limits.
			initSymmetric(lowerLimit, upperLimit);
		}

		/// <summary>
		/// Initializes a unit triangular distribution.
		/// </summary>
		/// <see cref="TriangularDistribution"/>
		///
		public TriangularDistribution()
			: this(0, 1)
		{}

		/// <summary>
		/// Initializes a new <see cref="TriangularDistribution"/> with
		/// specified lower limit, upper limit, and mode.
		/// </summary>
		/// <param name="lowerLimit">lower limit of the distribution.</param>
		/// <param name="upperLimit">upper limit of the distribution.</param>
		/// <param name="mode">mode of the distribution.</param>
		///
		/// <exception cref="InvalidArgumentException">Thrown when
		/// the lower limit is equal to the upper limit, or
		/// the mode is not greater than or equal to the lower limit or is
		/// not less than or equal to the upper limit.</exception>
		///
		public TriangularDistribution(double lowerLimit, double upperLimit, double mode)
		{
			SetParameters(lowerLimit, upperLimit, mode);
		}

		#endregion
		#region Properties


		/// <summary>
		/// Returns the mean of the probability distribution.
		/// </summary>
		/// <value>The mean of the probability distribution.</value>
		///
		public double Mean
		{
			get { return mean_; }
		}

		/// <summary>
		/// Returns the variance of the probability distribution.
		/// </summary>
		/// <value>The variance of the probability distribution.</value>
		///
		public double Variance
		{
			get { return variance_; }
		}

		/// <summary>
		/// Returns the kurtosis of the probability distribution.
		/// </summary>
		/// <value>The kurtosis of the probability distribution.</value>
		///
		public double Kurtosis
		{
			get { return kurtosis_; }
		}

		/// <summary>
		/// Returns the skewness of the probability distribution.
		/// </summary>
		/// <value>The skewness of the probability distribution.</value>
		///
		public double Skewness
		{
			get { return skewness_; }
		}


		/// <summary>
		/// Gets the distribution lower limit.
		/// </summary>
		/// <value>The distribution lower limit.</value>
		///
		public double LowerLimit
		{
			get { return a_; }
		}


		/// <summary>
		/// Gets the distribution upper limit.
		/// </summary>
		/// <value>The distribution upper limit.</value>
		///
		public double UpperLimit
		{
			get { return b_; }
		}

		/// <summary>
		/// Gets the distribution mode.
		/// </summary>
		/// <value>The distribution mode.</value>
		///
		public double Mode
		{
			get { return c_; }
		}

		#endregion
		#region Methods

		/// <summary>
		/// Calculates the Triangular distribution CDF at the given quantile.
		/// </summary>
		/// 
		/// <param name="x">quantile.</param>
		///
		/// <returns>the probability that a quantile <code>y</code> is
		/// less than or equal to <code>x</code>.</returns>
		///
		public override double CDF(double x)
		{
			// Outside the limits the CDF is clamped to exactly 0 or 1, so the divisions below
			// never see a point off the support.
			if (x <= a_)
				return 0;
			if (x >= b_)
				return 1;

			double z;
			if (x <= c_)
			{
				z=x - a_;
				// On the rising side the CDF is (x-a)^2/((b-a)(c-a)); for a=0, b=2, c=1, x=0.5
				// this is 0.25/2 = 0.125.
				return z * z / d_left_;
			}
			z=b_ - x;
			// On the falling side it is one minus the mirrored area from the upper limit; the two
			// pieces meet at the mode.
			return 1 - z * z / d_right_;
		}

		/// <summary>
		/// Calculates the quantile at the given Triangular distribution
		/// probability.
		/// </summary>
		/// <param name="p">probability; must be between zero and one,
		/// inclusive.</param>
		///
		/// <returns>the quantile such that returned quantile has the
		/// probability <code>p</code> of being less than or equal to
		/// that quantile.</returns>
		///
		public override double InverseCDF(double p)
		{
			if (p < 0.0 || p > 1.0)
			{
				return Double.NaN;
			}
			// CDF(c_) equals (c-a)/(b-a), the mass left of the mode, which decides which branch of
			// the quadratic to invert.
			if (p <= CDF(c_))
			{
				// This inverts p = (x-a)^2/d_left_; p = 0 gives the lower limit.
				return Math.Sqrt(d_left_ * p) + a_;
			}
			// This inverts the falling side; p = 1 gives the upper limit.
			return b_ - Math.Sqrt(d_right_ * (1.0 - p));
		}

		/// <summary>
		/// Calculates the Triangular distribution PDF value at the
		/// specifed x-coordinate.
		/// </summary>
		/// <param name="x">quantile at which to calculate the Triangular
		/// distribution PDF value.</param>
		///
		/// <returns>the Triangular distribution PDF value at the specified
		/// x-coordinate.</returns>
		///
		public override double PDF(double x)
		{
			if (x < a_ || x > b_)
			{
				return 0.0;
			}
			else if (x == c_)
			{
				// At the mode the density reaches its peak 2/(b-a), which also covers a mode equal
				// to either limit, where one of the side formulas would divide by zero.
				return 2.0 / intervalLength_;
			}
			else if (x < c_)
			{
				return 2.0 * (x - a_) / d_left_;
			}
			else
			{
				return 2.0 * (b_ - x) / d_right_;
			}
		}

		/// <summary>
		/// Sets the lower limit, upper limit, and mode of the distribution.
		/// </summary>
		/// <param name="lowerLimit">lower limit of the distribution.</param>
		/// <param name="upperLimit">upper limit of the distribution.</param>
		/// <param name="mode">mode of the distribution.</param>
		///
		public void SetParameters(double lowerLimit, double upperLimit, double mode)
		{
			// init orders the limits and rejects equal ones, so a_ < b_ holds before the mode is
			// checked against them.
			init(lowerLimit, upperLimit);
			if (mode < a_ || mode > b_)
			{
				throw new InvalidArgumentException(
				  String.Format(
					"The distribution mode, {0}, must be between {1} and {2}.",mode,a_,b_));
			}
			c_ = mode;
			intervalLength_ = b_ - a_;
			// d_left_ or d_right_ is zero when the mode sits on a limit; CDF and PDF avoid those
			// divisions by their earlier branches.
			d_left_ = intervalLength_ * (c_ - a_);
			d_right_ = intervalLength_ * (b_ - c_);
			// Moments are cached here, so every path that changes a_, b_ or c_ must end by calling
			// this.
			setMoments();
		}

		#endregion

		#region Overrides of NamedProbabilityDistribution

		/// <summary>
		/// Returns a copy of this <see cref="TriangularDistribution"/>.
		/// </summary>
		/// <returns>The cloned <see cref="TriangularDistribution"/>.</returns>
		///
		public override Object Clone()
		{
			return new TriangularDistribution(a_, b_, c_);
		}

		/// <summary>
		/// Returns a string that represents the current Object.
		/// </summary>
		/// <returns>A representation of the Object state.</returns>
		public override String ToString()
		{
			return String.Format("Triangular Distribution w/ Lower Limit = {0}, Upper Limit = {1}, and Mode = {2}",
			  a_,b_,c_);
		}

		#endregion

		#region Private Methods

		#region Serialization

		/// <summary>
		/// Serialization callback.
		/// </summary>
		/// <param name="ctx">A valid StreamingContext object.</param>
		///
		[System.Runtime.Serialization.OnDeserialized]
		public void OnDeserialized(System.Runtime.Serialization.StreamingContext ctx)
		{
			// Only the three parameters need to be meaningful after deserialization; rerunning
			// SetParameters rebuilds the derived fields and moments.
			SetParameters(a_, b_, c_);
		}

		#endregion

		private void setMoments()
		{
			// For a=0, b=2, c=1 the mean is 1 and the variance (5-2)/18 = 1/6.
			mean_ = (a_ + b_ + c_) / 3;

			double sos = a_ * a_ + b_ * b_ + c_ * c_;
			double xy = a_ * b_ + c_ * (a_ + b_);
			variance_ = (sos - xy) / 18;

			double s2 = Math.Sqrt(2);
			double p1 = s2 * (a_ + b_ - 2 * c_) * (2 * a_ - b_ - c_) * (a_ - 2 * b_ + c_);
			double p2 = 18 * variance_;
			double p3 = 5.0 * Math.Sqrt(p2 * p2 * p2);
			// A symmetric triangle gives p1 = 0 and thus zero skewness; p2 is 18 times the
			// variance, so p3 = 5 * p2^(3/2).
			skewness_ = p1 / p3;
		}

		private void init(double lowerLimit, double upperLimit)
		{
			if (lowerLimit < upperLimit)
			{
				a_ = lowerLimit;
				b_ = upperLimit;
			}
			else if (upperLimit < lowerLimit)
			{
				a_ = upperLimit;
				b_ = lowerLimit;
			}
			else
				throw new InvalidArgumentException(
				  "Both limits of Triangular distribution are the same.");
		}

		private void initSymmetric(double lowerLimit, double upperLimit)
		{
			double mode = (lowerLimit + upperLimit) / 2;
			SetParameters(lowerLimit, upperLimit, mode);
		}

		#endregion

		#region Private Fields

		// members of the distribution
		private double a_;
		private double b_;
		private double c_;

		// ancillary members
		private double intervalLength_;
		private double d_left_;
		private double d_right_;

		// moments
		private double mean_;
		private double variance_;
		private double skewness_;
		/// <summary>
		/// The excess kurtosis of any triangular distribution is the constant -3/5, so it is not
		/// recomputed with the parameters.
		/// </summary>
		private double kurtosis_ = -0.6;

		#endregion
	}
}
