using System;

using CenterSpace.NMath.Core;
using App.Numerics;

namespace CenterSpace.NMath.Stats {

  /// <summary>
  /// Contains functions for double data.
  /// </summary>
  public partial class StatsFunctions : NMathFunctions {

    /// <summary>
    /// Computes the specified quartile of data.
    /// </summary>
    /// <param name="data">The data to analyze as a <see cref="DoubleVector"/>.</param>
    /// <param name="quartile">The quartile to compute.</param>
    /// <returns>The specified quartile.</returns>
    /// <remarks>
    /// <para>
    /// The <paramref name="quartile"/> parameter is an integer in the range 0 to 4,
    /// where 0 is the first quartile, 1 is the second quartile (also the 0.25 quantile,
    /// or 25th percentile), 2 is the third quartile (also the 0.5 quantile, or 50th
    /// percentile), 3 is the fourth quartile (also the 0.75 quantile, or 75th percentile),
    /// and 4 is the sample maximum (also the 1.0 quantile, or 100th percentile).
    /// </para>
    /// </remarks>
    public static double Quartile( DoubleVector data, int quartile ) {
      // The range check runs before the extremes, so quartile -1 or 5 throws even where MinValue
      // or MaxValue would succeed. Quartiles 0 and 4 return the extremes without sorting.
      if ( quartile < 0 || quartile > 4 ) {
        throw new InvalidArgumentException( ResourceStrings.Messages.GetString( 39225 ) );
      }
      else if ( quartile == 0 ) {
        return MinValue( data );
      }
      else if ( quartile == 4 ) {
        return MaxValue( data );
      }
      DoubleVector sortedData = Sort( data );
      // The cast keeps quartile/4 from being integer division, which would make quartiles 1 to 3
      // all index 0. Example: 6 values, quartile 3 gives 0.75*5 = 3.75. With an empty sample,
      // Length-1 is -1 and the index is negative.
      double interpolatedIndex = ( (double)quartile/4 )*( sortedData.Length-1 );
      int index1 = (int)Math.Floor( interpolatedIndex );
      int index2 = (int)Math.Ceiling( interpolatedIndex );
      // A whole index, e.g. quartile 1 of 5 values giving 0.25*4 = 1.0, makes floor and ceiling
      // equal, and the element is returned as is.
      if ( index1 == index2 ) {
        return sortedData[index1];
      }
      else {
        // Linear interpolation between the two neighbouring order statistics. For sorted {10, 20,
        // 30, 40, 50, 60}, quartile 3 gives 40 + 0.75*(50-40) = 47.5, and quartile 2 gives 30 +
        // 0.5*(40-30) = 35.
        return sortedData[index1] + ( (double)interpolatedIndex-index1 )*
          ( sortedData[index2]-sortedData[index1] );
      }      
    }

    /// <summary>
    /// Computes the specified quartile of data.
    /// </summary>
    /// <param name="data">The data to analyze as a <see cref="T:System.double[]"/>.</param>
    /// <param name="quartile">The quartile to compute.</param>
    /// <returns>The specified quartile.</returns>
    /// <overloads>
    /// <summary>
    /// Computes the specified quartile of data.
    /// </summary>
    /// </overloads>
    /// <remarks>    
    /// <para>
    /// The <paramref name="quartile"/> parameter is an integer in the range 0 to 4,
    /// where 0 is the first quartile, 1 is the second quartile (also the 0.25 quantile,
    /// or 25th percentile), 2 is the third quartile (also the 0.5 quantile, or 50th
    /// percentile), 3 is the fourth quartile (also the 0.75 quantile, or 75th percentile),
    /// and 4 is the sample maximum (also the 1.0 quantile, or 100th percentile).
    /// </para>
    /// </remarks>
    public static double Quartile( double[] data, int quartile ) {
      if ( quartile < 0 || quartile > 4 ) {
        throw new InvalidArgumentException( ResourceStrings.Messages.GetString( 39225 ) );
      }
      else if ( quartile == 0 ) {
        return MinValue( data );
      }
      else if ( quartile == 4 ) {
        return MaxValue( data );
      }
      double[] sortedData = Sort( data );
      double interpolatedIndex = ( (double)quartile/4 )*( sortedData.Length-1 );
      int index1 = (int)Math.Floor( interpolatedIndex );
      int index2 = (int)Math.Ceiling( interpolatedIndex );
      if ( index1 == index2 ) {
        return sortedData[index1];
      }
      else {
        return sortedData[index1] + ( (double)interpolatedIndex-index1 )*
          ( sortedData[index2]-sortedData[index1] );
      }      
    }

