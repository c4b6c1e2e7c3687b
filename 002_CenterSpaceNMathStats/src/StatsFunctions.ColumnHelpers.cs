/*
 * Helpers that each fill one column or row of a covariance or correlation matrix, computing only
 * entries to the right of the diagonal and mirroring them so the result stays symmetric. Because a
 * covariance column reads every later centered column, all columns must be centered before any
 * covariance column is computed.
 */
using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
	/// <summary> Collection of static functions for Stats.
	/// </summary>
	///
	public partial class StatsFunctions : NMathFunctions
	{
		private sealed partial class CovarianceWorker
		{
			internal void CenterColumn( int col )
			{
				centered[ allRows, col ] = data[ allRows, col ] - means[ col ];
			}

			internal void ComputeCovarianceColumn( int col )
			{
				double ss = NMathFunctions.SumOfSquares( centered[ allRows, col ] );
				if ( bias == BiasType.Biased )
				{
					// Biased divides by the row count, otherwise by one less: a sum of squares of
					// 8 over 5 rows gives 1.6 or 2.0.
					covariance[ col, col ] = ss / data.Rows;
				}
				else
				{
					covariance[ col, col ] = ss / ( data.Rows - 1 );
				}
				for ( int j = col + 1; j < data.Cols; j++ )
				{
					double prod = NMathFunctions.Sum( centered[ allRows, col ] * centered[ allRows, j ] );
					if ( bias == BiasType.Biased )
					{
						covariance[ col, j ] = prod / data.Rows;
					}
					else
					{
						covariance[ col, j ] = prod / ( data.Rows - 1 );
					}
					// Mirroring here means each off-diagonal pair is computed once, by the
					// lower-numbered column.
					covariance[ j, col ] = covariance[ col, j ];
				}
			}
		}

		[Serializable]
		private sealed class LambdaCache
		{
			public static Func<double, bool> NegativeTest;
			public static Func<double, bool> BelowZeroTest;
			public static readonly LambdaCache Instance = new LambdaCache();

			/// <summary>
			/// Zero and NaN both return false.
			/// </summary>
			internal bool IsNegative( double x )
			{
				return x < 0.0;
			}

			internal bool IsBelowZero( double x )
			{
				return x < 0.0;
			}
		}

		private sealed class CorrelationWorker
		{
			public DoubleMatrix correlations;
			public int[][] groupIndices;
			public DoubleMatrix data;

			internal void ComputeCorrelationRow( int row )
			{
				for ( int j = row + 1; j < data.Cols; j++ )
				{
					// Diagonal entries are not set by this loop.
					correlations[ row, j ] = StatsFunctions.Correlation( groupIndices[ row ], groupIndices[ j ] );
					correlations[ j, row ] = correlations[ row, j ];
				}
			}
		}
	}
}
