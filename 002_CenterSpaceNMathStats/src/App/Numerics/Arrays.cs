/*
 * Static helpers for int, double and bool arrays, plus an IntArrays instance that wraps an int
 * array so it can be printed. Most helpers build and return a new array and leave their input
 * alone. Fill, Reverse and both Shuffle overloads change the array they are given. Parse reads
 * text in the invariant culture, so results do not depend on the machine's regional settings, and
 * an IntArrays instance prints back the space-separated form that IntArrays.Parse reads.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Text;

using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;

namespace App.Numerics
{
  /// <summary>
  /// int[] utilities. An instance wraps an array for printing.
  /// </summary>
  internal class IntArrays
  {
    /// <summary>
    /// The array is held by reference, so later changes to it show up in ToString.
    /// </summary>
    int[] values_;

    internal IntArrays( int[] values ) { values_ = values; }

    /// <summary>
    /// The values separated by single spaces, the form that Parse reads back.
    /// </summary>
    public override string ToString()
    {
      StringBuilder sb = new StringBuilder();
      for (int i = 0; i < values_.Length; i++)
      {
        if (i > 0)
        {
          sb.Append( ' ' );
        }
        sb.Append( values_[i] );
      }
      return sb.ToString();
    }

    /// <summary>
    /// The values boxed as ints.
    /// </summary>
    internal static ICollection Convert( int[] values )
    {
      return new ArrayList( values );
    }

    internal static int Sum( int[] values )
    {
      int sum = 0;
      for (int i = 0; i < values.Length; i++)
      {
        // The sum is taken in the default unchecked context, so a total past Int32.MaxValue wraps
        // around rather than throwing.
        sum += values[i];
      }
      return sum;
    }

    internal static int[] Append( int[] values, int value )
    {
      // For example, {1, 2} with value 5 gives a new {1, 2, 5}.
      int[] result = new int[values.Length + 1];
      Array.Copy( values, result, values.Length );
      result[values.Length] = value;
      return result;
    }

    internal static int[] Clone( int[] values )
    {
      return (int[])values.Clone();
    }

    internal static int[] Create( int length, int value )
    {
      int[] result = new int[length];
      Fill( result, 0, length, value );
      return result;
    }

    internal static int[] FromCollection( ICollection items )
    {
      int[] result = new int[items.Count];
      int i = 0;
      foreach (object item in items)
      {
        // System.Convert rounds doubles to the nearest integer, and throws for items it cannot
        // convert or that fall outside Int32 range.
        result[i++] = System.Convert.ToInt32( item );
      }
      return result;
    }

    internal static int[] Parse( string[] strings )
    {
      int[] result = new int[strings.Length];
      for (int i = 0; i < strings.Length; i++)
      {
        result[i] = Int32.Parse( strings[i], CultureInfo.InvariantCulture );
      }
      return result;
    }

    /// <summary>
    /// 0, 1, ..., n - 1.
    /// </summary>
    internal static int[] Range( int n )
    {
      return Range( 0, n, 1 );
    }

    /// <summary>
    /// length values from start in steps of step: Range(2, 3, 2) is 2, 4, 6.
    /// </summary>
    internal static int[] Range( int start, int length, int step )
    {
      int[] result = new int[length];
      for (int i = 0; i < length; i++)
      {
        result[i] = start + i * step;
      }
      return result;
    }

    internal static int[] RemoveAt( int[] values, int index )
    {
      // Index must lie in 0 .. Length - 1. For example, {4, 5, 6} at index 1 copies {4}, then one
      // element from position 2, giving {4, 6}.
      int[] result = new int[values.Length - 1];
      Array.Copy( values, 0, result, 0, index );
      Array.Copy( values, index + 1, result, index, values.Length - index - 1 );
      return result;
    }

    /// <summary>
    /// The values at the subset's positions, in the subset's order.
    /// </summary>
    internal static int[] Select( int[] values, Subset subset )
    {
      int[] result = new int[subset.Length];
      for (int i = 0; i < result.Length; i++)
      {
        // Each subset element is a position in values, so any position past the end throws.
        result[i] = values[subset[i]];
      }
      return result;
    }

    internal static void Fill( int[] values, int start, int count, int value )
    {
      // Only start .. start + count - 1 is written, and that range must fit inside the array.
      for (int i = start; i < start + count; i++)
      {
        values[i] = value;
      }
    }

    internal static void Reverse( int[] values )
    {
      Array.Reverse( values );
    }

    internal static void Shuffle( int[] values )
    {
      // A fresh generator is made on each call, so pass one in to repeat a shuffle.
      Shuffle( values, new RandGenMTwist() );
    }

    /// <summary>
    /// Fisher-Yates shuffle in place: every ordering is equally likely.
    /// </summary>
    internal static void Shuffle( int[] values, RandGenMTwist random )
    {
      for (int i = values.Length - 1; i > 0; i--)
      {
        // Math.Min keeps j within 0 .. i. For example, at i = 3 a draw of 0.6 gives (int)2.4 = 2,
        // so positions 3 and 2 are swapped.
        int j = Math.Min( i, (int)(random.NextDouble() * (i + 1)) );
        int tmp = values[i];
        values[i] = values[j];
        values[j] = tmp;
      }
    }
  }

  /// <summary>
  /// double[] utilities.
  /// </summary>
  internal class DoubleArrays
  {
    internal static double Mean( double[] values )
    {
      double sum = 0;
      for (int i = 0; i < values.Length; i++)
      {
        sum += values[i];
      }
      // An empty array gives 0 / 0, which is NaN.
      return sum / values.Length;
    }

    /// <summary>
    /// Sample standard deviation (denominator n - 1).
    /// </summary>
    internal static double StandardDeviation( double[] values )
    {
      double mean = Mean( values );
      double sum = 0;
      for (int i = 0; i < values.Length; i++)
      {
        sum += (values[i] - mean) * (values[i] - mean);
      }
      // For example, {2, 4} has mean 3 and a squared sum of 2, giving sqrt(2 / 1), about 1.414. A
      // single value gives 0 / 0, which is NaN.
      return Math.Sqrt( sum / (values.Length - 1) );
    }

    internal static double[] Parse( string[] strings )
    {
      double[] result = new double[strings.Length];
      for (int i = 0; i < strings.Length; i++)
      {
        result[i] = Double.Parse( strings[i], CultureInfo.InvariantCulture );
      }
      return result;
    }

    /// <summary>
    /// The int values boxed as doubles.
    /// </summary>
    internal static ICollection Convert( int[] values )
    {
      ArrayList list = new ArrayList( values.Length );
      for (int i = 0; i < values.Length; i++)
      {
        // The cast comes before boxing, so the list holds boxed doubles, not boxed ints.
        list.Add( (double)values[i] );
      }
      return list;
    }
  }

  /// <summary>
  /// bool[] utilities.
  /// </summary>
  internal class BoolArrays
  {
    internal static int CountTrue( bool[] values )
    {
      int count = 0;
      for (int i = 0; i < values.Length; i++)
      {
        if (values[i])
        {
          count++;
        }
      }
      return count;
    }
  }
}
