using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Allows access to NMath statistics functions that use the
  /// <see cref="IDFColumn"/> type and heterogeneous data.
  /// </summary>
  /// <remarks>
  /// <para>
  /// The functions are packaged as static methods. 
  /// </para>
  /// </remarks>

  public partial class StatsFunctions : NMathFunctions
  {
    /// <summary>
    /// Computes the Spearman rank correlation coefficients matrix of
    /// a matrix.
    /// </summary>
    /// <param name="data">
    /// A <see cref="DoubleMatrix"/> containing the data.
    /// </param>
    /// <returns>
    /// The Spearman rank correlation coefficients matrix in a <see
    /// cref="DoubleMatrix"/>.
    /// </returns>
    public static DoubleMatrix Spearmans( DoubleMatrix data )
    {
      // Spearman correlation matrix, starting from the identity
      DoubleMatrix correlations = DoubleMatrix.Identity( data.Cols );

      // This holds one rank array per column, indexed ranks[column][row].
      int[][] ranks = new int[data.Cols][];

      Slice all = Slice.All;

      // All columns are ranked before the parallel loop so the workers only read shared state.
      for ( int j = 0; j < ranks.Length; j++ )
        ranks[j] = Ranks( data[all, j] );

      // Columns are processed in parallel. Each task i writes only column i (rows j <= i) and row
      // i (columns j < i), so no two tasks write the same cell, and the rank arrays are read-only
      // by now.
      System.Threading.Tasks.Parallel.For( 0, data.Cols, i =>
      {
        for ( int j = 0; j <= i; j++ )
        {
          // The diagonal is forced to 1.0, the correlation of a column with itself; the identity
          // start already holds this value.
          if ( j == i )
          {
            correlations[i, i] = 1.0;
            continue;
          }

          double num = 0.0;

          // This accumulates the sum of squared rank differences between columns i and j over all
          // rows. The product is computed in int before being added to the double.
          for ( int k = 0; k < data.Rows; k++ )
            num += ( ranks[i][k] - ranks[j][k] ) * ( ranks[i][k] - ranks[j][k] );

          // The coefficient takes the form 1 - 6 * sum(d^2) / den.
          num *= 6.0;

          // The denominator is N(N^2 - 1) with N the number of rows (observations).
          double den = (double)data.Rows * ( (double)data.Rows * data.Rows - 1 );

          // [j, i] with j < i is the upper triangle; [i, j] mirrors it.
          correlations[j, i] = 1.0 - ( num / den );
          correlations[i, j] = correlations[j, i];
        }
      } );

      return correlations;
    }

    /// <summary>
    /// Computes the Spearman rank correlation coefficient
    /// between two vectors.
    /// </summary>
    /// <param name="data1">
    /// A <see cref="DoubleVector"/> containing the first data set.
    /// </param>
    /// <param name="data2">
    /// A <see cref="DoubleVector"/> containing the second data set.
    /// </param>
    /// <returns>
    /// The Spearman rank correlation coefficient to twelve significant
    /// figures.
    /// </returns> 
    public static double Spearmans( DoubleVector data1, DoubleVector data2 )
    {
      // The Spearman coefficient is computed as the Pearson correlation of the two rank vectors,
      // so ties and scale are handled by Ranks and Correlation.
      return Correlation( Ranks( data1 ), Ranks( data2 ) );
    }

    /// <summary>
    /// Computes the Spearman rank correlation coefficient
    /// between two vectors.
    /// </summary>
    /// <param name="data1">
    /// A <see cref="Double[]"/> containing the first data set.
    /// </param>
    /// <param name="data2">
    /// A <see cref="Double[]"/> containing the second data set.
    /// </param>
    /// <returns>
    /// The Spearman rank correlation coefficient to twelve significant
    /// figures.
    /// </returns> 
    public static double Spearmans( double[] data1, double[] data2 )
    {
      // This is the same rank-then-correlate approach as the vector overload.
      return Correlation( Ranks( data1 ), Ranks( data2 ) );
    }

    /// <summary>
    /// Computes the Spearman rank correlation coefficient
    /// between two vectors.
    /// </summary>
    /// <param name="data1">
    /// A <see cref="Int32[]"/> containing the first data set.
    /// </param>
    /// <param name="data2">
    /// A <see cref="Int32[]"/> containing the second data set.
    /// </param>
    /// <returns>
    /// The Spearman rank correlation coefficient to twelve significant
    /// figures.
    /// </returns> 
    public static double Spearmans( Int32[] data1, Int32[] data2 )
    {
      // Integer data is ranked directly, with no conversion to double first.
      return Correlation( Ranks( data1 ), Ranks( data2 ) );
    }

    /// <summary>
    /// Computes the Spearman rank correlation coefficient
    /// between two vectors.
    /// </summary>
    /// <param name="data1">
    /// A <see cref="IDFColumn"/> containing the first data set.
    /// </param>
    /// <param name="data2">
    /// A <see cref="IDFColumn"/> containing the second data set.
    /// </param>
    /// <returns>
    /// The Spearman rank correlation coefficient to twelve significant
    /// figures.
    /// </returns> 
    public static double Spearmans( IDFColumn data1, IDFColumn data2 )
    {
      // The column ranks are correlated; how non-numeric columns are ranked is decided by Ranks.
      return Correlation( Ranks( data1 ), Ranks( data2 ) );
    }

    // StandardDeviation

    /// <summary>
    /// Computes, with an unbiased estimator, the standard deviation
    /// of a vector.
    /// </summary>
    /// <param name="data">
    /// A <see cref="DoubleVector"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( DoubleVector data )
    {
      // This uses the NMath vector Variance rather than the Bias-aware overloads in this class.
      return Math.Sqrt( NMathFunctions.Variance( data ) );
    }

    /// <summary>
    /// Computes the standard deviation of an array using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator.
    /// </summary>
    /// <param name="data">
    /// A <see cref="Double[]"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( double[] data )
    {
      // The estimator form follows StatsSettings.Bias through Variance(double[]).
      return Math.Sqrt( Variance( data ) );
    }

    /// <summary>
    /// Computes the standard deviation of an array using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator.
    /// </summary>
    /// <param name="data">
    /// A <see cref="Int32[]"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( Int32[] data )
    {
      return Math.Sqrt( Variance( data ) );
    }

    /// <summary>
    /// Computes the standard deviation of a data frame column using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator.
    /// </summary>
    /// <param name="data">
    /// A <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( IDFColumn data )
    {
      return Math.Sqrt( Variance( data ) );
    }

    /// <summary>
    /// Computes, with an unbiased estimator, the standard deviation
    /// of a vector, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="DoubleVector"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double NaNStandardDeviation( DoubleVector data )
    {
      // This uses the NMath NaNVariance rather than the overload in this class that rejects
      // all-NaN input.
      return Math.Sqrt( NMathFunctions.NaNVariance( data ) );
    }

    /// <summary>
    /// Computes the standard deviation of an array using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator,
    /// omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="Double[]"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double NaNStandardDeviation( double[] data )
    {
      return Math.Sqrt( NaNVariance( data ) );
    }

    /// <summary>
    /// Computes the standard deviation of a data frame column using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator,
    /// omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double NaNStandardDeviation( IDFColumn data )
    {
      return Math.Sqrt( NaNVariance( data ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of a vector.
    /// </summary>
    /// <param name="data">
    /// A <see cref="DoubleVector"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( DoubleVector data, BiasType type )
    {
      return Math.Sqrt( Variance( data, type ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of an array.
    /// </summary>
    /// <param name="data">
    /// A <see cref="Double[]"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( double[] data, BiasType type )
    {
      return Math.Sqrt( Variance( data, type ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of an array.
    /// </summary>
    /// <param name="data">
    /// A <see cref="Int32[]"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( Int32[] data, BiasType type )
    {
      return Math.Sqrt( Variance( data, type ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of a data frame column.
    /// </summary>
    /// <param name="data">
    /// A <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double StandardDeviation( IDFColumn data, BiasType type )
    {
      return Math.Sqrt( Variance( data, type ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of a vector, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="DoubleVector"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double NaNStandardDeviation( DoubleVector data, BiasType type )
    {
      // This overload takes the DoubleVector path, so an all-NaN input throws instead of returning
      // NaN.
      return Math.Sqrt( NaNVariance( data, type ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of an array, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="Double[]"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double NaNStandardDeviation( double[] data, BiasType type )
    {
      // An all-NaN array gives the square root of NaN, which is NaN; no exception is thrown.
      return Math.Sqrt( NaNVariance( data, type ) );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased estimator, the
    /// standard deviation of a data frame column, omitting missing
    /// values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>
    /// The standard deviation to twelve significant figures.
    /// </returns> 
    public static double NaNStandardDeviation( IDFColumn data, BiasType type )
    {
      return Math.Sqrt( NaNVariance( data, type ) );
    }

    // Sum
    /// <summary>
    /// Computes the sum of an array.
    /// </summary>
    /// <param name="data">
    /// The <see cref="Double[]"/> containing the data.
    /// </param>
    /// <returns>The sum of the elements in the input array.</returns>
    public static double Sum( double[] data )
    {
      // An empty array returns 0.0, and NaN elements propagate into the sum.
      double sum = 0.0;
      for ( int i = 0; i < data.Length; i++ )
        sum += data[i];
      return sum;
    }

    /// <summary>
    /// Computes the sum of an array.
    /// </summary>
    /// <param name="data">
    /// The <see cref="Int32[]"/> containing the data.
    /// </param>
    /// <returns>The sum of the elements in the input array.</returns>
    public static Int32 Sum( Int32[] data )
    {
      // In the default unchecked context, a sum past Int32.MaxValue wraps silently.
      Int32 sum = 0;
      for ( int i = 0; i < data.Length; i++ )
        sum += data[i];
      return sum;
    }

    /// <summary>
    /// Computes the sum of a data frame column.
    /// </summary>
    /// <param name="data">
    /// The <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <returns>The sum of the elements in the input column.</returns>
    public static double Sum( IDFColumn data )
    {
      double sum = 0.0;

      // The typed columns are summed directly; only other column types go through ConvertToDouble.
      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          sum += dc[i];
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          sum += dc[i];
      }
      else
      {
        try
        {
          for ( int i = 0; i < data.Count; i++ )
          {
            // Missing entries are not skipped here, so the conversion of such an entry decides the
            // result.
            sum += ConvertToDouble( data[i] );
          }
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }
      return sum;
    }

    /// <summary>
    /// Computes the sum of an array, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// The <see cref="Double[]"/> containing the data.
    /// </param>
    /// <returns>The sum of the elements in the input array.</returns>
    public static double NaNSum( double[] data )
    {
      double sum = 0.0;
      for ( int i = 0; i < data.Length; i++ )
      {
        // NaN is the missing-value marker for arrays, and an all-NaN array sums to 0.0.
        if ( !double.IsNaN( data[i] ) )
        {
          sum += data[i];
        }
      }
      return sum;
    }

    /// <summary>
    /// Computes the sum of a data frame column, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// The <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <returns>The sum of the elements in the input column.</returns>
    public static double NaNSum( IDFColumn data )
    {
      double sum = 0.0;
      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        // For columns, IsMissing rather than a NaN test decides what is skipped.
        for ( int i = 0; i < dc.Count; i++ )
          if ( !dc.IsMissing( i ) )
            sum += dc[i];
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          if ( !dc.IsMissing( i ) )
            sum += dc[i];
      }
      else
      {
        try
        {
          for ( int i = 0; i < data.Count; i++ )
            if ( !data.IsMissing( i ) )
            {
              sum += ConvertToDouble( data[i] );
            }
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }
      return sum;
    }

    // Sum of Squared Errors

    /// <summary>
    /// Computes the sum of the squared deviations of a vector.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing the
    /// data. </param>
    /// <returns>
    /// The sum of the squared deviations to twelve significant figures.
    /// </returns>
    public static double SumOfSquaredErrors( DoubleVector data )
    {
      return NMathFunctions.SumOfSquares( data );
    }

    /// <summary>
    /// Computes the sum of the squared deviations of an array.
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing the
    /// data. </param>
    /// <returns>
    /// The sum of the squared deviations to twelve significant figures.
    /// </returns>
    public static double SumOfSquaredErrors( double[] data )
    {

      // For an empty array the mean is 0 / 0 = NaN, but the second loop adds nothing, so the
      // result is 0.0.
      double average = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        average += data[i];

      // The mean is taken before the deviations, so the data is read twice.
      average = average / (double)data.Length;

      double ss = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        ss += ( Math.Pow( ( data[i] - average ), 2.0 ) );

      return ss;
    }

    /// <summary>
    /// Computes the sum of the squared deviations of an array.
    /// </summary>
    /// <param name="data">A <see cref="Int32[]"/> containing the
    /// data. </param>
    /// <returns> The sum of the squared deviations to twelve
    /// significant figures. </returns>
    public static double SumOfSquaredErrors( int[] data )
    {

      double average = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        average += data[i];

      average = average / (double)data.Length;

      double ss = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        ss += ( Math.Pow( ( data[i] - average ), 2.0 ) );

      return ss;
    }

    /// <summary>
    /// Computes the sum of the squared deviations of a data frame
    /// column.
    /// </summary>
    /// <param name="data">
    /// An <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <returns>
    /// The sum of the squared deviations to twelve significant
    /// figures.
    /// </returns>
    public static double SumOfSquaredErrors( IDFColumn data )
    {
      double average = 0.0;

      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          average += dc[i];

        // This is dc.Count / 0 for an empty column, which gives NaN; the result is still 0.0
        // because the next loop does no work.
        average = average / dc.Count;

        double ss = 0.0;
        for ( int i = 0; i < dc.Count; i++ )
          ss += ( Math.Pow( ( dc[i] - average ), 2.0 ) );

        return ss;
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          average += dc[i];

        average = average / dc.Count;

        double ss = 0.0;
        for ( int i = 0; i < dc.Count; i++ )
          ss += ( Math.Pow( ( dc[i] - average ), 2.0 ) );

        return ss;
      }
      else
      {
        try
        {
          // Every element is converted in both passes; a FormatException from either pass becomes
          // DataConversionException.
          for ( int i = 0; i < data.Count; i++ )
            average += ConvertToDouble( data[i] );

          average = average / data.Count;

          double ss = 0.0;

          for ( int i = 0; i < data.Count; i++ )
            ss += ( Math.Pow( ( ConvertToDouble( data[i] ) - average ), 2.0 ) );

          return ss;
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }
    }

    /// <summary>
    /// Computes the sum of the squared deviations of a vector,
    /// omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="DoubleVector"/> containing the data.
    /// </param>
    /// <returns>
    /// The sum of the squared deviations to twelve significant
    /// figures, omitting missing values (NaN).
    /// </returns>
    public static double NaNSumOfSquaredErrors( DoubleVector data )
    {
      double average = 0.0;
      int divisor = 0;

      for ( int i = 0; i < data.Length; i++ )
      {
        if ( !double.IsNaN( data[i] ) )
        {
          average += data[i];
          divisor++;
        }
      }

      // If every value is NaN, divisor is 0 and average is NaN, but the next loop skips every
      // element, so the result is 0.0.
      average = average / (double)divisor;

      double ss = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        if ( !double.IsNaN( data[i] ) )
          ss += ( Math.Pow( ( data[i] - average ), 2.0 ) );

      return ss;
    }

    /// <summary>
    /// Computes the sum of the squared deviations of an array,
    /// omitting missing values (NaN).
    /// </summary>
    /// <param name="data">
    /// A <see cref="Double[]"/> containing the data.
    /// </param>
    /// <returns>
    /// The sum of the squared deviations to twelve significant
    /// figures, omitting missing values (NaN).
    /// </returns>
    public static double NaNSumOfSquaredErrors( double[] data )
    {
      double average = 0.0;
      int divisor = 0;

      for ( int i = 0; i < data.Length; i++ )
      {
        if ( !double.IsNaN( data[i] ) )
        {
          average += data[i];
          divisor++;
        }
      }

      // This array overload behaves as the vector one: all-NaN input returns 0.0.
      average = average / (double)divisor;

      double ss = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        if ( !double.IsNaN( data[i] ) )
          ss += ( Math.Pow( ( data[i] - average ), 2.0 ) );

      return ss;
    }

    /// <summary>
    /// Computes the sum of the squared deviations of a data frame
    /// column.
    /// </summary>
    /// <param name="data">
    /// An <see cref="IDFColumn"/> containing the data.
    /// </param>
    /// <returns>
    /// The sum of the squared deviations to twelve significant
    /// figures, omitting missing values (NaN).
    /// </returns>
    public static double NaNSumOfSquaredErrors( IDFColumn data )
    {
      double average = 0.0;
      int divisor = 0;

      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          if ( !dc.IsMissing( i ) )
          {
            average += dc[i];
            divisor++;
          }

        // Only non-missing entries count toward the mean and the squared deviations.
        average = average / divisor;

        double ss = 0.0;
        for ( int i = 0; i < dc.Count; i++ )
          if ( !dc.IsMissing( i ) )
            ss += ( Math.Pow( ( dc[i] - average ), 2.0 ) );

        return ss;
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          if ( !dc.IsMissing( i ) )
          {
            average += dc[i];
            divisor++;
          }

        average = average / divisor;

        double ss = 0.0;
        for ( int i = 0; i < dc.Count; i++ )
          if ( !dc.IsMissing( i ) )
            ss += ( Math.Pow( ( dc[i] - average ), 2.0 ) );

        return ss;
      }
      else
      {
        try
        {
          for ( int i = 0; i < data.Count; i++ )
            if ( !data.IsMissing( i ) )
            {
              average += ConvertToDouble( data[i] );
              divisor++;
            }

          // Both passes skip the same entries, so the mean and the sum of squares use the same
          // set.
          average = average / divisor;

          double ss = 0.0;

          for ( int i = 0; i < data.Count; i++ )
            if ( !data.IsMissing( i ) )
              ss += ( Math.Pow( ( ConvertToDouble( data[i] ) - average ), 2.0 ) );

          return ss;
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }
    }

    // Trimmed Mean
    /// <summary>
    /// Computes the arithmetic mean of a vector, excluding the specified
    /// fraction of values in the tails.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing the
    /// data. </param>
    /// <param name="trim">
    /// The portion of the distribution to exclude (0.0 - 1.0).
    /// (0.0 results in the ordinary Mean. 1.0 results in the
    /// middle-most value (or average of the two middle-most values)
    /// which is equivalent to the Median.) </param>
    /// <returns>
    /// The trimmed mean of the input vector to twelve significant
    /// figures.
    /// </returns>
    public static double TrimmedMean( DoubleVector data, double trim )
    {
      // This is the number of values dropped from each tail. The trim fraction covers both tails,
      // so it is halved and floored. Length 10 with trim 0.25 gives floor(2.5 / 2) = 1, which
      // drops one value from each end. Length 4 with trim 0.2 gives floor(0.4) = 0, which is the
      // plain mean.
      int numDropped = (int)Math.Floor( ( trim * (double)( data.Length ) ) / 2 );

      // This is the regular mean, so don't waste time sorting.
      if ( numDropped == 0 )
        return NMathFunctions.Mean( data );

      // This will be the Median.
      if ( 2 * numDropped >= data.Length )
        return NMathFunctions.Median( data );

      // Sort in ascending order and drop the first/last n values.
      DoubleVector sorted = NMathFunctions.Sort( data );

      // The range runs from numDropped through Length - numDropped - 1, keeping the same elements
      // the array overloads sum. Length 10 with numDropped 1 keeps indices 1 through 8.
      return
      NMathFunctions.Mean( sorted[new Range( numDropped,
                                sorted.Length - numDropped - 1 )] );
    }


    /// <summary>
    /// Computes the arithmetic mean of an array, excluding the specified
    /// fraction of values in the tails.
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing the
    /// data. </param>
    /// <param name="trim">
    /// The portion of the distribution to exclude (0.0 - 1.0).
    /// (0.0 results in the ordinary Mean. 1.0 results in the
    /// middle-most value (or average of the two middle-most values)
    /// which is equivalent to the Median.) </param>
    /// <returns>
    /// The trimmed mean of the input array to twelve significant
    /// figures.
    /// </returns>
    public static double TrimmedMean( double[] data, double trim )
    {
      // This is the same per-tail drop count as the vector overload. With trim 1.0 and odd length
      // 5, numDropped = 2 and 4 < 5, so the single middle value (index 2) is averaged rather than
      // taking the Median branch. With even length 4, numDropped = 2 meets the Median test.
      int numDropped = (int)Math.Floor( ( trim * (double)( data.Length ) ) / 2 );

      // This is the regular mean, so don't waste time sorting.
      if ( numDropped == 0 )
        return Mean( data );

      // This will be the Median.
      if ( 2 * numDropped >= data.Length )
        return NMathFunctions.Median( data );

      // Sort in ascending order and drop the first/last n values.
      double[] sorted = Sort( data );

      double sum = 0.0;
      int n = 0;

      // The loop keeps indices numDropped through Length - numDropped - 1. The earlier Median test
      // guarantees at least one element, so n is never zero here.
      for ( int i = numDropped; i < sorted.Length - numDropped; i++ )
      {
        sum += sorted[i];
        n++;
      }

      return ( sum / (double)n );
    }

    /// <summary>
    /// Computes the arithmetic mean of an array, excluding the specified
    /// fraction of values in the tails.
    /// </summary>
    /// <param name="data">A <see cref="Int32[]"/> containing the
    /// data. </param>
    /// <param name="trim">
    /// The portion of the distribution to exclude (0.0 - 1.0). (0.0
    /// results in the ordinary Mean. 1.0 results in the middle-most
    /// value (or average of the two middle-most values) which is
    /// equivalent to the Median.) </param>
    /// <returns>
    /// The trimmed mean of the input array to twelve significant
    /// figures.
    /// </returns>
    public static double TrimmedMean( int[] data, double trim )
    {
      // This is the same drop count as the double overload; the sum is accumulated in double, so
      // the integer values do not overflow.
      int numDropped = (int)Math.Floor( ( trim * (double)( data.Length ) ) / 2 );

      // This is the regular mean, so don't waste time sorting.
      if ( numDropped == 0 )
        return Mean( data );

      // This will be the Median.
      if ( 2 * numDropped >= data.Length )
        return NMathFunctions.Median( data );

      // Sort in ascending order and drop the first/last n values.
      int[] sorted = Sort( data );

      double sum = 0.0;
      int n = 0;

      for ( int i = numDropped; i < sorted.Length - numDropped; i++ )
      {
        sum += sorted[i];
        n++;
      }

      return ( sum / (double)n );
    }

    /// <summary>
    /// Computes the arithmetic mean of a data frame column,
    /// excluding the specified fraction of values in the tails.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing the
    /// data. </param>
    /// <param name="trim">
    /// The portion of the distribution to exclude (0.0 - 1.0). (0.0
    /// results in the ordinary Mean. 1.0 results in the middle-most
    /// value (or average of the two middle-most values) which is
    /// equivalent to the Median.) </param>
    /// <returns>
    /// The trimmed mean of the input data frame column to twelve
    /// significant figures.
    /// </returns>
    public static double TrimmedMean( IDFColumn data, double trim )
    {
      // The count includes missing entries, so the drop count is based on the full column length.
      int numDropped = (int)Math.Floor( ( trim * (double)( data.Count ) ) / 2 );

      // This is the regular mean, so don't waste time sorting.
      if ( numDropped == 0 )
        return Mean( data );

      // This will be the Median.
      if ( 2 * numDropped >= data.Count )
        return Median( data );

      double sum = 0.0;

      // The typed branches sort the column itself, without first copying the values to a double
      // array.
      if ( data is DFNumericColumn )
      {
        // Sort in ascending order and drop the first/last n values.
        DFNumericColumn sorted = ( (DFNumericColumn)Sort( data ) );

        for ( int i = numDropped; i < sorted.Count - numDropped; i++ )
        {
          sum += sorted[i];
        }
      }
      else if ( data is DFIntColumn )
      {
        // Sort in ascending order and drop the first/last n values.
        DFIntColumn sorted = ( (DFIntColumn)Sort( data ) );

        for ( int i = numDropped; i < sorted.Count - numDropped; i++ )
        {
          sum += sorted[i];
        }
      }
      else
      {
        try
        {
          // A general column is first copied to doubles so that it can be sorted numerically. Any
          // unconvertible element stops the whole call with DataConversionException.
          double[] da = new double[data.Count];
          for ( int i = 0; i < da.Length; i++ )
          {
            da[i] = ConvertToDouble( data[i] );
          }

          // Sort in ascending order and drop the first/last n values.
          double[] sorted = Sort( da );

          for ( int i = numDropped; i < sorted.Length - numDropped; i++ )
          {
            sum += sorted[i];
          }
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }
      // The divisor equals the number of elements summed in every branch, Count - 2 * numDropped.
      // For Count 10 and numDropped 1 that is 8.
      return ( sum / ( data.Count - 2 * numDropped ) );
    }

    // Variance

    /// <summary>
    /// Computes the variance of an array using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator.
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing the
    /// data. </param>
    /// <returns>
    /// The variance to twelve significant figures.
    /// </returns>
    public static double Variance( double[] data )
    {
      // The estimator form comes from the global StatsSettings.Bias, so changing that setting
      // changes results of every overload without a BiasType argument.
      return Variance( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the variance of an array using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form
    /// of the estimator.
    /// </summary>
    /// <param name="data">A <see cref="Int32[]"/> containing the data.</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double Variance( Int32[] data )
    {
      return Variance( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the variance of a data frame column using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing the data.</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double Variance( IDFColumn data )
    {
      return Variance( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the variance of an array using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator,
    /// omitting missing values (NaN).
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing the
    /// data.</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double NaNVariance( double[] data )
    {
      return NaNVariance( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the variance of a data frame column using the value of
    /// <see cref="StatsSettings.Bias"/> to determine the form of the estimator,
    /// omitting missing values (NaN).
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing the
    /// data.</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double NaNVariance( IDFColumn data )
    {
      return NaNVariance( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the variance of a vector using a biased or unbiased
    /// estimator.
    /// </summary>
    /// <param name="data">A <see cref="FloatVector"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static float Variance( FloatVector data, BiasType type )
    {
      // The float overload divides in float, so precision is that of float, not double.
      float num = NMathKernel.Kernel.SumOfSquares( data.Length,
        data.DataBlock, data.Stride );

      // The biased form divides by n; the unbiased form divides by n - 1. For a single element the
      // unbiased division is by zero.
      if ( type == BiasType.Biased )
        return num / (float)( data.Length );
      else
        return num / (float)( data.Length - 1 );
    }

    /// <summary>
    /// Computes the variance of a vector using a biased or unbiased
    /// estimator.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double Variance( DoubleVector data, BiasType type )
    {
      double num = NMathKernel.Kernel.SumOfSquares( data.Length,
        data.DataBlock, data.Stride );

      // The biased form divides by n and the unbiased form by n - 1. Length 1 with the unbiased
      // form divides by zero and yields a non-finite double.
      if ( type == BiasType.Biased )
        return num / (double)( data.Length );
      else
        return num / (double)( data.Length - 1 );
    }

    /// <summary>
    /// Computes the variance of an array using a biased or unbiased
    /// estimator.
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double Variance( double[] data, BiasType type )
    {
      // The kernel computes the sum over the whole array; the divisor below picks the estimator.
      double num = NMathKernel.Kernel.SumOfSquares( data );

      if ( type == BiasType.Biased )
        return num / (double)( data.Length );
      else
        return num / (double)( data.Length - 1 );
    }

    /// <summary>
    /// Computes the variance of an array using a biased or unbiased
    /// estimator.
    /// </summary>
    /// <param name="data">A <see cref="Int32[]"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double Variance( Int32[] data, BiasType type )
    {
      double ave = 0.0;

      for ( int i = 0; i < data.Length; i++ )
        ave += data[i];

      // For an empty array this is 0 / 0 = NaN. The loop below then adds nothing, and the final
      // division is 0 / 0 or 0 / -1.
      ave = ave / (double)data.Length;

      double ss = 0.0;
      for ( int i = 0; i < data.Length; i++ )
        ss += ( Math.Pow( ( data[i] - ave ), 2.0 ) );

      // {1, 2, 3} gives ave 2 and ss 2, so the biased result is 2 / 3 and the unbiased result is 2
      // / 2 = 1.
      if ( type == BiasType.Biased )
        return ss / (double)( data.Length );
      else
        return ss / (double)( data.Length - 1 );
    }

    /// <summary>
    /// Computes the variance of a data frame column using a biased or
    /// unbiased estimator.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double Variance( IDFColumn data, BiasType type )
    {
      double ave = 0.0;
      double ss = 0.0;

      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          ave += dc[i];

        ave = ave / (double)dc.Count;

        for ( int i = 0; i < dc.Count; i++ )
          ss += ( Math.Pow( ( dc[i] - ave ), 2.0 ) );
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
          ave += dc[i];

        ave = ave / (double)dc.Count;

        for ( int i = 0; i < dc.Count; i++ )
          ss += ( Math.Pow( ( dc[i] - ave ), 2.0 ) );
      }
      else
      {
        try
        {
          for ( int i = 0; i < data.Count; i++ )
            ave += ConvertToDouble( data[i] );

          ave = ave / (double)data.Count;

          for ( int i = 0; i < data.Count; i++ )
            ss += ( Math.Pow( ( ConvertToDouble( data[i] ) - ave ), 2.0 ) );
        }
        catch ( System.FormatException ex )
        {
          // Only FormatException is translated into DataConversionException; other exceptions from
          // ConvertToDouble pass through unchanged.
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }

      // data.Count includes every entry, since this overload does not skip missing values.
      if ( type == BiasType.Biased )
        return ss / (double)( data.Count );
      else
        return ss / (double)( data.Count - 1 );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased
    /// estimator, the variance of a vector, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    /// <exception cref="CenterSpace.NMath.Core.NMathException">
    /// Thrown if <paramref name="data"/> contains all NaN values.
    /// </exception>
    public static double NaNVariance( DoubleVector data, BiasType type )
    {
      double sum = 0.0;
      int numValues = 0;

      for ( int i = 0; i < data.Length; i++ )
      {
        if ( !double.IsNaN( data[i] ) )
        {
          sum += data[i];
          numValues++;
        }
      }

      // An all-NaN or empty vector is rejected here, before the mean would become 0 / 0.
      if ( numValues == 0 )
        throw new NMathException( "All input values are NaN." );

      double ave = sum / numValues;

      double ss = 0.0;
      for ( int i = 0; i < data.Length; i++ )
        if ( !double.IsNaN( data[i] ) )
          ss += ( Math.Pow( ( data[i] - ave ), 2.0 ) );

      if ( type == BiasType.Biased )
        return ss / (double)( numValues );
      else
        return ss / (double)Math.Max( 1, numValues - 1 );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased
    /// estimator, the variance of an array, omitting missing values (NaN).
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing the
    /// data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double NaNVariance( double[] data, BiasType type )
    {
      double sum = 0.0;
      int numValues = 0;

      for ( int i = 0; i < data.Length; i++ )
      {
        if ( !double.IsNaN( data[i] ) )
        {
          sum += data[i];
          numValues++;
        }
      }

      // With no non-NaN values this is 0 / 0 = NaN; no exception is thrown in this overload.
      double ave = sum / numValues;

      double ss = 0.0;
      for ( int i = 0; i < data.Length; i++ )
        if ( !double.IsNaN( data[i] ) )
          ss += ( Math.Pow( ( data[i] - ave ), 2.0 ) );

      // The divisor counts only non-NaN values. A single value with the unbiased form divides 0 by
      // 0 and gives NaN.
      if ( type == BiasType.Biased )
        return ss / (double)( numValues );
      else
        return ss / (double)( numValues - 1 );
    }

    /// <summary>
    /// Computes, with either a biased or unbiased
    /// estimator, the variance of a data frame column, omitting missing
    /// values (NaN).
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing the data.</param>
    /// <param name="type">The form of the estimator (biased or unbiased).</param>
    /// <returns>The variance to twelve significant figures.</returns>
    public static double NaNVariance( IDFColumn data, BiasType type )
    {
      double sum = 0.0;
      int numValues = 0;
      double ss = 0.0;

      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
        {
          if ( !dc.IsMissing( i ) )
          {
            sum += dc[i];
            numValues++;
          }
        }
        // Missing entries are skipped in both passes, so numValues is the count actually used for
        // the mean and the divisor.
        double ave = sum / numValues;

        for ( int i = 0; i < dc.Count; i++ )
        {
          if ( !dc.IsMissing( i ) )
            ss += ( Math.Pow( ( dc[i] - ave ), 2.0 ) );
        }
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        for ( int i = 0; i < dc.Count; i++ )
        {
          if ( !dc.IsMissing( i ) )
          {
            sum += dc[i];
            numValues++;
          }
        }
        double ave = sum / numValues;

        for ( int i = 0; i < dc.Count; i++ )
        {
          if ( !dc.IsMissing( i ) )
            ss += ( Math.Pow( ( dc[i] - ave ), 2.0 ) );
        }
      }
      else
      {
        try
        {
          for ( int i = 0; i < data.Count; i++ )
          {
            if ( !data.IsMissing( i ) )
            {
              sum += ConvertToDouble( data[i] );
              numValues++;
            }
          }
          // For the general column, IsMissing decides what is skipped, and each kept element is
          // converted in both passes.
          double ave = sum / numValues;

          for ( int i = 0; i < data.Count; i++ )
          {
            if ( !data.IsMissing( i ) )
              ss += ( Math.Pow( ( ConvertToDouble( data[i] ) - ave ), 2.0 ) );
          }
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }

      // numValues excludes missing entries. Zero kept values gives NaN; one kept value with the
      // unbiased form gives 0 / 0.
      if ( type == BiasType.Biased )
        return ss / (double)( numValues );
      else
        return ss / (double)( numValues - 1 );
    }

    // Weighted statistics

    /// <summary>
    /// Computes the weighted standard deviation of an array.
    /// </summary>
    /// <param name="data">The <see cref="DoubleVector"/> containing the data.</param>
    /// <param name="weights">The <see cref="DoubleVector"/> containing the weights.</param>
    /// <param name="normalizeWeights">
    /// If <see langword="true"/>, the weights are normalized.
    /// </param>
    /// <returns>The weighted standard deviation.</returns>
    public static double WeightedStandardDeviation( DoubleVector data, DoubleVector weights, bool normalizeWeights )
    {
      // This is the square root of the weighted variance, so it inherits that method's
      // normalization and divisor rules.
      return Math.Sqrt( WeightedVariance( data, weights, normalizeWeights ) );
    }

    /// <summary>
    /// Computes the weighted standard deviation of an array.
    /// </summary>
    /// <param name="data">The <see cref="Double[]"/> containing the data.</param>
    /// <param name="weights">The <see cref="Double[]"/> containing the weights.</param>
    /// <param name="normalize">
    /// If <see langword="true"/>, the weights are normalized.
    /// </param>
    /// <returns>The weighted standard deviation.</returns>
    public static double WeightedStandardDeviation( double[] data, double[] weights, bool normalize )
    {
      return Math.Sqrt( WeightedVariance( data, weights, normalize ) );
    }

    /// <summary>
    /// Computes the weighted variance of an array.
    /// </summary>
    /// <param name="data">The <see cref="DoubleVector"/> containing the data.</param>
    /// <param name="weights">The <see cref="DoubleVector"/> containing the weights.</param>
    /// <param name="normalizeWeights">
    /// If <see langword="true"/>, the weights are normalized.
    /// </param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( DoubleVector data, DoubleVector weights, bool normalizeWeights )
    {
      // Lengths are checked first so that the index loops below cannot read past the shorter
      // vector.
      if ( data.Length != weights.Length )
        throw new MismatchedSizeException( "Argument weights is not the same size as data.",
                           data.Length, weights.Length );

      // Normalization rescales the weights so they sum to data.Length. Weights {1, 3} for two
      // values sum to 4 and become {0.5, 1.5}, which sum to 2.
      if ( normalizeWeights == true )
        weights = ( weights * (double)( data.Length ) / NMathFunctions.Sum( weights ) );

      // The sum is taken after any rescaling, so with normalization it equals data.Length.
      double sum_weights = NMathFunctions.Sum( weights );

      // The mean uses the same (possibly rescaled) weights as the squared deviations below.
      double weighted_mean = WeightedMean( data, weights );

      double ss = 0.0;
      for ( int i = 0; i < data.Length; i++ )
        ss += ( weights[i] * Math.Pow( ( data[i] - weighted_mean ), 2.0 ) );

      double divisor;

      // Normalized weights use sum - sum(w^2) / sum; {0.5, 1.5} gives 2 - (0.25 + 2.25) / 2 =
      // 0.75. Raw weights are treated as counts and use sum - 1, so weights {2, 3} give 4.
      if ( normalizeWeights == true )
        divisor = ( sum_weights - ( weights.TwoNormSquared() / sum_weights ) );
      else
        divisor = ( sum_weights - 1.0 );

      // A divisor of zero, such as raw weights summing to 1, gives a non-finite result.
      return ( ss / divisor );
    }

    /// <summary>
    /// Computes the weighted variance of an array.
    /// </summary>
    /// <param name="data">The <see cref="DoubleVector"/> containing the data.</param>
    /// <param name="weights">The <see cref="Int32[]"/> containing the weights.</param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( DoubleVector data, int[] weights )
    {
      // Integer weights are widened to double and passed with normalization off, so they act as
      // frequency counts with divisor sum - 1.
      DoubleVector dw = new DoubleVector( weights.Length );
      for ( int i = 0; i < dw.Length; i++ )
        dw[i] = Convert.ToDouble( weights[i] );
      return WeightedVariance( data, dw, false );
    }

    /// <summary>
    /// Computes the weighted variance of an array.
    /// </summary>
    /// <param name="data">The <see cref="DoubleVector"/> containing the data.</param>
    /// <param name="weights">The <see cref="DoubleVector"/> containing the weights.</param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( DoubleVector data, DoubleVector weights )
    {
      // Double weights without an explicit flag default to normalization.
      return WeightedVariance( data, weights, true );
    }

    /// <summary>
    /// Computes the weighted variance of an array.
    /// </summary>
    /// <param name="data">The <see cref="Double[]"/> containing the data.</param>
    /// <param name="weights">The <see cref="Double[]"/> containing the weights.</param>
    /// <param name="normalizeWeights">
    /// If <see langword="true"/>, the weights are normalized.
    /// </param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( double[] data, double[] weights, bool normalizeWeights )
    {
      return
      WeightedVariance( new DoubleVector( data ), new DoubleVector( weights ), normalizeWeights );
    }

    /// <summary>
    /// Computes the weighted variance of an array.
    /// </summary>
    /// <param name="data">The <see cref="Double[]"/> containing the data.</param>
    /// <param name="weights">The <see cref="Int32[]"/> containing the weights.</param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( double[] data, int[] weights )
    {
      DoubleVector dw = new DoubleVector( weights.Length );
      for ( int i = 0; i < dw.Length; i++ )
        dw[i] = Convert.ToDouble( weights[i] );
      // Integer weights here are also unnormalized counts, as in the DoubleVector overload.
      return WeightedVariance( new DoubleVector( data ), dw, false );
    }

    /// <summary>
    /// Computes the weighted variance of an array.
    /// </summary>
    /// <param name="data">The <see cref="Double[]"/> containing the data.</param>
    /// <param name="weights">The <see cref="Double[]"/> containing the weights.</param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( double[] data, double[] weights )
    {
      // Double weights again default to normalization.
      return WeightedVariance( new DoubleVector( data ),
                   new DoubleVector( weights ),
                   true );
    }


    /// <summary>
    /// Computes the weighted variance of a data frame column.
    /// </summary>
    /// <param name="data">The <see cref="IDFColumn"/> containing the data.</param>
    /// <param name="weights">The <see cref="IDFColumn"/> containing the weights.</param>
    /// <param name="normalizeWeights">
    /// If <see langword="true"/>, the weights are normalized.
    /// </param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( IDFColumn data, IDFColumn weights, bool normalizeWeights )
    {
      // The sizes are checked before any conversion so that mismatched columns fail without
      // partial work.
      if ( data.Count != weights.Count )
        throw new MismatchedSizeException( "Argument weights is not the same size as data.",
                           data.Count, weights.Count );

      try
      {
        DoubleVector dvdata = new DoubleVector( data.Count );
        DoubleVector dvweights = new DoubleVector( weights.Count );
        for ( int k = 0; k < data.Count; k++ )
        {
          // Missing entries are not skipped: every element of both columns is converted and used.
          dvdata[k] = ConvertToDouble( data[k] );
          dvweights[k] = ConvertToDouble( weights[k] );
        }

        return WeightedVariance( dvdata, dvweights, normalizeWeights );
      }
      catch ( System.FormatException ex )
      {
        throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
      }
    }

    /// <summary>
    /// Computes the weighted variance of a data frame column.
    /// </summary>
    /// <param name="data">The <see cref="IDFColumn"/> containing the data.</param>
    /// <param name="weights">The <see cref="IDFColumn"/> containing the weights.</param>
    /// <returns>The weighted variance.</returns>
    public static double WeightedVariance( IDFColumn data, IDFColumn weights )
    {
      // Integer weight columns are treated as counts and left unnormalized; any other column type
      // is normalized.
      return WeightedVariance( data, weights, !( weights is DFIntColumn ) );
    }

    // Von Neumann's test (for a drift in a time series)

    /// <summary>
    /// Computes Von Neumann's ratio from the sum of squared
    /// successive differences.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing a
    /// time series. </param>
    /// <returns>von Neumann's ratio. </returns>
    public static double VonNeumannRatio( DoubleVector data )
    {
      // At least two points are needed: one successive difference must exist, and m - 1.0 in the
      // final scale factor must not be zero.
      if ( data.Length < 2 )
        throw new InvalidArgumentException( "Argument data is too small." );

      double ssd = 0.0;
      // The sum is seeded with the first element because the loop below starts at index 1 to form
      // differences with the previous element. The loop therefore both accumulates the differences
      // and finishes the sum.
      double sum = data[0];

      double d;

      // build sum of squared differences and sum of original vector
      for ( int n = 1; n < data.Length; n++ ) 
      {
        d = data[n] - data[n - 1];
        ssd += d * d;
        sum += data[n];
      }

      // determine average of the vector
      double ave = sum / data.Length;

      // The deviations need the mean, which is only known after the first pass, so a second pass
      // over all elements is required.
      double dave = 0.0;

      for ( int n = 0; n < data.Length; n++ )
      {
        d = data[n] - ave;
        dave += d * d;
      }

      double m = (double)data.Length;
      // The result is the sum of squared successive differences over the sum of squared deviations
      // from the mean, scaled by m / (m - 1). For {1, 2, 3}: ssd = 1 + 1 = 2, ave = 2, dave = 1 +
      // 0 + 1 = 2, so the ratio is (2 / 2) * (3 / 2) = 1.5. For a constant series dave is 0, so
      // the double division gives Infinity, or NaN when ssd is also 0; no exception is thrown.
      return ( ( ssd / dave ) * ( m / ( m - 1.0 ) ) );
    }

    /// <summary>
    /// Computes Von Neumann's ratio from the sum of squared
    /// successive differences.
    /// </summary>
    /// <param name="data">A <see cref="Double[]"/> containing a time
    /// series. </param>
    /// <returns>von Neumann's ratio. </returns>
    public static double VonNeumannRatio( double[] data )
    {
      if ( data.Length < 2 )
        throw new InvalidArgumentException( "Argument data is too small." );

      double ssd = 0.0;
      double sum = data[0];

      double d;

      // build sum of squared differences and sum of original vector
      for ( int n = 1; n < data.Length; n++ )
      {
        d = data[n] - data[n - 1];
        ssd += d * d;
        sum += data[n];
      }

      // determine average of the vector
      double ave = sum / data.Length;

      double dave = 0.0;

      for ( int n = 0; n < data.Length; n++ )
      {
        d = data[n] - ave;
        dave += d * d;
      }

      double m = (double)data.Length;
      // The result is the same formula as the vector overload. A constant series gives a zero dave
      // and a non-finite result.
      return ( ( ssd / dave ) * ( m / ( m - 1.0 ) ) );
    }

    /// <summary>
    /// Computes Von Neumann's ratio from the sum of squared
    /// successive differences.
    /// </summary>
    /// <param name="data">A <see cref="Int32[]"/> containing a
    /// time series. </param>
    /// <returns>von Neumann's ratio. </returns>
    public static double VonNeumannRatio( int[] data )
    {
      if ( data.Length < 2 )
        throw new InvalidArgumentException( "Argument data is too small." );

      double ssd = 0.0;
      // The sum is seeded with element 0 because the difference loop starts at 1. The sum is held
      // in a double, so integer inputs do not overflow here.
      double sum = data[0];

      double d;

      // build sum of squared differences and sum of original vector
      for ( int n = 1; n < data.Length; n++ )
      {
        // The subtraction is done in int before being widened to double, so differences beyond the
        // Int32 range wrap in the default unchecked context.
        d = data[n] - data[n - 1];
        ssd += d * d;
        sum += data[n];
      }

      // determine average of the vector
      double ave = sum / data.Length;

      double dave = 0.0;

      for ( int n = 0; n < data.Length; n++ )
      {
        d = data[n] - ave;
        dave += d * d;
      }

      double m = (double)data.Length;
      // The result is the same formula as the vector overload.
      return ( ( ssd / dave ) * ( m / ( m - 1.0 ) ) );
    }

    /// <summary>
    /// Computes Von Neumann's ratio from the sum of squared
    /// successive differences.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing a time
    /// series. </param>
    /// <returns>von Neumann's ratio. </returns>
    public static double VonNeumannRatio( IDFColumn data )
    {
      // The size check comes before any branch so that dc[0] and data[0] below always exist.
      if ( data.Count < 2 )
        throw new InvalidArgumentException( "Argument data is too small." );

      double ssd = 0.0;
      double dave = 0.0;
      double d;

      if ( data is DFNumericColumn )
      {
        DFNumericColumn dc = (DFNumericColumn)data;
        double sum = dc[0];

        // build sum of squared differences and sum of original vector
        for ( int i = 1; i < dc.Count; i++ )
        {
          d = dc[i] - dc[i - 1];
          ssd += d * d;
          sum += dc[i];
        }

        // determine average of the vector
        double ave = sum / (double)dc.Count;
        for ( int i = 0; i < dc.Count; i++ )
        {
          d = dc[i] - ave;
          dave += d * d;
        }
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn dc = (DFIntColumn)data;
        double sum = dc[0];

        // build sum of squared differences and sum of original vector
        for ( int i = 1; i < dc.Count; i++ )
        {
          d = dc[i] - dc[i - 1];
          ssd += d * d;
          sum += dc[i];
        }

        // determine average of the vector
        double ave = sum / (double)dc.Count;
        for ( int i = 0; i < dc.Count; i++ )
        {
          d = dc[i] - ave;
          dave += d * d;
        }
      }
      else
      {
        try
        {
          // Each element is converted through ConvertToDouble; a FormatException from any element
          // is rethrown as DataConversionException. In the difference loop each element is
          // converted twice, once as the current value and once as the previous one.
          double start = ConvertToDouble( data[0] );
          double numer;
          double sum = start;

          // build sum of squared differences and sum of original vector
          for ( int i = 1; i < data.Count; i++ )
          {
            start = ConvertToDouble( data[i] );
            numer = ConvertToDouble( data[i - 1] );
            d = start - numer;
            ssd += d * d;
            sum += start;
          }

          // determine average of the vector
          double ave = sum / (double)data.Count;
          // This is a second pass that converts every element again, so conversion cost is paid
          // three times per element in this branch.
          for ( int i = 0; i < data.Count; i++ )
          {
            start = ConvertToDouble( data[i] );
            d = start - ave;
            dave += d * d;
          }
        }
        catch ( System.FormatException ex )
        {
          throw new DataConversionException( "Input column is not convertible to double.", DoubleType, ex );
        }
      }
      // The count from the interface is used for every branch; it equals dc.Count in the typed
      // branches.
      double m = (double)data.Count;
      // The result is the same formula as the vector overload: (ssd / dave) * m / (m - 1).
      return ( ( ssd / dave ) * ( m / ( m - 1.0 ) ) );
    }
  }
}
