using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading.Tasks;
namespace CenterSpace.NMath.Stats
{

  using CenterSpace.NMath.Core;
  using CenterSpace.NMath.Matrix;
  

  /// <summary>
  /// Contains static member functions related to statistics.
  /// </summary>
  public partial class StatsFunctions : NMathFunctions
  {

    /// <summary>
    /// Computes the order'th central moment of this statistical data sample,
    /// omitting NaN values.
    /// </summary>
    /// <param name="data">Data.</param>
    /// <param name="order">Order of moment.</param>
    /// <returns>Moment.</returns>
    /// <remarks>
    /// This method computes the order'th moment of this statistical data
    /// sample about the mean. The first central moment is always equal to 0
    /// because in addition to passing over the data to compute the central
    /// moment we first compute the mean. The second central moment
    /// is the variance. The third central moment measures the skewness. The
    /// fourth central moment measures the kurtosis. The fifth central moment
    /// is called the hyperskew. This method offers a general way of
    /// computing these measures. Note that
    /// in Mathematical Statistics there is also a notion of a non-central
    /// moment in which the deviations are not precomputed as in this method,
    /// but we do not offer that method here.
    /// </remarks>    
    public static double NaNCentralMoment( double[] data, int order )
    {
      // First pass: mean over the non-NaN entries only, so N counts just those entries.
      double sum = 0;
      int N = 0;
      for( int i = 0; i < data.Length; i++ )
      {
        if( !double.IsNaN(data[i] ) )
        {
          sum += data[i];
          N++;
        }
      }
      // If every entry is NaN, N is 0 and the mean is 0/0 = NaN, but the second loop then adds
      // nothing and the method returns 0.
      double mean = sum/N;

      sum = 0;
      for( int i = 0; i < data.Length; i++ )
      {
        if( !double.IsNaN(data[i] ) )
        {
          // Each term is the deviation raised to order; for order 1 the terms sum to about 0, for
          // order 2 they give the sum of squared deviations.
          sum += Math.Pow( data[i] - mean, order );
        }
      }
      // The result is the sum of the powered deviations over the non-NaN entries; it is not
      // divided by N.
      return sum;
    }

    /// <summary>
    /// Computes the order'th central moment of this statistical data sample,
    /// omitting missing values.
    /// </summary>
    /// <param name="data">Data.</param>
    /// <param name="order">Order of moment.</param>
    /// <returns>Moment.</returns>
    /// <remarks>
    /// <para>
    /// This method computes the order'th moment of this statistical data
    /// sample about the mean. The first central moment is always equal to 0
    /// because in addition to passing over the data to compute the central
    /// moment we first compute the mean. The second central moment
    /// is the variance. The third central moment measures the skewness. The
    /// fourth central moment measures the kurtosis. The fifth central moment
    /// is called the hyperskew. This method offers a general way of
    /// computing these measures. Note that in Mathematical Statistics there
    /// is also a notion of a non-central moment in which the deviations are
    /// not precomputed as in this method, but we do not offer that method
    /// here.
    /// </para>
    /// <para>
    /// This method supports 
    /// <see cref="T:CenterSpace.NMath.Stats.DFNumericColumn">DFNumericColumn</see>,
    /// <see cref="T:CenterSpace.NMath.Stats.DFIntColumn">DFIntColumn</see>, and
    /// <see cref="T:CenterSpace.NMath.Stats.DFStringColumn">DFStringColumn</see>.
    /// If the column contains
    /// strings, then they must be parsable as double values;
    /// otherwise an exception will be thrown.
    /// </para>
    /// </remarks>
    public static double NaNCentralMoment( IDFColumn data, int order )
    {
      double sum = 0;
      int rows = data.Count;
      double mean;
      int N = 0;

      // Numeric and int columns are read through their typed indexers; any other column type is
      // converted value by value.
      if( data is DFNumericColumn )
      {
        DFNumericColumn numData = (DFNumericColumn) data;
        for( int i = 0; i < rows; i++)
        {
          if( !numData.IsMissing(i) )
          {
            sum += numData[i];
            N++;
          }
        }
        // With every row missing, N is 0, so the mean is NaN and the moment loop adds nothing.
        mean = sum/N;

        sum = 0;
        for( int i = 0; i < rows; i++)
        {
          if( !numData.IsMissing(i) )
          {
            sum += Math.Pow( numData[i] - mean, order );
          }
        }
      }
      else if( data is DFIntColumn )
      {
        DFIntColumn intData = (DFIntColumn) data;
        for( int i = 0; i < rows; i++)
        {
          if( !intData.IsMissing(i) )
          {
            sum += intData[i];
            N++;
          }
        }
        mean = sum/N;

        sum = 0;
        for( int i = 0; i < rows; i++)
        {
          if( !intData.IsMissing(i) )
          {
            sum += Math.Pow( intData[i] - mean, order );
          }
        }
      }
      else
      {
        // ConvertToDouble is called again in the second pass, so a string that fails to parse may
        // fail in either pass; both are wrapped below.
        try
        {
          for( int i = 0; i < rows; i++)
          {
            if( !data.IsMissing(i) )
            {
              sum += ConvertToDouble( data[i] );
              N++;
            }
          }
          mean = sum/N;

          sum = 0;
          for( int i = 0; i < rows; i++)
          {
            if( !data.IsMissing(i) )
            {
              sum += Math.Pow( ConvertToDouble( data[i] ) - mean, order );
            }
          }
        }
        catch( FormatException e )
        {
          // The parse failure is rethrown with this class's type and the original exception as
          // inner cause.
          throw new DataConversionException(
            "The data column is not parsable as double.",
            DoubleType,
            e );
        }
      }
      return sum;
    }