    /// <summary>
    /// Computes the specified quartile of data.
    /// </summary>
    /// <param name="data">The data to analyze as a <see cref="T:System.int[]"/>.</param>
    /// <param name="quartile">The quartile to compute.</param>
    /// <returns>The specified quartile.</returns>
    /// <remarks>    
    /// <para>
    /// The <paramref name="quartile"/> parameter is an integer in the range 0 to 4,
    /// where 0 is the first quartile, 1 is the second quartile (also the 0.25 quantile,
    /// or 25th percentile), 2 is the third quartile (also the 0.5 quantile, or 50th
    /// percentile), 3 is the fourth quartile (also the 0.75 quantile, or 75th percentile),
    /// and 4 is the sample maximum (also the 1.0 quantile, or 100th percentile).
    /// </para>
    /// </remarks>
    public static double Quartile( int[] data, int quartile ) {
      if ( quartile < 0 || quartile > 4 ) {
        throw new InvalidArgumentException( ResourceStrings.Messages.GetString( 39225 ) );
      }
      else if ( quartile == 0 ) {
        return MinValue( data );
      }
      else if ( quartile == 4 ) {
        return MaxValue( data );
      }
      int[] sortedData = Sort( data );
      // Same index rule as the double overloads. The int elements become double only in the
      // returned value.
      double interpolatedIndex = ( (double)quartile/4 )*( sortedData.Length-1 );
      int index1 = (int)Math.Floor( interpolatedIndex );
      int index2 = (int)Math.Ceiling( interpolatedIndex );
      if ( index1 == index2 ) {
        return sortedData[index1];
      }
      else {
        // The neighbour difference is computed in int arithmetic and is widened to double only by
        // the multiply.
        return sortedData[index1] + ( (double)interpolatedIndex-index1 )*
          ( sortedData[index2]-sortedData[index1] );
      }      
    }

