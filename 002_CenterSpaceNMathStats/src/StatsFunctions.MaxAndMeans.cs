using System;
using App.Numerics;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
    public partial class StatsFunctions : NMathFunctions
    {
        /// <summary>
        /// Computes the maximum of the absolute value of the data, ignoring
        /// NaNs.
        /// </summary>
        public static double NaNMaxAbsValue( DoubleVector data )
        {
            // An empty vector is rejected here, so element 0 can seed the running maximum without
            // further checks.
            if ( data.Length < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // The seed may be NaN. The loop replaces a NaN seed with the first non-NaN value, so a
            // NaN result means every element was NaN.
            double max = Math.Abs( data[ 0 ] );

            for ( int i = 1; i < data.Length; i++ )
            {
                double value = Math.Abs( data[ i ] );
                // Math.Abs keeps NaN as NaN, so this test on the absolute value skips exactly the
                // NaN inputs.
                if ( !double.IsNaN( value ) )
                {
                    // Once max is a number, a NaN can never reach this point. Before that, any
                    // non-NaN value displaces the NaN seed. Example: {NaN, -3, 2} gives 3.
                    if ( double.IsNaN( max ) || value > max )
                    {
                        max = value;
                    }
                }
            }
            return max; // max of absolute values is always positive
        }

        /// <summary>
        /// Computes the maximum of the absolute values of the data, ignoring
        /// NaNs.
        /// </summary>
        public static double NaNMaxAbsValue( double[] data )
        {
            // Same contract as the DoubleVector overload: reject empty input, seed with the first
            // element, and let later non-NaN values displace a NaN seed.
            if ( data.Length < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // A NaN here is not final. The first non-NaN absolute value in the loop replaces it.
            double max = Math.Abs( data[0] );

            for ( int i = 1; i < data.Length; i++ )
            {
                double value = Math.Abs( data[i] );
                if ( ! Double.IsNaN( value ) )
                {
                    if ( Double.IsNaN( max ) || value > max )
                    {
                        max = value;
                    }
                }
            }
            return max;
        }        
        /// <summary>
        /// Computes the maximum of the absolute values of the data, ignoring
        /// NaNs.
        /// </summary>
        public static double NaNMaxAbsValue( IDFColumn data )
        {
            // Count covers missing entries too, so a column whose entries are all missing passes
            // this check and returns NaN.
            if ( data.Count < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // The seed starts as NaN rather than the first entry, because entry 0 may be missing.
            // NaN doubles as a "nothing found yet" marker that the first usable value replaces.
            double max = Double.NaN;
            double value;
            // first try specialized columns

            if (data is DFNumericColumn )
            {
                // Numeric and integer columns are read directly through their typed indexers, with
                // no per-entry conversion.
                DFNumericColumn col = (DFNumericColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // first find a good non-missing value
                    if (!col.IsMissing(i))
                    {
                        // IsMissing has already excluded this entry, so Abs is applied only to
                        // values the column treats as present.
                        value = Math.Abs(col[i]);
                        if ( Double.IsNaN( max ) || value > max )
                        {
                            max = value;
                        }
                    }
                }
            }
            else if (data is DFIntColumn )
            {
                // Integer entries are widened to double by the assignment to value, so max keeps a
                // single type across all branches.
                DFIntColumn col = (DFIntColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // first find a good non-missing value
                    if (!col.IsMissing(i))
                    {
                        value = Math.Abs(col[i]);
                        if ( Double.IsNaN( max ) || value > max )
                        {
                            max = value;
                        }
                    }
                }
            }
            else
            {
                // The loop sits inside the try, so the first entry that fails conversion abandons
                // the whole scan. No partial maximum is returned.
                try
                {
                    // can't use first data value as max because it might
                    // be NaN
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        // if max already found and value is NaN, then it does
                        // not matter
                        if ( !data.IsMissing( i ) )
                        {
                            // Only non-missing entries are converted, so missing entries never
                            // raise a FormatException.
                            value = Math.Abs( ConvertToDouble( data[ i ] ) );
                            if ( double.IsNaN( max ) || value > max )
                            {
                                max = value;
                            }
                        }
                    }
                }
                catch ( FormatException e )
                {
                    // A FormatException from converting a value is rewrapped so that callers see a
                    // data-conversion error naming this operation, with the original exception
                    // kept as the inner one.
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeMaxOnColumn, DoubleType, e );
                }
            }
            // The result is NaN when every entry is missing.
            return max; // max of absolute values is always positive
        }       
        /// <summary>
        /// Tells at what position the maximum value is located in data.
        /// </summary>
        /// <param name="data">Array containing doubles</param>
        /// <returns>position of the maximum value in data</returns>
        public static int MaxIndex( double[] data )
        {
            // A value equal to double.MinValue is never strictly greater than the seed. For empty
            // input, or input made only of such values or NaNs, the result stays -1.
            double max = double.MinValue;
            // A result of -1 means no element was selected. Callers must check for it before using
            // the result as an index.
            int maxIndex = -1;
            for ( int i = 0; i < data.Length; i++ )
            {
                double value = data[ i ];
                // The strict comparison keeps the first index among equal maxima. Example: {5, 7,
                // 7} gives 1. NaN compares false here, so a NaN element is never chosen.
                if ( value > max )
                {
                    maxIndex = i;
                    max = value;
                }
            }
            return maxIndex;
        }

        /// <summary>
        /// Tells at what position the maximum value is located in data.
        /// </summary>
        /// <param name="data">Array containing integers</param>
        /// <returns>position of the maximum value in data</returns>
        public static int MaxIndex( int[] data )
        {
            // An element equal to int.MinValue never beats this seed. An array of only
            // int.MinValue, like an empty array, yields -1.
            int max = int.MinValue;
            int maxIndex = -1;
            for ( int i = 0; i < data.Length; i++ )
            {
                int value = data[ i ];
                // The strict comparison keeps the earliest index of a repeated maximum.
                if ( value > max )
                {
                    maxIndex = i;
                    max = value;
                }
            }
            return maxIndex;
        }

        /// <summary>
        /// Tells at what position the maximum value is located in data.
        /// </summary>
        /// <param name="data">Column of any non-categorical type</param>
        /// <returns>position of the maximum value in data</returns>
        public static int MaxIndex( IDFColumn data )
        {
            // The result stays -1 if the column is empty or no entry exceeds the seed of its
            // branch.
            int maxIndex = -1;
            // first we look for specialized types
            if ( data is DFNumericColumn )
            {
                // Missing entries are not skipped in this method. They take part in the comparison
                // with whatever value the column returns for them.
                DFNumericColumn col = (DFNumericColumn) data;
                // no nonnumeric values should be found
                // do not use fieldwise access because we can keep max in a liocal variable
                double max = double.MinValue; 
                double value;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // A NaN read here never satisfies the comparison below, so it cannot become
                    // the selected index.
                    value = col[i];
                    if ( value > max )
                    {
                        maxIndex = i;
                        max = value;
                    }
                }
            }
            else if ( data is DFIntColumn )
            {
                // The comparison stays in int, and the seed is int.MinValue, so entries equal to
                // int.MinValue are never selected.
                DFIntColumn col = (DFIntColumn) data;
                // no nonnumeric values should be found
                // do not use fieldwise access because we can keep max in a liocal variable
                int max = int.MinValue; 
                int value;
                for ( int i = 0; i < col.Count; i++ )
                {
                    value = col[i];
                    if ( value > max )
                    {
                        maxIndex = i;
                        max = value;
                    }
                }
            }
            else
            {
                // we can use doubles, since ints etc can be converted
                // to doubles
                double max = double.MinValue; 
                double value;
                for ( int i = 0; i < data.Count; i++ )
                {
                    // The try wraps each single conversion, so failure is reported at the first
                    // unreadable entry and the scan stops there.
                    try
                    {
                        // Entries that convert to NaN never win the comparison below.
                        value = ConvertToDouble( data[ i ] );
                    }
                    catch ( FormatException e )
                    {
                        // The conversion failure is rewrapped with this method's message and kept
                        // as the inner exception.
                        throw new DataConversionException(
                          ResourceStrings.CannotComputeMaxIndexOnColumn, DoubleType, e );
                    }
                    // The strict comparison keeps the first index among ties.
                    if ( value > max )
                    {
                        maxIndex = i;
                        max = value;
                    }
                }
            }
            return maxIndex;
        }

        /// <summary>
        /// Returns the index of the maximum value in data, ignoring NaNs.
        /// </summary>
        /// <param name="data">Array containing doubles</param>
        /// <returns>position of the maximum value in data</returns>
        public static int NaNMaxIndex( double[] data )
        {
            // Returns -1 for empty input, for all-NaN input, and when every non-NaN value equals
            // double.MinValue.
            double max = double.MinValue;
            int maxIndex = -1;
            for ( int i = 0; i < data.Length; i++ )
            {
                // The explicit NaN test documents intent. A NaN would fail the comparison anyway.
                if ( ! Double.IsNaN( data[i] ) )
                {
                    double value = data[ i ];
                    if ( value > max )
                    {
                        maxIndex = i;
                        max = value;
                    }
                }
            }
            return maxIndex;
        }

        /// <summary>
        /// Returns the index of the maximum value in data, ignoring NaNs.
        /// </summary>
        /// <param name="data">Column of any non-categorical type</param>
        /// <returns>position of the maximum value in data</returns>
        public static int NaNMaxIndex( IDFColumn data )
        {
            // The result is -1 when every entry is missing or the column is empty.
            int maxIndex = -1;
            // One double seed serves all three branches. Integer entries are compared against it
            // after widening.
            double max = double.MinValue;
            double value;
            // first try specialized columns
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // Missing entries are skipped before they are read, so their stored
                    // placeholder values never compete.
                    if (!col.IsMissing(i))
                    {
                        value = col[i];
                        // The strict comparison keeps the first index among equal maxima.
                        if ( ( value > max ) )
                        {
                            maxIndex = i;
                            // This re-reads the entry through the indexer and stores the same
                            // value as value.
                            max = col[i];
                        }
                    }
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        // The int entry is widened to double for the comparison with max.
                        if ( ( col[i] > max ) )
                        {
                            maxIndex = i;
                            max = col[i];
                        }
                    }
                }
            }
            else
            {
                // use exception to work with strings
                try
                {
                    // One try encloses the whole loop, so a single unconvertible present entry
                    // aborts the search.
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        // Missing entries are skipped before conversion, so they never raise a
                        // FormatException.
                        if ( !data.IsMissing( i ) )
                        {
                            value = ConvertToDouble( data[ i ] );
                            if ( value > max )
                            {
                                maxIndex = i;
                                max = value;
                            }
                        }
                    }
                }
                catch ( FormatException e )
                {
                    // The FormatException is rewrapped with the message specific to this method.
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeNaNMaxIndexOnColumn, DoubleType, e );
                }
            }
            return maxIndex;
        }

        /// <summary>
        /// Computes maximum value in an array of doubles.
        /// </summary>
        public static double MaxValue( double[] data )
        {
            // Empty input is rejected, so element 0 always exists to seed the maximum.
            if ( data.Length < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // If the first element is NaN, it stays the result, because no later comparison with
            // NaN is true. NaNs after the first are ignored.
            double max = data[ 0 ];

            for ( int i = 1; i < data.Length; i++ )
            {
                double value = data[ i ];
                if ( value > max )
                {
                    max = value;
                }
            }
            return max;
        }

        /// <summary>
        /// Computes maximum value in an array of integers.
        /// </summary>
        public static double MaxValue( int[] data )
        {
            if ( data.Length < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // The comparison stays in int. The result is widened to double only on return.
            int max = data[ 0 ];

            for ( int i = 1; i < data.Length; i++ )
            {
                int value = data[ i ];
                if ( value > max )
                {
                    max = value;
                }
            }
            return max;
        }

        /// <summary>
        /// Computes maximum value in a Column.
        /// </summary>
        public static double MaxValue( IDFColumn data )
        {
            // Empty columns are rejected, so entry 0 can seed each branch.
            if ( data.Count < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // conversion only works on certain categories,
            // so we search for specialized columns first

            double max;
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                // Missing entries are not skipped in this method. Entry 0 seeds the maximum
                // whatever its state.
                max = col[0];
                for ( int i = 1; i < col.Count; i++ )
                {
                    if ( col[i] > max )
                    {
                        max = col[i];
                    }
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                max = col[0];
                for ( int i = 1; i < col.Count; i++ )
                {
                    if ( col[i] > max )
                    {
                        max = col[i];
                    }
                }
            }
            else
            {
                try
                {
                    // Every entry is converted, including missing ones, so a missing entry that
                    // cannot be read as a number fails the whole call.
                    max = ConvertToDouble(data[ 0 ]);
                    for ( int i = 1; i < data.Count; i++ )
                    {
                        double value = ConvertToDouble( data[ i ] );
                        if ( value > max )
                        {
                            max = value;
                        }
                    }
                }
                catch ( FormatException e )
                {
                    // Any FormatException in the seed or the loop is rewrapped with this method's
                    // message.
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeMaxValueOnColumn, DoubleType, e );
                }
            }
            return max;
        }

        /// <summary>
        /// Computes the maximum value ignoring NaN's.  If every value is NaN,
        /// the function returns NaN.
        /// </summary>
        public static double NaNMaxValue( double[] data )
        {
            // An empty array is rejected. An array made only of NaNs passes and yields NaN.
            if ( data.Length < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            // A NaN seed is replaced by the first non-NaN element. Example: {NaN, 4, 9} gives 9.
            double max = data[ 0 ];

            for ( int i = 1; i < data.Length; i++ )
            {
                double value = data[ i ];
                if ( ! double.IsNaN( value ) )
                {
                    // The NaN check on max lets a later real value displace a NaN seed. Once max
                    // is a number, this reduces to a plain greater-than test.
                    if ( double.IsNaN( max ) || value > max )
                    {
                        max = value;
                    }
                }
            }
            return max;
        }

        /// <summary>
        /// Computes the maximum Value ignoring NaN's.  If every value is NaN,
        /// the function returns NaN.
        /// </summary>
        public static double NaNMaxValue( IDFColumn data )
        {
            // A column with only missing entries passes this check and returns NaN.
            if ( data.Count < 1 )
            {
                throw new InvalidArgumentException(
                  ResourceStrings.DataMustContainAtLeastOneValue );
            }
            double max;
            // try to find specialized columns first
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                // NaN marks "no value found yet". The first non-missing entry always replaces it.
                max = double.NaN;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // first find a good non-missing value
                    if (!col.IsMissing(i))
                    {
                        // if max already found and value is NaN, then it does
                        // not matter
                        if ( double.IsNaN( max ) || col[i] > max )
                        {
                            max = col[i];
                        }
                    }
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                // The integer entry is widened to double when it is assigned to max.
                max = double.NaN;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // first find a good non-missing value
                    if (!col.IsMissing(i))
                    {
                        // if max already found and value is NaN, then it does
                        // not matter
                        if ( double.IsNaN( max ) || col[i] > max )
                        {
                            max = col[i];
                        }
                    }
                }
            }
            else
            {
                // The seed is NaN for the same reason as in the typed branches: entry 0 may be
                // missing.
                max = double.NaN;
                // can't use first data value as max because it might
                // be NaN
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        // first find a good non-missing value
                        if (!data.IsMissing(i))
                        {
                            // Only present entries are converted, so missing entries cannot
                            // trigger a FormatException.
                            double value = ConvertToDouble( data[ i ] );
                            // if max already found and value is NaN, then it does
                            // not matter
                            if ( double.IsNaN( max ) || value > max )
                            {
                                max = value;
                            }
                        }
                    }
                }
                catch ( FormatException e )
                {
                    // The conversion failure is rewrapped with this method's message.
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeNaNMaxValueOnColumn, DoubleType, e );
                }

            }
            return max;
        }

        /// <summary>
        /// Computes the mean (average) value of the given array.
        /// </summary>
        /// <param name="data">Array of doubles</param>
        /// <returns>Mean of data</returns>
        public static double Mean( double[] data )
        {
            // Nothing guards against empty input. An empty array gives 0.0 / 0, which is NaN,
            // rather than an exception.
            double mean = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                mean += data[ i ];
            }
            // Example: {1, 2, 6} sums to 9, and 9 / 3 = 3.
            return mean / data.Length;
        }

        /// <summary>
        /// Computes the mean (average) value of the given array.
        /// </summary>
        /// <param name="data">Array of integer values</param>
        /// <returns>Mean of data</returns>
        public static double Mean( int[] data )
        {
            // Each int is added into a double accumulator, so the sum itself cannot overflow int.
            double mean = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                mean += data[ i ];
            }
            return mean / data.Length;
        }

        /// <summary>
        /// Computes the mean (average) value of the given array.
        /// </summary>
        /// <param name="data">Column of values</param>
        /// <returns>Mean of data</returns>
        public static double Mean( IDFColumn data )
        {
            // An empty column gives 0.0 / 0, which is NaN. Missing entries are included in both
            // the sum and the count.
            double mean = 0.0;
            if (data is DFNumericColumn)
            {
                DFNumericColumn numCol = (DFNumericColumn) data;
                for ( int i = 0; i < numCol.Count; i++ )
                {
                    mean += numCol[i];
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn intCol = (DFIntColumn) data;
                 // The integer entries are summed in a long, so totals beyond int range do not
                 // wrap before the division.
                 long local = 0;
                 for ( int i = 0; i < intCol.Count; i++ )
                {
                    local += intCol[i];
                }
                 // The long total is converted to double once, after summing.
                 mean = local;
            }
            else
            {
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        mean += Convert.ToDouble( data[ i ] );
                    }
                }
                catch ( FormatException e )
                {
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeMeanOnColumn, DoubleType, e );
                }
            }
            // The divisor is the full Count, missing entries included.
            return mean / data.Count;
        }

        /// <summary>
        /// Computes the mean (average) value of the given array, ignoring
        /// NaN values.
        /// </summary>
        /// <remarks>
        /// If the number of good values in the array is zero,
        /// <see cref="InvalidArgumentException"/> is thrown.
        /// </remarks>
        /// <param name="data">
        /// Array of double values
        /// </param>
        public static double NaNMean( double[] data )
        {
            // NaNs are excluded from both the sum and the divisor. Example: {2, NaN, 4} gives 6 /
            // 2 = 3.
            double mean = 0.0;
            int good = 0;
            for ( int i = 0; i < data.Length; i++ )
            {
                if ( ! Double.IsNaN( data[ i ] ) )
                {
                    good++;
                    mean += data[ i ];
                }
            }
            // Empty input and all-NaN input both end here with an exception, never with a NaN
            // result.
            if ( good == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeAllNaNs );
            }
            return mean / good;
        }

        /// <summary>
        /// Computes the mean (average) value of the column, ignoring
        /// missing values.
        /// </summary>
        /// <remarks>
        /// If the number of good values in the array is zero,
        /// <see cref="InvalidArgumentException"/> is thrown.
        /// </remarks>
        /// <param name="data">
        /// Column of values
        /// </param>
        public static double NaNMean( IDFColumn data )
        {
            double mean = 0.0;
            // good counts only non-missing entries. It becomes the divisor, so missing entries do
            // not dilute the mean.
            int good = 0;
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        good++;
                        mean += col[i];
                    }
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        good++;
                        // The int entry is widened to double as it is added.
                        mean += col[i];
                    }
                }
            }
            else
            {
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        if (! data.IsMissing( i ) )
                        {
                            good++;
                            mean += ConvertToDouble( data[ i ] );
                        }
                    }
                }
                catch ( FormatException e )
                {
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeNaNMeanOnColumn, DoubleType, e );
                }
            }
            // A column that is empty or has only missing entries is rejected here.
            if ( good == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.ColumnMustNotBeAllNaNs );
            }
            return mean / good;
        }

        /// <summary>
        /// Computes the geometric mean of the given DoubleVector.
        /// </summary>
        public static double GeometricMean( DoubleVector data )
        {
            // The empty check avoids raising the product to the power 1/0.
            if ( data.Length == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }
            // Example: {2, 8} has a product of 16, and 16^(1/2) = 4. A negative product with a
            // fractional exponent gives NaN from Pow, and a zero element gives 0.
            return Pow( Product( data ), 1.0 / data.Length );
        }

        /// <summary>
        /// Computes the geometric mean of the given array.
        /// </summary>
        public static double GeometricMean( double[] data )
        {
            if ( data.Length == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }
            // The product is formed directly, so long or large inputs can overflow to infinity or
            // underflow to 0 before the root is taken.
            double prod = 1.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                prod *= data[ i ];
            }
            // Example: {1, 3, 9} has a product of 27, and the cube root of 27 is 3.
            return Math.Pow( prod, 1.0 / data.Length );
        }
        
        /// <summary>
        /// Computes the geometric mean of the given array.
        /// </summary>
        public static double GeometricMean( int[] data )
        {
            if ( data.Length == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }
            // The product is kept in a double, so int elements do not overflow int during
            // multiplication.
            double prod = 1.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                prod *= data[ i ];
            }
            return Math.Pow( prod, 1.0 / data.Length );
        }

        /// <summary>
        /// Computes the geometric mean of the given array.
        /// </summary>
        public static double GeometricMean( IDFColumn data )
        {
            // Missing entries are not skipped. They enter the product and the count like any other
            // entry.
            if ( data.Count == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }
            // The product starts at 1.0, the identity for multiplication.
            double prod = 1.0;
            // try all coercible columns .. not only specialized ones,
            // since we do not know whether we have a product method
            // for the object and what meaning it would have
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                    for ( int i = 0; i < col.Count; i++ )
                    {
                        prod *= col[i];
                    }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                    for ( int i = 0; i < col.Count; i++ )
                    {
                        prod *= col[i];
                    }
            }
            else
            {
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        // Each entry is converted before multiplying. The first failure aborts the
                        // whole computation.
                        prod *= ConvertToDouble( data[ i ] );
                    }
                }
                catch ( FormatException e )
                {
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeGeometricMeanOnColumn, DoubleType,
                      e );
                }
            }
            // The root uses the full Count, missing entries included.
            return Math.Pow( prod, 1.0 / data.Count );
        }

        /// <summary>
        /// Computes the geometric mean of the given vector ignoring missing
        /// values.
        /// </summary>
        /// <remarks>
        /// If the number of good values in the array is zero,
        /// <see cref="InvalidArgumentException"/> is thrown.
        /// </remarks>
        public static double NaNGeometricMean( DoubleVector data )
        {
            // good counts non-NaN elements and is used as the root degree. Example: {4, NaN, 9}
            // gives 36^(1/2) = 6.
            int good = 0;
            double prod = 1.0;

            for ( int i = 0; i < data.Length; i++ )
            {
                if ( ! double.IsNaN( data[ i ] ) )
                {
                    prod *= data[ i ];
                    good++;
                }
            }
            // Empty and all-NaN inputs are rejected here, so the exponent 1.0 / good is always
            // finite.
            if ( good == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeAllNaNs );
            }
            return Math.Pow( prod, 1.0 / good );
        }
        
        /// <summary>
        /// Computes the geometric mean of the given array ignoring missing
        /// values.
        /// </summary>
        /// <remarks>
        /// If the number of good values in the array is zero,
        /// <see cref="InvalidArgumentException"/> is thrown.
        /// </remarks>
        /// <param name="data">
        /// Array of double values
        /// </param>
        public static double NaNGeometricMean( double[] data )
        {
            int good = 0;
            double prod = 1.0;

            for ( int i = 0; i < data.Length; i++ )
            {
                if ( ! double.IsNaN( data[ i ] ) )
                {
                    prod *= data[ i ];
                    good++;
                }
            }
            // This rejects both empty input and input made only of NaNs.
            if ( good == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeAllNaNs );
            }
            return Math.Pow( prod, 1.0 / good );
        }

        /// <summary>
        /// Computes the geometric mean of the given column ignoring missing
        /// values.
        /// </summary>
        /// <remarks>
        /// If the number of good values in the array is zero,
        /// <see cref="InvalidArgumentException"/> is thrown.
        /// </remarks>
        public static double NaNGeometricMean( IDFColumn data )
        {
            // Only present entries add to the product and to good.
            int good = 0;
            double prod = 1.0;

            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        prod *= col[i];
                        good++;
                    }
                }

            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        prod *= col[i];
                        good++;
                    }
                }

            }
            else
            {
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        if (!data.IsMissing(i))
                        {
                            prod *= ConvertToDouble( data[ i ] );
                            good++;
                        }
                    }
                }
                catch ( FormatException e )
                {
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeNaNGeometricMeanOnColumn, DoubleType, e );
                }
            }
            // A column with no present entries is rejected rather than returning 1^(1/0).
            if ( good == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeAllNaNs );
            }
            return Math.Pow( prod, 1.0 / good );
        }

        /// <summary>
        /// Computes the harmonic mean of the given double.
        /// </summary>
        public static double HarmonicMean( DoubleVector data )
        {
            // This relies on the library's element-wise reciprocal of the vector. Example: {1, 2,
            // 4} gives 3 / 1.75 ≈ 1.714.
            return data.Length / Sum( 1.0 / data );
        }

        /// <summary>
        /// Computes the harmonic mean of the given array.
        /// </summary>
        public static double HarmonicMean( double[] data )
        {
            // Despite its name, prod accumulates a sum of reciprocals. A zero element adds
            // infinity, which drives the result to 0.
            double prod = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                prod += 1.0 / data[ i ];
            }
            // Empty input gives 0 / 0.0, which is NaN. No exception is thrown.
            return data.Length / prod;
        }

        /// <summary>
        /// Computes the harmonic mean of the given array.
        /// </summary>
        public static double HarmonicMean( int[] data )
        {
            double prod = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                // 1.0 / int is a floating-point division, so a zero element yields infinity
                // instead of throwing.
                prod += 1.0 / data[ i ];
            }
            return data.Length / prod;
        }

        /// <summary>
        /// Computes the harmonic mean of the given column.
        /// </summary>
        public static double HarmonicMean( IDFColumn data )
        {
            // Empty columns are not rejected. Count 0 over a sum of 0.0 gives NaN.
            double prod = 0.0;
            // do not restrict yourself to specialized ones; we need reciprocal
            // and that can be influenced by type-specifics
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    // Missing entries are not skipped. Each contributes its reciprocal.
                    prod += 1.0 / col[i];
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    prod += 1.0 / col[i];
                }
            }
            else
            {
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        prod += 1.0 / ConvertToDouble( data[ i ] );
                    }
                }
                catch ( FormatException e )
                {
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeHarmonicMeanOnColumn, DoubleType, e );
                }
            }
            // The numerator is the full Count, including missing entries.
            return data.Count / prod;
        }

        /// <summary>
        /// Computes the harmonic mean of the given double, ignoring
        /// NaNs.
        /// </summary>
        public static double NaNHarmonicMean( DoubleVector data )
        {
            double prod = 0.0;
            // n counts only non-NaN elements. If all elements are NaN, the result is 0 / 0.0,
            // which is NaN, with no exception.
            int n = 0;
            for ( int i = 0; i < data.Length; i++ )
            {
                if ( ! Double.IsNaN( data[ i ] ) )
                {
                    prod += 1.0 / data[ i ];
                    n++;
                }
            }
            // The int n is promoted to double for the division.
            return n / prod;
        }

        /// <summary>
        /// Computes the harmonic mean of the given array, ignoring
        /// NaNs.
        /// </summary>
        public static double NaNHarmonicMean( double[] data )
        {
            // Example: {2, NaN, 2} gives 2 / (0.5 + 0.5) = 2.
            double prod = 0.0;
            int n = 0;
            for ( int i = 0; i < data.Length; i++ )
            {
                if ( ! Double.IsNaN( data[i] ) )
                {
                    prod += 1.0 / data[i];
                    n++;
                }
            }
            return n / prod;
        }

        /// <summary>
        /// Computes the harmonic mean of the given column, ignoring
        /// missing values.
        /// </summary>
        public static double NaNHarmonicMean( IDFColumn data )
        {
            double prod = 0.0;
            // n counts only present entries. If none are present, the result is NaN rather than an
            // error.
            int n = 0;
            // do not restrict yourself to specialized ones; we need reciprocal
            // and that can be influenced by type-specifics
            if (data is DFNumericColumn)
            {
                DFNumericColumn col = (DFNumericColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        prod += 1.0 / col[i];
                        n++;
                    }
                }
            }
            else if (data is DFIntColumn)
            {
                DFIntColumn col = (DFIntColumn) data;
                for ( int i = 0; i < col.Count; i++ )
                {
                    if (!col.IsMissing(i))
                    {
                        prod += 1.0 / col[i];
                        n++;
                    }
                }
            }
            else
            {
                try
                {
                    for ( int i = 0; i < data.Count; i++ )
                    {
                        if (!data.IsMissing(i))
                        {
                            // Missing entries are skipped before conversion, so they cannot raise
                            // a FormatException.
                            prod += 1.0 / ConvertToDouble( data[ i ] );
                            n++;
                        }

                    }
                }
                catch ( FormatException e )
                {
                    throw new DataConversionException(
                      ResourceStrings.CannotComputeNaNHarmonicMeanOnColumn, DoubleType, e );
                }
            }
            return n / prod;
        }

        /// <summary>
        /// Computes the weighted mean of two arrays.
        /// </summary>
        public static double WeightedMean( DoubleVector data,
          DoubleVector weights )
        {
            // Lengths must match, because each data element pairs with the weight at the same
            // index.
            if ( data.Length != weights.Length )
            {
                throw new MismatchedSizeException( ResourceStrings.ShapesMustMatch,
                  data.Length, weights.Length );
            }

            double prod = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                prod += data[ i ] * weights[ i ];
            }
            // The divisor is the sum of the weights, not the length. Example: data {1, 3} with
            // weights {1, 3} gives 10 / 4 = 2.5. Weights summing to zero make this division give
            // infinity or NaN.
            return prod / Sum( weights );
        }

        /// <summary>
        /// Computes the weighted mean of two arrays.
        /// </summary>
        public static double WeightedMean( double[] data, int[] weights )
        {
            if ( data.Length != weights.Length )
            {
                throw new MismatchedSizeException( ResourceStrings.ShapesMustMatch,
                  data.Length, weights.Length );
            }

            double prod = 0.0;
            // The weights are totalled in the same pass as the weighted sum.
            double sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                // The int weight is widened to double for the multiplication.
                prod += data[ i ] * weights[ i ];
                sum += weights[ i ];
            }
            return prod / sum;
        }

        /// <summary>
        /// Computes the weighted mean of two arrays.
        /// </summary>
        public static double WeightedMean( int[] data, double[] weights )
        {
            if ( data.Length != weights.Length )
            {
                throw new MismatchedSizeException( ResourceStrings.ShapesMustMatch,
                  data.Length, weights.Length );
            }

            double prod = 0.0;
            double sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                // The int data element is widened because the weight is a double.
                prod += data[ i ] * weights[ i ];
                sum += weights[ i ];
            }
            return prod / sum;
        }

        /// <summary>
        /// Computes the weighted mean of two arrays.
        /// </summary>
        public static double WeightedMean( int[] data, int[] weights )
        {
            if ( data.Length != weights.Length )
            {
                throw new MismatchedSizeException( ResourceStrings.ShapesMustMatch,
                  data.Length, weights.Length );
            }

            double prod = 0.0;
            double sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                // Both operands are int, so the data element is widened to double before
                // multiplying.
                prod += (double) data[ i ] * weights[ i ];
                sum += weights[ i ];
            }
            return prod / sum;
        }

        /// <summary>
        /// Computes the weighted mean of two arrays.
        /// </summary>
        public static double WeightedMean( double[] data, double[] weights )
        {
            if ( data.Length != weights.Length )
            {
                throw new MismatchedSizeException( ResourceStrings.ShapesMustMatch,
                  data.Length, weights.Length );
            }

            double prod = 0.0;
            double sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                prod += data[ i ] * weights[ i ];
                sum += weights[ i ];
            }
            // Example: data {2, 4, 6} with weights {1, 1, 2} gives (2 + 4 + 12) / 4 = 4.5.
            return prod / sum;
        }

        /// <summary>
        /// Computes the weighted mean of two columns.
        /// </summary>
        public static double WeightedMean( IDFColumn data, IDFColumn weights )
        {
            // Columns must have equal Count, because entries are paired by position.
            if ( data.Count != weights.Count )
            {
                throw new MismatchedSizeException( ResourceStrings.ShapesMustMatch,
                  data.Count, weights.Count );
            }

            double prod = 0.0;
            double sum = 0.0;
            // One try covers every branch, so a conversion failure in either column is reported as
            // a single weighted-mean error.
            try
            {
                // improve performance by choosing specialized columns and
                // coercing as little as possible
                if (data is DFNumericColumn)
                {
                    DFNumericColumn col = (DFNumericColumn) data;
                    // The data and weight column types are handled in separate pairings, so typed
                    // indexers are used wherever possible and ConvertToDouble only where needed.
                    if (weights is DFNumericColumn)
                    {
                        DFNumericColumn wcol = (DFNumericColumn) weights;
                        for ( int i = 0; i < col.Count; i++ )
                        {
                            prod += col[i] * wcol[i];
                            sum += wcol[i];
                        }
                    }
                    else if (weights is DFIntColumn)
                    {
                        DFIntColumn wcol = (DFIntColumn) weights;
                        for ( int i = 0; i < col.Count; i++ )
                        {
                            prod +=col[i] * wcol[i];
                            sum += wcol[i];
                        }
                    }
                    else
                    {
                        // Each weight is converted once and reused for both the product and the
                        // weight sum.
                        double wvalue;
                        for ( int i = 0; i < col.Count; i++ )
                        {
                            wvalue = ConvertToDouble(weights[i]);
                            prod +=col[i] * wvalue;
                            sum += wvalue;
                        }
                    }
                }
                else if (data is DFIntColumn)
                {
                    DFIntColumn col = (DFIntColumn) data;
                    if (weights is DFNumericColumn)
                    {
                        DFNumericColumn wcol = (DFNumericColumn) weights;
                        for ( int i = 0; i < col.Count; i++ )
                        {
                            prod +=col[i] * wcol[i];
                            sum += wcol[i];
                        }
                    }
                    else if (weights is DFIntColumn)
                    {
                        DFIntColumn wcol = (DFIntColumn) weights;
                        for ( int i = 0; i < col.Count; i++ )
                        {
                            // Both entries are int, so the data entry is widened to double
                            // before multiplying.
                            prod +=(double) col[i] * wcol[i];
                            sum += wcol[i];
                        }
                    }
                    else
                    {
                        double wvalue;
                        for ( int i = 0; i < col.Count; i++ )
                        {
                            wvalue = ConvertToDouble(weights[i]);
                            prod +=col[i] * wvalue;
                            sum += wvalue;
                        }
                    }
                }
                else // none of the data columns are specialized
                {
                    // but still weights could be specialized
                    if (weights is DFNumericColumn)
                    {
                        DFNumericColumn wcol = (DFNumericColumn) weights;
                        for ( int i = 0; i < data.Count; i++ )
                        {
                            // The data entry is converted on each access, but each entry is read
                            // only once.
                            prod += ConvertToDouble(data[i]) * wcol[i];
                            sum += wcol[i];
                        }
                    }
                    else if (weights is DFIntColumn)
                    {
                        DFIntColumn wcol = (DFIntColumn) weights;
                        for ( int i = 0; i < data.Count; i++ )
                        {
                            prod +=ConvertToDouble(data[i])  * wcol[i];
                            sum += wcol[i];
                        }
                    }
                    else
                    {
                        // all are unspecialized
                        double wvalue;
                        for ( int i = 0; i < data.Count; i++ )
                        {
                            wvalue = ConvertToDouble(weights[i]);
                            prod +=ConvertToDouble(data[i]) * wvalue;
                            sum += wvalue;
                        }
                    }
                }

            }
            catch ( FormatException e )
            {
                throw new DataConversionException(
                  ResourceStrings.CannotComputeWeightedMeanOnColumn, DoubleType, e );
            }

            // Missing entries are not skipped in either column. Zero total weight yields infinity
            // or NaN.
            return prod / sum;
        }
        
        /// <summary>
        /// Calculates the mean deviation of the given data.
        /// </summary>
        public static double MeanDeviation( DoubleVector data )
        {
            // Empty input is rejected before the division by Length.
            if ( data.Length == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }

            // The mean is computed first, because every deviation is measured from it. This takes
            // two passes over the data.
            double mean = Sum( data ) / data.Length;
            double meanDev = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                meanDev += Math.Abs( data[ i ] - mean );
            }
            // Example: {1, 2, 6} has mean 3, deviations 2, 1 and 3, and a result of 6 / 3 = 2.
            return meanDev / data.Length;
        }

        /// <summary>
        /// Calculates the mean deviation of the given data.
        /// </summary>
        public static double MeanDeviation( int[] data )
        {
            if ( data.Length == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }

            // The ints are summed in a double, so the total cannot overflow int.
            double sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                sum += data[ i ];
            }
            double mean = sum / data.Length;
            // The accumulator is reset and reused for the absolute deviations.
            sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                // The int is promoted to double before subtracting the fractional mean.
                sum += Math.Abs( data[ i ] - mean );
            }
            return sum / data.Length;
        }

        /// <summary>
        /// Calculates the mean deviation of the given data.
        /// </summary>
        public static double MeanDeviation( double[] data )
        {
            if ( data.Length == 0 )
            {
                throw new InvalidArgumentException( ResourceStrings.DataMustNotBeEmpty );
            }

            // The first pass computes the mean. The second pass needs it complete before any
            // deviation can be taken.
            double sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                sum += data[i];
            }
            double mean = sum / data.Length;
            sum = 0.0;
            for ( int i = 0; i < data.Length; i++ )
            {
                // Any NaN in the data makes the mean NaN and therefore the result NaN.
                sum += Math.Abs( data[ i ] - mean );
            }
            return sum / data.Length;
        }

    }
}