    /// <summary>
    /// Computes the correlation coefficient between the two double vectors.
    /// </summary>
    /// <param name="data1">First data vector.</param>
    /// <param name="data2">Second data vector.</param>
    /// <returns>The correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the method throws an
    /// exception. If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double Correlation( DoubleVector data1, DoubleVector data2 )
    {
      if( data1.Length != data2.Length )
      {
        throw new MismatchedSizeException(
          "Input data vectors are not the same size.",
          data1.Length, data2.Length );
      }

      // Length 0 would make the means 0/0 and length 1 gives zero deviation, so both are rejected
      // before any arithmetic.
      if( data1.Length == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are empty." );
      }
      else if( data1.Length == 1 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  Length should " + 
          "be greater than 1." );
      }

      // Worked example: {1,2,3} and {2,4,6} give means 2 and 4, covariance (2+0+2)/3 = 4/3,
      // deviations sqrt(2/3) and sqrt(8/3), product 4/3, result 1.
      double sumX = 0, sumY = 0;
      int i, n;

      for( i = 0; i < data1.Length; i++ )
      {
        sumX += data1[i];
        sumY += data2[i];
      }

      double meanX = sumX/data1.Length;
      double meanY = sumY/data2.Length;

      double avgDeviation = 0;
      for( n = 0; n < data1.Length; n++ )
      {
        avgDeviation += ( data1[n] - meanX )*( data2[n] - meanY );
      }

      // Dividing by n, not n-1, matches the standard deviations below, so the ratio is the same
      // either way as long as both use n.
      double covariance = avgDeviation/data1.Length;

      sumX = sumY = 0;
      for( n = 0; n < data1.Length; n++ )
      {
        sumX += (data1[n] - meanX) * (data1[n] - meanX);
        sumY += (data2[n] - meanY) * (data2[n] - meanY);

      }

      double stdDev1 = Math.Sqrt( sumX/data1.Length );
      double stdDev2 = Math.Sqrt( sumY/data2.Length );

      double denom = stdDev1 * stdDev2;
      // Double.Epsilon is the smallest positive double, so in practice only a zero product, from a
      // constant input, is rejected.
      if( Math.Abs(denom) < Double.Epsilon )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }

