using System;
using System.Threading.Tasks;
using CenterSpace.NMath.Core;
using System.Collections;

namespace CenterSpace.NMath.Stats
{
  /// <summary> 
  /// Miscellaneous statistical functions operating on NMath C#.NET vectors
  /// and matrices.
  /// </summary>
  /// <status herbd="yes" />
  /// <UserGuide link="BasicStatisticsOverview.html" />
  public partial class StatsFunctions : NMathFunctions
  {
    #region NaN Covariance

    /// <summary>
    /// The covariance of two variables while ignoring missing values.
    /// </summary>
    /// <param name="data1">The first variable. </param>
    /// <param name="data2">The second variable. </param>
    /// <param name="type"> The <see cref="StatsSettings.Bias">bias</see>
    /// type. </param>
    /// <returns>
    /// <para>The covariance of the two variables.</para>
    /// <para>
    /// If <paramref name="type"/> is
    /// <see cref="CenterSpace.NMath.Core.BiasType.Uncorrected"/> then let
    /// n be the number of valid pairs; if <paramref name="type"/> is
    /// <see cref="CenterSpace.NMath.Core.BiasType.Corrected"/> then let n
    /// be the number of valid pairs - 1.
    /// </para>
    /// <para>
    /// Let f and g be the means of the valid values of
    /// <paramref name="data1"/> and <paramref name="data2"/>.
    /// </para>
    /// <para>
    /// Then the covariance is defined as:
    /// <br/>
    /// sum(( data1[i]-f )*( data2[i]-g ))/n, <br/>
    /// where the sum is over the valid pairs.
    /// </para>
    /// <para>Missing values are ignored in the calculation.</para>
    /// </returns>
    /// <remarks>
    /// <para>The covariance is a measure of how much the two variables
    /// change together. For example, the height and weight of a person
    /// are positively related. Generally speaking, as height increases,
    /// weight increases.</para>
    /// <para>For more information specific to NMath, see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.</para>
    /// </remarks>
    /// <seealso cref="IDFColumn.Count"/>
    /// <seealso cref="CenterSpace.NMath.Core.BiasType"/>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static double NaNCovariance( IDFColumn data1,
                                        IDFColumn data2,
                                        BiasType type )
    {
      // Only indexes present in both columns are scanned, so any entries past the end of the
      // shorter column take no part in the result.
      int minSize = data1.Count < data2.Count ? data1.Count : data2.Count;
      int effectiveN = 0;
      double mean1 = 0;
      double mean2 = 0;
      double cov = 0;

      // generate a list of valid indexes
      ArrayList validIndex = new ArrayList();
      for( int i = 0; i < minSize; i++ )
      {
        if( ! data1.IsMissing( i ) )
        {
          if( ! data2.IsMissing( i ) )
          {
            validIndex.Add( i );
          }
        }
      }

      effectiveN = validIndex.Count;
      
      // Every row is missing in at least one column, so there is nothing to average over.
      if( effectiveN == 0 )
      {
        throw new InvalidArgumentException(
            StringResources.AllValuesAreMissing );
      }

      // The branches below differ only in how each column's values are read. Numeric and int
      // columns are indexed directly, and any other column type goes through ConvertToDouble. All
      // nine combinations compute the same two-pass formula.
      if( data1 is DFNumericColumn )
      {
        DFNumericColumn d11 = (DFNumericColumn)data1;

        if( data2 is DFNumericColumn )
        {
          DFNumericColumn d21 = (DFNumericColumn)data2;
          // The first pass finds both means over the valid pairs. The second pass sums the
          // products of deviations from those means. For example, with pairs (1,2) and (3,6) the
          // means are 2 and 4, and the sum is (-1)(-2)+(1)(2)=4.
          for( int i = 0; i < effectiveN; i++ )
          {
            mean1 += d11[(int)validIndex[i]];
            mean2 += d21[(int)validIndex[i]];
          }
          mean1 /= effectiveN;
          mean2 /= effectiveN;

          for( int i = 0; i < effectiveN; i++ )
          {
            cov += ( d11[(int)validIndex[i]] - mean1 )*
                ( d21[(int)validIndex[i]] - mean2 );
          }
        }
        else if( data2 is DFIntColumn )
        {
          DFIntColumn d21 = (DFIntColumn)data2;
          for( int i = 0; i < effectiveN; i++ )
          {
            mean1 += d11[(int)validIndex[i]];
            mean2 += d21[(int)validIndex[i]];
          }
          mean1 /= effectiveN;
          mean2 /= effectiveN;

          for( int i = 0; i < effectiveN; i++ )
          {
            cov += ( d11[(int)validIndex[i]] - mean1 )*
                ( d21[(int)validIndex[i]] - mean2 );
          }
        }
        else
        {
          // A non-numeric entry that cannot be parsed throws FormatException. It is rewrapped so
          // callers see a DataConversionException that names the covariance calculation.
          try
          {
            for( int i = 0; i < effectiveN; i++ )
            {
              mean1 += d11[(int)validIndex[i]];
              mean2 += ConvertToDouble( data2[(int)validIndex[i]] );
            }
            mean1 /= effectiveN;
            mean2 /= effectiveN;

            for( int i = 0; i < effectiveN; i++ )
            {
              cov += ( d11[(int)validIndex[i]] - mean1 )*
                  ( ConvertToDouble( data2[(int)validIndex[i]] ) - mean2 );
            }
          }
          catch( FormatException fe )
          {
            throw new DataConversionException(
                StringResources.DataTypeMustBeNumeric +
                " : calculating covariance", DoubleType, fe );
          }
        }
      }
      else if( data1 is DFIntColumn )
      {
        DFIntColumn d11 = (DFIntColumn)data1;

        if( data2 is DFNumericColumn )
        {
          DFNumericColumn d21 = (DFNumericColumn)data2;
          for( int i = 0; i < effectiveN; i++ )
          {
            mean1 += d11[(int)validIndex[i]];
            mean2 += d21[(int)validIndex[i]];
          }
          mean1 /= effectiveN;
          mean2 /= effectiveN;

          for( int i = 0; i < effectiveN; i++ )
          {
            cov += ( d11[(int)validIndex[i]] - mean1 )*
                ( d21[(int)validIndex[i]] - mean2 );
          }
        }
        else if( data2 is DFIntColumn )
        {
          DFIntColumn d21 = (DFIntColumn)data2;
          for( int i = 0; i < effectiveN; i++ )
          {
            mean1 += d11[(int)validIndex[i]];
            mean2 += d21[(int)validIndex[i]];
          }
          mean1 /= effectiveN;
          mean2 /= effectiveN;

          for( int i = 0; i < effectiveN; i++ )
          {
            cov += ( d11[(int)validIndex[i]] - mean1 )*
                ( d21[(int)validIndex[i]] - mean2 );
          }
        }
        else
        {
          try
          {
            for( int i = 0; i < effectiveN; i++ )
            {
              mean1 += d11[(int)validIndex[i]];
              mean2 += ConvertToDouble( data2[(int)validIndex[i]] );
            }
            mean1 /= effectiveN;
            mean2 /= effectiveN;

            for( int i = 0; i < effectiveN; i++ )
            {
              cov += ( d11[(int)validIndex[i]] - mean1 )*
                  ( ConvertToDouble( data2[(int)validIndex[i]] ) - mean2 );
            }
          }
          catch( FormatException fe )
          {
            throw new DataConversionException( StringResources.DataTypeMustBeNumeric +
                " : calculating covariance", DoubleType, fe );
          }
        }
      }
      else
      {
        try
        {
          if( data2 is DFNumericColumn )
          {
            DFNumericColumn d21 = (DFNumericColumn)data2;

            for( int i = 0; i < effectiveN; i++ )
            {
              mean1 += ConvertToDouble( data1[(int)validIndex[i]] );
              mean2 += d21[(int)validIndex[i]];
            }
            mean1 /= effectiveN;
            mean2 /= effectiveN;

            for( int i = 0; i < effectiveN; i++ )
            {
              cov += ( ConvertToDouble( data1[(int)validIndex[i]] ) - mean1 )*
                  ( d21[(int)validIndex[i]] - mean2 );
            }
          }
          else if( data2 is DFIntColumn )
          {
            DFIntColumn d21 = (DFIntColumn)data2;

            for( int i = 0; i < effectiveN; i++ )
            {
              mean1 += ConvertToDouble( data1[(int)validIndex[i]] );
              mean2 += d21[(int)validIndex[i]];
            }
            mean1 /= effectiveN;
            mean2 /= effectiveN;

            for( int i = 0; i < effectiveN; i++ )
            {
              cov += ( ConvertToDouble( data1[(int)validIndex[i]] ) - mean1 )*
                  ( d21[(int)validIndex[i]] - mean2 );
            }
          }
          else
          {
            for( int i = 0; i < effectiveN; i++ )
            {
              mean1 += ConvertToDouble( data1[(int)validIndex[i]] );
              mean2 += ConvertToDouble( data2[(int)validIndex[i]] );
            }
            mean1 /= effectiveN;
            mean2 /= effectiveN;

            for( int i = 0; i < effectiveN; i++ )
            {
              cov += ( ConvertToDouble( data1[(int)validIndex[i]] ) - mean1 )*
                  ( ConvertToDouble( data2[(int)validIndex[i]] ) - mean2 );
            }
          }
        }
        catch( FormatException fe )
        {
          throw new DataConversionException( StringResources.DataTypeMustBeNumeric +
              " : calculating covariance", DoubleType, fe );
        }
      }

      // The divisor is the number of valid pairs, or one less when corrected. In the example
      // above, the uncorrected result is 4/2=2 and the corrected result is 4/1=4.
      if( type == BiasType.Uncorrected )
      {
        return cov/(double)( validIndex.Count );
      }
      return cov/(double)( validIndex.Count - 1 );
    }