    /// <summary>
    /// Computes the specified quartile of data.
    /// </summary>
    /// <param name="data">The data to analyze as an <see cref="IDFColumn"/>.</param>
    /// <param name="quartile">The quartile to compute.</param>
    /// <returns>The specified quartile.</returns>
    /// <remarks>
    /// <para>
    /// The <paramref name="quartile"/> parameter is an integer in the range 0 to 4,
    /// where 0 is the first quartile, 1 is the second quartile (also the 0.25 quantile,
    /// or 25th percentile), 2 is the third quartile (also the 0.5 quantile, or 50th
    /// percentile), 3 is the fourth quartile (also the 0.75 quantile, or 75th percentile),
    /// and 4 is the sample maximum (also the 1.0 quantile, or 100th percentile).
    /// </para>
    /// </remarks>
    public static double Quartile( IDFColumn data, int quartile ) {
      if ( quartile < 0 || quartile > 4 ) {
        throw new InvalidArgumentException( ResourceStrings.Messages.GetString( 39225 ) );
      }
      else if ( quartile == 0 ) {
        return MinValue( data );
      }
      else if ( quartile == 4 ) {
        return MaxValue( data );
      }
      if ( data is DFNumericColumn ) {
        // The cast requires Sort to return a column of the same concrete type as its input. Any
        // other type throws InvalidCastException here.
        DFNumericColumn sortedData = (DFNumericColumn)Sort( data );
        // Count plays the role of Length. The interpolation is the same as for vectors and arrays.
        double interpolatedIndex = ( (double)quartile/4 )*( sortedData.Count-1 );
        int index1 = (int)Math.Floor( interpolatedIndex );
        int index2 = (int)Math.Ceiling( interpolatedIndex );
        if ( index1 == index2 ) {
          return sortedData[index1];
        }
        else {
          return sortedData[index1] + ( (double)interpolatedIndex-index1 )*
            ( sortedData[index2]-sortedData[index1] );
        }
      }
      else if ( data is DFIntColumn ) {
        // The cast requires Sort to return a DFIntColumn for a DFIntColumn input.
        DFIntColumn sortedData = (DFIntColumn)Sort( data );
        double interpolatedIndex = ( (double)quartile/4 )*( sortedData.Count-1 );
        int index1 = (int)Math.Floor( interpolatedIndex );
        int index2 = (int)Math.Ceiling( interpolatedIndex );
        if ( index1 == index2 ) {
          return sortedData[index1];
        }
        else {
          return sortedData[index1] + ( (double)interpolatedIndex-index1 )*
            ( sortedData[index2]-sortedData[index1] );
        }
      }
      else {
        // Any other column type is converted element by element and handed to the double[]
        // overload. The result therefore equals the quartile of the converted values.
        double[] arr = new double[data.Count];
        try {
          for ( int i = 0; i < arr.Length; i++ ) {
            arr[i] = ConvertToDouble( data[i] );
          }
        }
        catch ( FormatException e ) {
          string msg = ResourceStrings.Messages.GetString( 39304 );
          throw new DataConversionException( msg, DoubleType, e );
        }
        return Quartile( arr, quartile );
      }     
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">A <see cref="T:DoubleVector"/>.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    /// <remarks>The values are ranked in non-descending order.</remarks>
    public static int Rank( DoubleVector data, double val ) {
      // The order comes from the shared StatsSettings.Sorting, so the result of this overload
      // follows that setting.
      return Rank( data, val, StatsSettings.Sorting );
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">A <see cref="T:DoubleVector"/>.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <param name="order">Sort order: ascending, descending, or unknown.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    public static int Rank( DoubleVector data, double val, SortingType order ) {
      // Every order other than Descending, including unknown, ranks ascending.
      if ( order == SortingType.Descending ) {
        DoubleVector sortedData = Sort( data, SortingType.Descending );
        return FindRankDescending( sortedData, 0, data.Length-1, val );
      }
      else {
        DoubleVector sortedData = Sort( data, SortingType.Ascending );
        return FindRankAscending( sortedData, 0, data.Length-1, val );
      }
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">An array of doubles.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    /// <remarks>The values are ranked in non-descending order.</remarks>
    public static int Rank( double[] data, double val ) {
      // The order comes from the shared StatsSettings.Sorting.
      return Rank( data, val, StatsSettings.Sorting );
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">An array of doubles.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <param name="order">Sort order: ascending, descending, or unknown.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    public static int Rank( double[] data, double val, SortingType order ) {
      // Every order other than Descending ranks ascending.
      if ( order == SortingType.Descending ) {
        double[] sortedData = Sort( data, SortingType.Descending );
        return FindRankDescending( sortedData, 0, data.Length-1, val );
      }
      else {
        double[] sortedData = Sort( data, SortingType.Ascending );
        return FindRankAscending( sortedData, 0, data.Length-1, val );
      }      
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">An array of integers.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    /// <remarks>The values are ranked in non-descending order.</remarks>
    public static int Rank( int[] data, double val ) {
      // The order comes from the shared StatsSettings.Sorting.
      return Rank( data, val, StatsSettings.Sorting );
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">An array of integers.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <param name="order">Sort order: ascending, descending, or unknown.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    public static int Rank( int[] data, double val, SortingType order ) {
      // Every order other than Descending ranks ascending.
      if ( order == SortingType.Descending ) {
        int[] sortedData = Sort( data, SortingType.Descending );
        return FindRankDescending( sortedData, 0, data.Length-1, val );
      }
      else {
        int[] sortedData = Sort( data, SortingType.Ascending );
        return FindRankAscending( sortedData, 0, data.Length-1, val );
      }
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the <see cref="IDFColumn"/>
    /// sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/>.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    /// <remarks>The values are ranked in non-descending order.</remarks>
    public static int Rank( IDFColumn data, double val ) {
      // The order comes from the shared StatsSettings.Sorting.
      return Rank( data, val, StatsSettings.Sorting );
    }

    /// <summary>
    /// Returns the relative order 
    /// of the element <paramref name="val"/> in the <see cref="IDFColumn"/>
    /// sample <paramref name="data"/>. 
    /// </summary>
    /// <param name="data">An <see cref="IDFColumn"/>.</param>
    /// <param name="val">An element in <paramref name="data"/>.</param>
    /// <param name="order">Sort order: ascending, descending, or unknown.</param>
    /// <returns>The relative order of the element <paramref name="val"/> in the sample 
    /// <paramref name="data"/>.</returns>
    public static int Rank( IDFColumn data, double val, SortingType order ) {
      // Numeric and int columns are searched in place after sorting. Other column types are
      // converted to a double array and ranked by that overload.
      if ( data is DFNumericColumn ) {
        if ( order == SortingType.Descending ) {
          DFNumericColumn sortedData = (DFNumericColumn)Sort( data, SortingType.Descending );
          return FindRankDescending( sortedData, 0, data.Count-1, val );
        }
        else {
          DFNumericColumn sortedData = (DFNumericColumn)Sort( data, SortingType.Ascending );
          return FindRankAscending( sortedData, 0, data.Count-1, val );
        }
      }
      else if ( data is DFIntColumn ) {
        if ( order == SortingType.Descending ) {
          DFIntColumn sortedData = (DFIntColumn)Sort( data, SortingType.Descending );
          return FindRankDescending( sortedData, 0, data.Count-1, val );
        }
        else {
          DFIntColumn sortedData = (DFIntColumn)Sort( data, SortingType.Ascending );
          return FindRankAscending( sortedData, 0, data.Count-1, val );
        }
      }
      else {
        double[] arr = new double[data.Count];
        try {
          for ( int i = 0; i < arr.Length; i++ ) {
            arr[i] = ConvertToDouble( data[i] );
          }      
          // The call sits inside the try, so a conversion failure anywhere in the loop becomes a
          // DataConversionException before any ranking is done.
          return Rank( arr, val, order );
        }
        catch ( FormatException e ) {
          string msg = ResourceStrings.Messages.GetString( 39321 );
          throw new DataConversionException( msg, DoubleType, e );
        }
      }      
    }


    #region Helper Functions

    /// <summary>
    /// Descending counterpart of the ascending search. The data must be sorted descending, and the
    /// rank is the position of the first element not greater than val, or endIndex+2 if none is.
    /// For {7, 3, 3, 1}: val 3 gives 2, val 8 gives 1, val 0 gives 5.
    /// </summary>
    private static int FindRankDescending( DoubleVector data, int startIndex, int endIndex, double val ) {
      // The recursion never produces a one-element range, so this case is reached only for a
      // one-element sample. It is also reached for an empty one, when endIndex is -1.
      if ( endIndex <= startIndex ) {
        return val >= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // This two-element case is required, not just a shortcut. With endIndex == startIndex+1 the
      // midpoint equals startIndex, so the call on (midIndex, endIndex) would get the same range
      // again and the recursion would never end.
      if ( endIndex == startIndex+1 ) {
        if ( val >= data[startIndex] )
          return startIndex+1;
        else if ( val < data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      // Both halves keep midIndex, so a range shrinks only while it holds three or more elements.
      // The one- and two-element cases above end the search.
      int midIndex = ( startIndex+endIndex )/2;

      if ( val >= data[midIndex] ) {
        return FindRankDescending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankDescending( data, midIndex, endIndex, val );
      }
    }

    /// <summary>
    /// Returns the 1-based rank of val within data[startIndex..endIndex], which must already be
    /// sorted ascending. The rank is the position of the first element not less than val, or
    /// endIndex+2 when val exceeds them all. Ties take the lowest position. For {1, 3, 3, 7}: val 3
    /// gives 2, val 4 gives 4, val 0 gives 1, val 8 gives 5.
    /// </summary>
    private static int FindRankAscending( DoubleVector data, int startIndex, int endIndex, double val ) {
      // The recursion never produces a one-element range, so this case is reached only when the
      // whole sample has one element. It is also reached with none, when endIndex is -1 and
      // element startIndex is still read.
      if ( endIndex <= startIndex ) {
        return val <= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case for the same reason as the descending search:
      // the midpoint of two adjacent indices is startIndex, so the upper half would repeat the
      // range.
      if ( endIndex == startIndex+1 ) {
        if ( val <= data[startIndex] )
          return startIndex+1;
        else if ( val > data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val <= data[midIndex] ) {
        return FindRankAscending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankAscending( data, midIndex, endIndex, val );
      }
    }


    private static int FindRankDescending( double[] data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val >= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val >= data[startIndex] )
          return startIndex+1;
        else if ( val < data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val >= data[midIndex] ) {
        return FindRankDescending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankDescending( data, midIndex, endIndex, val );
      }
    }

    private static int FindRankAscending( double[] data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val <= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val <= data[startIndex] )
          return startIndex+1;
        else if ( val > data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val <= data[midIndex] ) {
        return FindRankAscending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankAscending( data, midIndex, endIndex, val );
      }
    }

    private static int FindRankDescending( int[] data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val >= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val >= data[startIndex] )
          return startIndex+1;
        else if ( val < data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val >= data[midIndex] ) {
        return FindRankDescending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankDescending( data, midIndex, endIndex, val );
      }
    }

    /// <summary>
    /// Elements are widened to double before comparing, so a fractional val ranks between
    /// neighbouring integers. For {1, 2, 4}, val 2.5 gives 3.
    /// </summary>
    private static int FindRankAscending( int[] data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val <= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val <= data[startIndex] )
          return startIndex+1;
        else if ( val > data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val <= data[midIndex] ) {
        return FindRankAscending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankAscending( data, midIndex, endIndex, val );
      }
    }


    private static int FindRankDescending( DFNumericColumn data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val >= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val >= data[startIndex] )
          return startIndex+1;
        else if ( val < data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val >= data[midIndex] ) {
        return FindRankDescending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankDescending( data, midIndex, endIndex, val );
      }
    }

    private static int FindRankAscending( DFNumericColumn data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val <= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val <= data[startIndex] )
          return startIndex+1;
        else if ( val > data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val <= data[midIndex] ) {
        return FindRankAscending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankAscending( data, midIndex, endIndex, val );
      }
    }

    private static int FindRankDescending( DFIntColumn data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val >= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val >= data[startIndex] )
          return startIndex+1;
        else if ( val < data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val >= data[midIndex] ) {
        return FindRankDescending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankDescending( data, midIndex, endIndex, val );
      }
    }

    private static int FindRankAscending( DFIntColumn data, int startIndex, int endIndex, double val ) {
      if ( endIndex <= startIndex ) {
        return val <= data[startIndex] ? startIndex+1 : startIndex+2;
      }
      // The recursion needs this two-element case, since the upper half of two adjacent indices is
      // the same range.
      if ( endIndex == startIndex+1 ) {
        if ( val <= data[startIndex] )
          return startIndex+1;
        else if ( val > data[endIndex] ) {
          return endIndex+2;
        }
        else
          return endIndex+1;
      }

      int midIndex = ( startIndex+endIndex )/2;

      if ( val <= data[midIndex] ) {
        return FindRankAscending( data, startIndex, midIndex, val );
      }
      else {
        return FindRankAscending( data, midIndex, endIndex, val );
      }
    }

    private static int FindRankDescending( IDFColumn data, int startIndex, int endIndex, double val ) {
      try {
        if ( endIndex <= startIndex ) {
          return val >= ConvertToDouble( data[startIndex] ) ? startIndex+1 : startIndex+2;
        }
        if ( endIndex == startIndex+1 ) {
          if ( val >= ConvertToDouble( data[startIndex] ) ) {
            return startIndex+1;
          }
          else if ( val < ConvertToDouble( data[endIndex] ) ) {
            return endIndex+2;
          }
          else
            return endIndex+1;
        }

        int midIndex = ( startIndex+endIndex )/2;

        if ( val >= ConvertToDouble( data[midIndex] ) ) {
          return FindRankDescending( data, startIndex, midIndex, val );
        }
        else {
          return FindRankDescending( data, midIndex, endIndex, val );
        }
      }
      catch ( FormatException e ) {
        string msg = ResourceStrings.Messages.GetString( 39321 );
        throw new DataConversionException( msg, DoubleType, e );
      }
    }

    private static int FindRankAscending( IDFColumn data, int startIndex, int endIndex, double val ) {
      try {
        if ( endIndex <= startIndex ) {
          return val <= ConvertToDouble( data[startIndex] ) ? startIndex+1 : startIndex+2;
        }
        if ( endIndex == startIndex+1 ) {
          if ( val <= ConvertToDouble( data[startIndex] ) ) {
            return startIndex+1;
          }
          else if ( val > ConvertToDouble( data[endIndex] ) ) {
            return endIndex+2;
          }
          else
            return endIndex+1;
        }

        int midIndex = ( startIndex+endIndex )/2;

        if ( val <= ConvertToDouble( data[midIndex] ) ) {
          return FindRankAscending( data, startIndex, midIndex, val );
        }
        else {
          return FindRankAscending( data, midIndex, endIndex, val );
        }
      }
      catch ( FormatException e ) {
        string msg = ResourceStrings.Messages.GetString( 39321 );
        throw new DataConversionException( msg, DoubleType, e );
      }
    }

    #endregion


  }

}
