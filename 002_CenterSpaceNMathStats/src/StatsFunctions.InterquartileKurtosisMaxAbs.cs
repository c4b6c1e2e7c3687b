using System;
using System.Collections;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// StatsFunctions
  /// </summary>
  public partial class StatsFunctions : NMathFunctions
  {

    #region Fisher's Exact test

    /// <summary>
    /// Performs Fisher's exact test using the given hypothesis type.
    /// </summary>
    /// <param name="data">A <see cref="DataFrame"/> containing a 2x2 table of
    /// integer values to test for independence.</param>
    /// <param name="type">Specifies a two-sided, left, or right-tailed
    /// hypothesis test.  See <see cref="HypothesisType"/>.</param>
    /// <returns>The probability value of the rejection region.</returns>
    public static double FishersExactTest( DataFrame data, HypothesisType type ) 
    {
      // Both columns must be integer columns, because the cells are cast to int counts.
      if( data[0] is DFIntColumn && data[1] is DFIntColumn ) 
      {
        // Exactly two rows and two columns. Any other shape cannot map onto a, b, c and d.
        if ( data.Rows != 2 || data.Cols != 2 )
        {
          throw new InvalidArgumentException(
            "Dataframe is not 2x2." );
        }

        // Lookup the count at the encoded row and column.
        return FishersExactTest( 
          (int)data[0,0], (int)data[0,1], (int)data[1,0], (int)data[1,1], type );
       } else {
        throw new InvalidArgumentException( 
          "Fisher's exact test can only be computed for integer data." );
      } 
    }
    /// <summary>
    /// Performs Fisher's exact test for independence.
    /// </summary>
    /// <param name="data">A <see cref="System.Int32" /> matrix containing a 
    /// 2x2 table of integer values to test for independence.</param>
    /// <returns>The probability value of the rejection region.</returns>
    public static double FishersExactTest( int[,] data ) 
    {
      // The table must be exactly 2x2. The elements are passed in row order: a and b form the
      // first row, c and d the second.
      if ( data.GetLength(0) != 2 || data.GetLength(1) != 2 )
      {
        throw new InvalidArgumentException(
          "Dataframe is not 2x2." );
      }

      // No tail is given here, so the four-count overload picks it from the cross products.
      return
        FishersExactTest( data[0,0], data[0,1], data[1,0], data[1,1] );  
    }
    /// <summary>
    /// Performs Fisher's exact test for independence.
    /// </summary>
    /// <param name="data">A <see cref="System.Int32" /> matrix containing a
    /// 2x2 table of integer values to test for independence.</param>
    /// <param name="type">Specifies a two-sided, left, or right-tailed
    /// hypothesis test.  See <see cref="HypothesisType"/>.</param>
    /// <returns>The probability value of the rejection region.</returns>
    /// 
    public static double FishersExactTest( int[,] data, HypothesisType type ) 
    {
      // Same shape rule as the overload without a hypothesis type.
      if ( data.GetLength(0) != 2 || data.GetLength(1) != 2 )
      {
        throw new InvalidArgumentException(
          "Dataframe is not 2x2." );
      }

      return FishersExactTest( data[0,0], data[0,1], data[1,0], data[1,1], type );
    }
    /// <summary>
    /// Performs Fisher's exact test, choosing the left or right tail from
    /// the direction of association in the table.
    /// </summary>
    /// <param name="a">First dimension of the contingency table.</param>
    /// <param name="b">second dimension of the contingency table.</param>
    /// <param name="c">Third dimension of the contingency table.</param>
    /// <param name="d">Fourth dimension of the contingency table.</param>
    /// <returns>The probability value of the rejection region.</returns>
    /// 
    public static double FishersExactTest( int a, int b, int c, int d ) 
    {
      // The cross products decide the direction of association. When a*d >= b*c the right tail
      // (larger a) is tested, otherwise the left tail. For example, 3,1,1,3 gives 9 >= 1, so the
      // right tail is used.
      if( ( a * d ) >= ( b * c ) )
      {
        return FishersExactTest( a, b, c, d, HypothesisType.Right ); 
      } else {
        return FishersExactTest( a, b, c, d, HypothesisType.Left ); 
      }
    }
    /// <summary>
    /// Performs Fisher's exact test.
    /// </summary>
    /// <param name="a">First dimension of the contingency table.</param>
    /// <param name="b">second dimension of the contingency table.</param>
    /// <param name="c">Third dimension of the contingency table.</param>
    /// <param name="d">Fourth dimension of the contingency table.</param>
    /// <param name="type">Specifies a two-sided, left, or right-tailed hypothesis test.</param>
    /// <returns>The probability value of the rejection region.</returns>
    /// 
    public static double FishersExactTest( int a, int b, int c, int d, 
      HypothesisType type ) 
    {
      // Counts must be non-negative. A negative cell would index lf below zero inside
      // HypergeometricTerm.
      if ( ( a < 0 ) || ( b < 0 ) || ( c < 0 ) || ( d < 0 ) )  
      {
        throw new InvalidArgumentException(
          "All data values must be non-negative" );
      }

      // n is the grand total. It sizes the log-factorial table, so a very large total means a
      // large allocation.
      int n = (a + b + c + d);
      // lf[i] holds ln(i!), so factorial ratios become sums and differences. For example, lf[3] =
      // ln 6.
      double[] lf = new double[n + 1];

      // ln(0!) = ln 1 = 0, the base case for the running sum.
      lf[0] = 0.0;
      
      for( int i = 1; i <= n; i ++ )
      {
        // ln(i!) = ln((i-1)!) + ln(i).
        lf[i] = lf[i-1] + System.Math.Log((double)i);
      }

      // The observed table's own probability; every tail sum starts from it, and the two-sided
      // branch compares each other table against it.
      double cmlp = HypergeometricTerm(a, b, c, d, lf);
      double csum = cmlp;

      if ( type == HypothesisType.Right ) 
      {
        // Right tail: walks toward larger a. At most min(b, c) steps are possible before a cell
        // would drop below zero.
        double fablo = ( ( c < b ) ? c : b );

        for( int j = 0; j < fablo; j ++ ) 
        {
          // The assignments inside the argument list move one count from b and c into a and d on
          // each pass, so the changes build up from one pass to the next. Row and column totals
          // stay fixed, and the loop stops when b or c reaches zero, so no cell goes negative.
          csum += HypergeometricTerm(a = a + 1, b = b - 1, c = c - 1, d = d + 1, lf);
        }
      }
      
      // This is a separate if rather than an else-if, so it tests a, b, c and d after the Right
      // branch above has already changed them.
      if ( type == HypothesisType.Left )
      {
        double fablo = ( ( a < d ) ? a : d );

        for( int j = 0; j < fablo; j ++ ) 
        {
          // Mirror of the right tail: one count moves from a and d into b and c per step, at most
          // min(a, d) steps.
          csum += HypergeometricTerm(a = a - 1,b = b + 1,c = c + 1,d = d - 1,lf);
        }
      }
      else if ( type == HypothesisType.TwoSided )
      {
        // The two-sided test walks both directions from the observed table, so the starting counts
        // are saved here and restored before the second walk.
        int ai = a, bi = b, ci = c, di = d;

        double fablo = ( ( c < b ) ? c : b );

        for( int j = 0; j < fablo; j ++ )
        {
          double cm = HypergeometricTerm(a = a + 1, b = b - 1, c = c - 1, d = d + 1, lf);

          // Only tables no more probable than the observed one are added. For a=3, b=1, c=1, d=3
          // the observed term is about 0.229; the step to a=4, b=0, c=0, d=4 gives about 0.014,
          // which is added.
          if (cm <= cmlp)
          {
            csum += cm;
          }
        }

        // Restore the observed table so the left walk starts from it and not from the far end of
        // the right walk.
        a = ai;
        b = bi;
        c = ci;
        d = di;

        fablo = ( ( a < d ) ? a : d );


        for( int j = 0; j < fablo; j ++ ) 
        {
          double cm = HypergeometricTerm(a = a - 1, b = b + 1, c = c + 1, d = d - 1, lf);

          if (cm <= cmlp)
          {
            csum += cm;
          }
        }
      }
      return ( csum );
    }

    /// <summary>
    /// Hypergeometric probability of one 2x2 table with its row and column totals fixed:
    /// (a+b)!(c+d)!(a+c)!(b+d)! / (a! b! c! d! n!). The sum is done in log space through lf so the
    /// factorials cannot overflow. For a=b=c=d=1 this gives 2!^4 / 4! = 16/24, about 0.667.
    /// </summary>
    private static double HypergeometricTerm(int a, int b, int c, int d, double[] lf) 
    {
      int n = (a + b + c + d);

      // Every index here is at most n, so lf must hold at least n+1 entries. The caller sizes it
      // from the same table total.
      return Math.Exp(lf[a + b] + lf[c + d] + lf[a + c] + lf[b + d] 
        - ( lf[a] + lf[b] + lf[c] + lf[d] + lf[n] ) );
    }


    #endregion  // Fisher's exact test

    #region InterquartileRange

    /// <summary>
    /// Computes the interquartile range of a vector.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing the input data.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// IQR is computed by linear interpolation between the sorted data values.  The IQR
    /// is computed by subtracting the upper and lower quartile values.
    /// </remarks>
    public static double InterquartileRange( DoubleVector data ) 
    {
      // must sort the data first!
      DoubleVector tmp_data = CenterSpace.NMath.Core.NMathFunctions.Sort(data);
      
      // For an odd count the plain 0.25 and 0.75 positions are used. With n = 5 they land exactly
      // on sorted indices 1 and 3.
      if( (data.Length % 2) != 0 ) 
      {
        return
          SortedPercentile( tmp_data, 0.75 ) - SortedPercentile( tmp_data, 0.25 );
      } 
      else 
      {

        // For an even count the quartile positions are not the fixed 0.25 and 0.75. Here t = ((n/2
        // - 1)/(n - 1)) * 0.5. With n = 4, t = 1/6, so the positions are (1/6)*3 = 0.5 and (5/6)*3
        // = 2.5. The quartiles are then the midpoints of x0, x1 and of x2, x3.
        double d_n = (double)data.Length;
        double m1 = (( d_n / 2.0 ) - 1.0 );
        double m2 = (( d_n - 1.0 ) );
        double p = 0.5;
        double t = ((m1 / m2) *  p);
        return 
          SortedPercentile( tmp_data, (1.0 - t) ) - SortedPercentile( tmp_data, t);
      }
    }

    /// <summary>
    /// Linear-interpolation percentile on already sorted data. The position is p*(Length-1), so p =
    /// 0 gives the minimum and p = 1 the maximum. With Length 4 and p = 0.5 the position is 1.5,
    /// halfway between x[1] and x[2].
    /// </summary>
    private static double SortedPercentile(DoubleVector x, double p) 
    {
      double realidx  =
        p * (double)(x.Length -1);
      int lidx = (int)Math.Floor(realidx);
      int uidx = (int)Math.Ceiling(realidx);

      // When the position is a whole number, the element is returned directly with no
      // interpolation.
      if( lidx == uidx ) 
      {
        return x[lidx];
      } 
      else 
      {
        return x[lidx] + ( realidx - lidx ) * ( x[uidx] - x[lidx] );
      }
    }

    /// <summary>
    /// Computes the interquartile range of a vector.
    /// </summary>
    /// <param name="data">A C# array of doubles containing the input data.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// IQR is computed by linear interpolation between the sorted data values.  The IQR
    /// is computed by subtracting the upper and lower quartile values.
    /// </remarks>
    public static double InterquartileRange( double[] data ) 
    {
      // must sort the data first!
      double[] tmp_data = Sort(data);
      
      // Same odd/even quartile rule as the DoubleVector overload.
      if( (data.Length % 2) != 0 ) 
      {
        return
          SortedPercentile(  tmp_data, 0.75 ) - SortedPercentile( tmp_data, 0.25 );
      } 
      else 
      {

        // Even count: t = ((n/2 - 1)/(n - 1)) * 0.5. For n = 6, t = 0.2, and the positions are
        // 0.2*5 = 1 and 0.8*5 = 4.
        double d_n = (double)data.Length;
        double m1 = (( d_n / 2.0 ) - 1.0 );
        double m2 = (( d_n - 1.0 ) );
        double p = 0.5;
        double t = ((m1 / m2) *  p);
        return 
          SortedPercentile( tmp_data, (1.0 - t) ) - SortedPercentile( tmp_data, t );

      }
    }

    /// <summary>
    /// Same interpolation as the DoubleVector overload, but for a sorted double array.
    /// </summary>
    private static double SortedPercentile(double[] x, double p) 
    {
      double realidx  =
        p * (double)(x.Length -1);
      int lidx = (int)Math.Floor(realidx);
      int uidx = (int)Math.Ceiling(realidx);

      if( lidx == uidx ) 
      {
        return x[lidx];
      } 
      else 
      {
        return x[lidx] + ( realidx - lidx ) * ( x[uidx] - x[lidx] );
      }
    }

    /// <summary>
    /// Computes the interquartile range of a vector.
    /// </summary>
    /// <param name="data">A C# array of integers containing the input data.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// IQR is computed by linear interpolation between the sorted data values.  The IQR
    /// is computed by subtracting the upper and lower quartile values.
    /// </remarks>
    public static double InterquartileRange( int[] data ) 
    {
      // must sort the data first!
      int[] tmp_data = Sort(data);
      
      // Same odd/even quartile rule as the other overloads, applied to the sorted integer copy.
      if( (data.Length % 2) != 0 ) 
      {
        return
          SortedPercentile( tmp_data, 0.75 ) - SortedPercentile( tmp_data, 0.25 );
      } 
      else 
      {

        double d_n = (double)data.Length;
        double m1 = (( d_n / 2.0 ) - 1.0 );
        double m2 = (( d_n - 1.0 ) );
        double p = 0.5;
        double t = ((m1 / m2) *  p);
        return 
          SortedPercentile( tmp_data, (1.0 - t) ) - SortedPercentile( tmp_data, t );
      }
    }


    /// <summary>
    /// Same interpolation as the DoubleVector overload, for sorted int data. The int difference is
    /// promoted to double by the fractional factor, so the result can fall between integers.
    /// </summary>
    private static double SortedPercentile(int[] x, double p) 
    {
      double realidx  =
        p * (double)(x.Length -1);
      int lidx = (int)Math.Floor(realidx);
      int uidx = (int)Math.Ceiling(realidx);

      if( lidx == uidx ) 
      {
        return x[lidx];
      } 
      else 
      {
        return x[lidx] + ( realidx - lidx ) * ( x[uidx] - x[lidx] );
      }
    }

    /// <summary>
    /// Computes the interquartile range of a vector.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/> containing the input data.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// IQR is computed by linear interpolation between the sorted data values.  The IQR
    /// is computed by subtracting the upper and lower quartile values.
    /// </remarks>
    ///
    public static double InterquartileRange( IDFColumn data ) 
    {
      // must sort the data first!
      DoubleVector tmp_data;
      // Numeric and integer columns are sorted and read directly. Any other column is converted
      // element by element and handed to the DoubleVector overload.
      if ( data is DFNumericColumn || data is DFIntColumn )
      {
	IDFColumn tmp_d = Sort(data);
	
	// Same odd/even quartile rule as the other overloads, with the column count as n.
	if ( ( ( data.Count ) % 2) != 0 ) 
	{
	  return
	    SortedPercentile( tmp_d, 0.75 ) - SortedPercentile( tmp_d, 0.25 );
        } 
        else 
        {

	  double d_n = (double)data.Count;
	  double m1 = (( d_n / 2.0 ) - 1.0 );
	  double m2 = (( d_n - 1.0 ) );
	  double p = 0.5;
	  double t = ((m1 / m2) *  p);
	  return 
	    SortedPercentile( tmp_d, (1.0 - t) ) - SortedPercentile( tmp_d, t );
        }
      }	else {
            // Every element must convert to double. The first element that cannot convert stops
            // the whole call with a DataConversionException.
            tmp_data = new DoubleVector(data.Count);
	    try
	    {
	      for ( int i = 0; i < data.Count; i++ )
	      {
	        tmp_data[i] = ConvertToDouble( data[i] );
	      }
	    }
	    catch ( FormatException e )
	    {
	      throw new DataConversionException( 
		                   "data is not a numeric column type " + 
				   "and cannot be converted to type double.",
		                   DoubleType, e );
	    }
	    return InterquartileRange( tmp_data );
      }
    }

    /// <summary>
    /// Interpolated percentile on a sorted column. Numeric columns are read as double; every other
    /// column reaching here is read as int.
    /// </summary>
    private static double SortedPercentile(IDFColumn x, double p) 
    {
      double realidx  =
        p * (double)(x.Count -1);
      int lidx = (int)Math.Floor(realidx);
      int uidx = (int)Math.Ceiling(realidx);

      if ( x is DFNumericColumn )
      {
	if( lidx == uidx ) 
	{
	  return ( (double)x[lidx] );
	} 
	else 
	{
	  double xlidx = (double)x[lidx];
	  double xuidx = (double)x[uidx];
	  
	  return 
	    xlidx + 
	    ( realidx - lidx ) * ( xuidx - xlidx );
	}
      } else {
	if( lidx == uidx ) 
	{
	  return ( (int)x[lidx] );
	} 
	else 
	{
	  // Integer cells are subtracted as ints before being scaled by the fractional position.
	  int xlidx = (int)x[lidx];
	  int xuidx = (int)x[uidx];
	  
	  return xlidx + 
	    ( realidx - lidx ) * ( xuidx - xlidx );
	}
      }
    }
    #endregion // InterquartileRange

    #region Kurtosis
    /// <summary>
    /// Computes the biased sample kurtosis of a data vector.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing the 
    /// data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double Kurtosis( DoubleVector data ) 
    {
      // Uses the library-wide default bias setting in StatsSettings.Bias rather than a fixed
      // choice.
      return Kurtosis( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the biased sample kurtosis of a data vector.
    /// </summary>
    /// <param name="data">A C# array of doubles containing the 
    /// data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double Kurtosis( double[] data ) 
    {
      return Kurtosis( data, StatsSettings.Bias );
    }
    


    /// <summary>
    /// Computes the biased sample kurtosis of a data vector.
    /// </summary>
    /// <param name="data">A C# array of integers containing the 
    /// data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double Kurtosis( int[] data ) 
    {
      return Kurtosis( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the biased sample kurtosis of an <see cref="IDFColumn"/>.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double Kurtosis( IDFColumn data ) 
    {
      return Kurtosis( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the biased sample kurtosis of a data vector,
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double NaNKurtosis( DoubleVector data ) 
    {
      // Uses the default bias setting in StatsSettings.Bias.
      return NaNKurtosis( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the biased sample kurtosis of a data vector,
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A C# array of doubles containing the 
    /// data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double NaNKurtosis( double[] data ) 
    {
      return NaNKurtosis( data, StatsSettings.Bias );
    }


    /// <summary>
    /// Computes the biased sample kurtosis of an <see cref="IDFColumn" />,
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis
    /// excess.  Using this definition, the normal distribution has
    /// a kurtosis of 0.  
    /// </remarks>
    public static double NaNKurtosis( IDFColumn data ) 
    {
      return NaNKurtosis( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the requested bias type sample kurtosis of a data vector.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.  When the bias type is set to unbiased, the data vector
    /// must have at least four observations.
    /// </remarks>
    public static double Kurtosis( DoubleVector data, BiasType type ) 
    {
      // At least four values are required. The unbiased correction divides by (n-1)(n-2)(n-3),
      // which is zero at n = 3.
      if ( data.Length < 4 ) 
      {
	throw new InvalidArgumentException( 
	  "When using the unbiased version of kurtosis, " +
	  "there must be at least four data points.");
      }

      double sum = 0.0;
      double sos = 0.0;
      double sofourth = 0.0;

      double avg, biased_variance;
      double curr;
      double d_n = (double) data.Length;
      for( int i = 0; i < data.Length; i++ ) 
      {
	sum += data[i];
      }

      // The mean must be known first, because the second pass needs deviations from it. The
      // function therefore makes two passes over the data.
      avg = sum / d_n;

      for ( int i = 0; i < data.Length; i++ ) 
      {
	curr = data[i] - avg;
	sos += curr * curr;
	// Fourth powers of the deviations. Their sum divided by the squared variance gives the moment
	// ratio alpha_4.
	sofourth += System.Math.Pow(curr, 4.0);
      }

      
      // Biased uses n as the variance divisor, unbiased uses n - 1.
      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }
     
      // alpha_4 = sum(d^4) / variance^2. With the biased variance, alpha_4/n is m4/m2^2.
      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      double Sn = (double)data.Length;

      if ( type == BiasType.Unbiased )
      {
	// Small-sample correction factors. For n = 4, firstpart = 4*5/(3*2*1), about 3.333, and
	// secondpart = 3*9/(2*1) = 13.5.
	double firstpart = 
	  ( ( Sn ) * (Sn + 1 ) ) /
	  ( ( Sn - 1 ) * ( Sn - 2 ) * ( Sn - 3 ) );
	double secondpart =  
	  3.0 * ((Sn - 1) * (Sn - 1)) / ( (Sn - 2) * ( Sn - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	// Excess kurtosis: subtracting 3 gives a normal distribution about 0. The result can never be
	// below -3, since alpha_4/n is non-negative.
	return ( ( alpha_4 / Sn ) - 3.0 );
      }
    }

    /// <summary>
    /// Computes the requested bias type sample kurtosis of a data vector.
    /// </summary>
    /// <param name="data">A C# array of doubles containing
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.  When the bias type is set to unbiased, the data vector
    /// must have at least four observations.
    /// </remarks>
    public static double Kurtosis( double[] data, BiasType type ) 
    {
      // Four or more values are required, for the same reason as in the DoubleVector overload.
      if ( data.Length < 4 ) 
      {
	throw new InvalidArgumentException( 
	  "When using the unbiased version of kurtosis, " +
	  "there must be at least four data points.");
      }

      double sum = 0.0;
      double sos = 0.0;
      double sofourth = 0.0;

      double avg, biased_variance;
      double curr;
      double d_n = (double) data.Length;
      for( int i = 0; i < data.Length; i++ ) 
      {
	sum += data[i];
      }

      avg = sum / d_n;

      for ( int i = 0; i < data.Length; i++ ) 
      {
	curr = data[i] - avg;
	sos += curr * curr;
	sofourth += System.Math.Pow(curr, 4.0);
      }

      
      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }
     
      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      double Sn = (double)data.Length;

      if ( type == BiasType.Unbiased )
      {
	double firstpart = 
	  ( ( Sn ) * (Sn + 1 ) ) /
	  ( ( Sn - 1 ) * ( Sn - 2 ) * ( Sn - 3 ) );
	double secondpart =  
	  3.0 * ((Sn - 1) * (Sn - 1)) / ( (Sn - 2) * ( Sn - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	return ( ( alpha_4 / Sn ) - 3.0 );
      }
    }

    /// <summary>
    /// Computes the requested bias type sample kurtosis of a data vector.
    /// </summary>
    /// <param name="data">A C# array of integers containing
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.  When the bias type is set to unbiased, the data vector
    /// must have at least four observations.
    /// </remarks>
    public static double Kurtosis( int[] data, BiasType type ) 
    {
      // Four or more values are required. The ints are summed into a double, so the sum does not
      // wrap.
      if ( data.Length < 4 ) 
      {
	throw new InvalidArgumentException( 
	  "When using the unbiased version of kurtosis, " +
	  "there must be at least four data points.");
      }

      double sum = 0.0;
      double sos = 0.0;
      double sofourth = 0.0;

      double avg, biased_variance;
      double curr;
      double d_n = (double) data.Length;
      for( int i = 0; i < data.Length; i++ ) 
      {
	sum += data[i];
      }

      avg = sum / d_n;

      for ( int i = 0; i < data.Length; i++ ) 
      {
	curr = data[i] - avg;
	sos += curr * curr;
	sofourth += System.Math.Pow(curr, 4.0);
      }

      
      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }
     
      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      double Sn = (double)data.Length;

      if ( type == BiasType.Unbiased )
      {
	double firstpart = 
	  ( ( Sn ) * (Sn + 1 ) ) /
	  ( ( Sn - 1 ) * ( Sn - 2 ) * ( Sn - 3 ) );
	double secondpart =  
	  3.0 * ((Sn - 1) * (Sn - 1)) / ( (Sn - 2) * ( Sn - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	return ( ( alpha_4 / Sn ) - 3.0 );
      }
    }

    /// <summary>
    /// Computes the requested bias type sample kurtosis of an <see cref="IDFColumn"/>.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.  When the bias type is set to unbiased, the data vector
    /// must have at least four observations.
    /// </remarks>
    public static double Kurtosis( IDFColumn data, BiasType type ) 
    {
      // The count check covers every column, including missing cells. Those are read like any
      // other cell here; NaNKurtosis is the variant that skips them.
      if ( data.Count < 4 ) 
      {
	throw new InvalidArgumentException( 
	  "When using the unbiased version of kurtosis, " +
	  "there must be at least four data points.");
      }

      double sum = 0.0;
      double sos = 0.0;
      double sofourth = 0.0;

      // Numeric and integer columns are read directly. Any other type goes through
      // ConvertToDouble, and a failure there becomes a DataConversionException.
      if ( data is DFNumericColumn )
      {
	DFNumericColumn tmp_data = (DFNumericColumn)data;
	double local_sum = 0.0;
	for ( int i = 0; i < tmp_data.Count; i++ )
	{
	  local_sum += tmp_data[i];
	}
      
	double local_avg = local_sum / tmp_data.Count;

	for ( int i = 0; i < tmp_data.Count; i++ ) 
	{
	  double curr = tmp_data[i] - local_avg;
	  sos += curr * curr;
	  sofourth += System.Math.Pow(curr, 4.0);
	}
      } else if ( data is DFIntColumn ) {
	DFIntColumn tmp_data = (DFIntColumn)data;
	double local_sum = 0.0;
	for ( int i = 0; i < tmp_data.Count; i++ )
	{
	  local_sum += tmp_data[i];
	}
      
	double local_avg = local_sum / tmp_data.Count;

	for ( int i = 0; i < tmp_data.Count; i++ ) 
	{
	  double curr = tmp_data[i] - local_avg;
	  sos += curr * curr;
	  sofourth += System.Math.Pow(curr, 4.0);
	}
      } else {
	double local_sum = 0.0;
	try
	{
	  for ( int i = 0; i < data.Count; i++ )
	  {
	    local_sum += ConvertToDouble( data[i] );
	  }
      
	  double local_avg = local_sum / data.Count;
	  
	  for ( int i = 0; i < data.Count; i++ ) 
	  {
	    double curr = 
	      ConvertToDouble( data[i] ) - local_avg;
	    sos += curr * curr;
	    sofourth += System.Math.Pow(curr, 4);
	  }
	}
	catch ( FormatException e )
	{
	  throw new DataConversionException( 
		                "data is not a numeric column type " + 
				"and cannot be converted to type double.",
		                DoubleType, e );
	}
      }
      double biased_variance;
      double d_n = (double) data.Count;

      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }
     
      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      // Sn equals d_n. Both are the full column count.
      double Sn = (double)data.Count;
      
      if ( type == BiasType.Unbiased )
      {
	double firstpart = 
	  ( ( Sn ) * (Sn + 1 ) ) /
	  ( ( Sn - 1 ) * ( Sn - 2 ) * ( Sn - 3 ) );
	double secondpart =  
	  3.0 * ((Sn - 1) * (Sn - 1)) / ( (Sn - 2) * ( Sn - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	return ( ( alpha_4 / Sn ) - 3.0 );
      }
    }


    /// <summary>
    /// Computes the requested bias type sample kurtosis of a data vector,
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.
    /// </remarks>
    public static double NaNKurtosis( DoubleVector data, BiasType type ) 
    {
      // Indices of the non-NaN values are collected first, so both passes and n use only those
      // values.
      ArrayList idxs = new ArrayList();
      for ( int i = 0; i < data.Length; i ++ )
      {
	if ( !Double.IsNaN(data[i]) )
        {
	  idxs.Add(i);
	}
      }

      // The four-value minimum applies to the non-NaN count, not the full length.
      if ( idxs.Count < 4 )
      {
	throw new InvalidArgumentException( 
  	  "When using the NaNKurtosis function, " +
	  "there must be at least four non-NaN data points.");
      }

      // now, we have to enumerate over the non-NaN elements the 
      // column.

      double sum = 0.0;
      for ( int i = 0; i < idxs.Count; i ++ )
      {
	sum += data[ (int)idxs[i] ];
      }
      
      // The mean is taken over non-NaN values only; n is idxs.Count.
      double avg = sum / (double)( idxs.Count );

      double sos = 0.0;
      double sofourth = 0.0;
      for ( int i = 0; i < idxs.Count; i++ ) 
      {
	double curr = data[ (int)idxs[i] ] - avg;
	sos += curr * curr;
	sofourth += Math.Pow(curr, 4.0);
      }

      double d_n;
      d_n = (double) idxs.Count;
      
      double biased_variance;
      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }

      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      double Sn = (double)idxs.Count;

      if ( type == BiasType.Unbiased )
      {
	double firstpart = 
	  ( ( Sn ) * (Sn + 1 ) ) /
	  ( ( Sn - 1 ) * ( Sn - 2 ) * ( Sn - 3 ) );
	double secondpart =  
	  3.0 * ((Sn - 1) * (Sn - 1)) / ( (Sn - 2) * ( Sn - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	return ( ( alpha_4 / Sn ) - 3.0 ); 
      }
    }

    /// <summary>
    /// Computes the requested bias type sample kurtosis of a data vector,
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A C# aray of doubles containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.
    /// </remarks>
    public static double NaNKurtosis( double[] data, BiasType type ) 
    {
      // Same NaN filtering as the DoubleVector overload.
      ArrayList idxs = new ArrayList();
      for ( int i = 0; i < data.Length; i ++ )
      {
	if ( !Double.IsNaN(data[i]) )
        {
	  idxs.Add(i);
	}
      }

      if ( idxs.Count < 4 )
      {
	throw new InvalidArgumentException( 
	  "When using the NaNKurtosis function, " +
	  "there must be at least four non-NaN data points.");
      }

      // now, we have to enumerate over the non-NaN elements the 
      // column.

      double sum = 0.0;
      for ( int i = 0; i < idxs.Count; i ++ )
      {
	sum += data[ (int)idxs[i] ];
      }
      
      double avg = sum / (double)( idxs.Count );

      double sos = 0.0;
      double sofourth = 0.0;
      for ( int i = 0; i < idxs.Count; i++ ) 
      {
	double curr = data[ (int)idxs[i] ] - avg;
	sos += curr * curr;
	sofourth += Math.Pow(curr, 4.0);
      }

      double d_n;
      d_n = (double) idxs.Count;

      double biased_variance;
      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }

      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      double Sn = (double)idxs.Count;

      if ( type == BiasType.Unbiased )
      {
	double firstpart = 
	  ( ( Sn ) * (Sn + 1 ) ) /
	  ( ( Sn - 1 ) * ( Sn - 2 ) * ( Sn - 3 ) );
	double secondpart =  
	  3.0 * ((Sn - 1) * (Sn - 1)) / ( (Sn - 2) * ( Sn - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	return ( ( alpha_4/ Sn ) - 3.0 ); 
      }
    }

    /// <summary>
    /// Computes the requested bias type sample kurtosis of an <see cref="IDFColumn"/>,
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A <see cref="IDFColumn"/> containing 
    /// the data values.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// Kurtosis is negatively biased and must always be greater than -3. 
    /// This version of kurtosis is also known as the kurtosis excess.  
    /// Using this definition the normal distribution has
    /// a kurtosis of 0.
    /// </remarks>
    public static double NaNKurtosis( IDFColumn data, BiasType type ) 
    {
      double sos = 0.0;
      double sofourth = 0.0;

      // For columns the filter is IsMissing rather than a NaN test, so what counts as missing
      // depends on the column type.
      ArrayList idxs = new ArrayList();
      for ( int i = 0; i < data.Count; i ++ )
      {
        if ( !data.IsMissing(i) )
        {
          idxs.Add(i);
        }
      }

      // Four non-missing values are required, because of the (n-3) divisor in the unbiased
      // correction.
      if ( idxs.Count < 4 )
      {
	throw new InvalidArgumentException( 
	  "When using the NaNKurtosis function, " +
	  "there must be at least four non-NaN data points.");
      }

      // now, we have to enumerate over the non-NaN elements the 
      // column.

      if ( data is DFNumericColumn )
      {
        DFNumericColumn tmp_data = (DFNumericColumn)data;
        double local_sum = 0.0;

        for ( int i = 0; i < idxs.Count; i++ )
        {
          local_sum += tmp_data[(int)idxs[i]];
        }

        double local_avg_ = local_sum / ( idxs.Count );

        for ( int i = 0; i < idxs.Count; i++ )
        {
          double curr = tmp_data[ (int)idxs[i] ] - local_avg_;
          sos += curr * curr;
          sofourth += System.Math.Pow(curr, 4.0);
        }
      } else if ( data is DFIntColumn ) {
        DFIntColumn tmp_data = (DFIntColumn)data;
        double local_sum = 0.0;

        for ( int i = 0; i < idxs.Count; i++ )
        {
          local_sum += tmp_data[(int)idxs[i]];
        }

        double local_avg_ = local_sum / ( idxs.Count );

        for ( int i = 0; i < idxs.Count; i++ )
        {
          double curr = tmp_data[ (int)idxs[i] ] - local_avg_;
          sos += curr * curr;
          sofourth += System.Math.Pow(curr, 4.0);
        }
      } else {
        double local_sum = 0.0;
	try
	{
	  for ( int i = 0; i < idxs.Count; i++ )
	  {
	    local_sum += ConvertToDouble( data[(int)idxs[i]] );
	  }
	  
	  double local_avg_ = local_sum / ( idxs.Count );
	  
	  for ( int i = 0; i < idxs.Count; i++ )
	  {
	    double curr = 
	      ConvertToDouble( data[ (int)idxs[i] ] ) - local_avg_;
	    sos += curr * curr;
	    sofourth += System.Math.Pow(curr, 4);
	  }
	}
	catch ( FormatException e )
	{
	  throw new DataConversionException( 
		                "data is not a numeric column type " + 
				"and cannot be converted to type double.",
		                DoubleType, e );
	}
      }
      double d_n;
      d_n = (double) idxs.Count;

      double biased_variance;
      if( type == BiasType.Biased ) // biased: divide by n
      {
	biased_variance = sos / d_n;
      } else {
	biased_variance = sos / ( d_n - 1.0 );
      }

      double alpha_4 = 
	sofourth / ( biased_variance * biased_variance );

      // d_n counts the non-missing entries and is used in place of Sn.
      if ( type == BiasType.Unbiased )
      {
	double firstpart = 
	  ( ( d_n ) * (d_n + 1 ) ) /
	  ( ( d_n - 1 ) * ( d_n - 2 ) * ( d_n - 3 ) );
	double secondpart =  
	  3.0 * ((d_n - 1) * (d_n - 1)) / ( (d_n - 2) * ( d_n - 3 ) );
	return ( firstpart * alpha_4 ) - secondpart;
      } else {
	return ( ( alpha_4/ d_n ) - 3.0 ); 
      }
    }
    #endregion  // Kurtosis

    #region MaxAbsIndex

    /// <summary>
    /// Finds the index of the element of largest absolute value.
    /// </summary>
    /// <param name="data">C# array of doubles in which to find 
    /// the index of the element with the largest absolute value.</param>
    /// <returns>An integer.</returns>
    /// <remarks>
    /// If there are multiple elements of the same absolute value,
    /// this function returns as index for the first found.  If
    /// the list is zero length, this function returns -1.
    /// </remarks>
    public static int MaxAbsIndex( double[] data ) 
    {
      // Starting at double.MinValue makes the first element always win, since any absolute value
      // is greater. An empty array keeps maxIndex at -1.
      double maxVal = double.MinValue;
      int maxIndex = -1;
      for( int k = 0; k < data.Length; k ++ ) 
      {
	double tmp_maxVal = System.Math.Abs(data[k]);
	
	// A strict comparison keeps the first index among equal magnitudes. A NaN never compares
	// greater, so it is passed over.
	if( tmp_maxVal > maxVal ) 
	{
	  maxIndex = k;
	  maxVal = tmp_maxVal;
	}
      }
      return maxIndex;
    }

    /// <summary>
    /// Finds the index of the element of largest absolute value.
    /// </summary>
    /// <param name="data">C# array of integers in which to find 
    /// the index of the element with the largest absolute value.</param>
    /// <returns>An integer.</returns>
    /// <remarks>
    /// If there are multiple elements of the same absolute value,
    /// this function returns as index for the first found.  If
    /// the list is zero length, this function returns -1.
    /// </remarks>
    public static int MaxAbsIndex( int[] data ) 
    {
      // Starting at int.MinValue lets the first element win, and an empty array returns -1.
      int maxVal = int.MinValue;
      int maxIndex = -1;
      for( int k = 0; k < data.Length; k ++ ) 
      {
	int tmp_maxVal = System.Math.Abs(data[k]);
	
	if( tmp_maxVal > maxVal ) 
	{
	  maxIndex = k;
	  maxVal = tmp_maxVal;
	}
      }
      return maxIndex;
    }

    /// <summary>
    /// Finds the index of the element of largest absolute value.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/> in which to find 
    /// the index of the element with the largest absolute value.</param>
    /// <returns>An integer.</returns>
    /// <remarks>
    /// If there are multiple elements of the same absolute value,
    /// this function returns as index for the first found.  If
    /// the list is zero length, this function returns -1.
    /// </remarks>
    public static int MaxAbsIndex( IDFColumn data ) 
    {
      // -1 is returned for an empty column. The branch by column type only changes how each cell
      // is read.
      int maxIndex = -1;
      if ( data is DFNumericColumn )
      {
	DFNumericColumn tmp_data = (DFNumericColumn)data;
	double maxVal = double.MinValue;
	for ( int j = 0; j < tmp_data.Count; j++ )
	{
	  double tmp_maxVal = System.Math.Abs( tmp_data[j] );
	  
	  if( tmp_maxVal > maxVal ) 
	  {
	    maxIndex = j;
	    maxVal = tmp_maxVal;
	  }
	}
      } else if ( data is DFIntColumn ) {
	DFIntColumn tmp_data = (DFIntColumn)data;
	int maxVal = int.MinValue;
	for ( int j = 0; j < tmp_data.Count; j++ )
	{
	  int tmp_maxVal = System.Math.Abs( tmp_data[j] );
	  
	  if( tmp_maxVal > maxVal ) 
	  {
	    maxIndex = j;
	    maxVal = tmp_maxVal;
	  }
	}
      } else {
	double maxVal = double.MinValue;
	try
	{
	  for ( int j = 0; j < data.Count; j++ )
	  {
	    double numelem = System.Math.Abs( ConvertToDouble(data[j]) );
	    if ( numelem > maxVal ) 
	    {
	      maxIndex = j;
	      maxVal = numelem;
	    }
	  }
	}
	catch ( FormatException e )
	{
	  throw new DataConversionException( 
		                "data is not a numeric column type " + 
				"and cannot be converted to type double.",
		                DoubleType, e );
	}
      }
      return maxIndex;
    }

    /// <summary>
    /// Finds the index of the element of largest absolute value, 
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A <see cref="DoubleVector"/> in which to find 
    /// the index of the element with the largest absolute value.</param>
    /// <returns>An integer.</returns>
    /// <remarks>
    /// If there are multiple elements of the same absolute value,
    /// this function returns as index for the first found.  If
    /// the list is zero length, or all NaNs, this function returns -1.
    /// </remarks>
    public static int NaNMaxAbsIndex( DoubleVector data ) 
    {
      double maxVal = double.MinValue;
      int maxIndex = -1;
      // NaNs are skipped explicitly, so an all-NaN vector returns -1.
      for ( int k = 0; k < data.Length; k ++ ) 
      {
	if ( !Double.IsNaN(data[k]) )
	{
	  double tmp_maxVal = System.Math.Abs(data[k]);
	  
	  if( tmp_maxVal > maxVal ) 
	  {
	    maxIndex = k;
	    maxVal = tmp_maxVal;
	  }
	}
      }
      return maxIndex;
    }

    /// <summary>
    /// Finds the index of the element of largest absolute value, 
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">A C# array of doubles in which to find 
    /// the index of the element with the largest absolute value.</param>
    /// <returns>An integer.</returns>
    /// <remarks>
    /// If there are multiple elements of the same absolute value,
    /// this function returns as index for the first found.  If
    /// the list is zero length, or all NaNs, this function returns -1.
    /// </remarks>
    public static int NaNMaxAbsIndex( double[] data ) 
    {
      double maxVal = double.MinValue;
      int maxIndex = -1;
      for ( int k = 0; k < data.Length; k ++ ) 
      {
	if ( !Double.IsNaN(data[k]) )
	{
	  double tmp_maxVal = System.Math.Abs(data[k]);
	  
	  if( tmp_maxVal > maxVal ) 
	  {
	    maxIndex = k;
	    maxVal = tmp_maxVal;
	  }
	}
      }
      return maxIndex;
    }

    /// <summary>
    /// Finds the index of the element of largest absolute value, 
    /// ignoring NaNs.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/> in which to find 
    /// the index of the element with the largest absolute value.</param>
    /// <returns>An integer.</returns>
    /// <remarks>
    /// If there are multiple elements of the same absolute value,
    /// this function returns as index for the first found.  If
    /// the list is zero length, or all NaNs, this function returns -1.
    /// </remarks>
    public static int NaNMaxAbsIndex( IDFColumn data ) 
    {
      int maxIndex = -1;
      if ( data is DFNumericColumn )
      {
	DFNumericColumn tmp_data = (DFNumericColumn)data;
	double maxVal = double.MinValue;
	for ( int j = 0; j < tmp_data.Count; j++ )
	{
	  // Cells flagged missing are skipped. An all-missing column returns -1.
	  if ( !tmp_data.IsMissing(j) )
	  {
	    double tmp_maxVal = System.Math.Abs( tmp_data[j] );
	    
	    if( tmp_maxVal > maxVal ) 
	    {
	      maxIndex = j;
	      maxVal = tmp_maxVal;
	    }
	  }
	}
      } else if ( data is DFIntColumn ) {
	DFIntColumn tmp_data = (DFIntColumn)data;
	int maxVal = int.MinValue;
	for ( int j = 0; j < tmp_data.Count; j++ )
	{
	  if ( !tmp_data.IsMissing(j) )
	  {
	    int tmp_maxVal = System.Math.Abs( tmp_data[j] );
	    
	    if( tmp_maxVal > maxVal ) 
	    {
	      maxIndex = j;
	      maxVal = tmp_maxVal;
	    }
	  }
	}
      } else {
	double maxVal = double.MinValue;
	try
	{
	  for ( int j = 0; j < data.Count; j++ )
	  {
	    if ( !data.IsMissing(j) )
	    {
	      double numelem = System.Math.Abs( ConvertToDouble(data[j]) );
	      if ( numelem > maxVal ) 
	      {
		maxIndex = j;
		maxVal = numelem;
	      }
	    }
	  }
	}
	catch ( FormatException e )
	{
	  throw new DataConversionException( 
		                "data is not a numeric column type " + 
				"and cannot be converted to type double.",
		                DoubleType, e );
	}
      }

      return maxIndex;
    }
    #endregion // MaxAbsIndex

    #region MaxAbsValue

    /// <summary>
    /// Computes the largest absolute value of those in a vector.
    /// </summary>
    /// <param name="data">A C# array of doubles containing the data 
    /// in which to find the maximum absolute value.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// If <paramref name="data"/> is a zero length vector, 
    /// an <see cref="InvalidArgumentException"/> is thrown.  
    /// </remarks>
    public static double MaxAbsValue( double[] data ) 
    {
      // Unlike MaxAbsIndex, an empty input throws instead of returning a sentinel, because there
      // is no value to return.
      if ( data.Length < 1 )
      {
        throw new InvalidArgumentException(
          "MaxAbsValue parameter length must be > 0.");
      }
      
      // The scan is seeded with the first element, so the loop starts at index 1.
      double maxVal = System.Math.Abs(data[0]);
      for ( int k = 1; k < data.Length; k ++ ) 
      {
        double tmp_maxVal = System.Math.Abs(data[k]);
        
        if( tmp_maxVal > maxVal ) 
        {
          maxVal = tmp_maxVal;
        }
      }
      return maxVal;
    }
    
    /// <summary>
    /// Computes the largest absolute value of those in a vector.
    /// </summary>
    /// <param name="data">A C# array of integers containing the data 
    /// in which to find the maximum absolute value.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// If <paramref name="data"/> is a zero length vector, 
    /// an <see cref="InvalidArgumentException"/> is thrown.  
    /// </remarks>
    public static double MaxAbsValue( int[] data ) 
    {
      if ( data.Length < 1 )
      {
        throw new InvalidArgumentException(
          "MaxAbsValue parameter length must be > 0.");
      }
      
      int maxVal = System.Math.Abs(data[0]);
      for ( int k = 1; k < data.Length; k ++ ) 
      {
        int tmp_maxVal = System.Math.Abs(data[k]);
        
        if( tmp_maxVal > maxVal ) 
        {
          maxVal = tmp_maxVal;
        }
      }
      return maxVal;
    }
    
    /// <summary>
    /// Computes the largest absolute value of those in a vector.
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/> containing the data 
    /// in which to find the maximum absolute value.</param>
    /// <returns>A double.</returns>
    /// <remarks>
    /// If <paramref name="data"/> is a zero length vector, 
    /// an <see cref="InvalidArgumentException"/> is thrown.  
    /// </remarks>
    public static double MaxAbsValue( IDFColumn data ) 
    {
      if ( data.Count < 1 )
      {
        throw new InvalidArgumentException(
          "MaxAbsValue parameter length must be > 0.");
      }
      
      double maxVal;

      if ( data is DFNumericColumn )
      {
        DFNumericColumn tmp_data = (DFNumericColumn)data;
        maxVal = System.Math.Abs( tmp_data[0] );

        for ( int k = 1; k < tmp_data.Count; k ++ )
        {
          double dval = System.Math.Abs( tmp_data[k] );

          if( dval > maxVal )
          {
            maxVal = dval;
          }
        }
      } else if ( data is DFIntColumn ) {
        DFIntColumn tmp_data = (DFIntColumn)data;
        // The maximum is tracked in int and widened to double only at the end.
        int tmp_val = System.Math.Abs( tmp_data[0] );

        for ( int k = 1; k < tmp_data.Count; k ++ )
        {
          int ival = System.Math.Abs( tmp_data[k] );

          if ( ival > tmp_val )
          {
            tmp_val = ival;
          }

        }
        maxVal = tmp_val;
      } else {
        try
        {
	  // Every cell must convert to double. A FormatException is rethrown as a
	  // DataConversionException.
	  maxVal = System.Math.Abs( ConvertToDouble( data[0] ) );

	  for ( int k = 1; k < data.Count; k ++ )
	  {
	    double numelem = System.Math.Abs( ConvertToDouble( data[k] ) );
	    if ( numelem > maxVal ) 
	    {
	      maxVal = numelem;
	    }
	  }
	}
	catch ( FormatException e )
	{
	  throw new DataConversionException( 
		                "data is not a numeric column type " + 
				"and cannot be converted to type double.",
		                DoubleType, e );
	}
      }
      return maxVal;
    }
    #endregion  // MaxAbsValue

  }
}