    #endregion

    #region Covariance Matrix

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">The data.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,bool)"/>.
    /// </summary>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,bool)"/>
    ///   <para>Compute the covariance matrix using either serial or memoized
    /// algorithms. </para>
    /// </overloads>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    /// <seealso        cref="CovarianceMatrix(FloatMatrix,bool)"/>
    public static FloatMatrix CovarianceMatrix( FloatMatrix data )
    {
      // The bias type is taken from the global StatsSettings.Bias, so changing that setting
      // changes the result of this overload.
      return CovarianceMatrix( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using either a memoized or
    /// serial algorithm. 
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="memoized">If <c>true</c>, uses the memoized algorithm,
    /// otherwise uses the serial algorithm.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType,bool)"/>.
    /// </summary>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix)"/>
    ///   <para>The default serial algorithm. </para>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,bool)"/>
    ///   <para>The default algorithm. </para>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType,bool)"/>
    ///   <para>Compute the covariance matrix using either serial or memoized
    /// algorithms. </para>
    /// <seealso 
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType)"/>
    ///   <para>The default serial algorithm. </para>
    /// </overloads>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static FloatMatrix CovarianceMatrix( FloatMatrix data,
                                                bool memoized )
    {
      if( memoized )
      {
        return CovarianceMatrixMemoized( data, StatsSettings.Bias );
      }
      else
      {
        return CovarianceMatrix( data, StatsSettings.Bias );
      }
    }


    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using either a memoized or the serial
    /// algorithm.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <param name="type">The <see cref="StatsSettings.Bias">bias</see>
    /// type.</param>
    /// <param name="memoized">If <c>true</c>, uses the memoized algorithm,
    /// otherwise uses the serial algorithm.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,bool)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType)"/>.
    /// </summary>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix)"/>
    ///   <para>The default serial algorithm. </para>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,bool)"/>
    ///   <para>The default algorithm. </para>
    /// <seealso 
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType)"/>
    ///   <para>The default serial algorithm. </para>
    /// </overloads>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    /// <seealso        cref="CovarianceMatrix(FloatMatrix)"/>
    public static FloatMatrix CovarianceMatrix( FloatMatrix data,
                                                BiasType type, bool memoized )
    {
      if( memoized )
      {
        return CovarianceMatrixMemoized( data, type );
      }
      else
      {
        return CovarianceMatrix( data, type );
      }
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/>.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="type">The <see cref="StatsSettings.Bias">bias</see>
    /// type.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType,bool)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType)"/>.
    /// </summary>
    /// </overloads>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(FloatMatrix,BiasType,bool)"/>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    /// <seealso        cref="CovarianceMatrix(FloatMatrix,BiasType,bool)"/>
    public static FloatMatrix CovarianceMatrix( FloatMatrix data,
                                                BiasType type )
    {
      // A single-row matrix is rejected here. With one row the corrected divisor Rows-1 would be
      // zero.
      if( data.Rows == 1 )
      {
        throw new InvalidArgumentException(
            StringResources.DataMatrixEmpty );
      }
      FloatMatrix covariance = new FloatMatrix( data.Cols, data.Cols );

      // Each column task c fills row c for columns 0..c and mirrors those values into column c. A
      // cell (c,c2) with c2<=c is therefore written only by task c, and the parallel tasks never
      // write the same cell.
      Parallel.For( 0, data.Cols, c =>
      {
        float mean_c = 0;
        for( int r = 0; r < data.Rows; r++ )
        {
          mean_c = mean_c + data[r, c];
        }
        mean_c = mean_c / data.Rows;
        // Only the lower triangle, including the diagonal, is computed. The upper triangle comes
        // from the mirror assignment, since covariance is symmetric.
        for( int c2 = 0; c2 <= c; c2++ )
        {
          // The mean of column c2 is recomputed for every pair rather than cached. This keeps each
          // task independent of the others.
          float mean_c2 = 0;
          for( int r = 0; r < data.Rows; r++ )
          {
            mean_c2 += data[r, c2];
          }
          mean_c2 = mean_c2 / data.Rows;
          float sum = 0;
          for( int r = 0; r < data.Rows; r++ )
          {
            sum += ( data[r, c] - mean_c )*( data[r, c2] - mean_c2 );
          }
          // The uncorrected result divides by the row count. Otherwise the divisor is rows-1. For
          // example, with 5 rows the divisors are 5 and 4.
          if( int.Equals( type, BiasType.Uncorrected ) )
          {
            covariance[c, c2] = sum/(float)data.Rows;
          }
          else
          {
            covariance[c, c2] = sum/( data.Rows - 1 );
          }
          covariance[c2, c] = covariance[c, c2];
        }
      } );
      return covariance;
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using a memoized algorithm.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="type">The <see cref="StatsSettings.Bias">bias</see>
    /// type.</param>
    /// <returns>The covariance matrix.</returns>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static FloatMatrix CovarianceMatrixMemoized( FloatMatrix data,
                                                        BiasType type )
    {
      if( data.Rows == 1 )
      {
        throw new InvalidArgumentException(
            StringResources.DataMatrixEmpty );
      }
      FloatMatrix covariance = new FloatMatrix( data.Cols, data.Cols );

      // The memoized form computes each column mean once, centers the whole matrix once, and then
      // reuses the centered columns for every pair.
      Slice allRows = Slice.All;
      FloatVector sums = new FloatVector( data.Cols ); // temp storage for sums
      // Each task writes only its own slot sums[c], so the parallel writes do not overlap.
      Parallel.For( 0, data.Cols, c =>
      {
        sums[c] = NMathFunctions.Sum( data[allRows, c] );
      } );

      FloatVector means = sums/(float)data.Rows;
      FloatMatrix centered = new FloatMatrix( data.Rows, data.Cols );
      // subtract out means  - minimize cache refreshes to speed
      // this up a little
      // There is no assignment operator that handles vector rows, hence the 
      // for loops 
      Parallel.For( 0, data.Cols, i =>
        {
          float mean_i = means[i];

          for( int j = 0; j < data.Rows; j++ )
          {
            centered[j, i] = data[j, i] - mean_i;
          }
        } );
      // Task i fills row i from column i onward and mirrors each value into column i. Together the
      // tasks cover the upper triangle plus the diagonal exactly once, so no cell is written by
      // two tasks.
      Parallel.For( 0, data.Cols, i =>
      {
        for( int j = i; j < data.Cols; j++ )
        {
          // The column-by-column product of two centered columns, summed, gives the
          // cross-deviation sum. It is divided by Rows for uncorrected bias and by Rows-1
          // otherwise.
          covariance[i, j] = NMathFunctions.Sum( centered[allRows, i]*centered[allRows, j] )/
              ( type == BiasType.Uncorrected ? data.Rows : data.Rows - 1 );
          covariance[j, i] = covariance[i, j];
        }
      } );
      return covariance;
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">The data.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,bool)"/>.
    /// </summary>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,bool)"/>
    ///   <para>Compute the covariance matrix using either serial or memoized
    /// algorithms. </para>
    /// </overloads>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static DoubleMatrix CovarianceMatrix( DoubleMatrix data )
    {
      return CovarianceMatrix( data, StatsSettings.Bias );
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using either a memoized or
    /// serial algorithm.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="memoized">If <c>true</c>, uses the memoized algorithm, 
    /// otherwise uses the serial algorithm.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType,bool)"/>.
    /// </summary>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix)"/>
    ///   <para>The default serial algorithm. </para>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,bool)"/>
    ///   <para>The default algorithm. </para>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType,bool)"/>
    ///   <para>Compute the covariance matrix using either serial or memoized
    /// algorithms. </para>
    /// <seealso 
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType)"/>
    ///   <para>The default serial algorithm. </para>
    /// </overloads>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static DoubleMatrix CovarianceMatrix( DoubleMatrix data,
                                                bool memoized )
    {
      if( memoized )
      {
        return CovarianceMatrixMemoized( data, StatsSettings.Bias );
      }
      else
      {
        return CovarianceMatrix( data, StatsSettings.Bias );
      }
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using either a memoized or the serial
    /// algorithm.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="type">The <see cref="StatsSettings.Bias">bias</see>
    /// type.</param>
    /// <param name="memoized"> If <c>true</c>, uses the memoized algorithm,
    /// otherwise uses the serial algorithm.</param>
    /// <returns>The covariance matrix.</returns>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,bool)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType)"/>.
    /// </summary>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix)"/>
    ///   <para>The default serial algorithm. </para>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,bool)"/>
    ///   <para>The default algorithm. </para>
    /// <seealso 
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType)"/>
    ///   <para>The default serial algorithm. </para>
    /// </overloads>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>

    public static DoubleMatrix CovarianceMatrix( DoubleMatrix data,
                                                BiasType type, bool memoized )
    {
      if( memoized )
      {
        return CovarianceMatrixMemoized( data, type );
      }
      else
      {
        return CovarianceMatrix( data, type );
      }
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using a serial algorithm. 
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="type">The <see cref="StatsSettings.Bias">bias</see>
    /// type.</param>
    /// <returns>The covariance matrix.</returns>
    /// <overloads>
    /// <summary>This static method has the following overloads:
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType,bool)"/>,
    ///   <see cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType)"/>.
    /// </summary>
    /// </overloads>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <seealso
    ///     cref="StatsFunctions.CovarianceMatrix(DoubleMatrix,BiasType,bool)"/>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static DoubleMatrix CovarianceMatrix( DoubleMatrix data,
                                                BiasType type )
    {
      // A single-row matrix is rejected here, as in the float version, because the corrected
      // divisor Rows-1 would be zero.
      if( data.Rows == 1 )
      {
        throw new InvalidArgumentException(
            StringResources.DataMatrixEmpty );
      }
      DoubleMatrix covariance = new DoubleMatrix( data.Cols, data.Cols );

      // This is the same lower-triangle scheme as the float overload. Task c is the only writer of
      // (c,c2) and (c2,c) for c2<=c.
      Parallel.For( 0, data.Cols, c =>
      {
        double mean_c = 0;
        for( int r = 0; r < data.Rows; r++ )
        {
          mean_c = mean_c + data[r, c];
        }
        mean_c = mean_c / data.Rows;
        for( int c2 = 0; c2 <= c; c2++ )
        {
          double mean_c2 = 0;
          for( int r = 0; r < data.Rows; r++ )
          {
            mean_c2 += data[r, c2];
          }
          mean_c2 = mean_c2 / data.Rows;
          double sum = 0;
          for( int r = 0; r < data.Rows; r++ )
          {
            sum += ( data[r, c] - mean_c )*( data[r, c2] - mean_c2 );
          }
          if( int.Equals( type, BiasType.Uncorrected ) )
          {
            covariance[c, c2] = sum/(double)data.Rows;
          }
          else
          {
            covariance[c, c2] = sum/( data.Rows - 1 );
          }
          covariance[c2, c] = covariance[c, c2];
        }
      } );
      return covariance;
    }

    /// <summary>
    /// Computes the covariance matrix for the data in matrix
    /// <paramref name="data"/> using a memoized algorithm.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="type">The <see cref="StatsSettings.Bias">bias</see>
    /// type.</param>
    /// <returns>The covariance matrix.</returns>
    /// <remarks>
    /// <para>
    /// For more information see
    /// <see href="NMath_Ex_Covariance.html">Covariance Example</see>.
    /// </para>
    /// </remarks>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Calculating Covariance</UserGuide>
    public static DoubleMatrix CovarianceMatrixMemoized( DoubleMatrix data,
                                                BiasType type )
    {
      if( data.Rows == 1 )
      {
        throw new InvalidArgumentException(
            StringResources.DataMatrixEmpty );
      }
      DoubleMatrix covariance = new DoubleMatrix( data.Cols, data.Cols );

      Slice allRows = Slice.All;
      DoubleVector sums = new DoubleVector( data.Cols ); // temp storage for sums
      // Each task writes only its own element of sums.
      Parallel.For( 0, data.Cols, c =>
      {
        sums[c] = NMathFunctions.Sum( data[allRows, c] );
      } );

      DoubleVector means = sums/(double)data.Rows;
      DoubleMatrix centered = new DoubleMatrix( data.Rows, data.Cols );
      // subtract out means  - minimize cache refreshes to speed
      // this up a little
      // There is no assignment operator that handles vector rows, hence the 
      // for loops 
      Parallel.For( 0, data.Cols, i =>
        {
          double mean_i = means[i];

          for( int j = 0; j < data.Rows; j++ )
          {
            centered[j, i] = data[j, i] - mean_i;
          }
        } );
      // Task i fills the upper triangle of row i and mirrors it. This covers each cell exactly
      // once across tasks.
      Parallel.For( 0, data.Cols, i =>
      {
        for( int j = i; j < data.Cols; j++ )
        {
          covariance[i, j] = NMathFunctions.Sum( centered[allRows, i]*centered[allRows, j] )/
              ( type == BiasType.Uncorrected ? data.Rows : data.Rows - 1 );
          covariance[j, i] = covariance[i, j];
        }
      } );
      return covariance;
    }

    #endregion

    #region Cronbach

    /// <summary>
    /// Computes Cronbach's alpha.
    /// </summary>
    /// <param name="M">The data matrix.</param>
    /// <returns>Cronbach's alpha.</returns>
    /// <remarks>
    /// <para>
    /// Cronbach's alpha is a measure of internal consitency between columns.
    /// It is usually applies to measuring internal consistancy of variables in
    /// psychometrics and educational psychology, but can be used to measure
    /// the consistancy between any columns of data.
    /// </para>
    /// <para>
    /// A rough guideline for the meaning of alpha is:
    /// <code>
    /// alpha &gt; 0.9      Excellent (High-Stakes testing)
    /// alpha &gt; 0.8      Good (Norm-referenced testing)
    /// alpha &gt; 0.7      Acceptable
    /// alpha &gt; 0.6      Questionable
    /// alpha &gt; 0.5      Poor
    /// alpha &lt;= 0.5     Unacceptable
    /// </code>
    /// </para>
    /// </remarks>
    public static float Cronbach( FloatMatrix M )
    {
      // Summing the transpose gives one total per row of M, that is, each observation's total
      // score. TV is the variance of those totals.
      float TV = CenterSpace.NMath.Core.NMathFunctions.Variance(
          CenterSpace.NMath.Core.NMathFunctions.Sum( M.Transpose() ) );
      float k = M.Cols;
      // This is alpha = k/(k-1) * (TV - sum of the column variances)/TV. For example, with two
      // columns of variance 1 each and TV=3, alpha = 2*(3-2)/3 ≈ 0.667.
      return k/( k - 1 )*( TV -
          CenterSpace.NMath.Core.NMathFunctions.Sum(
          CenterSpace.NMath.Core.NMathFunctions.Variance( M ) ) )/TV;
    }

    /// <summary>
    /// Computes Cronbach's alpha.
    /// </summary>
    /// <param name="M">The data matrix.</param>
    /// <returns>Cronbach's alpha.</returns>
    /// <remarks>
    /// <para>
    /// Cronbach's alpha is a measure of internal consitency between columns.
    /// It is usually applies to measuring internal consistancy of variables in
    /// psychometrics and educational psychology, but can be used to measure
    /// the consistancy between any columns of data.
    /// </para>
    /// <para>
    /// A rough guideline for the meaning of alpha is:
    /// <code>
    /// alpha &gt; 0.9      Excellent (High-Stakes testing)
    /// alpha &gt; 0.8      Good (Norm-referenced testing)
    /// alpha &gt; 0.7      Acceptable
    /// alpha &gt; 0.6      Questionable
    /// alpha &gt; 0.5      Poor
    /// alpha &lt;= 0.5     Unacceptable
    /// </code>
    /// </para>
    /// </remarks>
    public static double Cronbach( DoubleMatrix M )
    {
      // TV is the variance of the per-row totals, taken from the column sums of the transpose.
      double TV = CenterSpace.NMath.Core.NMathFunctions.Variance(
          CenterSpace.NMath.Core.NMathFunctions.Sum( M.Transpose() ) );
      double k = M.Cols;
      // The same formula is used as in the float overload, with k equal to the number of columns.
      return k/( k - 1 )*( TV -
          CenterSpace.NMath.Core.NMathFunctions.Sum(
          CenterSpace.NMath.Core.NMathFunctions.Variance( M ) ) )/TV;
    }

    #endregion

    #region Decile

    /// <summary>
    /// Computes a decile of the data.
    /// </summary>
    /// <param name="data"> The data vector. </param>
    /// <param name="decile"> The decile (0 through 10). </param>
    /// <remarks>
    /// <para>The special case of the 0th decile is treated as the minimum
    /// value, and the 10th decile as the maximum value, of the data.
    /// Other deciles are interpolated linearly between the sorted values.
    /// </para>
    /// </remarks>
    /// <seealso cref="Decile(DoubleVector,int)">
    /// <code>Decile(DoubleVector, int)</code></seealso>
    /// <seealso cref="Decile(Double[],int)">
    /// <code>Decile(Double[], int)</code></seealso>
    /// <seealso cref="Decile(Int32[],int)">
    /// <code>Decile(Int32[], int)</code></seealso>
    /// <UserGuide section="6 Empirical Distributions: Quantiles and Histograms">
    /// Computing a Decile</UserGuide>
    public static double Decile( DoubleVector data, int decile )
    {
      // Only deciles 0 through 10 are accepted.
      if( decile < 0 || decile > 10 )
      {
        throw new InvalidArgumentException(
            StringResources.DecileNotInBounds );
      }

      // The ends are returned directly as the minimum and maximum, without sorting.
      if( decile == 0 )
      {
        return MinValue( data );
      }
      if( decile == 10 )
      {
        return MaxValue( data );
      }

      DoubleVector sorted = Sort( data );
      // q is the fractional position in the sorted data, decile/10 * (n-1). For n=10 and decile 3,
      // q=2.7. For n=11 and decile 3, q=3.0.
      double q = decile*1/(double)10*( sorted.Length - 1 );
      int h1 = (int)( Math.Floor( q ) );
      int h2 = (int)( Math.Ceiling( q ) );

      // When q is a whole number, h1 equals h2 and the sorted value at that position is returned
      // with no interpolation.
      if( h1 == h2 )
      {
        return sorted[h1];
      }

      // This is linear interpolation between the two neighbours. For q=2.7 the result is sorted[2]
      // + 0.7*(sorted[3]-sorted[2]).
      return sorted[h1] + ( ( q - h1 )*( sorted[h2] - sorted[h1] ) );
    }

    /// <summary>
    /// Computes a decile of the data.
    /// </summary>
    /// <param name="data"> The data array. </param>
    /// <param name="decile"> The decile (0 through 10) </param>
    /// <remarks>
    /// <para>The special case of the 0th decile is treated as the
    /// minimum value, and the 10th decile as the maximum value, of the data.
    /// Other deciles are interpolated linearly between the sorted values.
    /// </para>
    /// </remarks>
    /// <seealso cref="Decile(DoubleVector,int)">
    /// <code>Decile(DoubleVector, int)</code></seealso>
    /// <seealso cref="Decile(Double[],int)">
    /// <code>Decile(Double[], int)</code></seealso>
    /// <seealso cref="Decile(Int32[],int)">
    /// <code>Decile(Int32[], int)</code></seealso>
    /// <UserGuide section="6 Empirical Distributions: Quantiles and Histograms">
    /// Computing a Decile</UserGuide>
    public static double Decile( double[] data, int decile )
    {
      if( decile < 0 || decile > 10 )
      {
        throw new InvalidArgumentException(
            StringResources.DecileNotInBounds );
      }

      if( decile == 0 )
      {
        return MinValue( data );
      }
      if( decile == 10 )
      {
        return MaxValue( data );
      }

      double[] sorted = Sort( data );
      // q is the fractional rank decile/10*(n-1). Its floor and ceiling give the neighbouring
      // sorted positions.
      double q = decile*1/(double)10*( sorted.Length - 1 );
      int h1 = (int)( Math.Floor( q ) );
      int h2 = (int)( Math.Ceiling( q ) );

      if( h1 == h2 )
      {
        return sorted[h1];
      }

      return sorted[h1] + ( ( q - h1 )*( sorted[h2] - sorted[h1] ) );
    }

    /// <summary>
    /// Computes a decile of the data.
    /// </summary>
    /// <param name="data"> The data array. </param>
    /// <param name="decile"> The decile (0 through 10). </param>
    /// <remarks>
    /// <para>The special case of the 0th decile is treated as the minimum
    /// value, and the 10th decile as the maximum value, of the data.
    /// Other deciles are interpolated linearly between the sorted values.
    /// </para>
    /// </remarks>
    /// <overloads>
    /// <summary> This static method has the following overloads:
    ///   <seealso cref="Decile(DoubleVector,int)">
    ///   <code>Decile(DoubleVector, int)</code></seealso>,
    ///   <seealso cref="Decile(Double[],int)">
    ///   <code>Decile(Double[], int)</code></seealso>,
    ///   <seealso cref="Decile(Int32[],int)">
    ///   <code>Decile(Int32[], int)</code></seealso>. </summary>
    /// </overloads>
    /// <UserGuide section="6 Empirical Distributions: Quantiles and Histograms">
    /// Computing a Decile</UserGuide>
    public static double Decile( int[] data, int decile )
    {
      if( decile < 0 || decile > 10 )
      {
        throw new InvalidArgumentException(
            StringResources.DecileNotInBounds );
      }

      if( decile == 0 )
      {
        return MinValue( data );
      }
      if( decile == 10 )
      {
        return MaxValue( data );
      }

      int[] sorted = Sort( data );
      // The position is computed in double. The integer neighbours are widened to double during
      // interpolation, so the result can fall between two ints.
      double q = decile*1/(double)10*( sorted.Length - 1 );
      int h1 = (int)( Math.Floor( q ) );
      int h2 = (int)( Math.Ceiling( q ) );

      if( h1 == h2 )
      {
        return sorted[h1];
      }

      return sorted[h1] + ( ( q - h1 )*( sorted[h2] - sorted[h1] ) );
    }

    /// <summary>
    /// Computes a decile of the data.
    /// </summary>
    /// <param name="data"> The data DFColumn. </param>
    /// <param name="decile"> The decile (0 through 10). </param>
    /// <remarks>
    /// <para>The special case of the 0th decile is treated as the minimum
    /// value, and the 10th decile as the maximum value, of the data.
    /// Other deciles are interpolated linearly between the sorted values.
    /// </para>
    /// </remarks>
    /// <seealso cref="Decile(DoubleVector,int)">
    /// <code>Decile(DoubleVector, int)</code></seealso>
    /// <seealso cref="Decile(Double[],int)">
    /// <code>Decile(Double[], int)</code></seealso>
    /// <seealso cref="Decile(Int32[],int)">
    /// <code>Decile(Int32[], int)</code></seealso>
    /// <UserGuide section="6 Empirical Distributions: Quantiles and Histograms">
    /// Computing a Decile</UserGuide>
    public static double Decile( IDFColumn data, int decile )
    {
      if( decile < 0 || decile > 10 )
      {
        throw new InvalidArgumentException(
            StringResources.DecileNotInBounds );
      }

      if( decile == 0 )
      {
        return MinValue( data );
      }
      if( decile == 10 )
      {
        return MaxValue( data );
      }

      // Numeric and int columns are sorted and interpolated directly.
      if( data is DFNumericColumn )
      {
        DFNumericColumn sorted = (DFNumericColumn)Sort( (IDFColumn)data );
        double q = decile*1/(double)10*( sorted.Count - 1 );
        int h1 = (int)Math.Floor( q );
        int h2 = (int)Math.Ceiling( q );

        if( h1 == h2 )
        {
          return sorted[h1];
        }

        return sorted[h1] + ( ( q - h1 )*( sorted[h2] - sorted[h1] ) );
      }

      else if( data is DFIntColumn )
      {
        DFIntColumn sorted = (DFIntColumn)Sort( (IDFColumn)data );
        double q = decile*1/(double)10*( sorted.Count - 1 );
        int h1 = (int)( Math.Floor( q ) );
        int h2 = (int)( Math.Ceiling( q ) );

        if( h1 == h2 )
        {
          return sorted[h1];
        }

        return sorted[h1] + ( ( q - h1 )*( sorted[h2] - sorted[h1] ) );
      }

      // Any other column type is converted value by value and then handed to the double[]
      // overload.
      double[] unitData = new double[data.Count];
      try
      {
        for( int i = 0; i < unitData.Length; i++ )
        {
          unitData[i] = ConvertToDouble( data[i] );
        }
      } catch( FormatException fe )
      {
        throw new DataConversionException(
            StringResources.DataTypeMustBeNumeric + " : calculating decile",
            DoubleType, fe );
      }
      return Decile( unitData, decile );
    }

    #endregion

    #region Durbin-Watson Statistic

    /// <summary>
    /// Durbin-Watson statistic.  For diagnosing autocorrelation in
    /// regression residuals.  Evalutate the data wrt its own mean.
    /// </summary>
    /// <param name="data">
    /// Vector to be evaluated by this function.
    /// </param>
    /// <returns>Durbin-Watson results for a given vector.</returns>
    public static double DurbinWatson( DoubleVector data )
    {
      // At least two values are needed to form one successive difference.
      if( data.Length < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      double numerator = 0;
      // The first value seeds the running sum, so a single loop can gather both the squared
      // differences and the total.
      double mean = data[0];
      double t;

      for( int i = 1; i < data.Length; i++ )
      {
        t = data[i] - data[i - 1];
        numerator += t*t;
        mean += data[i];
      }

      // A zero numerator means every value equals its predecessor. In that case the deviations
      // from the mean are zero too. Returning 0 here avoids computing 0/0.
      if( numerator == 0 )
      {
        return 0;
      }

      double theMean = mean/data.Length;
      double denominator = 0;
      for( int i = 0; i < data.Length; i++ )
      {
        t = data[i] - theMean;
        denominator += t*t;
      }

      // The result is the sum of squared successive differences over the sum of squared deviations
      // from the mean. For 1, 2, 4 this gives 5/(42/9) ≈ 1.071.
      return numerator/denominator;
    }

    /// <summary>
    /// Durbin-Watson statistic.  For diagnosing autocorrelation in
    /// regression residuals.  Evalutate the data wrt its own mean.
    /// </summary>
    /// <param name="data">Array of doubles to be evaluated by this function.
    /// </param>
    /// <returns>Durbin-Watson results for a given array.</returns>
    public static double DurbinWatson( double[] data )
    {
      if( data.Length < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      double numerator = 0;
      // The first element seeds the sum that later becomes the mean.
      double mean = data[0];
      double t;

      for( int i = 1; i < data.Length; i++ )
      {
        t = data[i] - data[i - 1];
        numerator += t*t;
        mean += data[i];
      }

      // Constant data returns 0 early rather than dividing a zero numerator by a zero denominator.
      if( numerator == 0 )
      {
        return 0;
      }

      double theMean = mean/data.Length;
      double denominator = 0;
      for( int i = 0; i < data.Length; i++ )
      {
        t = data[i] - theMean;
        denominator += t*t;
      }

      return numerator/denominator;
    }

    /// <summary>
    /// Durbin-Watson statistic.  For diagnosing autocorrelation in
    /// regression residuals.  Evalutate the data wrt its own mean.
    /// </summary>
    /// <param name="data">Array of ints to be evaluated by this function.
    /// </param>
    /// <returns>Durbin-Watson results for a given array.</returns>
    public static double DurbinWatson( int[] data )
    {
      if( data.Length < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      double numerator = 0;
      // Differences are taken in double, so the ints are widened before subtraction.
      double mean = data[0];
      double t;

      for( int i = 1; i < data.Length; i++ )
      {
        t = data[i] - data[i - 1];
        numerator += t*t;
        mean += data[i];
      }

      // Constant data returns 0 early, which avoids a zero denominator.
      if( numerator == 0 )
      {
        return 0;
      }

      double theMean = mean/data.Length;
      double denominator = 0;
      for( int i = 0; i < data.Length; i++ )
      {
        t = data[i] - theMean;
        denominator += t*t;
      }

      return numerator/denominator;
    }

    /// <summary>
    /// Durbin-Watson statistic.  For diagnosing autocorrelation in
    /// regression residuals.  Evalutate the data wrt its own mean.
    /// </summary>
    /// <param name="data">
    /// DFColumn to be evaluated by this function.
    /// </param>
    /// <returns>Durbin-Watson results for a given DFColumn.</returns>
    public static double DurbinWatson( IDFColumn data )
    {
      if( data.Count < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      double numerator = 0;
      double denominator = 0;

      // Numeric and int columns are read directly. Other column types go through ConvertToDouble.
      if( data is DFNumericColumn )
      {
        DFNumericColumn data1 = (DFNumericColumn)data;
        double mean = data1[0];
        double t;
        for( int i = 1; i < data1.Count; i++ )
        {
          t = data1[i] - data1[i - 1];
          numerator += t*t;
          mean += data1[i];
        }

        // Constant data returns 0 before the denominator loop runs.
        if( numerator == 0 )
        {
          return 0;
        }

        double theMean = mean/data1.Count;
        for( int i = 0; i < data1.Count; i++ )
        {
          t = data1[i] - theMean;
          denominator += t*t;
        }
      }

      else if( data is DFIntColumn )
      {
        DFIntColumn data1 = (DFIntColumn)data;
        double mean = data1[0];
        double t;
        for( int i = 1; i < data1.Count; i++ )
        {
          t = data1[i] - data1[i - 1];
          numerator += t*t;
          mean += data1[i];
        }

        if( numerator == 0 )
        {
          return 0;
        }

        double theMean = mean/data1.Count;
        for( int i = 0; i < data1.Count; i++ )
        {
          t = data1[i] - theMean;
          denominator += t*t;
        }
      }

      else
      {
        // In this path each value is converted as it is used, so an entry that cannot be parsed
        // anywhere in the column raises FormatException.
        try
        {
          double xi = ConvertToDouble( data[0] );
          double xiPrev;
          double mean = xi;
          double t;
          for( int i = 1; i < data.Count; i++ )
          {
            xi = ConvertToDouble( data[i] );
            xiPrev = ConvertToDouble( data[i - 1] );
            t = xi - xiPrev;
            numerator += t*t;
            mean += xi;
          }
          if( numerator == 0 )
          {
            return 0;
          }

          double theMean = mean/data.Count;
          for( int i = 0; i < data.Count; i++ )
          {
            xi = ConvertToDouble( data[i] );
            t = xi - theMean;
            denominator += t*t;
          }

        } catch( FormatException fe )
        {
          throw new DataConversionException(
              StringResources.DataTypeMustBeNumeric +
              " : calculating Durbin-Watson", DoubleType, fe );
        }
      }

      return numerator/denominator;
    }

    /// <summary>
    /// Durbin-Watson statistic ignoring missing values.  For evaluating the
    /// statistic on regression residuals.
    /// </summary>
    /// <param name="data">Vector to be evaluated by this function.</param>
    /// <returns>Durbin-Watson results for a given vector.</returns>
    public static double NaNDurbinWatson( DoubleVector data )
    {
      // NaN marks a missing value here. Only the positions of non-NaN entries are kept, in their
      // original order.
      ArrayList validIndex = new ArrayList();
      for( int i = 0; i < data.Length; i++ )
      {
        if( !double.IsNaN( data[i] ) )
        {
          validIndex.Add( i );
        }
      }
      // At least two valid values are needed for one difference.
      if( validIndex.Count < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      double numerator = 0;
      double mean = data[(int)validIndex[0]];
      double t;

      // Differences are taken between consecutive valid values, so a run of NaNs is bridged. For
      // example, 1, NaN, 4 contributes (4-1)^2 = 9.
      for( int i = 1; i < validIndex.Count; i++ )
      {
        t = data[(int)validIndex[i]] -
            data[(int)validIndex[i - 1]];
        numerator += t*t;
        mean += data[(int)validIndex[i]];
      }

      // The mean and the denominator also use only the valid entries.
      double theMean = mean/validIndex.Count;
      double denominator = 0;
      for( int i = 0; i < validIndex.Count; i++ )
      {
        t = data[(int)validIndex[i]] - theMean;
        denominator += t*t;
      }

      return numerator/denominator;
    }

    /// <summary>
    /// Durbin-Watson statistic ignoring missing values.  For evaluating the
    /// statistic on regression residuals.
    /// </summary>
    /// <param name="data"> Array to be evaluated by this function. </param>
    /// <returns> Durbin-Watson results for a given array. </returns>
    public static double NaNDurbinWatson( double[] data )
    {
      // Only non-NaN positions are kept, in order.
      ArrayList validIndex = new ArrayList();
      for( int i = 0; i < data.Length; i++ )
      {
        if( !double.IsNaN( data[i] ) )
        {
          validIndex.Add( i );
        }
      }
      if( validIndex.Count < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      double numerator = 0;
      double mean = data[(int)validIndex[0]];
      double t;

      // Successive differences skip over NaN gaps and pair each valid value with the previous
      // valid one.
      for( int i = 1; i < validIndex.Count; i++ )
      {
        t = data[(int)validIndex[i]] -
            data[(int)validIndex[i - 1]];
        numerator += t*t;
        mean += data[(int)validIndex[i]];
      }

      double theMean = mean/validIndex.Count;
      double denominator = 0;
      for( int i = 0; i < validIndex.Count; i++ )
      {
        t = data[(int)validIndex[i]] - theMean;
        denominator += t*t;
      }

      return numerator/denominator;
    }

    /// <summary>
    /// Durbin-Watson statistic ignoring missing values.  For evaluating the
    /// statistic on regression residuals.
    /// </summary>
    /// <param name="data">
    /// DFColumn to be evaluated by this function. </param>
    /// <returns> Durbin-Watson results for a given DFColumn. </returns>
    public static double NaNDurbinWatson( IDFColumn data )
    {
      double numerator = 0;
      double denominator = 0;

      // generate a list of valid indexes
      ArrayList validIndex = new ArrayList();
      // The column's own IsMissing decides what is skipped here, rather than a NaN test.
      for( int i = 0; i < data.Count; i++ )
      {
        if( !data.IsMissing( i ) )
        {
          validIndex.Add( i );
        }
      }

      // At least two present values are needed for one difference.
      if( validIndex.Count < 2 )
      {
        throw new InvalidArgumentException(
            StringResources.StatsNeedsAtLeastTwoValues );
      }

      if( data is DFNumericColumn )
      {
        DFNumericColumn data1 = (DFNumericColumn)data;
        double mean = data1[(int)validIndex[0]];
        double t;
        // Each value is differenced against the previous present value, not against its physical
        // neighbour.
        for( int i = 1; i < validIndex.Count; i++ )
        {
          t = data1[(int)validIndex[i]] - data1[(int)validIndex[i - 1]];
          numerator += t*t;
          mean += data1[(int)validIndex[i]];
        }

        double theMean = mean/validIndex.Count;
        for( int i = 0; i < validIndex.Count; i++ )
        {
          t = data1[(int)validIndex[i]] - theMean;
          denominator += t*t;
        }
      }

      else if( data is DFIntColumn )
      {
        DFIntColumn data1 = (DFIntColumn)data;
        double mean = data1[(int)validIndex[0]];
        double t;
        for( int i = 1; i < validIndex.Count; i++ )
        {
          t = data1[(int)validIndex[i]] - data1[(int)validIndex[i - 1]];
          numerator += t*t;
          mean += data1[(int)validIndex[i]];
        }

        double theMean = mean/validIndex.Count;
        for( int i = 0; i < validIndex.Count; i++ )
        {
          t = data1[(int)validIndex[i]] - theMean;
          denominator += t*t;
        }
      }

      else
      {
        // Values are converted through ConvertToDouble, with missing rows already excluded.
        try
        {
          double xi, xiPrev;
          double mean = ConvertToDouble( data[(int)validIndex[0]] );
          double t;
          for( int i = 1; i < validIndex.Count; i++ )
          {
            xi = ConvertToDouble( data[(int)validIndex[i]] );
            xiPrev = ConvertToDouble( data[(int)validIndex[i - 1]] );
            t = xi - xiPrev;
            numerator += t*t;
            mean += xi;
          }

          double theMean = mean/validIndex.Count;
          for( int i = 0; i < validIndex.Count; i++ )
          {
            xi = ConvertToDouble( data[(int)validIndex[i]] );
            t = xi - theMean;
            denominator += t*t;
          }

        } catch( FormatException fe )
        {
          throw new DataConversionException( StringResources.DataTypeMustBeNumeric +
              " : calculating Durbin-Watson", DoubleType, fe );
        }
      }

      return numerator/denominator;
    }

    #endregion

    #region Fisher Transformation

    /// <summary>
    /// Computes the Fisher transformation of <paramref name="x"/>.
    /// </summary>
    /// <param name="x">
    /// <para> The value to convert which must satisfy <paramref name="x"/>
    /// &gt; -1.0 and <paramref name="x"/> &lt; 1.0. </para>
    /// </param>
    /// <returns>
    /// <para> <paramref name="x"/> transformed by the Fisher transformation.
    /// </para>
    /// </returns>
    /// <remarks>
    /// <para>
    /// The Fisher transformation is
    /// <br/>
    /// 0.5 log((1+<paramref name="x"/>)/(1-<paramref name="x"/>))
    /// </para>
    /// <para>
    /// The inverse is the Fisher inverse transformation:
    /// <br/>
    /// <see cref="FisherInv"/>(x) =
    /// (exp(2x)-1)/(exp(2x)+1)
    /// </para>
    /// </remarks>
    /// <seealso cref="FisherInv"/>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Fisher Transformations</UserGuide>
    public static double Fisher( double x )
    {
      // The bounds are open at both ends. At exactly -1 or 1 the log argument becomes 0 or
      // involves division by zero.
      if( x <= -1.0 || x >= 1.0 )
      {
        throw new InvalidArgumentException(
            StringResources.ValueNotBetweenNegativeOneAndOne );
      }

      // This equals atanh(x). For example, Fisher(0.5) = 0.5*ln 3 ≈ 0.5493.
      return 0.5*Math.Log( ( 1 + x )/( 1 - x ) );
    }

    /// <summary>
    /// Computes the Fisher inverse transformation of
    /// <paramref name="y"/>.
    /// </summary>
    /// <param name="y">The transformed value produced by the Fisher
    /// transformation. </param>
    /// <returns>
    /// <paramref name="y"/> transformed by the Fisher inverse
    /// transformation.
    /// </returns>
    /// <remarks>
    /// <para>
    /// The Fisher inverse transformation is
    /// <br/>
    /// (exp(2<paramref name="y"/>)-1)/(exp(2<paramref name="y"/>)+1)
    /// </para>
    /// <para>
    /// The inverse is the Fisher transformation:
    /// <br/>
    /// 0.5 log((1+<paramref name="y"/>)/(1-<paramref name="y"/>))
    /// </para>
    /// </remarks>
    /// <seealso cref="Fisher"/>
    /// <UserGuide section="5 Covariance, Correlation, and Autocorrelation">
    /// Fisher Transformations</UserGuide>
    public static double FisherInv( double y )
    {
      // This equals tanh(y). For example, with y=0.5493, exp(2y)=3 and the result is
      // (3-1)/(3+1)=0.5, which recovers Fisher's input.
      double numerator = Math.Exp( 2*y );
      return ( numerator - 1 )/( numerator + 1 );
    }

    #endregion

    #region Fisher's Exact Test

    /// <summary>
    /// Fisher's exact test with a DataFrame as the input.
    /// </summary>
    /// <param name="data">a <c>DataFrame</c> with 2-rows and 2-columns.
    /// </param>
    /// <returns>
    /// Probability of observing data set, or more extreme.
    /// </returns>
    /// <remarks>
    /// <para>
    /// The <paramref name="data"/> must be a
    /// <see cref="CenterSpace.NMath.Core">NMath</see> DataFrame with two
    /// integer columns. The columns are the categories of one
    /// dimension, the rows are the corresponding categories of the other
    /// dimension.
    /// </para>
    /// <para>
    /// Fisher's Exact Test assumes a hypergeometric probability distribution
    /// on allocations in a multi-way classification.  If the probability
    /// p-value is quite small then it indicates that the allocations reflect
    /// a true dependency of the classifiers. If the probability is greater
    /// than 0.5 then it indicates that the classifiers are independent.
    /// </para>
    /// </remarks>
    /// <UserGuide section="6 Testing For Independence">
    /// Fisher's Exact Test</UserGuide>
    public static double FishersExactTest( DataFrame data )
    {
      // Both columns must be int columns before the cells are cast to int below.
      if( !( data[0] is DFIntColumn ) || !( data[1] is DFIntColumn ) )
      {
        throw new InvalidArgumentException(
            "DataTable must contain two int columns." );
      }
      // Only a 2×2 table is accepted.
      if( data.Rows != 2 || data.Cols != 2 )
      {
        throw new InvalidArgumentException(
            StringResources.FishersExactTestDataTableMustBeTwoRowTwoColumn );
      }
      // The cells are passed in row-major order: row 0 column 0, row 0 column 1, row 1 column 0,
      // then row 1 column 1.
      return FishersExactTest( (int)data[0, 0], (int)data[0, 1], (int)data[1, 0],
          (int)data[1, 1] );
    }

    #endregion
  }
}
