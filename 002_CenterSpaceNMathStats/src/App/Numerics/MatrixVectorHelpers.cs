/*
 * Static helpers over NMath matrices and vectors: scaling columns by their sample standard
 * deviation, centering columns or vector elements on their mean, subtracting one matrix from
 * another column by column, scaling a vector to unit length, Euclidean distance, and a
 * matrix-vector product written into a vector the caller supplies. Size checks throw
 * MismatchedSizeException before any element is touched. PowerMethod in this program uses
 * MultiplyVector and EuclideanDistance for each step of its iteration.
 */
using System;
using CenterSpace.NMath.Core;

namespace App.Numerics
{
	internal class MatrixVectorHelpers
	{
		public MatrixVectorHelpers()
		{
		}
		/// <summary>
		/// Divides each column by its unbiased (n-1) sample standard deviation; for example the
		/// column {2,4,6} has variance (4+0+4)/2 = 4 and sd 2, and becomes {1,2,3}.
		/// </summary>
		public static void NormalizeColumns(CenterSpace.NMath.Core.DoubleMatrix matrix)
		{
			// With one row the n-1 divisor is zero, so the matrix is returned unchanged. Zero rows
			// are handled the same way.
			if (matrix.Rows <= 1)
			{
				return;
			}
			for (int iCol = 0; iCol < matrix.Cols; iCol++)
			{
				double sd = System.Math.Sqrt(CenterSpace.NMath.Stats.StatsFunctions.Variance(matrix.Col(iCol), CenterSpace.NMath.Stats.BiasType.Unbiased));
				// A constant column has sd 0 and is left unscaled rather than divided by zero.
				if (sd > 0)
				{
					matrix.Col(iCol).Scale(1 / sd);
				}
			}
		}
		/// <summary>
		/// Works on a clone and returns it, so the input matrix is unchanged; means are read from
		/// the original, so for example the column {1,3} becomes {-1,1}.
		/// </summary>
		public static CenterSpace.NMath.Core.DoubleMatrix CenterColumns(CenterSpace.NMath.Core.DoubleMatrix matrix)
		{
			CenterSpace.NMath.Core.DoubleMatrix centered = (CenterSpace.NMath.Core.DoubleMatrix)matrix.Clone();
			for (int iCol = 0; iCol < matrix.Cols; iCol++)
			{
				double mean = CenterSpace.NMath.Core.NMathFunctions.Mean(matrix.Col(iCol));
				for (int iRow = 0; iRow < matrix.Rows; iRow++)
				{
					centered[iRow, iCol] -= mean;
				}
			}
			return centered;
		}
		/// <summary>
		/// Subtracts right from left element by element, storing the result in left and leaving
		/// right unchanged. Both dimensions must match.
		/// </summary>
		public static void SubtractColumnwise(CenterSpace.NMath.Core.DoubleMatrix left, CenterSpace.NMath.Core.DoubleMatrix right)
		{
			if (left.Cols != right.Cols || left.Rows != right.Rows)
			{
				throw new CenterSpace.NMath.Core.MismatchedSizeException(Messages.GetString(19562), left.Rows, left.Cols, right.Rows, right.Cols);
			}
			for (int iCol = 0; iCol < left.Cols; iCol++)
			{
				CenterSpace.NMath.Core.NMathKernel.Kernel.Subtract(left.Rows, left.Col(iCol).DataBlock, left.Col(iCol).Stride, right.Col(iCol).DataBlock, right.Col(iCol).Stride);
			}
		}
		public static void CenterElements(CenterSpace.NMath.Core.DoubleVector vector)
		{
			// The mean is taken once before the loop, so every element is shifted by the mean of
			// the original values.
			double mean = CenterSpace.NMath.Core.NMathFunctions.Mean(vector);
			for (int i = 0; i < vector.Length; i++)
			{
				vector[i] -= mean;
			}
		}
		/// <summary>
		/// Scales the vector in place to two-norm 1 and returns the same instance; for example
		/// {3,4} has norm 5 and becomes {0.6,0.8}. A null or empty vector is returned as it is.
		/// </summary>
		public static CenterSpace.NMath.Core.DoubleVector Normalize(CenterSpace.NMath.Core.DoubleVector vector)
		{
			if (vector == null || vector.Length == 0)
			{
				return vector;
			}
			double alpha = 1 / vector.TwoNorm();
			vector.Scale(alpha);
			return vector;
		}
		/// <summary>
		/// Square root of the sum of squared element differences; for example {0,0} and {3,4} give
		/// sqrt(9+16) = 5.
		/// </summary>
		public static double EuclideanDistance(CenterSpace.NMath.Core.DoubleVector vector, CenterSpace.NMath.Core.DoubleVector other)
		{
			if (vector.Length != other.Length)
			{
				throw new CenterSpace.NMath.Core.MismatchedSizeException(Messages.GetString(19595), vector.Length, other.Length);
			}
			double sumOfSquares = 0;
			for (int i = 0; i < vector.Length; i++)
			{
				double diff = vector[i] - other[i];
				sumOfSquares += diff * diff;
			}
			return System.Math.Sqrt(sumOfSquares);
		}
		/// <summary>
		/// Writes left times vector into result, which must already have left.Rows elements; vector
		/// must have left.Cols elements.
		/// </summary>
		public static void MultiplyVector(CenterSpace.NMath.Core.DoubleMatrix left, CenterSpace.NMath.Core.DoubleVector vector, CenterSpace.NMath.Core.DoubleVector result)
		{
			if (left.Cols != vector.Length)
			{
				throw new CenterSpace.NMath.Core.MismatchedSizeException(Messages.GetString(19610), left.Cols, vector.Length);
			}
			if (left.Rows != result.Length)
			{
				throw new CenterSpace.NMath.Core.MismatchedSizeException(Messages.GetString(19610), left.Rows, result.Length);
			}
			result.Set(Slice.All, 0);
			CenterSpace.NMath.Core.NMathKernel.Kernel.Product(left.Rows, left.Cols, left.DataBlock, left.RowStride, left.ColStride, vector.DataBlock, vector.Stride, result.DataBlock, result.Stride);
		}
	}
}