    /// <summary>
    /// Computes a symmetric matrix of pair-wise correlation coefficients
    /// between the columns of the input matrix.
    /// </summary>
    /// <param name="A">The input data matrix.</param>
    /// <returns>
    /// A symmetric matrix of pair-wise correlation coefficients.
    /// </returns>
    /// <remarks>
    /// <para>
    /// If the input matrix has 0 columns, then an exception is thrown.
    /// </para>
    /// <para>
    /// When one column of
    /// the data is constant (has no variation about the mean), the returned
    /// correlation matrix will have <see cref="Double.NaN">NaN</see>
    /// in the those entries for which the constant column is involved in
    /// the calculation of correlation coefficients.
    /// </para>
    /// </remarks>
    public static DoubleSymmetricMatrix CorrelationMatrix(
      DoubleMatrix A )
    {
      CorrelationMatrixContext context = new CorrelationMatrixContext();
      context.data = A;
      // A matrix with no columns is rejected before any storage is allocated.
      if( context.data.Cols < 1 )
      {
        throw new NMathException(
          "Input matrix contains zero columns." );
      }

      // The result and the per-column vectors are sized by column count before either parallel
      // loop indexes them by column.
      context.correlations = new DoubleSymmetricMatrix( context.data.Cols );
      context.standardDeviations = new DoubleVector( context.data.Cols );
      context.means = new DoubleVector( context.data.Cols );

      // Parallel.For returns only after every iteration finishes, so all column means are in place
      // before the second loop starts reading them.
      Parallel.For(
        0,
        context.data.Cols,
        new Action<int>( context.ComputeColumnMeans ) );

      // Each iteration fills one row of the symmetric result; per the remarks a constant column
      // yields NaN entries here instead of an exception.
      Parallel.For( 
        0,  
        context.data.Cols,
        new Action<int>( context.FillCorrelationRow ) );

      return context.correlations;
    }


    /// <summary>
    /// Computes the correlation coefficient between the two double vectors.
    /// </summary>
    /// <param name="data1">The first data vector.</param>
    /// <param name="data2">The second data vector.</param>
    /// <returns>The correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the method throws an
    /// exception. If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double Correlation( double[] data1, double[] data2 )
    {
      if( data1.Length != data2.Length )
      {
        throw new MismatchedSizeException(
          "Input data vectors are not the same size.",
          data1.Length, data2.Length );
      }

      if( data1.Length == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are empty." );
      }
      else if( data1.Length == 1 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  Length should " + 
          "be greater than 1." );
      }

      double sumX = 0, sumY = 0;
      int n;

      for( n = 0; n < data1.Length; n++ )
      {
        sumX += data1[n];
        sumY += data2[n];
      }

      double meanX = sumX/data1.Length;
      double meanY = sumY/data2.Length;

      double avgDeviation = 0;
      for( n = 0; n < data1.Length; n++ )
      {
        avgDeviation += ( data1[n] - meanX )*( data2[n] - meanY );
      }

      double covariance = avgDeviation/data1.Length;

      sumX = sumY = 0;
      for( n = 0; n < data1.Length; n++ )
      {
        sumX += (data1[n] - meanX) * (data1[n] - meanX);
        sumY += (data2[n] - meanY) * (data2[n] - meanY);

      }

      double stdDev1 = Math.Sqrt( sumX/data1.Length );
      double stdDev2 = Math.Sqrt( sumY/data2.Length );

