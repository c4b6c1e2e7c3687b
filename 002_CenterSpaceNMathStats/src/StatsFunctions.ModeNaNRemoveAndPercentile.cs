using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
	/// <summary>NMath Statistical Functions.</summary>
	/// <remarks>
	/// StatsFunctions contains a varity of global functions that perform
	/// various statistical functions.  Use these functions to calculate the
	/// minimum or maximum values in a container, compute a percentile rank,
	/// etc.
	/// </remarks>
	///
	/// <example>
	/// This example calculates the minimum and maximum values of a matrix
	/// along each column.
	///
	/// <code>
	/// DoubleMatrix A = new DoubleMatrix("[107 1243 1897 1194;
	///                                    111 1734 1324 1717;
	///                                    109  687 1423 1297;
	///                                    108 1129 1198 1400;
	///                                    102 1136 1242 1532;
	///                                    102  667 1691 1705]");
	/// Console.WriteLine("A = \n{0}", A);
	/// Console.WriteLine("minValues = \n{0}", StatsFunctions.MinValue(A));
	/// Console.WriteLine("maxValues = \n{0}", StatsFunctions.MaxValue(A));
	/// </code>
	/// </example>
	public partial class StatsFunctions : NMathFunctions
	{
		#region Min value operations

		// Return the first index of where the minimum value occurrs.  
		// NaNs are ignored.
		//
		// It is non-trivial to transparently support DFNumericColumn, 
		// DFIntColumn and IDFColumn efficiently.  The current strategy
		// is to optimize for the typed columns and cast to double if 
		// a general column is passed.  This requires three pieces, a
		// typed method for numeric columns, a typed method for  integer
		// columns and one for the general case.  This allows us to avoid
		// a virtual method call for every element.  This strategy is repeated
		// for other operations as well.
		//
		// This code could be reduced by casting all columns to double
		// or be completely duplicated for each type, but these ways of 
		// handling multiple type would be far less efficient (either 
		// needlessly casting all columns to double or performing virtual 
		// method calls for every element).

		/// <summary>Calculate the minimum value of a data frame column.</summary>
		/// <remarks>
		/// <para>Computes the minimum value of a data frame column and returns 
		/// a zero-based index to the element having the minimum value. Missing values 
		/// and NaNs are ignored.</para>
		/// </remarks>
		public static int NaNMinIndex ( IDFColumn data )
		{
			// -1 stays the result when the column is empty or every entry is missing. Callers must
			// check for it before indexing.
			int minIndex = -1;
			// Starting at double.MaxValue lets the first non-missing element win the comparison. A
			// NaN that is not flagged missing fails every < test, so it is skipped as well.
			double minValue = double.MaxValue;
			double temp;

			if (data is DFNumericColumn)
			{
				DFNumericColumn col = (DFNumericColumn)data;

				for ( int i = 0; i < col.Count; i++ )
				{
					if ( col.IsMissing( i ) ) continue;

					// The strict < keeps the first index when the minimum value repeats.
					if ( col[i] < minValue )
					{
						minIndex = i;
						minValue = col[i];
					}
				}
			}
			else if (data is DFIntColumn)
			{
				DFIntColumn col = (DFIntColumn)data;
				for (int i = 0; i < col.Count; i++)
				{
					if (col.IsMissing(i)) continue;

					if (col[i] < minValue)
					{
						minIndex = i;
						minValue = col[i];
					}
				}
			}
			else
			{
				try
				{
					for ( int i = 0; i < data.Count; i++ )
					{
						if ( data.IsMissing( i ) ) continue;

						// ConvertToDouble may throw FormatException for an entry that cannot be
						// read as a number. That failure is reported as DataConversionException.
						temp = ConvertToDouble( data[ i ] );
						if ( temp < minValue )
						{
							minIndex = i;
							minValue = temp;
						}
					}
				}
				catch ( FormatException e )
				{
					throw new DataConversionException(
						"Missing Values not allowed in MinIndex"
						, DoubleType, e );
				}
		 }
			return minIndex;
		}


		/// <summary>Calculate the minimum value of a vector.</summary>
		/// <remarks>
		/// <para>Computes the minimum value of a vector.</para>
		/// </remarks>
		public static double MinValue( double[] data )
		{
			// This method has no missing or NaN handling. A NaN at data[0] stays the result,
			// because no later < comparison against NaN succeeds.
			if ( data.Length < 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "The vector is empty." );

			double minValue = data[ 0 ];
			for ( int i = 1; i < data.Length; i++ )
			{
				double temp = data[ i ];
				if ( temp < minValue ) minValue = temp;
			}
			return minValue;
		}


		/// <summary>Calculate the minimum value of an integer vector.</summary>
		/// <remarks>
		/// <para>Computes the minimum value of an integer vector.</para>
		/// </remarks>
		public static double MinValue( int[] data )
		{
			if ( data.Length < 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "The vector is empty." );

			int minValue = data[ 0 ];
			for ( int i = 1; i < data.Length; i++ )
			{
				int temp = data[ i ];
				if ( temp < minValue ) minValue = temp;
			}
			// The minimum is found in integer arithmetic and widened to double only once, on
			// return.
			return (double)minValue;
		}

		/// <summary>Calculate the minimum value of a data frame column.</summary>
		/// <remarks>
		/// <para>Computes the minimum value of a data frame column.</para>
		/// </remarks>
		public static double MinValue( IDFColumn data )
		{
			// Unlike NaNMinIndex, this overload does not consult IsMissing. Every entry, including
			// a missing one, takes part through its stored or converted value.
			if ( data.Count < 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "The vector is empty." );

			double minValue;
			if ( data is DFNumericColumn )
			{
				DFNumericColumn col = (DFNumericColumn)data;

				minValue = col[ 0 ];
				for ( int i = 1; i < col.Count; i++ )
				{
					if ( col[ i ] < minValue ) minValue = col[ i ];
				}
			}
			else if ( data is DFIntColumn )
			{
				DFIntColumn col = (DFIntColumn)data;

				minValue = col[ 0 ];
				for ( int i = 1; i < col.Count; i++ )
				{
					if ( col[ i ] < minValue ) minValue = col[ i ];
				}
			}
			else
			{
				try
				{
					minValue = ConvertToDouble( data[ 0 ] );
					for ( int i = 1; i < data.Count; i++ )
					{
						double temp = ConvertToDouble( data[ i ] );
						if ( temp < minValue ) minValue = temp;
					}
				}
				catch ( FormatException e )
				{
					throw new DataConversionException( 
						"Missing values not allowed in MinIndex", DoubleType, e );
				}
			}
			return minValue;
		}

		/// <summary>Calculate the minimum value of a vector ignoring NaNs</summary>
		/// <remarks>
		/// <para>Computes the minimum value of a vector.  NaNs are ignored.</para>
		/// </remarks>
		public static double NaNMinValue( double[] data )
		{
			if ( data.Length < 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "The vector is empty." );

			// If data[0] is NaN, the IsNaN(minValue) test lets the first non-NaN element replace
			// it. An all-NaN array returns NaN.
			double minValue = data[ 0 ];
			for ( int i = 1; i < data.Length; i++ )
			{
				double temp = data[ i ];
				if ( Double.IsNaN(temp) ) continue;

				if ( Double.IsNaN(minValue) || temp < minValue ) 
					minValue = temp;
			}
			return minValue;
		}

		/// <summary>Calculate the minimum value of a data frame column ignoring missing
		/// values and NaNs</summary>
		/// <remarks>
		/// <para>Computes the minimum value of a data frame column.  Missing values 
		/// and NaNs are ignored.</para>
		/// </remarks>
		public static double NaNMinValue( IDFColumn data )
		{
			if ( data.Count < 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "The vector is empty." );

			double minValue;
			if ( data is DFNumericColumn )
			{
				DFNumericColumn col = (DFNumericColumn)data;

				// NaN marks "no value seen yet". A column whose entries are all missing therefore
				// returns NaN instead of throwing.
				minValue = Double.NaN;
				for ( int i = 0; i < col.Count; i++ )
				{
					if ( col.IsMissing(i) )
						continue;

					if ( Double.IsNaN(minValue) || col[i] < minValue )
						minValue = col[i];
				}
			}
			else if ( data is DFIntColumn )
			{
				DFIntColumn col = (DFIntColumn)data;

				minValue = Double.NaN;
				for ( int i = 0; i < col.Count; i++ )
				{
					if ( col.IsMissing(i) )
						continue;

					if ( Double.IsNaN(minValue) || col[i] < minValue )
						minValue = col[i];
				}
			}
			else
			{
				minValue = Double.NaN;
				try
				{
					for ( int i = 0; i < data.Count; i++ )
					{
						if ( data.IsMissing( i ) ) continue;

						double temp = ConvertToDouble( data[ i ] );
						if ( Double.IsNaN(minValue) || temp < minValue ) 
							minValue = temp;
					}
				}
				catch ( FormatException e )
				{
					throw new DataConversionException( 
						"Missing values not allowed in MinIndex", DoubleType, e );
				}
			}
			return minValue;
		}

		#endregion

		#region Mode operations

		///<summary>Return the mode value of a vector.  If multiple modes exist, return
		/// the first.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static double Mode( DoubleVector data )
		{
			return Mode( data.ToArray() );
		}

		///<summary>Return the mode value of a vector.  If multiple modes exist, return
		/// the first.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static double Mode( double[] data )
		{
			// The unique values and their counts are kept in parallel arrays in order of first
			// appearance. The length is bounded by the input length, so no resizing is needed.
			// Each lookup is a linear scan, so the cost grows with n times the number of distinct
			// values.
			double[] uniqueValues = new double[ data.Length ];
			int[] valueCount = new int[ data.Length ];
			int uniqueValuesLength = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				// The search covers only the filled prefix, so the unused zeros at the end of
				// uniqueValues are never matched as data.
				int index = Array.IndexOf( uniqueValues, data[ i ], 0, uniqueValuesLength );
				if ( index >= 0 )
					valueCount[ index ]++;
				else
				{
					uniqueValues[ uniqueValuesLength ] = data[ i ];
					valueCount[ uniqueValuesLength ] = 1;
					uniqueValuesLength++;
				}
			}
			int maxCount = 0;
			int maxIndex = 0;
			for ( int i = 0; i < uniqueValuesLength; i++ )
			{
				// The strict > keeps the earliest-seen value on a tie in counts. That is why the
				// first of several modes is returned, and why the first element is returned when
				// all counts are 1.
				if ( valueCount[ i ] > maxCount )
				{
					maxCount = valueCount[ i ];
					maxIndex = i;
				}
			}
			return uniqueValues[ maxIndex ];
		}

		///<summary>Return the mode value of an integer vector.  If multiple modes exist, return
		/// the first.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static int Mode( int[] data )
		{
			int[] uniqueValues = new int[ data.Length ];
			int[] valueCount = new int[ data.Length ];
			int uniqueValuesLength = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				int index = Array.IndexOf( uniqueValues, data[ i ], 0, uniqueValuesLength );
				if ( index >= 0 )
					valueCount[ index ]++;
				else
				{
					uniqueValues[ uniqueValuesLength ] = data[ i ];
					valueCount[ uniqueValuesLength ] = 1;
					uniqueValuesLength++;
				}
			}
			int maxCount = 0;
			int maxIndex = 0;
			for ( int i = 0; i < uniqueValuesLength; i++ )
			{
				if ( valueCount[ i ] > maxCount )
				{
					maxCount = valueCount[ i ];
					maxIndex = i;
				}
			}
			return uniqueValues[ maxIndex ];
		}

		///<summary>Return the mode value of a IDFColumn.  If multiple modes exist, return
		/// the first.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static double Mode( IDFColumn data )
		{
			double[] uniqueValues = new double[ data.Count ];
			int[] valueCount = new int[ data.Count ];
			int uniqueValuesLength = 0;

			if (data is DFNumericColumn)
			{
				DFNumericColumn col = (DFNumericColumn)data;
				for ( int i = 0; i < col.Count; i++ )
				{
					int index = Array.IndexOf( uniqueValues, col[i], 0, uniqueValuesLength );
					if ( index >= 0 )
						valueCount[ index ]++;
					else
					{
						uniqueValues[ uniqueValuesLength ] = col[i];
						valueCount[ uniqueValuesLength ] = 1;
						uniqueValuesLength++;
					}
				}
			}
			else if (data is DFIntColumn)
			{
				DFIntColumn col = (DFIntColumn)data;
				for ( int i = 0; i < col.Count; i++ )
				{
					// The int is widened before the search so that it matches the double elements
					// stored in uniqueValues. An int boxed as object would not equal a boxed
					// double.
					int index = Array.IndexOf( uniqueValues, (double)col[i], 0, uniqueValuesLength );
					if ( index >= 0 )
						valueCount[ index ]++;
					else
					{
						uniqueValues[ uniqueValuesLength ] = col[i];
						valueCount[ uniqueValuesLength ] = 1;
						uniqueValuesLength++;
					}
				}
			}
			else
			{
				try
				{
					for ( int i = 0; i < data.Count; i++ )
					{
						double temp = ConvertToDouble( data[ i ] );
						int index = Array.IndexOf( uniqueValues, temp, 0, uniqueValuesLength );
						if ( index >= 0 )
							valueCount[ index ]++;
						else
						{
							uniqueValues[ uniqueValuesLength ] = temp;
							valueCount[ uniqueValuesLength ] = 1;
							uniqueValuesLength++;
						}
					}
				}
				catch ( FormatException e )
				{
					throw new DataConversionException( 
						"Invalid entries for type Double in Mode", DoubleType, e );
				}
			}
			int maxCount = 0;
			int maxIndex = 0;
			for ( int i = 0; i < uniqueValuesLength; i++ )
			{
				if ( valueCount[ i ] > maxCount )
				{
					maxCount = valueCount[ i ];
					maxIndex = i;
				}
			}
			return uniqueValues[ maxIndex ];
		}

		///<summary>Return the mode value of a vector.  If multiple modes exist, return
		/// the first.  NaN's are ignored.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static double NaNMode( DoubleVector data )
		{
			double[] uniqueValues = new double[ data.Length ];
			int[] valueCount = new int[ data.Length ];
			int uniqueValuesLength = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				// NaN entries are skipped before counting, so they can never become the mode.
				if ( Double.IsNaN(data[i]) ) continue;

				int index = Array.IndexOf( uniqueValues, data[ i ], 0, uniqueValuesLength );
				if ( index >= 0 )
					valueCount[ index ]++;
				else
				{
					uniqueValues[ uniqueValuesLength ] = data[ i ];
					valueCount[ uniqueValuesLength ] = 1;
					uniqueValuesLength++;
				}
			}
			int maxCount = 0;
			int maxIndex = 0;
			for ( int i = 0; i < uniqueValuesLength; i++ )
			{
				if ( valueCount[ i ] > maxCount )
				{
					maxCount = valueCount[ i ];
					maxIndex = i;
				}
			}
			return uniqueValues[ maxIndex ];
		}

		///<summary>Return the mode value of a vector.  If multiple modes exist, return
		/// the first.  NaN's are ignored.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static double NaNMode( double[] data )
		{
			double[] uniqueValues = new double[ data.Length ];
			int[] valueCount = new int[ data.Length ];
			int uniqueValuesLength = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( Double.IsNaN(data[i]) ) continue;

				int index = Array.IndexOf( uniqueValues, data[ i ], 0, uniqueValuesLength );
				if ( index >= 0 )
					valueCount[ index ]++;
				else
				{
					uniqueValues[ uniqueValuesLength ] = data[ i ];
					valueCount[ uniqueValuesLength ] = 1;
					uniqueValuesLength++;
				}
			}
			int maxCount = 0;
			int maxIndex = 0;
			for ( int i = 0; i < uniqueValuesLength; i++ )
			{
				if ( valueCount[ i ] > maxCount )
				{
					maxCount = valueCount[ i ];
					maxIndex = i;
				}
			}
			return uniqueValues[ maxIndex ];
		}

		///<summary>Return the mode value of a vector.  If multiple modes exist, return
		/// the first.  Missing values and NaN's are ignored.</summary>
		///<remarks>
		///<para>The mode is the element that occurs most often in a vector.  If no
		///element is repeated, the first element is returned.
		///</para>
		///</remarks>
		public static double NaNMode( IDFColumn data )
		{
			double[] uniqueValues = new double[ data.Count ];
			int[] valueCount = new int[ data.Count ];
			int uniqueValuesLength = 0;
			
			if (data is DFNumericColumn)
			{
				DFNumericColumn col = (DFNumericColumn)data;
				for ( int i = 0; i < col.Count; i++ )
				{
					// In a typed column, IsMissing is the only filter applied. Values are counted
					// through the typed indexer, with no per-element conversion.
					if (col.IsMissing(i)) continue;

					int index = Array.IndexOf( uniqueValues, col[i], 0, uniqueValuesLength );
					if ( index >= 0 )
						valueCount[ index ]++;
					else
					{
						uniqueValues[ uniqueValuesLength ] = col[i];
						valueCount[ uniqueValuesLength ] = 1;
						uniqueValuesLength++;
					}
				}
			}
			else if (data is DFIntColumn)
			{
				DFIntColumn col = (DFIntColumn)data;
				for ( int i = 0; i < col.Count; i++ )
				{
					if (col.IsMissing(i)) continue;

					int index = Array.IndexOf( uniqueValues, (double)col[i], 0, uniqueValuesLength );
					if ( index >= 0 )
						valueCount[ index ]++;
					else
					{
						uniqueValues[ uniqueValuesLength ] = col[i];
						valueCount[ uniqueValuesLength ] = 1;
						uniqueValuesLength++;
					}
				}
			}
			else
			{
				try
				{
					for ( int i = 0; i < data.Count; i++ )
					{
						if ( data.IsMissing( i ) ) continue;

						double temp = ConvertToDouble( data[ i ] );
						int index = Array.IndexOf( uniqueValues, temp, 0, uniqueValuesLength );
						if ( index >= 0 )
							valueCount[ index ]++;
						else
						{
							uniqueValues[ uniqueValuesLength ] = temp;
							valueCount[ uniqueValuesLength ] = 1;
							uniqueValuesLength++;
						}
					}
				}
				catch ( FormatException e )
				{
					throw new DataConversionException( 
						"Invalid entries for type Double in Mode", DoubleType, e );
				}
			}
			int maxCount = 0;
			int maxIndex = 0;
			for ( int i = 0; i < uniqueValuesLength; i++ )
			{
				if ( valueCount[ i ] > maxCount )
				{
					maxCount = valueCount[ i ];
					maxIndex = i;
				}
			}
			return uniqueValues[ maxIndex ];
		}

		#endregion


		#region NaNCount operations

		///<summary>Return a boolean indicating if any NaNs are in a vector.</summary>
		///<returns>A bool.</returns>
		public static bool NaNCheck ( DoubleVector data )
		{
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( Double.IsNaN( data[ i ] ) ) return true;
			}
			return false;
		}

		///<summary>Return a boolean indicating if any NaNs are in a vector.</summary>
		///<returns>A bool.</returns>
		public static bool NaNCheck ( double[] data )
		{
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( Double.IsNaN( data[ i ] ) ) return true;
			}
			return false;
		}

		/// <summary>Return a boolean indicating if a data frame column contains missing values.</summary>
		/// <returns>A bool.</returns>
		public static bool NaNCheck ( IDFColumn data )
		{
			// For a column, only the IsMissing flag is checked, not NaN in the value itself.
			for ( int i = 0; i < data.Count; i++ )
			{
				if ( data.IsMissing( i ) ) return true;
			}
			return false;
		}

		#endregion


		#region NaNRemove operations

		///<summary>Remove NaNs from a vector.</summary>
		///<returns>A new vector with all NaNs removed.</returns>
		public static DoubleVector NaNRemove ( DoubleVector data )
		{
			int numNaNs = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( Double.IsNaN( data[ i ] ) ) numNaNs++;
			}
			// The first pass counts NaNs so the result can be allocated at its exact size. The
			// second pass then fills it in order, and j ends equal to the new length.
			DoubleVector newData = new DoubleVector( data.Length - numNaNs );
			int j = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( !Double.IsNaN( data[ i ] ) )
				{
					newData[ j ] = data[ i ];
					j++;
				}
			}
			return newData;
		}

		///<summary>Remove NaNs from a vector.</summary>
		///<returns>A new vector with all NaNs removed.</returns>
		public static double[] NaNRemove ( double[] data )
		{
			int numNaNs = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( Double.IsNaN( data[ i ] ) ) numNaNs++;
			}
			double[] newData = new double[ data.Length - numNaNs ];
			int j = 0;
			for ( int i = 0; i < data.Length; i++ )
			{
				if ( !Double.IsNaN( data[ i ] ) )
				{
					newData[ j ] = data[ i ];
					j++;
				}
			}
			return newData;
		}

		/// <summary>Remove any missing values from a data frame column.</summary>
		/// <remarks>
	  /// <para>Missing values are removed by copying all non-missing values 
	  /// into the front of the new column, then clipping off the remaining
	  /// missing values. The size of the returned column may be smaller.</para>
	  /// </remarks>
		/// <returns>A new column with missing values removed.</returns>
		public static IDFColumn NaNRemove ( IDFColumn data )
		{
			// The clone supplies a column of the same concrete type. Kept values are compacted to
			// the front, while the originals are still read from data, so overwriting newdata
			// cannot disturb the source.
			IDFColumn newdata = (IDFColumn)data.Clone();
			int k = 0;
			for ( int i = 0; i < newdata.Count; i++ )
			{
				if ( !data.IsMissing( i ) )
				{
					newdata[ k ] = data[ i ];
					k++;
				}
			}
			// Only the first k compacted entries are returned. Entries past k are leftovers from
			// the clone.
			return newdata.SubColumn( new Range( 0, k-1 ) );
		}

		///<summary>Remove rows containing NaNs.</summary>
		///<returns>A new matrix with all NaN rows removed.</returns>
		public static DoubleMatrix NaNRemoveRows ( DoubleMatrix data )
		{

			// The result is allocated at full size and then shrunk to the k kept rows, which
			// avoids a separate counting pass. Kept rows keep their original relative order.
			DoubleMatrix newData = new DoubleMatrix( data.Rows, data.Cols );

			int k = 0;
			for ( int i = 0; i < data.Rows; i++ )
			{
				if ( !NaNCheck(data[i, Slice.All]) ) 
				{
					// Each row is cloned before assignment, so the new matrix does not share row
					// storage with data.
					newData[ k, Slice.All ] = (DoubleVector)data[ i, Slice.All ].Clone();
					k++;
				}
			}
			// Resize keeps the leading k rows, which hold all of the copied data.
			newData.Resize( k, data.Cols );
			return newData;
		}

		///<summary>Remove columns containing NaNs.</summary>
		///<returns>A new matrix with all NaN columns removed.</returns>
		public static DoubleMatrix NaNRemoveCols ( DoubleMatrix data )
		{

			// Same scheme as NaNRemoveRows, applied column by column. A column with any NaN is
			// dropped whole.
			DoubleMatrix newData = new DoubleMatrix( data.Rows, data.Cols );

			int k = 0;
			for ( int i = 0; i < data.Cols; i++ )
			{
				if ( !NaNCheck(data[Slice.All, i]) ) 
				{
					newData[ Slice.All, k ] = (DoubleVector)data[ Slice.All, i ].Clone();
					k++;
				}
			}
			// After the loop, columns 0 .. k-1 hold the kept columns in their original order.
			newData.Resize( data.Rows, k );
			return newData;
		}

		/// <summary>Remove rows containing missing values.</summary>
		/// <returns>A new data frame with all missing value rows removed.</returns>
		public static DataFrame NaNRemoveRows ( DataFrame data )
		{
      return data.CleanRows();
		}

		/// <summary>Remove columns containing missing values.</summary>
		/// <returns>A new data frame with all missing value columns removed.</returns>
		public static DataFrame NaNRemoveCols ( DataFrame data )
		{
		  return data.CleanCols();
		}

		#endregion

		#region Percentile operations

		/// <summary>Compute the percentile value of a vector.</summary>
		/// <param name="data">The data vector.</param>
		/// <param name="n">The percentile to find, as a fractional value between
		/// zero and one, inclusive.</param>
		/// <returns>The percentile value.</returns>
		/// <remarks>
		///<para>
		/// The percentile is found using linear interpolation. A value of <c>n</c> of 0 returns the
		/// minimum value, a value of <c>n</c> of 1 returns the maximum, and a value of <c>n</c> of
		/// 0.5 returns the 50th percentile, or the median.
		///</para>
		/// </remarks>
		/// <exception cref="CenterSpace.NMath.Core.InvalidArgumentException">Thrown if <c>n</c> is less than zero or
		/// greater than one.</exception>
		public static double Percentile( DoubleVector data, double n )
		{
			if ( n < 0 || n > 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "n is not in the range [0,1]." );

			// n = 0 and n = 1 go straight to the minimum and maximum, so selection only runs for
			// an n strictly inside the range.
			if ( n == 0 )
				return MinValue( data );
			else if ( n == 1 )
				return MaxValue( data );

			double[] dataArray = data.ToArray();
			// This maps n onto the zero-based sorted positions 0 .. Length - 1. For 5 values and n
			// = 0.25, x is exactly 1, so xInf and xSup are both 1 and no interpolation weight
			// applies. For 4 values and n = 0.5, x is 1.5, which lies halfway between the second
			// and third smallest values.
			double x = n*(dataArray.Length - 1);
			int xInf = (int)Math.Floor(x);
			int xSup = (int)Math.Ceiling(x);

			double yInf, ySup;
			// QuickSelect returns the value at order position xInf and supplies through ySup the
			// value used as the upper bracket. Interpolate then weights the two by the fractional
			// part of x.
			yInf = QuickSelect<double>(dataArray, xInf, out ySup );

			return Interpolate( xInf, xSup, yInf, ySup, x );
		}    

		/// <summary>Compute the percentile value of a vector.</summary>
		/// <param name="data">The data vector.</param>
		/// <param name="n">The percentile to find, as a fractional value between
		/// zero and one, inclusive.</param>
		/// <returns>The percentile value.</returns>
		/// <remarks>
		///<para>
		/// The percentile is found using linear interpolation. A value of <c>n</c> of 0 returns the
		/// minimum value, a value of <c>n</c> of 1 returns the maximum, and a value of <c>n</c> of
		/// 0.5 returns the 50th percentile, or the median.
		///</para>
		/// </remarks>
		/// <exception cref="CenterSpace.NMath.Core.InvalidArgumentException">Thrown if <c>n</c> is less than zero or
		/// greater than one.</exception>
		public static double Percentile( double[] data, double n )
		{
			if ( n < 0 || n > 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "n is not in the range [0,1]." );

			if ( n == 0 )
				return MinValue( data );
			else if ( n == 1 )
				return MaxValue( data );

			double x = n*(data.Length - 1);
			int xInf = (int)Math.Floor( x );
			int xSup = (int)Math.Ceiling( x );

			double yInf, ySup;
			yInf = QuickSelect<double>(data, xInf, out ySup );

			return Interpolate( xInf, xSup, yInf, ySup, x );
		}


		/// <summary>Compute the percentile value of the data in an integer vector.</summary>
		/// <param name="data">The data vector.</param>
		/// <param name="n">The percentile to find, as a fractional value between
		/// zero and one, inclusive.</param>
		/// <returns>The percentile value.</returns>
		/// <remarks>
		///<para>
		/// The percentile is found using linear interpolation. A value of <c>n</c> of 0 returns the
		/// minimum value, a value of <c>n</c> of 1 returns the maximum, and a value of <c>n</c> of
		/// 0.5 returns the 50th percentile, or the median.
		///</para>
		/// </remarks>
		/// <exception cref="CenterSpace.NMath.Core.InvalidArgumentException">Thrown if <c>n</c> is less than zero or
		/// greater than one.</exception>
		public static double Percentile( int[] data, double n )
		{
			if (n < 0 || n > 1)
				throw new CenterSpace.NMath.Core.InvalidArgumentException("n is not in the range [0,1].");

			if (n == 0)
				return MinValue(data);
			else if (n == 1)
				return MaxValue(data);

			double x = n * (data.Length - 1);
			int xInf = (int)Math.Floor(x);
			int xSup = (int)Math.Ceiling(x);

			int yInf, ySup;
			// Selection runs on the integer values. Conversion to double happens only for the
			// interpolation, so a fractional percentile between two integers is kept.
			yInf = QuickSelect<int>(data, xInf, out ySup);

			return Interpolate(xInf, xSup, (double)yInf, (double)ySup, x);
		}

		/// <summary>Compute the percentile value of the data in a data frame column.</summary>
		/// <param name="data">The data column.</param>
		/// <param name="n">The percentile to find, as a fractional value between
		/// zero and one, inclusive.</param>
		/// <returns>The percentile value.</returns>
		/// <remarks>
		///<para>
		/// The percentile is found using linear interpolation. A value of <c>n</c> of 0 returns the
		/// minimum value, a value of <c>n</c> of 1 returns the maximum, and a value of <c>n</c> of
		/// 0.5 returns the 50th percentile, or the median.
		///</para>
		/// </remarks>
		/// <exception cref="CenterSpace.NMath.Core.InvalidArgumentException">Thrown if <c>n</c> is less than zero or
		/// greater than one.</exception>
		public static double Percentile( IDFColumn data, double n )
		{
			if ( n < 0 || n > 1 )
				throw new CenterSpace.NMath.Core.InvalidArgumentException( "n is not in the range [0,1]." );

			if ( n == 0 )
				return MinValue( data );
			else if ( n == 1 )
				return MaxValue( data );

			// A typed column is copied out as a native array and reuses the array overloads.
			// Missing entries are not removed here, so they take part in the percentile like any
			// other value.
			if (data is DFNumericColumn)
			{
				return Percentile( data.ToDoubleArray(), n );
			}
			else if (data is DFIntColumn)
			{
				return Percentile( data.ToIntArray(), n );
			}
			else
			{
				// The general case converts every entry to double before selection, and any entry
				// that fails conversion aborts the whole call.
				double[] v = new double[data.Count];
				try
				{
					for ( int i = 0; i < v.Length; i++ )
					{
						v[i] = ConvertToDouble( data[i] );
					}
				}
				catch ( FormatException e )
				{
					throw new DataConversionException( 
						"Invalid entries for type Double in Percentile", DoubleType, e );
				}

				return Percentile( v, n );
			}
		}

		#endregion

		#region PercentileRank operations

		/// <summary>Compute the percentile rank of a value in a vector.</summary>
		/// <param name="data">The data vector.</param>
		/// <param name="val">The value for which the percentile rank is to be found.</param>
		/// <returns>The percentile rank of the value.</returns>
		/// <remarks>
		///<para>
		/// This function returns a zero if the value is less than the least value in the
		/// vector, a one if it is greater than the greatest value in the vector, and
		/// <c>n/(d.Length - 1)</c> otherwise, where <c>n</c> is and index that places
		/// the data in order. In the case that the value appears multiple times in the vector,
		/// it returns the lowest <c>n</c> that is consistent with placing the data in
		/// order.
		///</para>
		/// </remarks>
		public static double PercentileRank( DoubleVector data, double val )
		{
			// A single-element vector passes both range checks only when val equals that element.
			// The bracket search then returns inf and sup both 0, and the divisor below is zero,
			// so the result for inputs of length one is NaN.
			DoubleVector v = Sort( data );
			if ( val < v[ 0 ] ) return 0; else if ( val > v[ v.Length - 1 ] ) return 1;
			int[] tmp = FindBracketIndices( v, 0, v.Length - 1, val );
			int inf = tmp[ 0 ], sup = tmp[ 1 ];

			if ( val == v[inf] ) return (double)inf / (double)(v.Length - 1);
			// When val sits exactly on v[sup], sup is inf + 1, so this is sup / (Length - 1). It
			// arises when val equals a value whose lowest occurrence is at sup.
			if ( val == v[sup] ) return ( inf + 1d ) / (v.Length - 1);
			else return ( inf + ( ( val - v[ inf ] ) / ( v[ sup ] - v[ inf ] ) ) )
					 / (v.Length - 1);
		}
		/// <summary>
		/// Binary search over a sorted vector for adjacent indices inf and sup = inf + 1 with
		/// v[inf] &lt;= val &lt;= v[sup]. Callers must pass a range whose ends already bracket val,
		/// which the range checks in PercentileRank guarantee.
		/// </summary>
		private static int[] FindBracketIndices( DoubleVector v, int inf, int sup, double val )
		{
			if ( sup <= inf + 1 ) return new int[] { inf, sup };
			int piv = ( inf + sup ) / 2;
			// Going left when val equals the pivot makes the search settle on the lowest position
			// of a repeated value. For sorted [1, 2, 2, 2, 5] and val 2, the brackets end as inf
			// 0, sup 1, so the rank is 1/4 rather than a later index.
			if ( val <= v[ piv ] ) return FindBracketIndices( v, inf, piv, val ); else
				return FindBracketIndices( v, piv, sup, val );
		}

		/// <summary>Compute the percentile rank of a value in a vector.</summary>
		/// <param name="data">The data vector.</param>
		/// <param name="val">The value for which the percentile rank is to be found.</param>
		/// <returns>The percentile rank of the value.</returns>
		/// <remarks>
		///<para>
		/// This function returns a zero if the value is less than the least value in the
		/// vector, a one if it is greater than the greatest value in the vector, and
		/// <c>n/(d.Length - 1)</c> otherwise, where <c>n</c> is and index that places
		/// the data in order. In the case that the value appears multiple times in the vector,
		/// it returns the lowest <c>n</c> that is consistent with placing the data in
		/// order.
		///</para>
		/// </remarks>
		public static double PercentileRank( double[] data, double val )
		{
			double[] v = Sort(data);
			if (val < v[0])
				return 0;
			else if (val > v[v.Length - 1])
				return 1;

			int[] pos = FindBracketIndices(v, 0, v.Length - 1, val);
			int inf = pos[0], sup = pos[1];

			if (val == v[inf]) return (double)inf / (double)(v.Length - 1);
			if (val == v[sup]) return (inf + 1d) / (v.Length - 1);
			else return (inf + ((val - v[inf]) / (v[sup] - v[inf])))
					 / (v.Length - 1);
		}
		private static int[] FindBracketIndices(double[] v, int inf, int sup, double val)
		{
			// The recursion always keeps inf < sup and halves the gap, so it stops with the two
			// indices adjacent after about log2(Length) calls.
			if (sup <= inf + 1) return new int[] { inf, sup };
			int piv = (inf + sup) / 2;
			if (val <= v[piv])
				return FindBracketIndices(v, inf, piv, val);
			else
				return FindBracketIndices(v, piv, sup, val);
		}

		/// <summary>Compute the percentile rank of a value in a vector.</summary>
		/// <param name="data">The data vector.</param>
		/// <param name="val">The value for which the percentile rank is to be found.</param>
		/// <returns>The percentile rank of the value.</returns>
		/// <remarks>
		///<para>
		/// This function returns a zero if the value is less than the least value in the
		/// vector, a one if it is greater than the greatest value in the vector, and
		/// <c>n/(d.Length - 1)</c> otherwise, where <c>n</c> is and index that places
		/// the data in order. In the case that the value appears multiple times in the vector,
		/// it returns the lowest <c>n</c> that is consistent with placing the data in
		/// order.
		///</para>
		/// </remarks>
		public static double PercentileRank(int[] data, double val)
		{
			int[] v = Sort(data);
			if (val < v[0])
				return 0;
			else if (val > v[v.Length - 1])
				return 1;
			int[] pos = FindBracketIndices(v, 0, v.Length - 1, val);
			int inf = pos[0];
			int sup = pos[1];

			if (val == v[inf]) return (double)inf / (double)(v.Length - 1);
			// Integer data is compared and interpolated as double because val is double, so a val
			// between two integers still gets a fractional rank.
			if (val == v[sup]) return (inf + 1d) / (v.Length - 1);
			else return (inf + ((val - v[inf]) / (v[sup] - v[inf])))
					 / (v.Length - 1);
		}
		private static int[] FindBracketIndices(int[] v, int inf, int sup, double val)
		{
			if (sup <= inf + 1) return new int[] { inf, sup };
			int piv = (inf + sup) / 2;
			if (val <= v[piv])
				return FindBracketIndices(v, inf, piv, val);
			else
				return FindBracketIndices(v, piv, sup, val);
		}

		/// <summary>Compute the percentile rank of a value in a data frame column.</summary>
		/// <param name="data">The data column.</param>
		/// <param name="val">The value for which the percentile rank is to be found.</param>
		/// <returns>The percentile rank of the value.</returns>
		/// <remarks>
		///<para>
		/// This function returns a zero if the value is less than the least value in the
		/// vector, a one if it is greater than the greatest value in the vector, and
		/// <c>n/(d.Length - 1)</c> otherwise, where <c>n</c> is and index that places
		/// the data in order. In the case that the value appears multiple times in the vector,
		/// it returns the lowest <c>n</c> that is consistent with placing the data in
		/// order.
		///</para>
		/// </remarks>
		public static double PercentileRank(IDFColumn data, double val)
		{
			// Each typed column is sorted and searched through its own indexer, which avoids
			// converting every element. Only a general column is converted to a double array
			// first.
			if (data is DFNumericColumn)
			{
				DFNumericColumn v = (DFNumericColumn)Sort(data);
				if (val < v[0]) return 0; else if (val > v[v.Count-1]) return 1;
				int[] tmp = FindBracketIndices(v, 0, v.Count-1, val);
				int inf = tmp[ 0 ], sup = tmp[ 1 ];

				if ( val == v[inf] ) return (double)inf / (double)(v.Count-1);
				if ( val == v[sup] ) return ( inf + 1d ) / (v.Count-1);
				else return ( inf + ( ( val - v[ inf ] ) / ( v[ sup ] - v[ inf ] ) ) )
						 / (v.Count-1);
			}
			else if (data is DFIntColumn)
			{
				DFIntColumn v = (DFIntColumn)Sort(data);
				if (val < v[0]) return 0; else if (val > v[v.Count-1]) return 1;
				int[] tmp = FindBracketIndices(v, 0, v.Count-1, val);
				int inf = tmp[ 0 ], sup = tmp[ 1 ];

				if ( val == v[inf] ) return (double)inf / (double)(v.Count-1);
				if ( val == v[sup] ) return ( inf + 1d ) / (v.Count-1);
				else return ( inf + ( ( val - v[ inf ] ) / ( v[ sup ] - v[ inf ] ) ) )
						 / (v.Count-1);
			}
			else
			{
				try
				{
					// A general column is converted element by element. A value that cannot be
					// read as a double raises FormatException, which is rethrown as
					// DataConversionException with the original as the inner exception.
					double[] d = new double[data.Count];
					for ( int i = 0; i < d.Length; i++ )
					{
						d[i] = ConvertToDouble( data[i] );
					}

					return PercentileRank( d, val );
				}
				catch ( FormatException e )
				{
					throw new DataConversionException( 
						"Invalid entries for type Double in PercentileRank", DoubleType, e );
				}
			}
		}
		private static int[] FindBracketIndices( DFNumericColumn v, int inf, int sup, double val )
		{
			if ( sup <= inf + 1 ) return new int[] { inf, sup };
			int piv = ( inf + sup ) / 2;
			if ( val <= v[ piv ] ) return FindBracketIndices( v, inf, piv, val ); else
				return FindBracketIndices( v, piv, sup, val );
		}
		private static int[] FindBracketIndices( DFIntColumn v, int inf, int sup, double val )
		{
			if ( sup <= inf + 1 ) return new int[] { inf, sup };
			int piv = ( inf + sup ) / 2;
			if ( val <= v[ piv ] ) return FindBracketIndices( v, inf, piv, val ); else
				return FindBracketIndices( v, piv, sup, val );
		}
		#endregion
	}
}
