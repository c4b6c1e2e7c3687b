using System;
using System.Collections;

using CenterSpace.NMath.Core;


namespace CenterSpace.NMath.Stats
{
    public partial class StatsFunctions: NMathFunctions
    {
        #region NaN Versions

        /// <summary>
        /// Computes the Correlation, ignoring all pairs that have
        /// NaN as either data1[i] or data2[i]. This function checks for
        /// missing values in all pairs for the computation.
        /// </summary>
        /// <remarks>
        /// <para>
        /// <math>SC_{ij} = \frac{\sum^{k}_{k=1}(x[k][i] - \mu_{i})(x[k][j] - \mu_{j})}{k\sigma_{i}\sigma_{j}}</math>
        /// </para>
        /// <para>
        /// If any element in the same position of <paramref name="data1" />
        /// or <paramref name="data2" />is not a number, then the pair is
        /// ignored.
        /// </para> 
        /// <para>
        /// In C#, you can use <see cref="System.Double.IsNaN" /> to test if
        /// data1[i] or data2[i] is not a number.
        /// </para>
        /// <para>
        /// In Visual Basic, you can use <see cref="DoubleFunctions.IsNaN" />
        /// to test if data1[i] or data2[i] is not a number.
        /// </para>
        /// <note> 
        /// This function is meant to be used with a DataFrame column. A
        /// DataFrame column type could be of types Double or Int, so this
        /// function assumes that there is at least one column of type Double
        /// given. Missing values are only supported on DataFrame columns
        /// that are of type Double.
        /// </note>
        /// </remarks>
        /// <param name="data1">Data dataset must be a DataFrame column of type Double, Int,
        /// or any type that can be converted to a Double</param>
        /// <param name="data2">Data dataset must be a DataFrame column of type Double, Int,
        /// or any type that can be converted to a Double</param>
        /// <returns>Correlation</returns>
        /// <exception cref="InvalidArgumentException">
        /// if there are no non-Nan pairs of values
        /// </exception>
        public static double NaNCorrelation( IDFColumn data1, IDFColumn data2 )
        {
            double xx = 0;
            double yy = 0;
            double sigma1 = 0;
            double sigma2 = 0;
            double X;
            double Y;
            double sigmaXY = 0;
            int num = data1.Count < data2.Count ? data1.Count : data2.Count;
            ArrayList goodIndices = new ArrayList();
            for( int i = 0; i < num; i++ )
            {
                if( !data1.IsMissing( i ) && !data2.IsMissing( i ) )
                {
                    goodIndices.Add( i );
                }
            }
            int num2 = goodIndices.Count;

            if( num2 == 0 )
            {
                throw new InvalidArgumentException( S._no_non_nan_pairs_ );
            }
            if( num2 == 1 )
            {
                throw new InvalidArgumentException( S._only_one_non_nan_pair_ );
            }
            if( data1 is DFNumericColumn )
            {
                DFNumericColumn c = data1 as DFNumericColumn;
                if( data2 is DFNumericColumn )
                {
                    DFNumericColumn column2 = data2 as DFNumericColumn;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += c[(int)goodIndices[k]];
                        yy += column2[(int)goodIndices[k]];
                    }
                    X = xx / num2;
                    Y = yy / num2;
                    for( int j = 0; j < num2; j++ )
                    {
                        sigmaXY += (c[(int)goodIndices[j]] - X) * (column2[(int)goodIndices[j]] - Y);
                    }
                    xx = 0.0;
                    yy = 0.0;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += (c[(int)goodIndices[k]] - X) * (c[(int)goodIndices[k]] - X);
                        yy += (column2[(int)goodIndices[k]] - Y) * (column2[(int)goodIndices[k]] - Y);
                    }
                }
                else if( data2 is DFIntColumn )
                {
                    DFIntColumn column3 = data2 as DFIntColumn;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += c[(int)goodIndices[k]];
                        yy += (double)column3[(int)goodIndices[k]];
                    }
                    X = xx / num2;
                    Y = yy / num2;
                    for( int j = 0; j < num2; j++ )
                    {
                        sigmaXY += (c[(int)goodIndices[j]] - X) * (column3[(int)goodIndices[j]] - Y);
                    }
                    xx = 0.0;
                    yy = 0.0;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += (c[(int)goodIndices[k]] - X) * (c[(int)goodIndices[k]] - X);
                        yy += ((double)column3[(int)goodIndices[k]] - Y) * ((double)column3[(int)goodIndices[k]] - Y);
                    }
                }
                else
                {
                    try
                    {
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += c[(int)goodIndices[k]];
                            yy += ConvertToDouble( data2[(int)goodIndices[k]] );
                        }
                        X = xx / num2;
                        Y = yy / num2;
                        for( int j = 0; j < num2; j++ )
                        {
                            sigmaXY += (c[(int)goodIndices[j]] - X) * (ConvertToDouble( data2[
                                (int)goodIndices[j]] ) - Y);
                        }
                        xx = 0.0;
                        yy = 0.0;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += (c[(int)goodIndices[k]] - X) * (c[(int)goodIndices[k]] - X);
                            yy += (ConvertToDouble( data2[(int)goodIndices[k]] ) - Y) * ( ConvertToDouble(
                                data2[(int)goodIndices[k]] ) - Y);
                        }
                    }
                    catch (FormatException exception)
                    {
                        throw new DataConversionException(
                            S._data2_must_be_convertible_to_a_double_, DoubleType, exception);
                    }
                }
            }
            else if( data1 is DFIntColumn )
            {
                DFIntColumn column4 = data1 as DFIntColumn;
                if( data2 is DFNumericColumn )
                {
                    DFNumericColumn column5 = data2 as DFNumericColumn;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += column4[(int)goodIndices[k]];
                        yy += column5[(int)goodIndices[k]];
                    }
                    X = xx / num2;
                    Y = yy / num2;
                    for( int j = 0; j < num2; j++ )
                    {
                        sigmaXY += (column4[(int)goodIndices[j]] - X) * (column5[(int)goodIndices[j]] - Y);
                    }
                    xx = 0.0;
                    yy = 0.0;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += (column4[(int)goodIndices[k]] - X) * (column4[(int)goodIndices[k]] - X);
                        yy += (column5[(int)goodIndices[k]] - Y) * (column5[(int)goodIndices[k]] - Y);
                    }
                }
                else if( data2 is DFIntColumn )
                {
                    DFIntColumn column6 = data2 as DFIntColumn;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += column4[(int)goodIndices[k]];
                        yy += column6[(int)goodIndices[k]];
                    }
                    X = xx / num2;
                    Y = yy / num2;
                    for( int j = 0; j < num2; j++ )
                    {
                        sigmaXY += (column4[(int)goodIndices[j]] - X) * (column6[(int)goodIndices[j]] - Y);
                    }
                    xx = 0.0;
                    yy = 0.0;
                    for( int k = 0; k < num2; k++ )
                    {
                        xx += (column4[(int)goodIndices[k]] - X) * (column4[(int)goodIndices[k]] - X);
                        yy += (column6[(int)goodIndices[k]] - Y) * (column6[(int)goodIndices[k]] - Y);
                    }
                }
                else
                {
                    try
                    {
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += column4[(int)goodIndices[k]];
                            yy += ConvertToDouble( data2[(int)goodIndices[k]] );
                        }
                        X = xx / num2;
                        Y = yy / num2;
                        for( int j = 0; j < num2; j++ )
                        {
                            sigmaXY += (column4[(int)goodIndices[j]] - X) * (ConvertToDouble( data2[
                                (int)goodIndices[j]] ) - Y);
                        }
                        xx = 0.0;
                        yy = 0.0;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += (column4[(int)goodIndices[k]] - X) * (column4[(int)goodIndices[k]] - X);
                            yy += (ConvertToDouble( data2[(int)goodIndices[k]] ) - Y) * ( ConvertToDouble(
                                data2[(int)goodIndices[k]] ) - Y);
                        }
                    }
                    catch (FormatException exception2)
                    {
                        throw new DataConversionException(
                            S._data2_must_be_convertible_to_a_double_, DoubleType, exception2);
                    }
                }
            }
            else
            {
                try
                {
                    if( data2 is DFNumericColumn )
                    {
                        DFNumericColumn column8 = data2 as DFNumericColumn;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += ConvertToDouble( data1[(int)goodIndices[k]] );
                            yy += column8[(int)goodIndices[k]];
                        }
                        X = xx / num2;
                        Y = yy / num2;
                        for( int j = 0; j < num2; j++ )
                        {
                            sigmaXY += (ConvertToDouble( data1[(int)goodIndices[j]] ) - X) * (column8[
                                (int)goodIndices[j]] - Y);
                        }
                        xx = 0.0;
                        yy = 0.0;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += (ConvertToDouble( data1[(int)goodIndices[k]] ) - X) * ( ConvertToDouble(
                                data1[(int)goodIndices[k]] ) - X);
                            yy += (column8[(int)goodIndices[k]] - Y) * (column8[(int)goodIndices[k]] - Y);
                        }
                    }
                    else if( data2 is DFIntColumn )
                    {
                        DFIntColumn column9 = data2 as DFIntColumn;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += ConvertToDouble( data1[(int)goodIndices[k]] );
                            yy += column9[(int)goodIndices[k]];
                        }
                        X = xx / num2;
                        Y = yy / num2;
                        for( int j = 0; j < num2; j++ )
                        {
                            sigmaXY += (ConvertToDouble( data1[(int)goodIndices[j]] ) - X) * (column9[
                                (int)goodIndices[j]] - Y);
                        }
                        xx = 0.0;
                        yy = 0.0;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += (ConvertToDouble( data1[(int)goodIndices[k]] ) - X) * ( ConvertToDouble(
                                data1[(int)goodIndices[k]] ) - X);
                            yy += (column9[(int)goodIndices[k]] - Y) * (column9[(int)goodIndices[k]] - Y);
                        }
                    }
                    else
                    {
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += ConvertToDouble( data1[(int)goodIndices[k]] );
                            yy += ConvertToDouble( data2[(int)goodIndices[k]] );
                        }
                        X = xx / num2;
                        Y = yy / num2;
                        for( int j = 0; j < num2; j++ )
                        {
                            sigmaXY += (ConvertToDouble( data1[(int)goodIndices[j]] ) - X) * (ConvertToDouble(
                                data2[(int)goodIndices[j]] ) - Y);
                        }
                        xx = 0.0;
                        yy = 0.0;
                        for( int k = 0; k < num2; k++ )
                        {
                            xx += (ConvertToDouble( data1[(int)goodIndices[k]] ) - X) * ( ConvertToDouble(
                                data1[(int)goodIndices[k]] ) - X);
                            yy += (ConvertToDouble( data2[(int)goodIndices[k]] ) - Y) * ( ConvertToDouble(
                                data2[(int)goodIndices[k]] ) - Y);
                        }
                    }
                }
                catch (FormatException exception3)
                {
                    throw new DataConversionException(
                        S._data2_must_be_convertible_to_a_double_, DoubleType, exception3);
                }
            }
            double val = sigmaXY / num2;
            sigma1 = Math.Sqrt( xx / num2 );
            sigma2 = Math.Sqrt( yy / num2 );
            if( sigma1 * sigma2 == 0.0 )
            {
                throw new InvalidArgumentException( S._all_but_1_or_less_pairs_zero_or_nan_ );
            }
            return val / (sigma1 * sigma2);
        }
        #endregion

        #region Count
        /// <summary>
        /// Counts number of elements in the vector, including NaNs.
        /// </summary>
        /// <param name="data">data conatined in a <see
        /// cref="DoubleVector"/></param>
        /// <returns>Count of elements in the data</returns>
        public static int Count(DoubleVector data)
        {
            return data.Length;
        }
        /// <summary>
        /// Counts number of elements in the array, including NaNs.
        /// </summary>
        /// <param name="data">data conatined in a double array</param>
        /// <returns>Count of elements in the data</returns>
        public static int Count(double[] data)
        {
            return data.Length;
        }
        /// <summary>
        /// Counts number of elements in the array, including NaNs.
        /// </summary>
        /// <param name="data">data conatined in an int array</param>
        /// <returns>Count of elements in the data</returns>
        public static int Count(int[] data)
        {
            return data.Length;
        }
        /// <summary>
        /// Counts number of elements in the dataframe column, including
        /// missing or invalid entries.
        /// </summary>
        /// <param name="data">dataframe column</param>
        /// <returns>Count of elements in the data</returns>
        public static int Count(IDFColumn data)
        {
            return data.Count ;
        }
        #endregion

        #region NaNCount
        /// <summary>
        /// Counts number of not-NaN elements in the <paramref name="data" /> vector.
        /// </summary>
        /// <param name="data">Vector whose non-NaN elements are counted</param>
        /// <returns>Number of non-NaN elements</returns>
        /// <remarks>
        /// In C#, you can use <see cref="System.Double.IsNaN" /> to test if
        /// an element is not a number.
        /// </remarks>
        /// <remarks>
        /// In Visual Basic, you can use <see cref="DoubleFunctions.IsNaN" />
        /// to test if an element is not a number.
        /// </remarks>
        public static int NaNCount(DoubleVector data)
        {
            int count = 0;
            for( int i = 0; i < data.Length; i++ )
            {
                if( ! double.IsNaN( data[i] ) )
                {
                    count++;
                }
            }

            return count;
        }

        //------------------------------------------------------------
        /// <summary>
        /// Counts number of not-NaN elements in the <paramref name="data" /> array.
        /// </summary>
        /// <param name="data">Array whose non-NaN elements are counted</param>
        /// <returns>Number of non-NaN elements</returns>
        /// <remarks>
        /// In C#, you can use <see cref="System.Double.IsNaN" /> to test if
        /// an element is not a number.
        /// </remarks>
        /// <remarks>
        /// In Visual Basic, you can use <see cref="DoubleFunctions.IsNaN" />
        /// to test if an element is not a number.
        /// </remarks>
        public static int NaNCount(double[] data)
        {
            int count = 0;
            for( int i = 0; i < data.Length; i++ )
            {
                if( ! double.IsNaN( data[i] ) )
                {
                    count++;
                }
            }

            return count;
        }

        //------------------------------------------------------------
        /// <summary>
        /// Counts number of valid elements in the dataframe column 
        /// <paramref name="data" />. 
        /// </summary>
        /// <param name="data">A DataFrame column which the user wants to
        /// query for valid elements</param>
        /// <returns>Number of non-missing elements</returns>
        public static int NaNCount(IDFColumn data)
        {
            int count = 0;
            for( int i = 0; i < data.Count; i++ )
            {
                if( ! data.IsMissing( i ) )
                {
                    count++;
                }
            }

            return count;
        }
        #endregion

        #region Counts

        //------------------------------------------------------------
        /// <summary>
        /// Creates a dictionary of values, val, in <paramref name="data" />
        /// versus the number of times that val occurs in <paramref name="data" />.
        /// </summary>
        /// <param name="data">vector of values</param>
        /// <returns>A dictionary keyed on the values in <paramref name="data" />
        /// and values are the number of times the corresponding key (value for
        /// <paramref name="data" />) occurs in the array</returns>
        /// <example>
        /// If <paramref name="data"/> is the array [1, 1, 5, 1, 2, 4, 3, 4, 4, 4]
        /// then this method returns a dictionary whose keys are [1, 5, 2, 4, 3] and whose
        /// values are [3, 1, 1, 4, 1].  Thus there are three 1's, 1 5, 1 2, 4 4's, and 1 3
        /// in the <paramref name="data"/> array.
        /// </example>
        /// <remarks>
        /// This method is essentially a histogram of the values for double
        /// arrays.
        /// </remarks>
        public static IDictionary Counts( DoubleVector data )
        {
            IDictionary counts = new Hashtable();

            for( int i = 0; i < data.Length; i++ )
            {
                int count = 1;

                if( counts.Contains( data[i] ) )
                {
                    count = (int)counts[ data[i] ];
                    count++;
                    counts[ data[i] ] = count;
                }
                else
                {
                    counts.Add( data[i], count );
                }
            }

            return counts;
        }

        //------------------------------------------------------------
        /// <summary>
        /// Creates a dictionary of values, val, in <paramref name="data" />
        /// versus the number of times that val occurs in <paramref name="data" />.
        /// </summary>
        /// <param name="data">vector of values</param>
        /// <returns>A dictionary keyed on the values in <paramref name="data" />
        /// and values are the number of times the corresponding key (value for
        /// <paramref name="data" />) occurs in the array</returns>
        /// <example>
        /// If <paramref name="data"/> is the array [1, 1, 5, 1, 2, 4, 3, 4, 4, 4]
        /// then this method returns a dictionary whose keys are [1, 5, 2, 4, 3] and whose
        /// values are [3, 1, 1, 4, 1].  Thus there are three 1's, 1 5, 1 2, 4 4's, and 1 3
        /// in the <paramref name="data"/> array.
        /// </example>
        /// <remarks>
        /// This method is essentially a histogram of the values for double
        /// arrays.
        /// </remarks>
        public static IDictionary Counts(double[] data)
        {
            IDictionary counts = new Hashtable();

            for (int i = 0; i < data.Length; i++)
            {
                int count = 1;

                if (counts.Contains(data[i]))
                {
                    count = (int)counts[data[i]];
                    count++;
                    counts[data[i]] = count;
                }
                else
                {
                    counts.Add(data[i], count);
                }
            }

            return counts;
        }

        //------------------------------------------------------------
        /// <summary>
        /// Creates a dictionary of values, val, in <paramref name="data" />
        /// versus the number of times that val occurs in <paramref name="data" />.
        /// </summary>
        /// <param name="data">vector of values</param>
        /// <returns>A dictionary keyed on the values in <paramref name="data" />
        /// and values are the number of times the corresponding key (value for
        /// <paramref name="data" />) occurs in the array</returns>
        /// <example>
        /// If <paramref name="data"/> is the array [1, 1, 5, 1, 2, 4, 3, 4, 4, 4]
        /// then this method returns a dictionary whose keys are [1, 5, 2, 4, 3] and whose
        /// values are [3, 1, 1, 4, 1].  Thus there are three 1's, 1 5, 1 2, 4 4's, and 1 3
        /// in the <paramref name="data"/> array.
        /// </example>
        /// <remarks>
        /// This method is essentially a histogram of the values for integer
        /// arrays.
        /// </remarks>
        public static IDictionary Counts(int[] data)
        {
            IDictionary counts = new Hashtable();

            for (int i = 0; i < data.Length; i++)
            {
                int count = 1;

                if (counts.Contains(data[i]))
                {
                    count = (int)counts[data[i]];
                    count++;
                    counts[data[i]] = count;
                }
                else
                {
                    counts.Add(data[i], count);
                }
            }

            return counts;
        }

        //------------------------------------------------------------
        /// <summary>
        /// Creates a dictionary of values, v, in <paramref name="data" />
        /// versus the number of times that v occurs in <paramref name="data" />.
        /// </summary>
        /// <param name="data">Dataframe column</param>
        /// <returns>A dictionary keyed on the values in <paramref name="data" />
        /// and values are the number of times the corresponding key (value for
        /// <paramref name="data" />) occurs in the array</returns>
        /// <example>
        /// If <paramref name="data"/> is the dataframe column [1, 1, 5, 1, 2, 4, 3, 4, 4, 4]
        /// then this method returns a dictionary whose keys are [1, 5, 2, 4, 3] and whose
        /// values are [3, 1, 1, 4, 1].  Thus there are three 1's, 1 5, 1 2, 4 4's, and 1 3
        /// in the <paramref name="data"/> array.
        /// </example>
        /// <remarks>
        /// This method is essentially a histogram of the values for double
        /// arrays.
        /// </remarks>
        public static IDictionary Counts(IDFColumn data)
        {
            IDictionary counts = new Hashtable( );

            for( int i = 0; i < data.Count ; i++ )
            {
                int count = 1;

                if( counts.Contains( data[ i ] ) )
                {
                    count = (int)counts[data[ i ]];
                    count++;
                    counts[data[ i ]] = count;
                }
                else
                {
                    counts.Add( data[ i ], count);
                }
            }

            return counts;
        }
        #endregion

        #region Covariance
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must have
        /// the same number of elements.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static float Covariance(FloatVector data1, FloatVector data2)
        {
            return Covariance( data1, data2, StatsSettings.Bias );
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must have
        /// the same number of elements.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance(DoubleVector data1, DoubleVector data2)
        {
            return Covariance( data1, data2, StatsSettings.Bias );
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must have
        /// the same number of elements.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance(double[] data1, double[] data2)
        {
            return Covariance( data1, data2, StatsSettings.Bias );
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must have
        /// the same number of elements.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance(int[] data1, int[] data2)
        {
            return Covariance( data1, data2, StatsSettings.Bias );
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance(IDFColumn data1, IDFColumn data2)
        {
            return Covariance( data1, data2, StatsSettings.Bias );
        }
        #endregion

        #region NaNCovariance
        /// <summary>
        /// Computes the covariance, ignoring all pairs that have
        /// NaN as either data1[i] or data2[i].
        /// </summary>
        /// <param name="data1">A vector</param>
        /// <param name="data2">A vector</param>
        /// <returns>Covariance</returns>
        public static double NaNCovariance(DoubleVector data1, DoubleVector data2)
        {
            return NaNCovariance( data1, data2, StatsSettings.Bias );
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Computes the covariance, ignoring all pairs that have
        /// NaN as either data1[i] or data2[i].
        /// </summary>
        /// <param name="data1">A vector</param>
        /// <param name="data2">A vector</param>
        /// <returns>Covariance</returns>
        public static double NaNCovariance(double[] data1, double[] data2)
        {
            return NaNCovariance( data1, data2, StatsSettings.Bias );
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Computes the covariance for DataFrame columns,ignoring all pairs that have
        /// NaN as either data1[i] or data2[i]. This funciton assumes there is
        /// at least one column of type Double. This function checks for
        /// missing values in all pairs for the computation.
        /// </summary>
        /// <param name="data1">A DataFrame dataset column</param>
        /// <param name="data2">A DataFrame dataset column</param>
        /// <returns>Covariance</returns>
        public static double NaNCovariance(IDFColumn data1, IDFColumn data2)
        {
            return NaNCovariance( data1, data2, StatsSettings.Bias );
        }
        #endregion

        #region Covariance with BiasType

        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/> with the specified bias algorithm <paramref name="type"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <param name="type">the bias type used to calculate the statistic</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must be the
        /// same length.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static float Covariance(FloatVector data1, FloatVector data2, BiasType type)
        {
            if (data1.Length != data2.Length)
            {
                throw new MismatchedSizeException(
                    S._data1_and_data2_not_same_length_, data1.Length, data2.Length);
            }
            if (data1.Length == 0)
            {
                throw new InvalidArgumentException( S._data_is_empty_ );
            }

            float xx = 0;
            float yy = 0;
            for (int i = 0; i < data1.Length; i++)
            {
                xx += data1[i];
                yy += data2[i];
            }
            float X = xx / data1.Length;
            float Y = yy / data2.Length;

            float sigmaXY = 0;
            for (int i = 0; i < data1.Length; i++)
            {
                sigmaXY += (data1[i] - X) * (data2[i] - Y);
            }

            return (type == BiasType.ML) ? sigmaXY / data1.Length :
                sigmaXY / (data1.Length - 1);
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/> with the specified bias algorithm <paramref name="type"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <param name="type">the bias type used to calculate the statistic</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must be the
        /// same length.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance(DoubleVector data1, DoubleVector data2, BiasType type)
        {
            if (data1.Length != data2.Length)
            {
                throw new MismatchedSizeException(
                    S._data1_and_data2_not_same_length_, data1.Length, data2.Length);
            }
            if (data1.Length == 0)
            {
                throw new InvalidArgumentException( S._data_is_empty_ );
            }

            double xx = 0;
            double yy = 0;
            for (int i = 0; i < data1.Length; i++)
            {
                xx += data1[i];
                yy += data2[i];
            }
            double X = xx / data1.Length;
            double Y = yy / data2.Length;

            double sigmaXY = 0;
            for (int i = 0; i < data1.Length; i++)
            {
                sigmaXY += (data1[i] - X) * (data2[i] - Y);
            }

            return (type == BiasType.ML) ? sigmaXY / data1.Length :
                sigmaXY / (data1.Length - 1);
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/> with the specified bias algorithm <paramref name="type"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <param name="type">the bias type used to calculate the statistic</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must be the
        /// same length.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance( double[] data1, double[] data2, BiasType type )
        {
            if( data1.Length != data2.Length )
            {
                throw new MismatchedSizeException(
                    S._data1_and_data2_not_same_length_, data1.Length, data2.Length);
            }
            if (data1.Length == 0)
            {
                throw new InvalidArgumentException( S._data_is_empty_ );
            }

            double xx = 0;
            double yy = 0;
            for( int i = 0; i < data1.Length; i++ )
            {
                xx += data1[i];
                yy += data2[i];
            }
            double X = xx / data1.Length;
            double Y = yy / data2.Length;

            double sigmaXY = 0;
            for( int i = 0; i < data1.Length; i++ )
            {
                sigmaXY += (data1[i] - X) * (data2[i] - Y);
            }

            return (type == BiasType.ML) ? sigmaXY / data1.Length :
                sigmaXY / (data1.Length - 1);
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/> with the specified bias algorithm <paramref name="type"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <param name="type">the bias type used to calculate the statistic</param>
        /// <returns>covariance of the it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance( int[] data1, int[] data2, BiasType type )
        {
            if( data1.Length != data2.Length )
            {
                throw new MismatchedSizeException(
                    S._data1_and_data2_not_same_length_, data1.Length, data2.Length);
            }
            if (data1.Length == 0)
            {
                throw new InvalidArgumentException( S._data_is_empty_ );
            }

            double xx = 0;
            double yy = 0;
            for( int i = 0; i < data1.Length; i++ )
            {
                xx += data1[i];
                yy += data2[i];
            }
            double X = xx / data1.Length;
            double Y = yy / data2.Length;

            double sigmaXY = 0;
            for( int i = 0; i < data1.Length; i++ )
            {
                sigmaXY += (data1[i] - X) * (data2[i] - Y);
            }

            return (type == BiasType.ML) ? sigmaXY / data1.Length :
                sigmaXY / (data1.Length - 1);
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Returns the sample covariance of <paramref name="data1"/>
        /// and <paramref name="data2"/> with the specified bias algorithm <paramref name="type"/>.
        /// </summary>
        /// <param name="data1">vector one of data</param>
        /// <param name="data2">vector two of data</param>
        /// <param name="type">the bias type used to calculate the statistic</param>
        /// <returns>covariance of it <paramref name="data1"/>
        /// and <paramref name="data2"/></returns>
        /// <remarks>
        /// <paramref name="data1"/> and <paramref name="data2"/> must be the
        /// same length.
        /// </remarks>
        /// <exception cref="InvalidArgumentException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> is empty.
        /// </exception>
        /// <exception cref="MismatchedSizeException">
        /// If <paramref name="data1"/> or <paramref name="data2"/> are not of
        /// the same length.
        /// </exception>
        public static double Covariance( IDFColumn data1, IDFColumn data2, BiasType type )
        {
            if( data1.Count != data2.Count )
            {
                throw new MismatchedSizeException(
                    S._data1_and_data2_not_same_length_, data1.Count, data2.Count);
            }
            if( data1.Count == 0 )
            {
                throw new InvalidArgumentException( S._data_is_empty_ );
            }
            int length = data1.Count;

            double xx = 0;
            double yy = 0;

            if( data1 is DFNumericColumn )
            {
                DFNumericColumn column1 = (DFNumericColumn)data1;
                if( data2 is DFNumericColumn )
                {
                    DFNumericColumn column2 = (DFNumericColumn)data2;
                    for( int i = 0; i < length; i++ )
                    {
                        xx += column1[i];
                        yy += column2[i];
                    }
                    double X = xx / length;
                    double Y = yy / length;

                    double sigmaXY = 0;
                    for( int i = 0; i < length; i++ )
                    {
                        sigmaXY += (column1[i] - X) * (column2[i] - Y);
                    }

                    return (type == BiasType.ML) ? sigmaXY / length :
                        sigmaXY / (length - 1);
                }
                else if( data2 is DFIntColumn )
                {
                    DFIntColumn column3 = (DFIntColumn)data2;
                    for( int i = 0; i < length; i++ )
                    {
                        xx += column1[i];
                        yy += (double)column3[i];
                    }
                    double X = xx / length;
                    double Y = yy / length;

                    double sigmaXY = 0;
                    for( int i = 0; i < length; i++ )
                    {
                        sigmaXY += (column1[i] - X) * (column3[i] - Y);
                    }

                    return (type == BiasType.ML) ? sigmaXY / length :
                        sigmaXY / (length - 1);
                }
                else
                {
                    try
                    {
                        for( int i = 0; i < length; i++ )
                        {
                            xx += column1[i];
                            yy += ConvertToDouble( data2[i] );
                        }
                        double X = xx / length;
                        double Y = yy / length;

                        double sigmaXY = 0;
                        for( int i = 0; i < length; i++ )
                        {
                            sigmaXY += (column1[i] - X) * (ConvertToDouble( data2[i] ) - Y);
                        }

                        return (type == BiasType.ML) ? sigmaXY / length :
                            sigmaXY / (length - 1);
                    }
                    catch (FormatException e)
                    {
                        throw new DataConversionException(
                            S._data2_must_be_convertible_to_a_double_, DoubleType, e);
                    }
                }
            }
            else if( data1 is DFIntColumn )
            {
                DFIntColumn column4 = (DFIntColumn)data1;
                if( data2 is DFNumericColumn )
                {
                    DFNumericColumn column5 = (DFNumericColumn)data2;
                    for( int i = 0; i < length; i++ )
                    {
                        xx += (double)column4[i];
                        yy += column5[i];
                    }
                    double X = xx / length;
                    double Y = yy / length;

                    double sigmaXY = 0;
                    for( int i = 0; i < length; i++ )
                    {
                        sigmaXY += ((double)column4[i] - X) * (column5[i] - Y);
                    }

                    return (type == BiasType.ML) ? sigmaXY / length :
                        sigmaXY / (length - 1);
                }
                else if( data2 is DFIntColumn )
                {
                    DFIntColumn column6 = (DFIntColumn)data2;
                    for( int i = 0; i < length; i++ )
                    {
                        xx += (double)column4[i];
                        yy += (double)column6[i];
                    }
                    double X = xx / length;
                    double Y = yy / length;

                    double sigmaXY = 0;
                    for( int i = 0; i < length; i++ )
                    {
                        sigmaXY += ((double)column4[i] - X) * (double)(column6[i] - Y);
                    }

                    return (type == BiasType.ML) ? sigmaXY / length :
                        sigmaXY / (length - 1);
                }
                else
                {
                    try
                    {
                        for( int i = 0; i < length; i++ )
                        {
                            xx += (double)column4[i];
                            yy += ConvertToDouble( data2[i] );
                        }
                        double X = xx / length;
                        double Y = yy / length;

                        double sigmaXY = 0;
                        for( int i = 0; i < length; i++ )
                        {
                            sigmaXY += ((double)column4[i] - X) * (ConvertToDouble(
                                data2[i]) - Y);
                        }

                        return (type == BiasType.ML) ? sigmaXY / length :
                            sigmaXY / (length - 1);
                    }
                    catch (FormatException e)
                    {
                        throw new DataConversionException(
                            S._data2_must_be_convertible_to_a_double_, DoubleType, e);
                    }
                }
            }
            else
            {
                try
                {
                    if( data2 is DFNumericColumn )
                    {
                        DFNumericColumn column7 = (DFNumericColumn)data2;
                        for( int i = 0; i < length; i++ )
                        {
                            xx += ConvertToDouble( data1[i] );
                            yy += column7[i];
                        }
                        double X = xx / length;
                        double Y = yy / length;

                        double sigmaXY = 0;
                        for( int i = 0; i < length; i++ )
                        {
                            sigmaXY += ( ConvertToDouble( data1[i] ) - X) * (column7[i] - Y);
                        }

                        return (type == BiasType.ML) ? sigmaXY / length :
                            sigmaXY / (length - 1);
                    }
                    else if( data2 is DFIntColumn )
                    {
                        DFIntColumn column8 = data2 as DFIntColumn;
                        for( int i = 0; i < length; i++ )
                        {
                            xx += ConvertToDouble( data1[i] );
                            yy += (double)column8[i];
                        }
                        double X = xx / length;
                        double Y = yy / length;

                        double sigmaXY = 0;
                        for( int i = 0; i < length; i++ )
                        {
                            sigmaXY += ( ConvertToDouble( data1[i] ) - X) * ((double)column8[i] - Y);
                        }

                        return (type == BiasType.ML) ? sigmaXY / length :
                            sigmaXY / (length - 1);
                    }
                    else
                    {
                        for( int i = 0; i < length; i++ )
                        {
                            xx += ConvertToDouble( data1[i] );
                            yy += ConvertToDouble( data2[i] );
                        }
                        double X = xx / length;
                        double Y = yy / length;

                        double sigmaXY = 0;
                        for( int i = 0; i < length; i++ )
                        {
                            sigmaXY += ( ConvertToDouble( data1[i] ) - X) * ( ConvertToDouble(
                                data2[i] ) - Y);
                        }
                        return (type == BiasType.ML) ? sigmaXY / length :
                            sigmaXY / (length - 1);
                    }
                }
                catch (FormatException e)
                {
                    throw new DataConversionException(
                        S._data2_must_be_convertible_to_a_double_, DoubleType, e);
                }
            }
        }
        #endregion

        #region NaNCovariance with BiasType
        /// <summary>
        /// Computes the covariance, ignoring all pairs that have
        /// NaN as either data1[i] or data2[i].
        /// </summary>
        /// <param name="data1">A vector</param>
        /// <param name="data2">A vector</param>
        /// <param name="type">bias type used to calculate the statistic</param>
        /// <returns>Covariance</returns>
        public static double NaNCovariance(DoubleVector data1, DoubleVector data2, BiasType type)
        {
            int num = data1.Length < data2.Length ? data1.Length : data2.Length;
            ArrayList goodIndices = new ArrayList();
            for( int i = 0; i < num; i++ )
            {
                if( !(double.IsNaN( data1[i] ) || double.IsNaN( data2[i] )) )
                {
                    goodIndices.Add( i );
                }
            }

            if( goodIndices.Count == 0 )
            {
                throw new InvalidArgumentException( "Vectors do not contain any non-NaN pairs." );
            }

            double x = 0;
            double y = 0;
            for( int i = 0; i < goodIndices.Count; i++ )
            {
                x += data1[(int)goodIndices[i]];
                y += data2[(int)goodIndices[i]];
            }
            double X = x / goodIndices.Count;
            double Y = y / goodIndices.Count;

            double sigmaXY = 0;
            for( int i = 0; i < goodIndices.Count; i++ )
            {
                sigmaXY += (data1[(int)goodIndices[i]] - X) * (data2[(int)goodIndices[i]] - Y);
            }

            return (type == BiasType.ML) ? sigmaXY / goodIndices.Count :
                sigmaXY / (goodIndices.Count - 1);
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Computes the covariance, ignoring all pairs that have
        /// NaN as either data1[i] or data2[i].
        /// </summary>
        /// <param name="data1">A vector</param>
        /// <param name="data2">A vector</param>
        /// <param name="type">bias type used to calculate the statistic</param>
        /// <returns>Covariance</returns>
        public static double NaNCovariance( double[] data1, double[] data2, BiasType type )
        {
            int num = data1.Length < data2.Length ? data1.Length : data2.Length;
            ArrayList goodIndices = new ArrayList();
            for( int i = 0; i < num; i++ )
            {
                if( ! (double.IsNaN( data1[i] ) || double.IsNaN( data2[i] )) )
                {
                    goodIndices.Add( i );
                }
            }

            if( goodIndices.Count == 0 )
            {
                throw new InvalidArgumentException( "Arrays do not contain any non-NaN pairs." );
            }

            double x = 0;
            double y = 0;
            for( int i = 0; i < goodIndices.Count; i++ )
            {
                x += data1[(int)goodIndices[i]];
                y += data2[(int)goodIndices[i]];
            }
            double X = x / goodIndices.Count;
            double Y = y / goodIndices.Count;

            double sigmaXY = 0;
            for( int i = 0; i < goodIndices.Count; i++ )
            {
                sigmaXY += (data1[(int)goodIndices[i]] - X) * (data2[(int)goodIndices[i]] - Y);
            }

            return (type == BiasType.ML) ? sigmaXY / goodIndices.Count :
                sigmaXY / (goodIndices.Count - 1);
        }
        #endregion
    }
}
