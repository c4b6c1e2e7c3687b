using System;
using System.Collections;
using System.Text;

using CenterSpace.NMath.Stats;

namespace App.Numerics
{
  /// <summary>
  /// Turns collections into text, and selects and searches their elements.
  /// </summary>
  internal class CollectionFormatter
  {
    /// <summary>
    /// The elements' texts with the separator between them; a null element gives "".
    /// </summary>
    internal static string Join( ICollection items, string separator )
    {
      StringBuilder sb = new StringBuilder();
      bool first = true;
      foreach (object item in items)
      {
        if (!first)
        {
          sb.Append( separator );
        }
        sb.Append( item == null ? "" : item.ToString() );
        first = false;
      }
      return sb.ToString();
    }

    /// <summary>
    /// The header, then one "key" + separator + "value" entry per line when eachOnNewLine
    /// is set, else the entries separated by single spaces.
    /// </summary>
    internal static string joinElements( IDictionary dictionary, string header, string separator,
      bool eachOnNewLine )
    {
      StringBuilder sb = new StringBuilder( header );
      bool first = true;
      foreach (DictionaryEntry entry in dictionary)
      {
        if (!first && !eachOnNewLine)
        {
          sb.Append( ' ' );
        }
        sb.Append( entry.Key ).Append( separator ).Append( entry.Value );
        if (eachOnNewLine)
        {
          sb.Append( Environment.NewLine );
        }
        first = false;
      }
      return sb.ToString();
    }

    /// <summary>
    /// A new list of the elements at the subset's positions, in the subset's order.
    /// </summary>
    internal static ArrayList CloneBySubset( ArrayList list, Subset subset )
    {
      ArrayList result = new ArrayList( subset.Length );
      for (int i = 0; i < subset.Length; i++)
      {
        result.Add( list[subset[i]] );
      }
      return result;
    }

    /// <summary>
    /// Position of the first occurrence of value, or -1.
    /// </summary>
    internal static int IndexOf( int[] values, int value )
    {
      return Array.IndexOf( values, value );
    }
  }

  /// <summary>
  /// Formats doubles.
  /// </summary>
  internal class DoubleFormatter
  {
    /// <summary>
    /// The value in the given .NET numeric format; an empty or null format gives the
    /// default form.
    /// </summary>
    internal static string Format( double value, string format )
    {
      return String.IsNullOrEmpty( format ) ? value.ToString() : value.ToString( format );
    }
  }
}