      double denom = stdDev1 * stdDev2;
      if( Math.Abs(denom) < Double.Epsilon )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }

    
    /// <summary>
    /// Computes the correlation coefficient between the two int vectors.
    /// </summary>
    /// <param name="data1">The first data vector.</param>
    /// <param name="data2">The second data vector.</param>
    /// <returns>The correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the method throws an
    /// exception. If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double Correlation( int[] data1, int[] data2 )
    {
      if( data1.Length != data2.Length )
      {
        throw new MismatchedSizeException(
          "Input data vectors are not the same size.",
          data1.Length, data2.Length );
      }

      if( data1.Length == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are empty." );
      }
      else if( data1.Length == 1 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  Length should " + 
          "be greater than 1." );
      }

      // The sums are doubles, so adding ints cannot overflow an int accumulator.
      double sumX = 0, sumY = 0;
      int n;

      for( n = 0; n < data1.Length; n++ )
      {
        sumX += data1[n];
        sumY += data2[n];
      }

      double meanX = sumX/data1.Length;
      double meanY = sumY/data2.Length;

      double avgDeviation = 0;
      for( n = 0; n < data1.Length; n++ )
      {
        avgDeviation += ( data1[n] - meanX )*( data2[n] - meanY );
      }

      double covariance = avgDeviation/data1.Length;

      sumX = sumY = 0;
      for( n = 0; n < data1.Length; n++ )
      {
        sumX += (data1[n] - meanX) * (data1[n] - meanX);
        sumY += (data2[n] - meanY) * (data2[n] - meanY);
      }

      double stdDev1 = Math.Sqrt( sumX/data1.Length );
      double stdDev2 = Math.Sqrt( sumY/data2.Length );

      double denom = stdDev1 * stdDev2;
      if( Math.Abs(denom) < Double.Epsilon )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }


    /// <summary>
    /// Computes the correlation coefficient between the two data vectors.
    /// </summary>
    /// <param name="data1">First data vector.</param>
    /// <param name="data2">Second data vector.</param>
    /// <returns>Correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the method throws an
    /// exception. If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double Correlation( IDFColumn data1, IDFColumn data2 )
    {
      if( data1.Count != data2.Count )
      {
        throw new MismatchedSizeException(
          "Input data vectors are not the same size.",
          data1.Count, data2.Count );
      }

      if( data1.Count == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are empty." );
      }
      else if( data1.Count == 1 )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  Length should " + 
          "be greater than 1." );
      }

      // Rows are not checked for missing values here; every row in 0..length-1 takes part.
      int length = data1.Count;
      double sumX = 0, sumY = 0;
      double meanX, meanY, avgDeviation, stdDev1, stdDev2, denom;

      // Each column type is read through its own typed indexer; only columns that are neither
      // numeric nor int go through ConvertToDouble, which is why only those paths catch
      // FormatException.
      if( data1 is DFNumericColumn )
      {
        DFNumericColumn numData1 = (DFNumericColumn)data1;
        if( data2 is DFNumericColumn )
        {
          DFNumericColumn numData2 = (DFNumericColumn)data2;
          for( int i = 0; i < length; i++)
          {
            sumX += numData1[i];
            sumY += numData2[i];
          }
          meanX  = sumX/length;
          meanY = sumY/length;

          avgDeviation = 0;
          for( int i = 0; i < length; i++)
          {
            avgDeviation += ( numData1[i] - meanX ) * ( numData2[i] - meanY );
          }

          sumX = sumY = 0;
          for( int i = 0; i < length; i++)
          {
            sumX += ( numData1[i] - meanX ) *  ( numData1[i] - meanX );
            sumY += (numData2[i] - meanY) * (numData2[i] - meanY);
          }        
        }
        else if( data2 is DFIntColumn )
        {
          DFIntColumn intData2 = (DFIntColumn)data2;
          for( int i = 0; i < length; i++)
          {
            sumX += numData1[i];
            sumY += intData2[i];
          }
          meanX  = sumX/length;
          meanY = sumY/length;

          avgDeviation = 0;
          for( int i = 0; i < length; i++)
          {
            avgDeviation += ( numData1[i] - meanX ) * ( intData2[i] - meanY );
          }

          sumX = sumY = 0;
          for( int i = 0; i < length; i++)
          {
            sumX += ( numData1[i] - meanX ) *  ( numData1[i] - meanX );
            sumY += (intData2[i] - meanY) * (intData2[i] - meanY);
          }                  
        }
        else
        {
          // A string column is converted on every read, in all three passes, so a value that fails
          // to parse raises the error on the first pass it reaches.
          try 
          {
            for( int i = 0; i < length; i++)
            {
              sumX += numData1[i];
              sumY += ConvertToDouble( data2[i] );
            }
            meanX  = sumX/length;
            meanY = sumY/length;

            avgDeviation = 0;
            for( int i = 0; i < length; i++)
            {
              avgDeviation += ( numData1[i] - meanX ) * ( ConvertToDouble( data2[i] ) - meanY );
            }

            sumX = sumY = 0;
            for( int i = 0; i < length; i++)
            {
              sumX += ( numData1[i] - meanX ) *  ( numData1[i] - meanX );
              sumY += ( ConvertToDouble( data2[i] ) - meanY) * ( ConvertToDouble( data2[i] ) - meanY);
            }   
          }
          catch( FormatException e)
          {
            // The FormatException is wrapped with this class's type so callers get one exception
            // type for any unparsable column.
            throw new DataConversionException(
              "The data column is not parsable as double.",
              DoubleType,
              e );
          }
        }
      }
      else if( data1 is DFIntColumn )
      {
        DFIntColumn intData1 = (DFIntColumn)data1;
        if( data2 is DFNumericColumn )
        {
          DFNumericColumn numData2 = (DFNumericColumn)data2;
          for( int i = 0; i < length; i++)
          {
            sumX += intData1[i];
            sumY += numData2[i];
          }
          meanX  = sumX/length;
          meanY = sumY/length;

          avgDeviation = 0;
          for( int i = 0; i < length; i++)
          {
            // int minus double promotes to double, so no integer overflow can occur in these
            // products.
            avgDeviation += ( intData1[i] - meanX ) * ( numData2[i] - meanY );
          }

          sumX = sumY = 0;
          for( int i = 0; i < length; i++)
          {
            sumX += ( intData1[i] - meanX ) *  ( intData1[i] - meanX );
            sumY += (numData2[i] - meanY) * (numData2[i] - meanY);
          }        
        }
        else if( data2 is DFIntColumn )
        {
          DFIntColumn intData2 = (DFIntColumn)data2;
          for( int i = 0; i < length; i++)
          {
            sumX += intData1[i];
            sumY += intData2[i];
          }
          meanX  = sumX/length;
          meanY = sumY/length;

          avgDeviation = 0;
          for( int i = 0; i < length; i++)
          {
            avgDeviation += ( intData1[i] - meanX ) * ( intData2[i] - meanY );
          }

          sumX = sumY = 0;
          for( int i = 0; i < length; i++)
          {
            sumX += ( intData1[i] - meanX ) *  ( intData1[i] - meanX );
            sumY += (intData2[i] - meanY) * (intData2[i] - meanY);
          }                  
        }
        else
        {
          try 
          {
            for( int i = 0; i < length; i++)
            {
              sumX += intData1[i];
              sumY += ConvertToDouble( data2[i] );
            }
            meanX  = sumX/length;
            meanY = sumY/length;

            avgDeviation = 0;
            for( int i = 0; i < length; i++)
            {
              avgDeviation += ( intData1[i] - meanX ) * ( ConvertToDouble( data2[i] ) - meanY );
            }

            sumX = sumY = 0;
            for( int i = 0; i < length; i++)
            {
              sumX += ( intData1[i] - meanX ) *  ( intData1[i] - meanX );
              sumY += ( ConvertToDouble( data2[i] ) - meanY) * ( ConvertToDouble( data2[i] ) - meanY);
            }   
          }
          catch( FormatException e)
          {
            throw new DataConversionException(
              "The data column is not parsable as double.",
              DoubleType,
              e );
          }
        }
      }
      else
      {
        // One try covers all three inner branches because data1 itself needs ConvertToDouble in
        // each of them.
        try 
        {
          if( data2 is DFNumericColumn )
          {
            DFNumericColumn numData2 = (DFNumericColumn)data2;
            for( int i = 0; i < length; i++)
            {
              sumX += ConvertToDouble( data1[i] );
              sumY += numData2[i];
            }
            meanX  = sumX/length;
            meanY = sumY/length;

            avgDeviation = 0;
            for( int i = 0; i < length; i++)
            {
              avgDeviation += ( ConvertToDouble( data1[i] ) - meanX ) * ( numData2[i] - meanY );
            }

            sumX = sumY = 0;
            for( int i = 0; i < length; i++)
            {
              sumX += ( ConvertToDouble( data1[i] ) - meanX ) *  ( ConvertToDouble( data1[i] ) - meanX );
              sumY += (numData2[i] - meanY) * (numData2[i] - meanY);
            }        
          }
          else if( data2 is DFIntColumn )
          {
            DFIntColumn intData2 = (DFIntColumn)data2;
            for( int i = 0; i < length; i++)
            {
              sumX += ConvertToDouble( data1[i] );
              sumY += intData2[i];
            }
            meanX  = sumX/length;
            meanY = sumY/length;

            avgDeviation = 0;
            for( int i = 0; i < length; i++)
            {
              avgDeviation += ( ConvertToDouble( data1[i] ) - meanX ) * ( intData2[i] - meanY );
            }

            sumX = sumY = 0;
            for( int i = 0; i < length; i++)
            {
              sumX += ( ConvertToDouble( data1[i] ) - meanX ) *  ( ConvertToDouble( data1[i] ) - meanX );
              sumY += (intData2[i] - meanY) * (intData2[i] - meanY);
            }                  
          }
          else
          {
            for( int i = 0; i < length; i++)
            {
              sumX += ConvertToDouble( data1[i] );
              sumY += ConvertToDouble( data2[i] );
            }
            meanX  = sumX/length;
            meanY = sumY/length;

            avgDeviation = 0;
            for( int i = 0; i < length; i++)
            {
              avgDeviation += ( ConvertToDouble( data1[i] ) - meanX ) * ( ConvertToDouble( data2[i] ) - meanY );
            }

            sumX = sumY = 0;
            for( int i = 0; i < length; i++)
            {
              sumX += ( ConvertToDouble( data1[i] ) - meanX ) *  ( ConvertToDouble( data1[i] ) - meanX );
              sumY += ( ConvertToDouble( data2[i] ) - meanY) * ( ConvertToDouble( data2[i] ) - meanY);
            }   
          }
        }
        catch( FormatException e)
        {
          throw new DataConversionException(
            "The data column is not parsable as double.",
            DoubleType,
            e );
        }
      }

      // All three quantities divide by length (the population form), so the divisors cancel in the
      // ratio; changing only one of them would scale the result.
      double covariance = avgDeviation/length;
      stdDev1 = Math.Sqrt( sumX/length );
      stdDev2 = Math.Sqrt( sumY/length );

      denom = stdDev1 * stdDev2;
      // Double.Epsilon is the smallest positive double, so this rejects a zero product (a constant
      // column) but lets very small, nonzero spreads through.
      if( Math.Abs(denom) < Double.Epsilon )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }

    /// <summary>
    /// Computes the correlation coefficient between the two data vectors.
    /// </summary>
    /// <param name="data1">First data vector.</param>
    /// <param name="data2">Second data vector.</param>
    /// <returns>Correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets, omitting
    /// NaN values.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the smaller of the two is 
    /// used as if the longer one were truncated.
    /// </para>  
    /// <para>
    /// If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double NaNCorrelation( DoubleVector data1,
                                      DoubleVector data2 )
    {
      // Pairs past the shorter length are ignored, as if the longer vector were truncated.
      int minLength = data1.Length < data2.Length ? data1.Length : data2.Length;
      List<int> validIndices = new List<int>();

      for( int i = 0; i < minLength; i++ )
      {
        // A pair is kept only if both values are non-NaN, so the two means and deviations use the
        // same rows.
        if( !Double.IsNaN( data1[i] ) )
        {
          if( !Double.IsNaN( data2[i] ) )
          {
            validIndices.Add( i );
          }
        }
      }

      // Zero or one valid pair cannot give a correlation, so these are rejected after filtering,
      // not on raw length.
      if( validIndices.Count == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors do not contain any valid pairs." );
      }
      else if( validIndices.Count == 1  )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  They should contain " +
          "more than one valid pair." );
      }

      double sumX = 0, sumY = 0;

      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += data1[validIndices[i]];
        sumY += data2[validIndices[i]];
      }

      // Divisors are the number of valid pairs, not the vector lengths.
      double meanX = sumX/validIndices.Count;
      double meanY = sumY/validIndices.Count;

      double avgDeviation = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        avgDeviation += ( data1[validIndices[i]] - meanX )*( data2[validIndices[i]] - meanY );
      }

      double covariance = avgDeviation/validIndices.Count;

      sumX = sumY = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += (data1[validIndices[i]] - meanX) * (data1[validIndices[i]] - meanX);
        sumY += (data2[validIndices[i]] - meanY) * (data2[validIndices[i]] - meanY);
      }

      double stdDev1 = Math.Sqrt( sumX/validIndices.Count );
      double stdDev2 = Math.Sqrt( sumY/validIndices.Count );

      double denom = stdDev1 * stdDev2;
      // This exact zero test rejects a constant set of valid values.
      if( denom == 0 )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }

    /// <summary>
    /// Computes the correlation coefficient between the two data vectors.
    /// </summary>
    /// <param name="data1">First data vector.</param>
    /// <param name="data2">Second data vector.</param>
    /// <returns>Correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets, omitting
    /// NaN values.  This is just the covariance divided by the 
    /// appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the smaller of the two is 
    /// used as if the longer one were truncated.
    /// </para>  
    /// <para>
    /// If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double NaNCorrelation( double[] data1, double[] data2 )
    {
      int minLength = data1.Length < data2.Length ? data1.Length : data2.Length;
      // Indices are stored as doubles and cast back with (int) below; every int index is exactly
      // representable as a double, so the round trip keeps its value.
      List<double> validIndices = new List<double>();

      for( int i = 0; i < minLength; i++ )
      {
        // Both entries must be non-NaN for the index to be kept.
        if( !Double.IsNaN( data1[i] ) )
        {
          if( !Double.IsNaN( data2[i] ) )
          {
            validIndices.Add( (double)i );
          }
        }
      }

      if( validIndices.Count == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors do not contain any valid pairs." );
      }
      else if( validIndices.Count == 1  )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  They should contain " +
          "more than one valid pair." );
      }

      double sumX = 0, sumY = 0;

      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += data1[(int)validIndices[i]];
        sumY += data2[(int)validIndices[i]];
      }

      double meanX = sumX/validIndices.Count;
      double meanY = sumY/validIndices.Count;

      double avgDeviation = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        avgDeviation += ( data1[(int)validIndices[i]] - meanX )*( data2[(int)validIndices[i]] - meanY );
      }

      double covariance = avgDeviation/validIndices.Count;

      sumX = sumY = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += (data1[(int)validIndices[i]] - meanX) * (data1[(int)validIndices[i]] - meanX);
        sumY += (data2[(int)validIndices[i]] - meanY) * (data2[(int)validIndices[i]] - meanY);
      }

      double stdDev1 = Math.Sqrt( sumX/validIndices.Count );
      double stdDev2 = Math.Sqrt( sumY/validIndices.Count );

      double denom = stdDev1 * stdDev2;
      // An exact zero product means one of the filtered series is constant.
      if( denom == 0 )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }


    /// <summary>
    /// Computes the correlation coefficient between the two data vectors.
    /// </summary>
    /// <param name="data1">First data vector.</param>
    /// <param name="data2">Second data vector.</param>
    /// <returns>Correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets, omitting
    /// NaN values.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the smaller of the two is 
    /// used as if the longer one were truncated.
    /// </para>  
    /// <para>
    /// If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double NaNCorrelation( double[] data1, int[] data2 )
    {
      int minLength = data1.Length < data2.Length ? data1.Length : data2.Length;
      // ArrayList boxes the int indices; the (int) casts below unbox them and so rely on only ints
      // being added.
      ArrayList validIndices = new ArrayList();

      for( int i = 0; i < minLength; i++ )
      {
        // Only data1 is tested, since an int entry of data2 can never be NaN.
        if( !Double.IsNaN( data1[i] ) )
        {
          validIndices.Add( i );
        }
      }

      if( validIndices.Count == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors do not contain any valid pairs." );
      }
      else if( validIndices.Count == 1  )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  They should contain " +
          "more than one valid pair." );
      }

      double sumX = 0, sumY = 0;

      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += data1[(int)validIndices[i]];
        // Adding an int element to the double sum converts it to double first.
        sumY += data2[(int)validIndices[i]];
      }

      double meanX = sumX/validIndices.Count;
      double meanY = sumY/validIndices.Count;

      double avgDeviation = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        avgDeviation += ( data1[(int)validIndices[i]] - meanX )*( data2[(int)validIndices[i]] - meanY );
      }

      double covariance = avgDeviation/validIndices.Count;

      sumX = sumY = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += (data1[(int)validIndices[i]] - meanX) * (data1[(int)validIndices[i]] - meanX);
        sumY += (data2[(int)validIndices[i]] - meanY) * (data2[(int)validIndices[i]] - meanY);
      }

      double stdDev1 = Math.Sqrt( sumX/validIndices.Count );
      double stdDev2 = Math.Sqrt( sumY/validIndices.Count );

      double denom = stdDev1 * stdDev2;
      if( denom == 0 )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }


    /// <summary>
    /// Computes the correlation coefficient between the two data vectors.
    /// </summary>
    /// <param name="data1">First data vector.</param>
    /// <param name="data2">Second data vector.</param>
    /// <returns>Correlation coefficient.</returns>
    /// <remarks>
    /// <para>
    /// Computes the correlation coefficient between the two data sets, omitting
    /// NaN values.  This
    /// is just the covariance divided by the appropriate non-central moments.
    /// </para>
    /// <para>
    /// If the data vectors have different lengths, the smaller of the two is 
    /// used as if the longer one were truncated.
    /// </para>  
    /// <para>
    /// If the data sets have length 0 or 1, the method throws an
    /// exception.  If either of the input data sets is constant (has no
    /// variation about the mean), the method throws an exception.
    /// </para>
    /// </remarks>
    public static double NaNCorrelation( int[] data1, double[] data2 )
    {
      int minLength = data1.Length < data2.Length ? data1.Length : data2.Length;
      ArrayList validIndices = new ArrayList();

      for( int i = 0; i < minLength; i++ )
      {
        // Only data2 is tested, since an int entry of data1 can never be NaN.
        if( !Double.IsNaN( data2[i] ) )
        {
          validIndices.Add( i );
        }
      }

      if( validIndices.Count == 0 )
      {
        throw new InvalidArgumentException(
          "Input data vectors do not contain any valid pairs." );
      }
      else if( validIndices.Count == 1  )
      {
        throw new InvalidArgumentException(
          "Input data vectors are too small.  They should contain " +
          "more than one valid pair." );
      }

      double sumX = 0, sumY = 0;

      for( int i = 0; i < validIndices.Count; i++ )
      {
        // int elements convert to double when added or subtracted from a double mean, so no int
        // overflow occurs.
        sumX += data1[(int)validIndices[i]];
        sumY += data2[(int)validIndices[i]];
      }

      double meanX = sumX/validIndices.Count;
      double meanY = sumY/validIndices.Count;

      double avgDeviation = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        avgDeviation += ( data1[(int)validIndices[i]] - meanX )*( data2[(int)validIndices[i]] - meanY );
      }

      double covariance = avgDeviation/validIndices.Count;

      sumX = sumY = 0;
      for( int i = 0; i < validIndices.Count; i++ )
      {
        sumX += (data1[(int)validIndices[i]] - meanX) * (data1[(int)validIndices[i]] - meanX);
        sumY += (data2[(int)validIndices[i]] - meanY) * (data2[(int)validIndices[i]] - meanY);
      }

      double stdDev1 = Math.Sqrt( sumX/validIndices.Count );
      double stdDev2 = Math.Sqrt( sumY/validIndices.Count );

      double denom = stdDev1 * stdDev2;
      if( denom == 0 )
      {
        throw new InvalidArgumentException( 
          "Variation of input data is too small." );
      }

      return covariance/denom;
    }
  }

  
}
