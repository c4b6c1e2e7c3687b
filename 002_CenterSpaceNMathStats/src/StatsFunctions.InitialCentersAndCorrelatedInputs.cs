using System;
using System.Collections;

using CenterSpace.NMath.Core;
using CenterSpace.NMath.Core.GarbageCollection;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// The <c>StatsFunctions</c> class defines all the global NMath Stats functions, for example, 
  /// the <see cref="Mean(CenterSpace.NMath.Core.DoubleVector)"/> method.
  /// </summary>
  /// <remarks>
  /// 
  /// The functions here are defined as static methods in the <c>StatsFunctions</c> class. Since
  /// C# supports opening a class namespace, you can call these functions by just writing their
  /// name, without any class qualifier:
  /// <code language="C#">
  /// using CenterSpace.NMath.Core;
  /// using CenterSpace.NMath.Matrix;
  /// 
  /// static class MyApp {
  ///   static void Main() {
  ///     DoubleVector vec = new DoubleVector( 100 );
  ///     vec.Randomize();
  ///     Console.WriteLine( StatsFunctions.Mean( vec ); // Call static method
  ///   } // Main()
  /// }
  /// </code>
  /// See also the <a href="../NMath .NET Programmer's Guide.pdf#page=199">Global Functions</a>
  /// in "Chapter 5: Using NMath." in the <em>NMath .NET Programmer's Guide</em>.
  /// </remarks>
  public partial class StatsFunctions : CenterSpace.NMath.Core.NMathFunctions
  {
    /// <summary>
    /// Calculates the non-circular von Neumann ratio to compute the first order auto-correlation
    /// with missing data values.
    /// </summary>
    /// <remarks>
    /// <note type="note">The non-circular von Neumann ratio returns equals the first order
    /// sample auto-correlation when the sample size is large.</note>
    /// <para>
    /// If the data contains one or more missing values, the missing values are
    /// ignored in the calculation. In this case, the correction is made to take into account
    /// the reduced number of observations. <see cref="VonNeumannRatio(CenterSpace.NMath.Core.DoubleVector)"/>
    /// gives no special treatment to successive missing values, and simple eliminates
    /// the missing value during initial summation.
    /// </para>
    /// </remarks>
    /// <param name="data">A DoubleVector containing the elements to use in the
    /// calculations.</param>
    /// <returns>
    /// The non-circular von Neumann ratio.
    /// </returns>
    public static double NaNVonNeumannRatio( DoubleVector data )
    {
      // Keeps only the positions of non-NaN values. Successive differences are then taken between
      // neighbouring kept values, so a gap joins the values on either side of it.
      ArrayList indices = new ArrayList();
      for ( int i = 0; i < data.Length; i++ )
        if ( !Double.IsNaN( data[i] ) ) indices.Add( i );

      // Check sample size
      if ( indices.Count < 2 )
        throw new InvalidArgumentException( Resources.SampleSize1 );

      double sumOfSqrs = 0;
      // Seeding the sum with the first kept value lets one loop gather both the squared successive
      // differences and the total.
      double dataSum = data[(int)indices[0]];
      for ( int i = 1; i < indices.Count; i++ )
      {
        double x = data[(int)indices[i]] - data[(int)indices[i - 1]];
        sumOfSqrs += x * x;
        dataSum += data[(int)indices[i]];
      }
      double dataAvg = dataSum / indices.Count;

      double originSumOfSqrs = 0;
      for ( int i = 0; i < indices.Count; i++ )
      {
        double v = data[(int)indices[i]];
        double diff = v - dataAvg;
        originSumOfSqrs += diff * diff;
      }

      double n = indices.Count;
      // The ratio is (sum of squared successive differences / sum of squared deviations) *
      // n/(n-1), with n the non-missing count. For data 1, NaN, 3, 2: the differences are 2 and
      // -1, giving 5; the mean is 2, giving deviations 2; n=3, so 5/2*1.5 = 3.75. Constant data
      // makes the denominator zero.
      return sumOfSqrs / originSumOfSqrs * ( n / ( n - 1 ) );
    }

    /// <summary>
    /// Calculates the non-circular von Neumann ratio to compute the first order auto-correlation.
    /// </summary>
    /// <remarks>
    /// <note type="note">The non-circular von Neumann ratio returns equals the first order
    /// sample auto-correlation when the sample size is large.</note>
    /// <para>
    /// If the data contains one or more missing values, the missing values are
    /// ignored in the calculation. In this case, the correction is made to take into account
    /// the reduced number of observations. <see cref="VonNeumannRatio(CenterSpace.NMath.Core.DoubleVector)"/>
    /// gives no special treatment to successive missing values, and simple eliminates
    /// the missing value during initial summation.
    /// </para>
    /// </remarks>
    /// <param name="data">A double array containing the elements to use in the
    /// calculations.</param>
    /// <returns>
    /// The von Neumann ratio.
    /// </returns>
    public static double NaNVonNeumannRatio( double[] data )
    { 	ArrayList indices = new ArrayList();
      // Same rule as the DoubleVector overload: NaN entries are dropped and their neighbours
      // become adjacent.
      for ( int i = 0; i < data.Length; i++ )
        if ( !Double.IsNaN( data[i] ) ) indices.Add( i );

      // Check sample size
      if ( indices.Count < 2 )
        throw new InvalidArgumentException( Resources.SampleSize1 );

      double sumOfSqrs = 0;
      double dataSum = data[(int)indices[0]];
      for ( int i = 1; i < indices.Count; i++ )
      {
        double x = data[(int)indices[i]] - data[(int)indices[i - 1]];
        sumOfSqrs += x * x;
        dataSum += data[(int)indices[i]];
      }
      double dataAvg = dataSum / indices.Count;

      double originSumOfSqrs = 0;
      for ( int i = 0; i < indices.Count; i++ )
      {
        double v = data[(int)indices[i]];
        double diff = v - dataAvg;
        originSumOfSqrs += diff * diff;
      }

      double n = indices.Count;

      // The n/(n-1) factor uses the non-missing count, not data.Length.
      return sumOfSqrs / originSumOfSqrs * ( n / ( n - 1 ) );
    }

    /// <summary>
    /// Calculates the non-circular von Neumann ratio to compute the first order auto-correlation
    /// with missing data values.
    /// </summary>
    /// <remarks>
    /// <note type="note">The non-circular von Neumann ratio returns equals the first order
    /// sample auto-correlation when the sample size is large.</note>
    /// <para>
    /// If the data contains one or more missing values, the missing values are
    /// ignored in the calculation. In this case, the correction is made to take into account
    /// the reduced number of observations. <see cref="VonNeumannRatio(CenterSpace.NMath.Core.DoubleVector)"/>
    /// gives no special treatment to successive missing values, and simple eliminates
    /// the missing value during initial summation.
    /// </para>
    /// </remarks>
    /// <param name="data">A Dataframe column containing the elements to use in the
    /// calculations.</param>
    /// <returns>
    /// The non-circular von Neumann ratio.
    /// </returns>
    public static double NaNVonNeumannRatio( IDFColumn data )
    {
      double sumOfSqrs = 0;
      double originSumOfSqrs = 0;
      // Count & correct missing for offset sum of square
      ArrayList indices = new ArrayList();
      // Missingness comes from the column itself rather than from NaN, so any column type can be
      // screened before its values are read.
      for ( int i = 0; i < data.Count; i++ )
        if ( !data.IsMissing( i ) ) indices.Add( i );

      // Check sample size
      if ( indices.Count < 2 )
        throw new InvalidArgumentException( Resources.SampleSize1 );

      // Numeric and int columns are read directly. Any other column falls back to per-cell
      // conversion below.
      if ( data is DFNumericColumn )
      {
        DFNumericColumn col = (DFNumericColumn)data;
        double dataSum = col[(int)indices[0]];
        for ( int i = 1; i < indices.Count; i++ )
        {
          double x = col[(int)indices[i]] - col[(int)indices[i - 1]];
          sumOfSqrs += x * x;
          dataSum += col[(int)indices[i]];
        }
        double avg = dataSum / indices.Count;
        for ( int i = 0; i < indices.Count; i++ )
        {
          double x = col[(int)indices[i]] - avg;
          originSumOfSqrs += x * x;
        }
      }
      else if ( data is DFIntColumn )
      {
        DFIntColumn col = (DFIntColumn)data;
        // Int values are widened to double before subtracting, so differences of large ints cannot
        // overflow.
        double dataSum = (double)col[(int)indices[0]];
        for ( int i = 1; i < indices.Count; i++ )
        {
          double x = (double)col[(int)indices[i]] - (double)col[(int)indices[i - 1]];
          sumOfSqrs += x * x;
          dataSum += (double)col[(int)indices[i]];
        }
        double avg = dataSum / indices.Count;
        for ( int i = 0; i < indices.Count; i++ )
        {
          double x = (double)col[(int)indices[i]] - avg;
          originSumOfSqrs += x * x;
        }
      }
      else
      {
        // Every cell is converted again in the second pass, so conversion must give the same value
        // each time.
        try
        {
          double v = ConvertToDouble( data[(int)indices[0]] );
          for ( int i = 1; i < indices.Count; i++ )
          {
            double u = ConvertToDouble( data[(int)indices[i]] );
            double w = ConvertToDouble( data[(int)indices[i - 1]] );
            double x = u - w;
            sumOfSqrs += x * x;
            v += u;
          }
          double avg = v / indices.Count;
          for ( int i = 0; i < indices.Count; i++ )
          {
            double x = ConvertToDouble( data[(int)indices[i]] ) - avg;
            originSumOfSqrs += x * x;
          }
        }
        catch ( FormatException ex )
        {
          throw new DataConversionException(
            Resources.ConvertToNumericError,
            DoubleType,
            ex );
        }
      }

      double n = indices.Count;
      return sumOfSqrs / originSumOfSqrs * ( n / ( n - 1 ) );
    }

    /// <summary>
    /// Calculates the centers for robust initialization of K-Means clustering.
    /// </summary>
    /// <remarks>
    /// <para>
    /// This function searches for K clusters in the input data <paramref name="data"/>. 
    /// This implementation is based on the initialization algorithm in "An Efficient Approach to 
    /// Clustering in Large Multimedia Databases with Noise", Hinneburg A. and Keim D. 
    /// A., Proc. 4th Int. Conf. on Knowledge Discovery and Data Mining, New York, 
    /// AAAI Press, August 1998.
    /// </para>
    /// </remarks> 
    /// <param name="data">
    /// <see cref="DoubleMatrix"/> containing the observations to search for cluster centers in.
    /// </param>
    /// <param name="k">
    /// The number of clusters to search for.
    /// </param>
    /// <returns>
    /// An array of row indices identifying the K cluster centers in <paramref name="data"/>.
    /// </returns>
    public static int[] InitialCenters( DoubleMatrix data, int k )
    {
      // k must lie in 1..Rows. Otherwise there are not enough rows to seed the centers.
      if ( k <= 0 || k > data.Rows )
        throw new InvalidArgumentException( Resources.InvalidCount + data.Rows.ToString()
          + Resources.ObservationsInInput );

      // Holds one squared distance per unordered pair of center slots, addressed through
      // PairIndex. When k=1 it is empty and no pair exists.
      double[] distances = new double[( k * ( k - 1 ) ) / 2];
      double[] rowDistances = new double[k];

      int closestPairFirst = 0;
      int closestPairSecond = 0;
      double closestPairDistance = 0;

      int closestPointIndex = 0;
      double closestPointDistance = 0;
      double d;

      // Pick initial data points
      int[] initialCenterIDs = new int[k];
      // Every slot starts stale, so the first FindClosestCenterPair call fills all pair distances.
      bool[] stale = new bool[k];
      for ( int i = 0; i < initialCenterIDs.Length; ++i )
      {
        // The first k rows are the seed centers. Every later row is a candidate that can replace
        // one of them.
        initialCenterIDs[i] = i;
        stale[i] = true;
      }

      // This is a single pass over the remaining rows, so the result depends on row order. All
      // distances are squared Euclidean norms, which leaves the comparisons unchanged.
      for ( int i = k; i < data.Rows; ++i )
      {
        // Calculate distances between current data point and initial center points
        ComputeDistancesToCenters( data, initialCenterIDs, i, ref rowDistances, ref closestPointIndex,
          ref closestPointDistance );

        // Determine the interpoint distances, keeping track of the closest pair of centers and
        // their distance
        FindClosestCenterPair( data, initialCenterIDs, ref stale, ref distances, ref closestPairFirst,
          ref closestPairSecond, ref closestPairDistance );

        // If candidate's distance to nearest cluster center is greater than the smallest
        // inter-cluster distance, swap the candidate with the nearer center of the closest pair.
        // If the candidate's distance to nearest cluster center is less than the smallest
        // inter-cluster distance but is greater than the closest initial center to eash
        // other initial center, then swap the candidate with the initial point that
        // is closest to it.
        if ( closestPointDistance > closestPairDistance )
        {
          // The candidate is farther from every center than the two closest centers are from each
          // other. Of that pair, it replaces the center nearer to the candidate, which widens the
          // smallest gap.
          if ( rowDistances[closestPairFirst] > rowDistances[closestPairSecond] )
          {
            initialCenterIDs[closestPairSecond] = i;
            stale[closestPairSecond] = true;
          }
          else
          {
            initialCenterIDs[closestPairFirst] = i;
            stale[closestPairFirst] = true;
          }
        }
        else // candidate lies between max distance points
        {
          // Find the closest initial point to the candidate
          d = double.MaxValue;
          // Finds the smallest distance from the candidate's nearest center to any other center,
          // skipping itself because PairIndex has no diagonal.
          for ( int j = 0; j < initialCenterIDs.Length; ++j )
          {
            if ( j == closestPointIndex ) continue;
            double d2 = distances[PairIndex( closestPointIndex, j )];
            if ( d2 < d ) d = d2;
          }

          // If the candidate is farther from other points than those other points are from
          // each other, swap the candidate for the closest initial point
          if ( closestPointDistance > d )
          {
            // Swapping here moves that center outward, because the candidate lies farther from it
            // than any other center does.
            initialCenterIDs[closestPointIndex] = i;
            stale[closestPointIndex] = true;
          }
        }
      }

      // Return sorted array
      Array.Sort( initialCenterIDs );
      return initialCenterIDs;
    }

    /// <summary>
    /// Finds the closest pair among the current centers: closestPairDistance starts at
    /// double.MaxValue and keeps the smallest squared distance, and the two out-indices receive
    /// that pair's center slots. Only pairs touching a stale slot are recomputed; all other
    /// entries keep their values from earlier calls.
    /// </summary>
    private static void FindClosestCenterPair(
      DoubleMatrix data,
      int[] initialCenterIDs,
      ref bool[] stale,
      ref double[] pairDistances,
      ref int closestPairFirst,
      ref int closestPairSecond,
      ref double closestPairDistance )
    {
      closestPairDistance = double.MaxValue;

      for ( int i = 0; i < initialCenterIDs.Length; ++i )
        for ( int j = i + 1; j < initialCenterIDs.Length; ++j )
        {
          int d = PairIndex( i, j );
          // Cached entries are trusted unless one end was replaced, so every slot must be marked
          // stale when its row changes, or a pair keeps an outdated distance.
          if ( stale[i] || stale[j] )
          {
            pairDistances[d] = ( data.Row( initialCenterIDs[i] ) - data.Row( initialCenterIDs[j] ) ).TwoNormSquared();
          }

          if ( pairDistances[d] < closestPairDistance )
          {
            closestPairDistance = pairDistances[d];
            closestPairFirst = i;
            closestPairSecond = j;
          }
        }

      // Mark all distances to these points as being up to date
      for ( int i = 0; i < stale.Length; ++i )
        stale[i] = false;
    }

    private static void ComputeDistancesToCenters( DoubleMatrix data,
      int[] initialCenterIDs,
      int currentID,
      ref double[] rowDistances,
      ref int minIndexPoint,
      ref double minDistance )
    {
      minDistance = double.MaxValue;

      for ( int i = 0; i < initialCenterIDs.Length; ++i )
      {
        double dist = ( data.Row( currentID ) - data.Row( initialCenterIDs[i] ) ).TwoNormSquared();
        rowDistances[i] = dist;
        if ( dist < minDistance )
        {
          minDistance = dist;
          minIndexPoint = i;
        }
      }
    }

    /// <summary>
    /// Maps an unordered slot pair i&lt;j to a packed index j(j-1)/2+i. For example (0,1)-&gt;0,
    /// (0,2)-&gt;1, (1,2)-&gt;2 and (2,3)-&gt;5, so k=4 needs k(k-1)/2 = 6 slots. Callers never
    /// pass i==j.
    /// </summary>
    private static int PairIndex( int i, int j )
    {
      if ( i <= j )
        return ( ( j * ( j - 1 ) ) / 2 ) + i;
      else
        return PairIndex( j, i );
    }

    /// <summary>
    /// Calculates the Van Der Waerden scores (normal equivalents) from ranks.
    /// </summary>
    /// <para>
    /// These scores are used to convert non-normal observations to normal observations. 
    /// The Van Der Waerden scores are of the form <c>quantile(1:n)/(n+1)</c> (the rank over 
    /// the sample size plus one).  
    /// See http://mathworld.wolfram.com/Rank.html for information on ranks.
    /// </para>
    /// <param name="n">
    /// The number of scores.
    /// </param>
    /// <param name="mean">
    /// The desired mean of the normal.
    /// </param>
    /// <param name="variance">
    /// The desired variance of the normal.
    /// </param>
    /// <returns>
    /// The Van Der Waerden scores in a new vector.
    /// </returns>
    public static DoubleVector VanDerWaerdenScores( int n, double mean, double variance )
    {
      DoubleVector scores = new DoubleVector( n );
      NormalDistribution normal = new NormalDistribution( mean, variance );
      // Using n+1 keeps every probability strictly inside (0,1), so the quantiles stay finite. For
      // n=3 the probabilities are 0.25, 0.5 and 0.75. n=0 returns an empty vector.
      double n1 = n + 1;
      for ( int i = 0; i < n; ++i )
      {
        double index = i + 1;
        scores[i] = normal.InverseCDF( index / n1 );
      }
      return scores;
    }
    /// <summary>
    /// Calculates the Van Der Waerden scores (normal equivalents) from ranks.
    /// </summary>
    /// <remarks>
    /// <para>
    /// These scores are used to convert non-normal observations to normal observations. 
    /// The Van Der Waerden scores are of the form <c>quantile(1:n)/(n+1)</c> (the rank over 
    /// the sample size plus one).  
    /// See http://mathworld.wolfram.com/Rank.html for information on ranks.
    /// </para>
    /// <para>
    /// This overload uses a standard normal distribution with mean 0 and variance 1.
    /// </para>
    /// </remarks>
    /// <param name="n">
    /// The number of scores.
    /// </param>
    /// <returns>
    /// The Van Der Waerden scores in a new vector.
    /// </returns>
    public static DoubleVector VanDerWaerdenScores( int n )
    {
      // Uses the standard normal, with mean 0 and variance 1.
      return VanDerWaerdenScores( n, 0.0, 1.0 );
    }

    /// <summary>
    /// Generates correlated inputs using the median method.
    /// </summary>
    /// <para>
    /// The median method is, to our knowledge, first referenced in the referenced article by 
    /// D. Iman and R.C. Shortencarier.  It guarantees all input distribution correlations are 
    /// identically the same.  The median method is not assymtotic and thus, does not converge to 
    /// the correct correlation as the number of samples increases.
    /// </para>
    /// <para>
    /// This algorithm is advantageous because it can be quickly checked for correct input values.  
    /// Additionally, random inputs may be considered independent in practice, as we have in this 
    /// case.
    /// </para>
    /// <param name="numSamples">
    /// Number of samples to generate.
    /// </param>
    /// <param name="desiredCorrelation">
    /// The uniform pairwise correlation generated samples will obey to, except if 1 is used, in 
    /// which case, it is (numSamples - 1) / numSamples to account for a loss of correlation when 
    /// changing variance methods.
    /// </param>
    /// <param name="xInputs">
    /// The first inputs generator.
    /// </param>
    /// <param name="yInputs">
    /// The second inputs generator.
    /// </param>
    /// <returns>
    /// A 2 x numSamples matrix containing the desired random inputs.  Since this particular method
    /// may be used in LHS sampling, when 1 is desiredCorrelation then the following may not be true:
    /// colWiseCorCoeff( matrix )[0] == 1, however,  colWiseCorCoeff( matrix )[0] == 
    /// ( numSamples - 1 ) / numSamples.
    /// </returns>
    public static DoubleMatrix CorrelatedRandomInputs(
      int numSamples,
      double desiredCorrelation,
      RandomNumberGenerator xInputs,
      RandomNumberGenerator yInputs )
    {
      // A correlation outside [-1,1] is rejected before any sampling work is done.
      if ( desiredCorrelation < -1 || desiredCorrelation > 1 )
        throw new InvalidArgumentException( String.Format( Resources.InvalidDesiredCorrelation,
          desiredCorrelation ) );

      // Each row is one sample, with column 0 from xInputs and column 1 from yInputs.
      DoubleMatrix inputs = new DoubleMatrix( numSamples, 2 );
      DoubleVector col = inputs.Col( 0 );

      // Create the first variable
      for ( int i = 0; i < col.Length; ++i ) col[i] = xInputs.NextDouble();

      // Generate the second column
      col = inputs.Col( 1 );
      for ( int i = 0; i < col.Length; ++i ) col[i] = yInputs.NextDouble();

      // Generate the output correlations according to the method desired.      
      // Enforce the desired correlations
      DoubleVector correlationData = new DoubleVector( 3, 1 );
      correlationData[1] = desiredCorrelation;
      DoubleSymmetricMatrix correlationMatrix = new DoubleSymmetricMatrix( correlationData );

      // The correlator is sized by the sample count, which must equal the number of rows it
      // receives.
      ReducedVarianceInputCorrelator correlation = new ReducedVarianceInputCorrelator( numSamples, correlationMatrix );
      return correlation.GetCorrelatedInputs( inputs );
    }

    /// <summary>
    /// Generates correlated inputs with the specified desired correlations.
    /// </summary>
    /// <para>
    /// This assumes inputs are normally distributed.
    /// </para>
    /// <param name="inputs">
    /// Random inputs without much correlation
    /// </param>
    /// <param name="desiredCorrelations">
    /// A N x N matrix containing the desired correlations, where N is the number of inputs.
    /// </param>
    public static DoubleMatrix CorrelatedRandomInputs(
      DoubleMatrix inputs,
      DoubleSymmetricMatrix desiredCorrelations )
    {
      // The sample count is taken from the input rows, and the correlation matrix is N x N over
      // the input columns.
      ReducedVarianceInputCorrelator correlation = new ReducedVarianceInputCorrelator( inputs.Rows, 
        desiredCorrelations );
      return correlation.GetCorrelatedInputs( inputs );
    }

    /// <summary>
    /// Generates correlated inputs with the specified desired correlations.
    /// </summary>
    /// <para>
    /// This assumes inputs are normally distributed.
    /// </para>
    /// <param name="randomInputs">
    /// Random inputs without much correlation
    /// </param>
    /// <param name="desiredCorrelations">
    /// A N x N matrix containing the desired correlations, where N is the number of inputs.
    /// </param>
    public static DoubleMatrix CorrelatedRandomInputs(
      DoubleMatrix randomInputs,
      DoubleMatrix desiredCorrelations )
    {
      // The plain matrix is converted to symmetric storage before the shared overload is called.
      return CorrelatedRandomInputs( randomInputs, new DoubleSymmetricMatrix( desiredCorrelations ) );
    }
    #region private implementation
    /// <summary>
    /// Returns a new copy and rejects any NaN or infinite entry, checking NaN first. The input is
    /// left unchanged.
    /// </summary>
    internal static FloatMatrix ValidateFinite( FloatMatrix v )
    {
      FloatMatrix r = new FloatMatrix( v.Rows, v.Cols );
      for ( int i = 0; i < v.Rows; ++i )
        for ( int j = 0; j < v.Cols; ++j )
        {
          float x = v[i, j];
          if ( Single.IsNaN( x ) )
            throw new InvalidArgumentException(
              String.Format( Resources.NaNGeneratingCorrelationMatrix, i, j - 1 ) );
          else if ( Single.IsInfinity( x ) )
            throw new InvalidArgumentException(
              String.Format( Resources.InfinityGeneratingCorrelationMatrix, i, j - 1 ) );
          r[i, j] = x;
        }
      return r;
    }
    /// <summary>
    /// Builds a new vector from the input and throws on the first non-finite element it finds.
    /// </summary>
    internal static DoubleVector ValidateFinite( DoubleVector v )
    {
      DoubleVector r = new DoubleVector( v.Length );
      for ( int i = 0; i < v.Length; ++i )
      {
        double x = v[i];
        if ( Double.IsNaN( x ) )
          throw new InvalidArgumentException(
            String.Format( Resources.NaNGeneratingMean, i ) );
        else if ( Double.IsInfinity( x ) )
          throw new InvalidArgumentException(
            String.Format( Resources.InfinityGeneratingMean, i ) );
        r[i] = x;
      }
      return r;
    }
    #endregion
    internal static int ConvertToInt( object v )
    {
      // Convert throws FormatException for unparsable strings, which callers may wrap in
      // DataConversionException.
      return Convert.ToInt32( v );
    }

    internal static double ConvertToDouble( object v )
    {
      return Convert.ToDouble( v );
    }

    internal class DataConversionException : InvalidArgumentException
    {
      private string detailText;
      private Type sourceType;
      private FormatException formatFailure;

      /// <summary>
      /// The message is the prefix, then the source type, then the separator, then the detail, with
      /// the FormatException kept as the inner exception.
      /// </summary>
      internal DataConversionException( string detailText, Type sourceType, FormatException formatFailure )
        : base( String.Concat( Resources.DataConversionPrefix, sourceType.ToString(),
          Resources.DataConversionSeparator, detailText ), formatFailure )
      {
        this.detailText = detailText;
        this.sourceType = sourceType;
        this.formatFailure = formatFailure;
      }

      /// <summary>
      /// Re-wraps with new detail text while keeping the source type and the original format
      /// failure.
      /// </summary>
      internal DataConversionException( string detailText, DataConversionException inner )
        : this( detailText, inner.sourceType, inner.formatFailure )
      {
      }
    }
  }
}
