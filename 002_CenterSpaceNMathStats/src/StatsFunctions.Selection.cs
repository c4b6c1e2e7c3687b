using System;
using System.Collections.Generic;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
	public partial class StatsFunctions : NMathFunctions
	{
		/// <summary>
		/// Returns the k-th smallest value (k counts from 0) and, through next, the value
		/// that follows it in sorted order (the k-th itself when k is the last position).
		/// </summary>
		/// <remarks>
		/// Selection runs on a copy, so the caller's array keeps its order; the program
		/// reads a sorted array again after asking for its percentiles.
		/// </remarks>
		private static T QuickSelect<T>( T[] data, int k, out T next )
		{
			T[] a = (T[])data.Clone();
			Comparer<T> cmp = Comparer<T>.Default;
			int left = 0, right = a.Length - 1;
			while ( left < right )
			{
				// Hoare partition around the middle element.
				T pivot = a[ left + ( right - left ) / 2 ];
				int i = left, j = right;
				while ( i <= j )
				{
					while ( cmp.Compare( a[ i ], pivot ) < 0 ) i++;
					while ( cmp.Compare( a[ j ], pivot ) > 0 ) j--;
					if ( i <= j )
					{
						T t = a[ i ];
						a[ i ] = a[ j ];
						a[ j ] = t;
						i++;
						j--;
					}
				}
				// Now a[left..j] <= pivot <= a[i..right], with pivot-valued elements in between.
				if ( k <= j )
					right = j;
				else if ( k >= i )
					left = i;
				else
					break;
			}
			// Everything after position k is at least a[k], so the next order statistic is
			// the smallest of them.
			next = a[ k ];
			if ( k + 1 < a.Length )
			{
				next = a[ k + 1 ];
				for ( int m = k + 2; m < a.Length; m++ )
				{
					if ( cmp.Compare( a[ m ], next ) < 0 ) next = a[ m ];
				}
			}
			return a[ k ];
		}

		/// <summary>
		/// Linear interpolation at x between the points (xInf, yInf) and (xSup, ySup);
		/// yInf when both points share their position.
		/// </summary>
		private static double Interpolate( int xInf, int xSup, double yInf, double ySup, double x )
		{
			if ( xInf == xSup )
				return yInf;
			return yInf + ( x - xInf ) * ( ySup - yInf ) / ( xSup - xInf );
		}

		private sealed partial class CovarianceWorker
		{
			internal DoubleMatrix data;
			internal DoubleMatrix centered;
			internal DoubleMatrix covariance;
			internal Slice allRows;
			internal DoubleVector means;
			internal BiasType bias;
		}
	}
}
