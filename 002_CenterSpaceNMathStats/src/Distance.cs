using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats 
{
  /// <summary>
  /// Represents a general distance between two vectors.
  /// </summary>
  public class Distance
  {
    /// <summary>
    /// Represents the Euclidean distance function.
    /// </summary>
    public static Distance.Function EuclideanFunction = new Distance.Function( EuclideanDistance );

    /// <summary>
    /// Represents the squared Euclidean distance function.
    /// </summary>
    public static Distance.Function SquaredEuclideanFunction = new Distance.Function( SquaredEuclideanDistance );

    /// <summary>
    /// Represents the city block distance function.  
    /// </summary>
    public static Distance.Function CityBlockFunction = new Distance.Function( CityBlockDistance );

    /// <summary>
    /// Represents the maximum distance function.  
    /// </summary>
    public static Distance.Function MaximumFunction = new Distance.Function( MaximumDistance );

    /// <summary>
    /// Returns a function representing the power distance with the specified
    /// parameters.
    /// </summary>
    /// <param name="p">The power.</param>
    /// <param name="r">The root.</param>
    public static Distance.Function PowerFunction( double p, double r )
    {
      // Each call builds a new instance. The returned delegate is bound to it, and that instance
      // is not exposed, so its p and r stay fixed.
      Distance.PowerDistance power = new Distance.PowerDistance( p, r );
      return power.Function;
    }

    /// <summary>
    /// Computes the Euclidean distance
    /// </summary>
    /// <param name="data1">Vector.</param>
    /// <param name="data2">Vector.</param>
    /// <returns>Distance.</returns>
    /// <remarks>
    /// The two vectors must have the same length.  For elements in
    /// a pair of vectors for which at least one element is considered 
    /// missing (valid for either column type), both elements are excluded.
    /// </remarks>
    public static double EuclideanDistance( DoubleVector data1, DoubleVector data2 )
    {
      // Pairs are matched by index, so the lengths must be equal.
      if( data1.Length != data2.Length )
        throw new MismatchedSizeException( StatsMsg.ArrayLengthError,
          data1.Length, data2.Length );

      // A NaN in either vector makes the squared difference NaN. That is how missing pairs are
      // detected and skipped.
      double tmp;
      double value = 0.0;
      int valid = 0;

      // Both vectors are walked through their own offset and stride, so views and slices compare
      // the right elements.
      int offset1 = data1.DataBlock.Offset;
      int offset2 = data2.DataBlock.Offset;

      for( int i = 0; i < data1.Length; i++ )
      {
        // The square is formed as a product. For example, 3 and 5 give (3-5)*(3-5) = 4.
        tmp = ( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] ) *
                ( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] );
        // Skipped pairs are left out of the sum and are not made up for. For example, (1, NaN, 4)
        // and (2, 5, 0) give 1 + 16 = 17, and the square root of that is about 4.123.
        if( !double.IsNaN( tmp ) )
        {
          value += tmp;
          valid++;
        }

        offset1 = offset1 + data1.Stride;
        offset2 = offset2 + data2.Stride;
      }

      // When every pair is skipped, or the vectors are empty, the result is NaN, not 0.
      if( valid != 0 )
        return Math.Sqrt( value );
      else
        return double.NaN;
    }

    /// <summary>
    /// Computes the squared Euclidean distance
    /// </summary>
    /// <param name="data1">Vector.</param>
    /// <param name="data2">Vector.</param>
    /// <returns>Distance.</returns>
    /// <remarks>
    /// The two vectors must have the same length.  For elements in
    /// a pair of vectors for which at least one element is considered 
    /// missing (valid for either column type), both elements are excluded.
    /// </remarks>
    public static double SquaredEuclideanDistance( DoubleVector data1, DoubleVector data2 )
    {
      // This uses the same NaN skipping as EuclideanDistance, but without the square root.
      if( data1.Length != data2.Length )
        throw new MismatchedSizeException( StatsMsg.ArrayLengthError,
          data1.Length, data2.Length );

      double tmp;
      double value = 0.0;
      int valid = 0;

      int offset1 = data1.DataBlock.Offset;
      int offset2 = data2.DataBlock.Offset;

      for( int i = 0; i < data1.Length; i++ )
      {
        tmp = ( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] ) *
                ( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] );
        // For example, (1, NaN, 4) and (2, 5, 0) give 17.
        if( !double.IsNaN( tmp ) )
        {
          value += tmp;
          valid++;
        }

        offset1 = offset1 + data1.Stride;
        offset2 = offset2 + data2.Stride;
      }

      // NaN is returned when no pair is valid, including for empty vectors.
      if( valid != 0 )
        return value;
      else
        return double.NaN;
    }

    /// <summary>
    /// Computes the "city block" distance.
    /// </summary>
    /// <param name="data1">Vector.</param>
    /// <param name="data2">Vector.</param>
    /// <returns>Distance.</returns>
    /// <remarks>
    /// The two vectors must have the same length.  For elements in
    /// a pair of vectors for which at least one element is considered 
    /// missing (valid for either column type), both elements are excluded.
    /// </remarks>
    public static double CityBlockDistance( DoubleVector data1, DoubleVector data2 )
    {
      if( data1.Length != data2.Length )
        throw new MismatchedSizeException( StatsMsg.ArrayLengthError,
          data1.Length, data2.Length );

      double tmp;
      double value = 0.0;
      int valid = 0;

      int offset1 = data1.DataBlock.Offset;
      int offset2 = data2.DataBlock.Offset;

      for( int i = 0; i < data1.Length; i++ )
      {
        // For example, the pairs (1, 2) and (4, 0) give 1 + 4 = 5. A NaN pair is skipped.
        tmp = Math.Abs( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] );
        if( !double.IsNaN( tmp ) )
        {
          value += tmp;
          valid++;
        }

        offset1 = offset1 + data1.Stride;
        offset2 = offset2 + data2.Stride;
      }

      // NaN is returned when no pair is valid.
      if( valid != 0 )
        return value;
      else
        return double.NaN;
    }

    /// <summary>
    /// Computes the maximum distance.
    /// </summary>
    /// <param name="data1">Vector.</param>
    /// <param name="data2">Vector.</param>
    /// <returns>Distance.</returns>
    /// <remarks>
    /// The two vectors must have the same length.  For elements in
    /// a pair of vectors for which at least one element is considered 
    /// missing (valid for either column type), both elements are excluded.
    /// </remarks>
    public static double MaximumDistance( DoubleVector data1, DoubleVector data2 )
    {
      if( data1.Length != data2.Length )
        throw new MismatchedSizeException( StatsMsg.ArrayLengthError,
          data1.Length, data2.Length );

      double tmp;
      // Every absolute difference is at least 0, so the first valid pair always replaces this
      // start value.
      double value = double.MinValue;
      int valid = 0;

      int offset1 = data1.DataBlock.Offset;
      int offset2 = data2.DataBlock.Offset;

      for( int i = 0; i < data1.Length; i++ )
      {
        tmp = Math.Abs( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] );
        if( !double.IsNaN( tmp ) )
        {
          // For example, the differences 1, 4 and 2 give 4.
          if( tmp > value )
            value = tmp;

          valid++;
        }

        offset1 = offset1 + data1.Stride;
        offset2 = offset2 + data2.Stride;
      }

      // NaN is returned when there is no valid pair, so MinValue is never returned.
      if( valid != 0 )
        return value;
      else
        return Double.NaN;
    }

    /// <summary>
    /// Represents a power distance with arbitary power and root.
    /// </summary>
    [Serializable()]
    public class PowerDistance : ICloneable
    {
      #region Constructors
      /// <summary>
      /// Initializes a new power distance.
      /// </summary>
      public PowerDistance()
        : base()
      {
        // By default p = 2 and r = 2, which matches the Euclidean distance.
        p_ = 2.0;
        r_ = 2.0;
      }

      /// <summary>
      /// Initializes a new power distance with specified
      /// parameters.
      /// </summary>
      /// <param name="p">The power.</param>
      /// <param name="r">The root.</param>
      public PowerDistance( double p, double r )
        : base()
      {
        // p is applied to each difference and r is the root of the sum. p = 1 with r = 1 gives
        // city block, and p = r = 2 gives Euclidean.
        p_ = p;
        r_ = r;
      }

      #endregion

      #region Properties
      /// <summary>
      /// Gets or sets the power.
      /// </summary>
      public double P
      {
        get { return p_; }
        set { p_ = value; }
      }

      /// <summary>
      /// Gets or sets the root.
      /// </summary>
      public double R
      {
        get { return r_; }
        set { r_ = value; }
      }

      /// <summary>
      /// Gets the distance function.
      /// </summary>
      public Distance.Function Function
      {
        // The delegate is bound to this instance, so later changes to P or R affect delegates
        // already handed out.
        get { return new Distance.Function( GetDistance ); }
      }

      #endregion

      #region ICloneable Members

      /// <summary>
      /// Returns a deep copy of the power distance.
      /// </summary>
      /// <returns>The new copy.</returns>
      public object Clone()
      {
        // The copy keeps p and r but is a separate instance, so changing one does not affect the
        // other.
        return new Distance.PowerDistance( p_, r_ );
      }

      #endregion

      #region Misc
      /// <summary>
      /// Computes the power distance.
      /// </summary>
      /// <param name="data1">Vector.</param>
      /// <param name="data2">Vector.</param>
      /// <returns>Distance.</returns>
      /// <remarks>
      /// The two vectors must have the same length.  For elements in
      /// a pair of vectors for which at least one element is considered 
      /// missing (valid for either column type), both elements are excluded.
      /// </remarks>
      public double GetDistance( DoubleVector data1, DoubleVector data2 )
      {
        if( data1.Length != data2.Length )
          throw new MismatchedSizeException( StatsMsg.ArrayLengthError,
            data1.Length, data2.Length );

        double tmp;
        double value = 0.0;
        int valid = 0;

        int offset1 = data1.DataBlock.Offset;
        int offset2 = data2.DataBlock.Offset;

        for( int i = 0; i < data1.Length; i++ )
        {
          // The result is NaN when either element is NaN, and those pairs are skipped. For
          // example, with p = 3 a difference of 2 contributes 8.
          tmp = Math.Pow( Math.Abs( data1.DataBlock.Data[offset1] - data2.DataBlock.Data[offset2] ), p_ );
          if( !double.IsNaN( tmp ) )
          {
            value += tmp;
            valid++;
          }

          offset1 = offset1 + data1.Stride;
          offset2 = offset2 + data2.Stride;
        }

        // For example, with p = 3 and r = 3 the differences 1 and 2 give (1 + 8)^(1/3), which is
        // about 2.080. NaN is returned when no pair is valid.
        if( valid != 0 )
          return Math.Pow( value, 1.0 / r_ );
        else
          return double.NaN;
      }
      #endregion

      #region Persistence utility
      private double p_;
      private double r_;

      private const string P_KEY = "p";
      private const string R_KEY = "r";


      #endregion
    }

    /// <summary>
    /// Represents a measure of distance between two vectors.
    /// </summary>
    /// <param name="data1">vector</param>
    /// <param name="data2">vector</param>
    public delegate double Function( DoubleVector data1, DoubleVector data2 );
  }
}
