using System;
using System.Collections;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
    /// <summary>Mathematical statistics functions</summary>
    /// <remarks>
    /// <para>
    /// The <see cref="StatsFunctions"/> class contains static statistical analysis methods.
    /// These methods range from simple descriptive statistics, like <see cref="StatsFunctions.Mean(DoubleVector)"/>,
    /// to hypothesis tests.
    /// </para>
    /// <para>
    /// From within F#, you can create a reference to this class using
    /// the <b>open CenterSpace.NMath.Stats</b> expression.
    /// </para>
    /// </remarks>
    public partial class StatsFunctions : NMathFunctions
    {
        #region Ranking Methods

        /// <summary>Returns the ranking of each element in a series.</summary>
        /// <remarks>
        /// <p>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </p>
        /// <p>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {3.2, 3.5, 3.5, 3.9} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </p>
        /// <p>
        /// Ranking can be performed with either ascending or descending data values.
        /// This allows a thorough analysis in case that ranking high or low depends on the context.
        /// </p>
        /// <seealso cref="StatsFunctions.Quantiles(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Ranks(double[])" />
        /// </remarks>
        /// <param name="data">A series.</param>
        /// <param name="order">Ranking order speciifer, ascending or descending.</param>
        /// <returns>An int array containing the ranks.</returns>
        public static int[] Ranks( DoubleVector data, SortingType order )
        {
            // Sorts a copy of the values together with an index array, then turns sorted positions
            // into ranks and gives every member of a run of equal values the rank of the first of
            // them.
            int i, j, temp, k, nextpo2, oldpo2;
            int n = 0;
            double temp2 = 0.0;
            // The sort permutes this copy. The tie pass reads data at original positions, so it
            // relies on data keeping its order.
            DoubleVector x = (DoubleVector) data.Clone();
            int[] ind = new int[x.Length];
            int[] r;

            // initialize the order vector
            for( int index = 0; index < ind.Length; index++ )
            {
                // ind[p] starts as p and moves with every swap of x. After the sort, ind lists
                // original positions in ascending value order.
                ind[index] = index;
            }

            // A single value always gets rank 1. An empty series is not caught here: Math.Log(0)
            // is negative infinity, so n becomes 0, both loops find no work, and an empty array is
            // returned.
            if( data.Length is 1 ) return new int[] { 1 };

            // determine next highest power of two
            // we sort the vector together with the index array
            // in a binary fashion, and then after the sort, we
            // give each tied value the rank of the first of them
            n = (int) Math.Pow( 2.0,
                Math.Ceiling( Math.Log( x.Length ) / LogTwo ) );

            // merge sorting 
            do
            {
                // nextpo2 restarts each outer pass at the same top power of two that n started
                // from. The inner loop then halves it down to the current n.
                nextpo2 = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( x.Length ) / LogTwo ) );
                oldpo2 = 0;
                // k is the compare distance. The first inner pass of each outer pass compares
                // elements exactly n apart.
                k = n;

                do
                {
                    // start the sorting
                    for( i = 0; i < x.Length - k; i++ )
                    {
                        // The bit n of i + 1 decides which i take part. On the first inner pass
                        // oldpo2 is 0, so only i whose i + 1 has that bit clear are compared. On
                        // later passes oldpo2 is n, so only i with the bit set are compared.
                        // Example with 5 values and n = 4: the first pass compares only positions
                        // 0 and 4, and the next pass, again with k = 4, selects no i because (0 +
                        // 1) & 4 is 0.
                        if( ( ( i + 1 ) & n ) == oldpo2 )
                        {
                            // Only a strict > swaps, and the larger value moves to the higher
                            // position. Every comparison with NaN is false, so this test never
                            // moves a NaN.
                            if( x[i] > x[i + k] )
                            {
                                temp2 = x[i];
                                x[i] = x[i + k];
                                x[i + k] = temp2;
                                // ind is swapped in the same step as x, so ind[i] always names the
                                // original position of the value now at x[i].
                                temp = ind[i];
                                ind[i] = ind[i + k];
                                ind[i + k] = temp;
                            }
                        }
                    }

                    // This is the normal exit of the inner loop: the halving of nextpo2 has
                    // reached the current n. The while test only matters when n is 0.
                    if( nextpo2 == n ) break;

                    // Later passes use the distance nextpo2 - n while nextpo2 halves toward n.
                    // Example with a top power of 8, n = 2 and 5 values: k is 2, then 6, where no
                    // i is below 5 - 6, then 2 again.
                    k = nextpo2 - n;
                    nextpo2 = nextpo2 / 2;
                    oldpo2 = n;
                } while( nextpo2 > 0 );

                // Halving n ends the outer loop after the pass with n = 1. When n starts at 8 the
                // passes use 8, 4, 2 and 1.
                n = n / 2;
            } while( n > 0 );

            // reverse the order of the indexes if we want descending
            if( order == SortingType.Descending )
            {
                // Reversing the ascending index order mirrors the ranks, so rank 1 goes to the
                // largest value. The tie pass then takes the rank of the first member of each run
                // in this reversed order.
                Array.Reverse( ind );
            }

            r = new int[ind.Length];

            // insert the rankings into the proper place
            for( i = 0; i < ind.Length; i++ )
            {
                // The rank is the position in ind plus one, so before the tie pass the ranks are a
                // permutation of 1..Length.
                r[ind[i]] = i + 1;
            }

            // find all the ties and assign all the tied values
            // the rank of the first of them
            for( i = 0; i < ind.Length - 1; i++ )
            {
                // Equal values sit next to each other in ind in either order, so scanning forward
                // from i finds the whole run. Each later member of a run is visited again as i and
                // rewrites the rest of the run with the same rank, so a run of m equal values
                // costs about m squared over two comparisons. Example: {3.2, 3.5, 3.5, 3.9} in
                // descending order gives {4, 2, 2, 1}.
                double val = data[ind[i]];

                for( j = i + 1; j < ind.Length; j++ )
                {
                    // NaN != NaN is true, so NaN values never share a rank.
                    if( val != data[ind[j]] ) break;
                    r[ind[j]] = r[ind[i]];
                }
            }

            return r;
        }


        /// <summary>Returns the ranking of each element in a series.</summary>
        /// <remarks>
        /// <p>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </p>
        /// <p>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {3.2, 3.5, 3.5, 3.9} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </p>
        /// <seealso cref="StatsFunctions.Quantiles(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Ranks(double[])" />
        /// </remarks>
        /// <param name="data">A series.</param>
        /// <param name="order">Ranking order specifier, ascending or descending.</param>
        /// <returns>An int array containing the ranks.</returns>
        public static int[] Ranks( double[] data, SortingType order )
        {
            int i, j, temp, k, nextpo2, oldpo2;
            int n = 0;
            double temp2 = 0.0;

            // Copying into x keeps the caller's array unsorted. The tie pass reads that array at
            // original positions.
            double[] x = new double[data.Length];

            System.Array.Copy( data, x, data.Length );
            int[] ind = new int[x.Length];
            int[] r;

            // initialize the order vector
            for( int index = 0; index < ind.Length; index++ )
            {
                ind[index] = index;
            }

            if( data.Length == 1 ) return new int[] { 1 };

            // determine next highest power of two
            // we sort the vector together with the index array
            // in a binary fashion, and then after the sort, we
            // give each tied value the rank of the first of them
            n = (int) Math.Pow( 2.0,
                Math.Ceiling( Math.Log( x.Length ) / LogTwo ) );

            // merge sorting 
            do
            {
                nextpo2 = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( x.Length ) / LogTwo ) );
                oldpo2 = 0;
                k = n;

                do
                {
                    // start the sorting
                    for( i = 0; i < x.Length - k; i++ )
                    {
                        // This is the same compare-exchange as in the DoubleVector overload, with
                        // the position test and the value test merged into one condition.
                        if( ( ( ( i + 1 ) & n ) == oldpo2 ) && ( x[i] > x[i + k] ) )
                        {
                            temp2 = x[i];
                            x[i] = x[i + k];
                            x[i + k] = temp2;
                            temp = ind[i];
                            ind[i] = ind[i + k];
                            ind[i + k] = temp;
                        }
                    }

                    if( nextpo2 == n ) break;

                    k = nextpo2 - n;
                    nextpo2 = nextpo2 / 2;
                    oldpo2 = n;
                } while( nextpo2 > 0 );

                n = n / 2;
            } while( n > 0 );

            // reverse the order of the indexes if we want descending
            if( order == SortingType.Descending )
            {
                Array.Reverse( ind );
            }

            r = new int[ind.Length];

            // insert the rankings into the proper place
            for( i = 0; i < ind.Length; i++ )
            {
                r[ind[i]] = i + 1;
            }

            // find all the ties and assign all the tied values
            // the rank of the first of them
            for( i = 0; i < ind.Length - 1; i++ )
            {
                // Tie values are read from data, not from the sorted x.
                double val = data[ind[i]];

                for( j = i + 1; j < ind.Length; j++ )
                {
                    if( val != data[ind[j]] ) break;
                    r[ind[j]] = r[ind[i]];
                }
            }

            return r;
        }

        /// <summary>Returns the ranking of each element in an integer series.</summary>
        /// <remarks>
        /// <p>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </p>
        /// <p>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {6, 7, 7, 11} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </p>
        /// </remarks>
        /// <param name="data">A series.</param>
        /// <param name="order">Ranking order specifier, ascending or descending.</param>
        /// <returns>An int array containing the ranks.</returns>
        public static int[] Ranks( int[] data, SortingType order )
        {
            int i, j, temp, k, nextpo2, oldpo2;
            int n = 0;

            int[] x = new int[data.Length];

            System.Array.Copy( data, x, data.Length );
            int[] ind = new int[x.Length];
            int[] r;

            // initialize the order vector
            for( int index = 0; index < ind.Length; index++ )
            {
                ind[index] = index;
            }

            if( data.Length == 1 ) return new int[] { 1 };

            // determine next highest power of two
            // we sort the vector together with the index array
            // in a binary fashion, and then after the sort, we
            // give each tied value the rank of the first of them
            n = (int) Math.Pow( 2.0,
                Math.Ceiling( Math.Log( x.Length ) / LogTwo ) );

            // merge sorting 
            do
            {
                nextpo2 = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( x.Length ) / LogTwo ) );
                oldpo2 = 0;
                k = n;

                do
                {
                    // start the sorting
                    for( i = 0; i < x.Length - k; i++ )
                    {
                        if( ( ( ( i + 1 ) & n ) == oldpo2 ) && ( x[i] > x[i + k] ) )
                        {
                            // temp holds a value here and an index in the swap just below; both
                            // are int.
                            temp = x[i];
                            x[i] = x[i + k];
                            x[i + k] = temp;
                            temp = ind[i];
                            ind[i] = ind[i + k];
                            ind[i + k] = temp;
                        }
                    }

                    if( nextpo2 == n ) break;

                    k = nextpo2 - n;
                    nextpo2 = nextpo2 / 2;
                    oldpo2 = n;
                } while( nextpo2 > 0 );

                n = n / 2;
            } while( n > 0 );

            // reverse the order of the indexes if we want descending
            if( order == SortingType.Descending )
            {
                Array.Reverse( ind );
            }

            r = new int[ind.Length];

            // insert the rankings into the proper place
            for( i = 0; i < ind.Length; i++ )
            {
                r[ind[i]] = i + 1;
            }

            // find all the ties and assign all the tied values
            // the rank of the first of them
            for( i = 0; i < ind.Length - 1; i++ )
            {
                // val is a double, but an int converts to double exactly, so the != test matches
                // integer equality.
                double val = data[ind[i]];

                for( j = i + 1; j < ind.Length; j++ )
                {
                    if( val != data[ind[j]] ) break;
                    r[ind[j]] = r[ind[i]];
                }
            }

            return r;
        }

        /// <summary>Returns the ranking of each element in a data frame column.</summary>
        /// <remarks>
        /// <p>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </p>
        /// <p>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {3.2, 3.5, 3.5, 3.9} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </p>
        /// <seealso cref="StatsFunctions.Quantiles(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Ranks(double[])" />
        /// </remarks>
        /// <param name="data">A series.</param>
        /// <param name="order">Ranking order speciifer, ascending or descending.</param>
        /// <returns>An int array containing the ranks.</returns>
        public static int[] Ranks( IDFColumn data, SortingType order )
        {
            // Dispatches on the runtime column type: numeric, int, string, then any column whose
            // elements cast to IComparable. Each branch sorts a clone and reads tie values from
            // the original column at the positions in ind.
            int[] ranks = null;

            // If the passed column is a DFNumericColumn, we sort a copy of it
            if( data is DFNumericColumn )
            {
                DFNumericColumn doubleCol = (DFNumericColumn)data.Clone();

                int i, j, k, nextpo2, oldpo2;
                int n = 0;
                double temp2 = 0.0;
                int temp;

                int[] ind = new int[doubleCol.Count];

                // initialize the order vector
                for( int index = 0; index < ind.Length; index++ )
                {
                    ind[index] = index;
                }

                if( doubleCol.Count is 1 ) return new int[] { 1 };

                // determine next highest power of two
                // we sort the column together with the index array
                // in a binary fashion, and then after the sort, we
                // give each tied value the rank of the first of them
                n = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( doubleCol.Count ) / LogTwo ) );

                // merge sorting 
                do
                {
                    nextpo2 = (int) Math.Pow( 2.0,
                        Math.Ceiling( Math.Log( doubleCol.Count ) / LogTwo ) );
                    oldpo2 = 0;
                    k = n;

                    do
                    {
                        // start the sorting
                        for( i = 0; i < doubleCol.Count - k; i++ )
                        {
                            if( ( ( i + 1 ) & n ) == oldpo2 )
                            {
                                if( doubleCol[i] > doubleCol[i + k] )
                                {
                                    temp2 = doubleCol[i];
                                    doubleCol[i] = doubleCol[i + k];
                                    doubleCol[i + k] = temp2;
                                    temp = ind[i];
                                    ind[i] = ind[i + k];
                                    ind[i + k] = temp;
                                }
                            }
                        }

                        if( nextpo2 == n ) break;

                        k = nextpo2 - n;
                        nextpo2 = nextpo2 / 2;
                        oldpo2 = n;
                    } while( nextpo2 > 0 );

                    n = n / 2;
                } while( n > 0 );

                // reverse the order of the indexes if we want descending
                if( order == SortingType.Descending )
                {
                    Array.Reverse( ind );
                }

                ranks = new int[ind.Length];

                // insert the rankings into the proper place
                for( i = 0; i < ind.Length; i++ )
                {
                    ranks[ind[i]] = i + 1;
                }

                // find all the ties and assign all the tied values
                // the rank of the first of them
                for( i = 0; i < ind.Length - 1; i++ )
                {
                    double val;

                    val = (double)data[ind[i]];

                    for( j = i + 1; j < ind.Length; j++ )
                    {
                        // Ties are compared on the original column's values, not on the sorted
                        // clone.
                        if( val != (double)data[ind[j]] ) break;
                        ranks[ind[j]] = ranks[ind[i]];
                    }
                }
            } // end if data is DFNumericColumn 
            else

            if( data is DFIntColumn )
            {
                DFIntColumn intCol = (DFIntColumn)data.Clone();

                int i, j, k, nextpo2, oldpo2;
                int n = 0;
                int temp;
                int temp2;

                int[] ind = new int[intCol.Count];

                // initialize the order vector
                for( int index = 0; index < ind.Length; index++ )
                {
                    ind[index] = index;
                }

                if( intCol.Count is 1 ) return new int[] { 1 };

                // determine next highest power of two
                // we sort the column together with the index array
                // in a binary fashion, and then after the sort, we
                // give each tied value the rank of the first of them
                n = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( intCol.Count ) / LogTwo ) );

                // merge sorting 
                do
                {
                    nextpo2 = (int) Math.Pow( 2.0,
                        Math.Ceiling( Math.Log( intCol.Count ) / LogTwo ) );
                    oldpo2 = 0;
                    k = n;

                    do
                    {
                        // start the sorting
                        for( i = 0; i < intCol.Count - k; i++ )
                        {
                            if( ( ( i + 1 ) & n ) == oldpo2 )
                            {
                                if( intCol[i] > intCol[i + k] )
                                {
                                    temp2 = intCol[i];
                                    intCol[i] = intCol[i + k];
                                    intCol[i + k] = temp2;
                                    temp = ind[i];
                                    ind[i] = ind[i + k];
                                    ind[i + k] = temp;
                                }
                            }
                        }

                        if( nextpo2 == n ) break;

                        k = nextpo2 - n;
                        nextpo2 = nextpo2 / 2;
                        oldpo2 = n;
                    } while( nextpo2 > 0 );

                    n = n / 2;
                } while( n > 0 );

                // reverse the order of the indexes if we want descending
                if( order == SortingType.Descending )
                {
                    Array.Reverse( ind );
                }

                ranks = new int[ind.Length];

                // insert the rankings into the proper place
                for( i = 0; i < ind.Length; i++ )
                {
                    ranks[ind[i]] = i + 1;
                }

                // find all the ties and assign all the tied values
                // the rank of the first of them
                for( i = 0; i < ind.Length - 1; i++ )
                {
                    int val;
                    val = (int)data[ind[i]];

                    for( j = i + 1; j < ind.Length; j++ )
                    {
                        if( val != (int)data[ind[j]] ) break;
                        ranks[ind[j]] = ranks[ind[i]];
                    }
                }
            }
            else
            if( data is DFStringColumn )
            {
                DFStringColumn stringCol = (DFStringColumn)data.Clone();

                int i, j, k, nextpo2, oldpo2;
                int n = 0;
                int temp;

                string temp2;

                int[] ind = new int[stringCol.Count];

                // initialize the order vector
                for( int index = 0; index < ind.Length; index++ )
                {
                    ind[index] = index;
                }

                // A single string always gets rank 1, and the sort below is skipped.
                if( stringCol.Count is 1 ) return new int[] { 1 };

                // determine next highest power of two
                // we sort the column together with the index array
                // in a binary fashion, and then after the sort, we
                // give each tied value the rank of the first of them
                n = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( stringCol.Count ) / LogTwo ) );

                // merge sorting 
                do
                {
                    nextpo2 = (int) Math.Pow( 2.0,
                        Math.Ceiling( Math.Log( stringCol.Count ) / LogTwo ) );
                    oldpo2 = 0;
                    k = n;

                    do
                    {
                        // start the sorting
                        for( i = 0; i < stringCol.Count - k; i++ )
                        {
                            if( ( ( i + 1 ) & n ) == oldpo2 )
                            {
                                // String.CompareTo orders by the current culture, but the tie pass
                                // uses the string != operator, which compares ordinally. Two
                                // strings that compare as 0 without being identical therefore sort
                                // together but keep separate ranks.
                                if( stringCol[i].CompareTo( stringCol[i + k] ) > 0 )
                                {
                                    temp2 = stringCol[i];
                                    stringCol[i] = stringCol[i + k];
                                    stringCol[i + k] = temp2;
                                    temp = ind[i];
                                    ind[i] = ind[i + k];
                                    ind[i + k] = temp;
                                }
                            }
                        }

                        if( nextpo2 == n ) break;

                        k = nextpo2 - n;
                        nextpo2 = nextpo2 / 2;
                        oldpo2 = n;
                    } while( nextpo2 > 0 );

                    n = n / 2;
                } while( n > 0 );

                // reverse the order of the indexes if we want descending
                if( order == SortingType.Descending )
                {
                    Array.Reverse( ind );
                }

                ranks = new int[ind.Length];

                // insert the rankings into the proper place
                for( i = 0; i < ind.Length; i++ )
                {
                    ranks[ind[i]] = i + 1;
                }

                // find all the ties and assign all the tied values
                // the rank of the first of them
                for( i = 0; i < ind.Length - 1; i++ )
                {
                    string val;
                    val = (string)data[ind[i]];

                    for( j = i + 1; j < ind.Length; j++ )
                    {
                        if( val != (string)data[ind[j]] ) break;
                        ranks[ind[j]] = ranks[ind[i]];
                    }
                }
            }
            else // The passed column is of a generic IComparable type

            {
                int i, j, k, nextpo2, oldpo2;
                int n = 0;
                int temp;

                IComparable temp2;

                IComparable[] arr = new IComparable[data.Count];

                // Cast the elements to IComparable types
                try
                {
                    for( int j2 = 0; j2 < data.Count; j2++ )
                    {
                        // A null element casts without error. Only a non-null element that does
                        // not implement IComparable throws here.
                        arr[j2] = (IComparable)data[j2];
                    }
                }
                catch( InvalidCastException )
                {
                    // The InvalidCastException is replaced by an NMathException and is not kept as
                    // an inner exception.
                    throw new NMathException( "Column must contain only IComparable types." );
                }

                int[] ind = new int[arr.Length];

                // initialize the order vector
                for( int index = 0; index < ind.Length; index++ )
                {
                    ind[index] = index;
                }

                // This shortcut comes after the cast loop, so a one-element column whose element
                // is not IComparable still throws.
                if( data.Count is 1 ) return new int[] { 1 };

                // determine next highest power of two
                // we sort the elements together with the index array
                // in a binary fashion, and then after the sort, we
                // give each tied value the rank of the first of them
                n = (int) Math.Pow( 2.0,
                    Math.Ceiling( Math.Log( arr.Length ) / LogTwo ) );

                // merge sorting 
                try
                {
                    do
                    {
                        nextpo2 = (int) Math.Pow( 2.0,
                            Math.Ceiling( Math.Log( arr.Length ) / LogTwo ) );
                        oldpo2 = 0;
                        k = n;

                        do
                        {
                            // start the sorting
                            for( i = 0; i < arr.Length - k; i++ )
                            {
                                if( ( ( i + 1 ) & n ) == oldpo2 )
                                {
                                    // Elements of different types may throw from CompareTo, but
                                    // only a FormatException is caught and wrapped below.
                                    if( arr[i].CompareTo( arr[i + k] ) > 0 )
                                    {
                                        temp2 = arr[i];
                                        arr[i] = arr[i + k];
                                        arr[i + k] = temp2;
                                        temp = ind[i];
                                        ind[i] = ind[i + k];
                                        ind[i + k] = temp;
                                    }
                                }
                            }

                            if( nextpo2 == n ) break;

                            k = nextpo2 - n;
                            nextpo2 = nextpo2 / 2;
                            oldpo2 = n;
                        } while( nextpo2 > 0 );

                        n = n / 2;
                    } while( n > 0 );

                    // reverse the order of the indexes if we want descending
                    if( order == SortingType.Descending )
                    {
                        Array.Reverse( ind );
                    }

                    ranks = new int[ind.Length];

                    // insert the rankings into the proper place
                    for( i = 0; i < ind.Length; i++ )
                    {
                        ranks[ind[i]] = i + 1;
                    }

                    // find all the ties and assign all the tied values
                    // the rank of the first of them
                    for( i = 0; i < ind.Length - 1; i++ )
                    {
                        IComparable val;
                        val = (IComparable)data[ind[i]];

                        for( j = i + 1; j < ind.Length; j++ )
                        {
                            if( Comparer.Default.Compare( val, data[ind[j]] ) != 0 ) break;
                            ranks[ind[j]] = ranks[ind[i]];
                        }
                    }
                }
                catch( FormatException ex )
                {
                    throw new DataConversionException( "An error occured while comparing the elements of the column. IComparable objects in the column may not be of the same type.", DoubleType, ex );
                }
            } // end big else

            return ranks;
        }

        /// <summary>Returns the ranking of each element in a series, using settings
        /// from <see cref="StatsSettings.Sorting"/>.
        /// </summary>
        /// <remarks>
        /// <para>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </para>
        /// <para>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {3.2, 3.5, 3.5, 3.9} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </para>
        /// <para>
        /// The sorting order is a global setting (<see cref="StatsSettings.Sorting"/>)
        /// for StatsFunctions class. By default sorting order is <see cref="SortingType">ascending</see>.
        /// </para>
        /// </remarks>
        /// <param name="data">Data vecvtor.</param>
        public static int[] Ranks( DoubleVector data )
        {
            // The order comes from the global StatsSettings.Sorting, read on each call.
            return Ranks( data, StatsSettings.Sorting );
        }

        /// <summary>Returns the ranking of each element in a series, using settings from <see cref="StatsSettings.Sorting"/>.</summary>
        /// <remarks>
        /// <para>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </para>
        /// <para>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {3.2, 3.5, 3.5, 3.9} in ascending order gives the ranks {1, 2, 2, 4}.</para>
        /// <para>
        /// The sorting order is a global setting (<see cref="StatsSettings.Sorting"/>)
        /// for StatsFunctions class. By default sorting order is <see cref="SortingType">ascending</see>.
        /// </para>
        /// </remarks>
        /// <param name="data">Data vector.</param>
        public static int[] Ranks( double[] data )
        {
            return Ranks( data, StatsSettings.Sorting );
        }

        /// <summary>Returns the ranking of each element in a series, using settings from <see cref="StatsSettings.Sorting"/>.</summary>
        /// <remarks>
        /// <p>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </p>
        /// <p>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {6, 7, 7, 11} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </p>
        /// <p>
        /// The sorting order is a global setting (<see cref="StatsSettings.Sorting"/>)
        /// for StatsFunctions class. By default sorting order is <see cref="SortingType">ascending</see>.
        /// </p>
        /// </remarks>
        /// <param name="data">Data vector.</param>
        public static int[] Ranks( int[] data )
        {
            return Ranks( data, StatsSettings.Sorting );
        }

        /// <summary>Returns the ranking of each element in a series, using settings from <see cref="StatsSettings.Sorting"/>.</summary>
        /// <remarks>
        /// <p>
        /// <i>Element ranking</i> is the process of assigning the integers 1 to N as
        /// ranks to the elements in a series. The ranks are assigned in increasing (or decreasing)
        /// order of their corresponding data values. If some of the data values are "tied" for a rank, then
        /// different methods of ranking may be used.
        /// </p>
        /// <p>
        /// This method gives tied elements the same rank: the rank of the first of them in sorted order.
        /// For example, ranking the series {3.2, 3.5, 3.5, 3.9} in ascending order gives the ranks {1, 2, 2, 4}.
        /// </p>
        /// <p>
        /// The sorting order is a global setting (<see cref="StatsSettings.Sorting"/>)
        /// for StatsFunctions class. By default sorting order is <see cref="SortingType">ascending</see>.
        /// </p>
        /// </remarks>
        /// <param name="data">Data column.</param>
        public static int[] Ranks( IDFColumn data )
        {
            return Ranks( data, StatsSettings.Sorting );
        }

        #endregion

        #region RMS Methods

        /// <summary>Returns the root mean squared of a data vector.</summary>
        /// <param name="data">Data vector.</param>
        public static double RMS( DoubleVector data )
        {
            // The sum of squares is divided by the count and then square-rooted: {3, 4} gives
            // sqrt(25 / 2) ≈ 3.536. An empty input gives 0 / 0, so the result is NaN rather than
            // an exception.
            double s = 0.0;

            for( int i = 0; i < data.Length; i++ )
            {
                s += data[i] * data[i];
            }

            return Math.Sqrt( s / data.Length );
        }

        /// <summary>Returns the root mean squared of a data vector.</summary>
        /// <param name="data">Data vector.</param>
        public static double RMS( double[] data )
        {
            double s = 0.0;

            for( int i = 0; i < data.Length; i++ )
            {
                s += data[i] * data[i];
            }

            return Math.Sqrt( s / data.Length );
        }

        /// <summary>Returns the root mean squared of a data vector.</summary>
        /// <param name="data">Data vector.</param>
        public static double RMS( int[] data )
        {
            double s = 0.0;

            for( int i = 0; i < data.Length; i++ )
            {
                // The cast makes the product a double. For example, 50000 squared is
                // 2,500,000,000, which exceeds int.MaxValue and would overflow in int arithmetic.
                s += (double)data[i] * data[i];
            }

            return Math.Sqrt( s / data.Length );
        }

        /// <summary>Returns the root mean squared of a data vector.</summary>
        /// <param name="data">Data vector.</param>
        public static double RMS( IDFColumn data )
        {
            // Every index from 0 to Count - 1 is read, and Count is the divisor. Missing entries
            // are not skipped.
            double s = 0.0;

            if( data is DFNumericColumn )
            {
                DFNumericColumn dblCol = (DFNumericColumn)data;

                for( int i = 0; i < dblCol.Count; i++ )
                {
                    s += dblCol[i] * dblCol[i];
                }
            }
            else
            if( data is DFIntColumn )
            {
                DFIntColumn intCol = (DFIntColumn)data;

                for( int i = 0; i < intCol.Count; i++ )
                {
                    s += (double)intCol[i] * intCol[i];
                }
            }
            else
            {
                // Else we can assume that the column is of a
                // Numeric type.
                try
                {
                    for( int i = 0; i < data.Count; i++ )
                    {
                        // Any other column type goes through ConvertToDouble. A FormatException
                        // from it is rethrown as DataConversionException, with the original as the
                        // inner exception.
                        double tmpDouble = ConvertToDouble( data[i] );
                        s += tmpDouble * tmpDouble;
                    }
                }
                catch( FormatException ex )
                {
                    throw new DataConversionException( "An error occured while comparing the elements of the column. IComparable objects in the column may not be of the same type.", DoubleType, ex );
                }
            }    // end else 

            return Math.Sqrt( s / data.Count );
        }

        #endregion

        #region Skewness

        /// <summary>Returns the sample skewness of a data vector based on 
        /// settings from <see cref="StatsSettings.Bias"/>.</summary>
        /// <remarks>
        /// <p>
        /// The unbiased (<see cref="BiasType.Unbiased">default</see>) sample skewness is evaluated as
        ///</p>
        ///   <div align="center"><img src="skewness.popovers/Sunb.gif" /></div>
        ///<p>
        /// where <i>n</i> is the size of the data vector <i>X</i>,
        /// <i>m</i><sub>2</sub> is the sample variance and <i>m</i><sub>3</sub> is the third central moment about the mean
        /// of the data vector <i>X</i>.
        ///</p>
        ///<p>
        /// The biased sample skewness is evaluated as
        ///</p>
        ///   <div align="center"><img src="skewness.popovers/Sbias.gif" /></div>
        ///<p>
        /// The biased sample variance <i>m</i><sub>2</sub> is evaluated as
        ///</p>
        ///   <div align="center"><img src="skewness.popovers/Vbias.gif" /></div>
        ///<p>
        /// <i>m</i><sub>3</sub> is the third central moment of X about the mean.
        ///</p>
        /// <p>
        /// Bias type is a global setting (<see cref="StatsSettings.Bias"/>)
        /// for StatsFunctions class. By default bias type is <see cref="BiasType">unbiased</see>.
        /// </p>
        /// <seealso cref="StatsFunctions.Mean(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Variance(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Kurtosis(DoubleVector)" />
        /// </remarks>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        public static double Skewness( DoubleVector data )
        {
            // The bias type comes from the global StatsSettings.Bias, read on each call.
            return Skewness( data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector based on 
        /// settings from <see cref="StatsSettings.Bias"/>.</summary>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        public static double Skewness( double[] data )
        {
            return Skewness( data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector based on 
        /// settings from <see cref="StatsSettings.Bias"/>.</summary>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        public static double Skewness( int[] data )
        {
            return Skewness( data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector based on 
        /// settings from <see cref="StatsSettings.Bias"/>.</summary>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        public static double Skewness( IDFColumn data )
        {
            return Skewness( data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector, ignoring NaNs, based
        /// on <see cref="StatsSettings.Bias"/>.</summary>
        /// <remarks><seealso cref="StatsFunctions.Skewness(DoubleVector)"/></remarks>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 non-NaNs.</exception>
        public static double NaNSkewness( DoubleVector data )
        {
            return NaNSkewness( data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector, ignoring NaNs, based
        /// on <see cref="StatsSettings.Bias"/>.</summary>
        /// <remarks><seealso cref="StatsFunctions.Skewness(DoubleVector)"/></remarks>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 non-NaNs.</exception>
        public static double NaNSkewness( double[] data )
        {
            return NaNSkewness( data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector, ignoring NaNs, based
        /// on <see cref="StatsSettings.Bias"/>.</summary>
        /// <remarks><seealso cref="StatsFunctions.Skewness(DoubleVector)"/></remarks>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 non-NaNs.</exception>
        public static double NaNSkewness( IDFColumn data )
        {
            return NaNSkewness( (IDFColumn)data, StatsSettings.Bias );
        }

        /// <summary>Returns the sample skewness of a data vector based on the specified <see cref="BiasType"/>.</summary>
        /// <remarks>
        ///<p>
        /// The unbiased (<see cref="BiasType.Unbiased">default</see>) sample skewness is evaluated as
        ///</p>
        ///   <div align="center"><img src="skewness.popovers/Sunb.gif" /></div>
        ///<p>
        /// where <i>n</i> is the size of the data vector <i>X</i>,
        /// <i>m</i><sub>2</sub> is the sample variance and <i>m</i><sub>3</sub> is the third central moment about the mean
        /// of the data vector <i>X</i>.
        ///</p>
        ///<p>
        /// The biased sample skewness is evaluated as
        ///</p>
        ///   <div align="center"><img src="skewness.popovers/Sbias.gif" /></div>
        ///<p>
        /// The biased sample variance <i>m</i><sub>2</sub> is evaluated as
        ///</p>
        ///   <div align="center"><img src="skewness.popovers/Vbias.gif" /></div>
        ///<p>
        /// <i>m</i><sub>3</sub> is the third central moment of X about the mean.
        ///</p>
        /// <seealso cref="StatsFunctions.Mean(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Variance(DoubleVector)" />
        /// <seealso cref="StatsFunctions.Kurtosis(DoubleVector)" />
        /// </remarks>
        /// <param name="data">Data vector.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        public static double Skewness( DoubleVector data, BiasType type )
        {
            // At least 3 values are needed because the unbiased factor divides by n - 2, which is
            // 0 for two values.
            if( data.Length < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 elements." );
            }

            // m2 and m3 hold sums of squared and cubed deviations, not yet divided by the count.
            // The mean must be complete before the second pass starts, so the two loops cannot be
            // merged as written.
            double m1 = 0.0, m2 = 0.0, m3 = 0.0, temp;

            for( int i = 0; i < data.Length; i++ )
            {
                m1 += data[i];
            }

            double n = data.Length;
            m1 = m1 / n;

            for( int i = 0; i < data.Length; i++ )
            {
                temp = data[i] - m1;
                m2 += temp * temp;
                m3 += Math.Pow( temp, 3.0 );
            }

            // The biased variance divides the squared sum by n and the unbiased one by n - 1. Any
            // BiasType value other than Biased takes the n - 1 path.
            double var = m2;

            if( type is BiasType.Biased )
            {
                var = var / data.Length;
            }
            else
            {
                var = var / ( data.Length - 1 );
            }

            // Constant data makes both var and m3 zero, so val is 0 / 0 and the result is NaN, not
            // an exception.
            double val = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            // Unbiased: n / ((n - 1)(n - 2)) times m3 over s cubed. Biased: m3 / n over the biased
            // variance to the power 1.5. Example {1, 2, 6}: the deviations are -2, -1 and 3, so m2
            // = 14 and m3 = 18. Unbiased gives 1.5 × 18 / 7^1.5 ≈ 1.458, and biased gives (18 / 3)
            // / (14 / 3)^1.5 ≈ 0.595.
            if( type is BiasType.Unbiased )
            {
                n = data.Length;

                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val;
            }

            return val / data.Length;
        }

        /// <summary>Returns the sample skewness of a data vector, with optional
        /// bias correction.</summary>
        /// <param name="data">Data vector.</param>
        /// <param name="type">Bias type.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        /// <seealso cref="StatsFunctions.Skewness(DoubleVector, BiasType)"/>
        public static double Skewness( double[] data, BiasType type )
        {
            if( data.Length < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 elements." );
            }

            double m1 = 0.0, m2 = 0.0, m3 = 0.0, temp;

            for( int i = 0; i < data.Length; i++ )
            {
                m1 += data[i];
            }

            double n = data.Length;
            m1 = m1 / n;

            for( int i = 0; i < data.Length; i++ )
            {
                temp = data[i] - m1;
                m2 += temp * temp;
                m3 += Math.Pow( temp, 3.0 );
            }

            double var = m2;

            if( type is BiasType.Biased )
            {
                var = var / data.Length;
            }
            else
            {
                var = var / ( data.Length - 1 );
            }

            double val = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            if( type is BiasType.Unbiased )
            {
                n = data.Length;

                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val;
            }

            return val / data.Length;
        }

        /// <summary>Returns the sample skewness of a data vector, with optional
        /// bias correction.</summary>
        /// <param name="data">Data vector.</param>
        /// <param name="type">Bias type.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        /// <seealso cref="StatsFunctions.Skewness(DoubleVector, BiasType)"/>
        public static double Skewness( int[] data, BiasType type )
        {
            if( data.Length < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 elements." );
            }

            double m1 = 0.0, m2 = 0.0, m3 = 0.0, temp;

            for( int i = 0; i < data.Length; i++ )
            {
                // The sum is kept in a double, so large int values or long arrays cannot overflow
                // an int accumulator.
                m1 += data[i];
            }

            double n = data.Length;
            m1 = m1 / n;

            for( int i = 0; i < data.Length; i++ )
            {
                // m1 is a double, so the deviation is computed in double even for int input.
                temp = data[i] - m1;
                m2 += temp * temp;
                m3 += Math.Pow( temp, 3.0 );
            }

            double var = m2;

            if( type is BiasType.Biased )
            {
                var = var / data.Length;
            }
            else
            {
                var = var / ( data.Length - 1 );
            }

            double val = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            if( type is BiasType.Unbiased )
            {
                n = data.Length;

                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val;
            }

            return val / data.Length;
        }

        /// <summary>Returns the sample skewness of a data vector, with optional
        /// bias correction.</summary>
        /// <param name="data">Data vector.</param>
        /// <param name="type">Bias type.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 elements.</exception>
        /// <seealso cref="StatsFunctions.Skewness(DoubleVector, BiasType)"/>
        public static double Skewness( IDFColumn data, BiasType type )
        {
            // Count includes missing entries and every entry is read below. Use NaNSkewness to
            // skip missing entries.
            if( data.Count < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 elements." );
            }

            double m1 = 0.0, m2 = 0.0, m3 = 0.0;

            // Look for specific numerical column types first. 
            if( data is DFNumericColumn )
            {
                DFNumericColumn dblCol = (DFNumericColumn)data;

                double sum = 0.0;
                double dblCount, val;

                for( int i = 0; i < dblCol.Count; i++ )
                {
                    sum += dblCol[i];
                }

                dblCount = ( (double)dblCol.Count );
                m1 = sum / dblCount;

                for( int i = 0; i < dblCol.Count; i++ )
                {
                    val = dblCol[i] - m1;
                    m2 += val * val;
                    m3 += Math.Pow( val, 3.0 );
                }
            } // end if         
            else

            if( data is DFIntColumn )
            {
                DFIntColumn intCol = (DFIntColumn)data;

                double sum = 0.0;
                double val;

                for( int i = 0; i < intCol.Count; i++ )
                {
                    sum += intCol[i];
                }

                m1 = sum / intCol.Count;

                for( int i = 0; i < intCol.Count; i++ )
                {
                    val = intCol[i] - m1;
                    m2 += val * val;
                    m3 += Math.Pow( val, 3.0 );
                }
            } // end else
            else
            // assume that the column is number numerical style
            {
                double sum = 0.0;

                try
                {
                    for( int i2 = 0; i2 < data.Count; i2++ )
                    {
                        // ConvertToDouble runs once per element in each pass. A FormatException in
                        // either pass is rethrown as DataConversionException, with the original as
                        // the inner exception.
                        sum += ConvertToDouble( data[i2] );
                    }

                    double val;
                    m1 = sum / data.Count;

                    for( int i2 = 0; i2 < data.Count; i2++ )
                    {
                        val = ConvertToDouble( data[i2] ) - m1;
                        m2 += val * val;
                        m3 += Math.Pow( val, 3.0 );
                    }
                }
                catch( FormatException ex )
                {
                    throw new DataConversionException( "An error occured while performing conversions on the objects in the column. IComparable objects in the column may not be of the same type.", DoubleType, ex );
                }
            } // end big else

            double var;

            if( type is BiasType.Biased )
            {
                var = m2 / data.Count;
            }
            else
            {
                var = m2 / ( data.Count - 1 );
            }

            double val2 = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            if( type is BiasType.Unbiased )
            {
                double n = data.Count;

                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val2;
            }


            return val2 / data.Count;
        }

        /// <summary>Returns the sample skewness of a vector, with bias correction
        /// and ignoring NaNs.</summary>
        /// <param name="data">Data vector.</param>
        /// <param name="type">Bias type.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 non-NaN.</exception>
        /// <seealso cref="StatsFunctions.Skewness(DoubleVector, BiasType)"/>
        public static double NaNSkewness( DoubleVector data, BiasType type )
        {
            // idx holds the positions of non-NaN values. The count check and every divisor use
            // idx.Count, not Length. Example: {1, NaN, 2, 6} gives the same result as {1, 2, 6}.
            ArrayList idx = new ArrayList();

            for( int i = 0; i < data.Length; i++ )
            {
                if( !double.IsNaN( data[i] ) ) idx.Add( i );
            }

            if( idx.Count < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 non-NaNs." );
            }

            double m1 = 0.0, m2 = 0.0, m3 = 0.0, temp;

            for( int i = 0; i < idx.Count; i++ )
            {
                m1 += data[(int)idx[i]];
            }

            double n = idx.Count;
            m1 = m1 / n;

            for( int i = 0; i < idx.Count; i++ )
            {
                temp = data[(int)idx[i]] - m1;
                m2 += temp * temp;
                m3 += Math.Pow( temp, 3.0 );
            }

            double var = m2;

            if( type is BiasType.Biased )
            {
                var = var / idx.Count;
            }
            else
            {
                var = var / ( idx.Count - 1 );
            }

            double val = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            if( type is BiasType.Unbiased )
            {
                n = idx.Count;

                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val;
            }

            return val / idx.Count;
        }

        /// <summary>Returns the sample skewness of a vector, with bias correction
        /// and ignoring NaNs.</summary>
        /// <param name="data">Data vector.</param>
        /// <param name="type">Bias type.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 non-NaNs.</exception>
        /// <seealso cref="StatsFunctions.Skewness(DoubleVector, BiasType)"/>
        public static double NaNSkewness( double[] data, BiasType type )
        {
            ArrayList idx = new ArrayList();

            for( int i = 0; i < data.Length; i++ )
            {
                if( !double.IsNaN( data[i] ) ) idx.Add( i );
            }

            if( idx.Count < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 non-NaNs." );
            }

            double m1 = 0.0, m2 = 0.0, m3 = 0.0, temp;

            for( int i = 0; i < idx.Count; i++ )
            {
                m1 += data[(int)idx[i]];
            }

            double n = idx.Count;
            m1 = m1 / n;

            for( int i = 0; i < idx.Count; i++ )
            {
                temp = data[(int)idx[i]] - m1;
                m2 += temp * temp;
                m3 += Math.Pow( temp, 3.0 );
            }

            double var = m2;

            if( type is BiasType.Biased )
            {
                var = var / idx.Count;
            }
            else
            {
                var = var / ( idx.Count - 1 );
            }

            double val = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            if( type is BiasType.Unbiased )
            {
                n = idx.Count;

                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val;
            }

            return val / idx.Count;
        }

        /// <summary>Returns the sample skewness of a vector, with bias correction
        /// and ignoring NaNs.</summary>
        /// <param name="data">Data vector.</param>
        /// <param name="type">Bias type.</param>
        /// <exception cref="InvalidArgumentException">
        ///   Argument <paramref name="data" /> contains less than 3 non-NaNs.</exception>
        /// <seealso cref="StatsFunctions.Skewness(DoubleVector, BiasType)"/>
        public static double NaNSkewness( IDFColumn data, BiasType type )
        {
            double m1 = 0.0, m2 = 0.0, m3 = 0.0;

            ArrayList idx = new ArrayList();
            for( int i = 0; i < data.Count; i++ )
            {
                // Entries are filtered with the column's IsMissing, not with double.IsNaN. The
                // count check below applies to what remains.
                if( !data.IsMissing( i ) )
                    idx.Add( i );
            }

            // The check comes after filtering, so a column with many entries but fewer than 3
            // present ones is still rejected.
            if( idx.Count < 3 )
            {
                throw new InvalidArgumentException( "Argument data must contain at least 3 non-NaNs." );
            }

            // Look for specific numerical column types first. 
            if( data is DFNumericColumn )
            {
                DFNumericColumn dblCol = (DFNumericColumn)data;

                double sum = 0.0;
                double dblCount, val;

                for( int i = 0; i < idx.Count; i++ )
                {
                    sum += dblCol[(int)idx[i]];
                }

                dblCount = ( (double)idx.Count );
                m1 = sum / dblCount;

                for( int i = 0; i < idx.Count; i++ )
                {
                    val = dblCol[(int)idx[i]] - m1;
                    m2 += val * val;
                    m3 += Math.Pow( val, 3.0 );
                }
            }// end if         
            else

            if( data is DFIntColumn )
            {
                DFIntColumn intCol = (DFIntColumn)data;

                double sum = 0.0;
                double val;

                for( int i = 0; i < idx.Count; i++ )
                {
                    sum += intCol[(int)idx[i]];
                }

                m1 = sum / idx.Count;

                for( int i = 0; i < idx.Count; i++ )
                {
                    val = intCol[(int)idx[i]] - m1;
                    m2 += val * val;
                    m3 += Math.Pow( val, 3.0 );
                }
            } // end else if
            else
            {
                double sum = 0.0;

                try
                {
                    for( int i = 0; i < idx.Count; i++ )
                    {
                        sum += ConvertToDouble( data[(int)idx[i]] );
                    }

                    double val;
                    m1 = sum / idx.Count;

                    for( int i = 0; i < idx.Count; i++ )
                    {
                        val = ConvertToDouble( data[(int)idx[i]] ) - m1;
                        m2 += val * val;
                        m3 += Math.Pow( val, 3.0 );
                    }
                }
                catch( FormatException ex )
                {
                    throw new DataConversionException( "An error occured while performing conversions on the objects in the column. IComparable objects in the column may not be of the same type.", DoubleType, ex );
                }
            } // end else

            // n is the filtered count. It serves as both the variance divisor and the count in the
            // final factor.
            double n = (double)idx.Count;
            double var;

            if( type is BiasType.Biased )
            {
                var = m2 / n;
            }
            else
            {
                var = m2 / ( n - 1.0 );
            }

            double val2 = m3 / Math.Pow( Math.Sqrt( var ), 3.0 );

            if( type is BiasType.Unbiased )
            {
                return ( n / ( ( n - 1.0 ) * ( n - 2.0 ) ) ) * val2;
            }

            return val2 / n;
        }

        #endregion

        #region Sorting Methods

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>.</remarks>
        /// <param name="data">Data vector.</param>
        /// <param name="order">Sorting order specifier, ascending or descending.</param>
        public static DoubleVector Sort( DoubleVector data, SortingType order )
        {
            return new DoubleVector( SortInPlace( data.ToArray(), order ) );
        }

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>.</remarks>
        /// <param name="data">Data vector.</param>
        /// <param name="order">Sorting order specifier, ascending or descending.</param>
        public static double[] Sort( double[] data, SortingType order )
        {
            // Array.Clone makes a new array, so the caller's array keeps its order.
            return SortInPlace( (double[])data.Clone(), order );
        }

        private static double[] SortInPlace( double[] data, SortingType order )
        {
            // Array.Sort on doubles places NaN before every number. After the descending Reverse,
            // NaN ends up last.
            Array.Sort( data );

            if( order == SortingType.Descending )
            {
                // Reversing an ascending sort gives descending order. Equal values cannot be told
                // apart, so the order among them does not matter.
                Array.Reverse( data );
            }

            return data;
        }

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>.</remarks>
        /// <param name="data">Data vector.</param>
        /// <param name="order">Sorting order specifier, ascending or descending.</param>
        public static int[] Sort( int[] data, SortingType order )
        {
            return SortInPlace( (int[])data.Clone(), order );
        }

        private static int[] SortInPlace( int[] data, SortingType order )
        {
            System.Array.Sort( data );

            if( order is SortingType.Descending )
            {
                Array.Reverse( data );
            }

            return data;
        }

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>.</remarks>
        /// <param name="data">Data vector.</param>
        /// <param name="order">Sorting order specifier, ascending or descending.</param>
        public static IDFColumn Sort( IDFColumn data, SortingType order )
        {
            // If this is a numerical column, return it as a numerical column.
            if( data is DFNumericColumn )
            {
                // The returned column is newly built and keeps the source column's name.
                return new DFNumericColumn( data.Name, SortInPlace( data.ToDoubleArray(), order ) );
            }


            if( data is DFIntColumn )
            {
                return new DFIntColumn( data.Name, SortInPlace( data.ToIntArray(), order ) );
            }
            else
            // The only other possibility here is a string column or a generic IComparable column, 
            // so we can assume that it is not a numeric column.
            // We will have to sort on a dataframe to utilize the SortRows method.
            {
                // Other column types are sorted by putting a clone into a one-column DataFrame and
                // sorting its rows on column 0 in the given order. The sorted column is then read
                // back from the frame.
                DataFrame tmp = new DataFrame();
                tmp.AddColumn( (IDFColumn)data.Clone() );
                SortingType[] order1 = new SortingType[1];
                int[] col = new int[] { 0 };
                order1[0] = order;
                tmp.SortRows( col, order1 );
                return tmp[0];
            }
        }

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>, <see cref="StatsSettings.Sorting"/>.</remarks>
        /// <param name="data">Data vector.</param>
        public static double[] Sort( double[] data )
        {
            // StatsSettings.Sorting is read at call time, so changing the global setting affects
            // later calls.
            return Sort( data, StatsSettings.Sorting );
        }

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>, <see cref="StatsSettings.Sorting"/>.</remarks>
        /// <param name="data">Data vector.</param>
        public static int[] Sort( int[] data )
        {
            return Sort( data, StatsSettings.Sorting );
        }

        /// <summary>Returns a sorted vector.</summary>
        /// <remarks>See <see cref="Array.Sort(Array)"/>, <see cref="StatsSettings.Sorting"/>.</remarks>
        /// <param name="data">Data vector.</param>
        public static IDFColumn Sort( IDFColumn data )
        {
            return Sort( data, StatsSettings.Sorting );
        }
        #endregion


    }   // end class StatsFunctions
}
