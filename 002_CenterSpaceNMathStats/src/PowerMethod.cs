/*
 * Estimates the eigenvalue of largest magnitude of a square matrix, and its eigenvector, by power
 * iteration. CalculateDominantEigenvector repeatedly multiplies the current vector by the matrix,
 * rescales the product so that its largest-magnitude entry is 1, and stops when successive vectors
 * differ by less than Tolerance or the step count passes MaxIterations. The eigenvector,
 * eigenvalue, step count, status flag and message are kept in fields that the properties read
 * back. Each call overwrites the results of the previous one.
 */
using System;

namespace CenterSpace.NMath.Stats
{
	public class PowerMethod
	{
		private double tolerance;

		private int maxIterations;

		private CenterSpace.NMath.Core.DoubleVector dominantEigenvector;

		private double dominantEigenvalue;

		private bool isGood;

		private int numIterations;

		private string message;

		/// <summary>
		/// Used by the constructors that omit a value. These fields are static and not readonly, so
		/// changing one affects every instance created afterwards.
		/// </summary>
		public static double DEFAULT_TOLERANCE = 1e-08;

		public static int DEFAULT_MAX_ITERATIONS = 1000;

		public double Tolerance
		{
			get
			{
				return this.tolerance;
			}
			set
			{
				if (value <= 0)
				{
					throw new CenterSpace.NMath.Core.InvalidArgumentException(App.Numerics.Messages.GetString(19655));
				}
				this.tolerance = value;
			}
		}

		public int MaxIterations
		{
			get
			{
				return this.maxIterations;
			}
			set
			{
				if (value <= 0)
				{
					throw new CenterSpace.NMath.Core.InvalidArgumentException(App.Numerics.Messages.GetString(19708));
				}
				this.maxIterations = value;
			}
		}

		public CenterSpace.NMath.Core.DoubleVector DominantEigenvector
		{
			get
			{
				return this.dominantEigenvector;
			}
		}

		public double DominantEigenvalue
		{
			get
			{
				return this.dominantEigenvalue;
			}
		}

		public bool IsGood
		{
			get
			{
				return this.isGood;
			}
		}

		public string Message
		{
			get
			{
				return this.message;
			}
		}

		public int NumIterations
		{
			get
			{
				return this.numIterations;
			}
		}

		public PowerMethod()
		{
			this.tolerance = CenterSpace.NMath.Stats.PowerMethod.DEFAULT_TOLERANCE;
			this.maxIterations = CenterSpace.NMath.Stats.PowerMethod.DEFAULT_MAX_ITERATIONS;
		}

		public PowerMethod(double tolerance, int maxIterations)
		{
			this.tolerance = tolerance;
			this.maxIterations = maxIterations;
		}

		public PowerMethod(double tolerance)
		{
			this.tolerance = tolerance;
			this.maxIterations = CenterSpace.NMath.Stats.PowerMethod.DEFAULT_MAX_ITERATIONS;
		}

		public PowerMethod(int maxIterations)
		{
			this.maxIterations = maxIterations;
			this.tolerance = CenterSpace.NMath.Stats.PowerMethod.DEFAULT_TOLERANCE;
		}

		/// <summary>
		/// Throws if A is not square. Otherwise it returns IsGood and leaves the results in the
		/// properties.
		/// </summary>
		public bool CalculateDominantEigenvector(CenterSpace.NMath.Core.DoubleMatrix A)
		{
			if (A.Rows != A.Cols)
			{
				throw new CenterSpace.NMath.Core.InvalidArgumentException(App.Numerics.Messages.GetString(19771));
			}
			this.isGood = true;
			this.message = App.Numerics.Messages.GetString(6700);
			// The iteration starts from an all-ones vector. dominantEigenvector is separate
			// storage that receives each product.
			CenterSpace.NMath.Core.DoubleVector previous = new CenterSpace.NMath.Core.DoubleVector(A.Rows, 1.0);
			this.dominantEigenvector = new CenterSpace.NMath.Core.DoubleVector(A.Rows);
			CenterSpace.NMath.Core.Slice all = new CenterSpace.NMath.Core.Slice(0, previous.Length);
			this.numIterations = 0;
			double change = 0.0;
			while (true)
			{
				// The limit is checked before each multiply. numIterations counts only the steps
				// that did not converge.
				if (this.numIterations > this.maxIterations)
				{
					string limitMessage = App.Numerics.Messages.GetString(19848) + this.numIterations + App.Numerics.Messages.GetString(19895) + this.tolerance + App.Numerics.Messages.GetString(19942) + change + App.Numerics.Messages.GetString(19963) + previous.TwoNorm();
					if (this.isGood)
					{
						this.isGood = false;
						this.message = limitMessage;
						break;
					}
					this.message += App.Numerics.Messages.GetString(19984);
					this.message += limitMessage;
					break;
				}
				else
				{
					App.Numerics.MatrixVectorHelpers.MultiplyVector(A, previous, this.dominantEigenvector);
					// The estimate is the entry of largest absolute value, sign included, and
					// dividing by it makes that entry exactly 1. For example, with A =
					// [[2,0],[0,1]] and start {1,1}, the product {2,1} gives eigenvalue 2, vector
					// {1,0.5} and change 0.5; the next step gives {1,0.25} and change 0.25.
					int maxIndex = CenterSpace.NMath.Core.NMathFunctions.MaxAbsIndex(this.dominantEigenvector);
					this.dominantEigenvalue = this.dominantEigenvector[maxIndex];
					this.dominantEigenvector.Scale(1 / this.dominantEigenvalue);
					change = App.Numerics.MatrixVectorHelpers.EuclideanDistance(previous, this.dominantEigenvector);
					if (change < this.tolerance)
					{
						break;
					}
					// The values are copied into previous rather than the reference being shared,
					// so the next MultiplyVector reads and writes different vectors.
					previous[all] = this.dominantEigenvector;
					this.numIterations++;
				}
			}
			// A zero product makes the divisor 0, and 0 * (1/0) is NaN. This check therefore
			// overrides a converged result with a failure.
			if (CenterSpace.NMath.Stats.PowerMethod.ContainsNaN(this.dominantEigenvector))
			{
				this.message = App.Numerics.Messages.GetString(19987);
				this.isGood = false;
			}
			return this.isGood;
		}

		/// <summary>
		/// Linear scan that stops at the first NaN.
		/// </summary>
		private static bool ContainsNaN(CenterSpace.NMath.Core.DoubleVector vector)
		{
			for (int i = 0; i < vector.Length; i++)
			{
				if (double.IsNaN(vector[i]))
				{
					return true;
				}
			}
			return false;
		}
	}
}
