/*
 * Holds an immutable-by-convention array of strings that can serve as a hash key and a sort key,
 * along with a set of static helpers for building, reshaping, splitting and reading string arrays.
 * Equals, CompareTo and GetHashCode all work on the wrapped array: Equals delegates to
 * ArrayEquals, CompareTo to CompareArrays, and the hash is built once from the joined contents.
 * The static helpers call each other. Reverse relies on CopyArray, ReadTokens on Tokenize, and
 * FilterTokens chains Tokenize into SelectBySubset. No helper keeps state between calls.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;

namespace App.Numerics 
{
internal class StringSequence : IComparable
{
  /// <summary>
  /// The array is stored by reference, so later changes made through the caller's array or through
  /// AsArray show up in Equals and CompareTo.
  /// </summary>
  string[] strings_;
  /// <summary>
  /// -1 means the hash is not computed yet. Once GetHashCode runs, the contents must stay unchanged
  /// or the cached value goes stale.
  /// </summary>
  int hashCode_ = -1;

  internal StringSequence( string[] strings ) { strings_ = strings; }
  /// <summary>
  /// Sorting is done in place, so the caller's own array is reordered as well.
  /// </summary>
  internal StringSequence( string[] strings, bool sortEm ) 
  { 
    strings_ = strings; 
    if (sortEm) Array.Sort<string>(strings_); 
  }

  /// <summary>
  /// A null item adds nothing after the prefix, because concatenating a null string gives the empty
  /// string. For example, prefix "x" over {1, null} gives {"x1", "x"}.
  /// </summary>
  internal static string[] PrefixEach( string prefix, ICollection items )
  {
    StringList list = new StringList();
    IEnumerator e = items.GetEnumerator();
    while (e.MoveNext())
    {
      object item = e.Current;
      list.Add( prefix + (item == null ? null : item.ToString()) );
    }
    return list.ToArray();
  }

  internal static string[] SuffixEach( ICollection items, string suffix )
  {
    StringList list = new StringList();
    IEnumerator e = items.GetEnumerator();
    while (e.MoveNext())
    {
      object item = e.Current;
      list.Add( (item == null ? null : item.ToString()) + suffix );
    }
    return list.ToArray();
  }

  /// <summary>
  /// The elements are read from a copy, because writing in place would overwrite slots that are
  /// still needed. For example, {a,b,c} becomes {c,b,a}.
  /// </summary>
  internal static void Reverse( string[] strings )
  {
    string[] copy = CopyArray( strings );
    for (int i = 0; i < strings.Length; i++)
    {
      strings[i] = copy[strings.Length - i - 1];
    }
  }

  /// <summary>
  /// The three "no filter" cases return the same array instance rather than a copy. Regex.Match
  /// finds a match anywhere in the string unless the pattern is anchored.
  /// </summary>
  internal static string[] FilterByRegex( string[] strings, string pattern )
  {
    if (pattern == "" || pattern == null || pattern == Messages.GetString( 18520 ))
    {
      return strings;
    }
    try
    {
      StringList list = new StringList();
      for (int i = 0; i < strings.Length; i++)
      {
        if (Regex.Match( strings[i], pattern ).Success)
        {
          list.Add( strings[i] );
        }
      }
      return list.ToArray();
    }
    catch (Exception)
    {
      return new string[0];
    }
  }

  /// <summary>
  /// Matching uses string value equality, so a null oldValue replaces null elements. The return
  /// value is the number of elements replaced.
  /// </summary>
  internal static int ReplaceAll( string[] strings, string oldValue, string newValue )
  {
    int count = 0;
    for (int i = 0; i < strings.Length; i++)
    {
      if (strings[i] == oldValue)
      {
        strings[i] = newValue;
        count++;
      }
    }
    return count;
  }

  internal static void ToLowerCase( string[] strings )
  {
    for (int i = 0; i < strings.Length; i++)
    {
      strings[i] = strings[i].ToLower();
    }
  }

  internal static void ToUpperCase( string[] strings )
  {
    for (int i = 0; i < strings.Length; i++)
    {
      strings[i] = strings[i].ToUpper();
    }
  }

  /// <summary>
  /// The separator goes only between elements, so {"a","b","c"} with "," gives "a,b,c". An empty
  /// array gives "".
  /// </summary>
  internal static string Join( string[] strings, string separator )
  {
    StringBuilder sb = new StringBuilder();
    for (int i = 0; i < strings.Length - 1; i++)
    {
      sb.Append( strings[i] );
      sb.Append( separator );
    }
    if (strings.Length != 0)
    {
      sb.Append( strings[strings.Length - 1] );
    }
    return sb.ToString();
  }

  internal static string Join( string[] strings )
  {
    return Join( strings, Messages.GetString( 10664 ) );
  }

  /// <summary>
  /// Elements are compared by value with ==, so two null elements count as equal.
  /// </summary>
  internal static bool ArrayEquals( string[] first, string[] second )
  {
    if (first.Length != second.Length)
    {
      return false;
    }
    for (int i = 0; i < first.Length; i++)
    {
      if (first[i] != second[i])
      {
        return false;
      }
    }
    return true;
  }

  /// <summary>
  /// The ordering is lexicographic and uses culture-sensitive string.CompareTo. When one array is a
  /// prefix of the other, the shorter one sorts first: {"a"} against {"a","b"} gives -1.
  /// </summary>
  internal static int CompareArrays( string[] first, string[] second )
  {
    int firstLength = first.Length;
    int secondLength = second.Length;
    int common = Math.Min( firstLength, secondLength );
    for (int i = 0; i < common; i++)
    {
      int result = first[i].CompareTo( second[i] );
      if (result != 0)
      {
        return result;
      }
    }
    if (firstLength > secondLength)
    {
      return 1;
    }
    if (firstLength < secondLength)
    {
      return -1;
    }
    return 0;
  }

  internal static string[] CreateFilled( int length, string value )
  {
    string[] result = new string[length];
    for (int i = 0; i < length; i++)
    {
      result[i] = value;
    }
    return result;
  }

  internal static string[] ToStringArray( ICollection items )
  {
    string[] result = new string[items.Count];
    IEnumerator e = items.GetEnumerator();
    int i = 0;
    while (e.MoveNext())
    {
      result[i++] = e.Current.ToString();
    }
    return result;
  }

  /// <summary>
  /// skip must not exceed items.Count, because the result length is Count minus skip.
  /// </summary>
  internal static string[] ToStringArrayAfterSkip( int skip, ICollection items )
  {
    string[] result = new string[items.Count - skip];
    IEnumerator e = items.GetEnumerator();
    int i = 0;
    int position = 0;
    while (e.MoveNext())
    {
      if (position++ >= skip)
      {
        result[i++] = e.Current.ToString();
      }
    }
    return result;
  }

  /// <summary>
  /// Copying stops after length items. If fewer items remain after skip, the tail of the result
  /// stays null. For example, skip 3 and length 4 over five items gives two strings and then two
  /// nulls.
  /// </summary>
  internal static string[] ToStringArrayRange( int skip, int length, ICollection items )
  {
    string[] result = new string[length];
    IEnumerator e = items.GetEnumerator();
    int i = 0;
    int position = 0;
    while (e.MoveNext())
    {
      if (position++ >= skip)
      {
        if (i == length)
        {
          break;
        }
        result[i++] = e.Current.ToString();
      }
    }
    return result;
  }

  internal static string[] FormatAll( double[] values, string format )
  {
    string[] result = new string[values.Length];
    for (int i = 0; i < values.Length; i++)
    {
      result[i] = DoubleFormatter.Format( values[i], format );
    }
    return result;
  }

  internal static string[] Concatenate( string[] first, string[] second )
  {
    string[] result = new string[first.Length + second.Length];
    Array.Copy( first, 0, result, 0, first.Length );
    Array.Copy( second, 0, result, first.Length, second.Length );
    return result;
  }

  /// <summary>
  /// The caller's variable is replaced with a new, shorter array. An empty array throws when
  /// element 0 is read.
  /// </summary>
  internal static string PopFirst( ref string[] strings )
  {
    string first = strings[0];
    string[] rest = new string[strings.Length - 1];
    Array.Copy( strings, 1, rest, 0, rest.Length );
    strings = rest;
    return first;
  }

  /// <summary>
  /// The last element is removed and returned, and the caller's variable is replaced with an array
  /// one shorter.
  /// </summary>
  internal static string PopLast( ref string[] strings, int length )
  {
    string last = strings[strings.Length - 1];
    string[] rest = new string[strings.Length - 1];
    Array.Copy( strings, 0, rest, 0, rest.Length );
    strings = rest;
    return last;
  }

  internal static string[] CopyArray( string[] strings )
  {
    if (strings == null)
    {
      return null;
    }
    string[] copy = new string[strings.Length];
    Array.Copy( strings, copy, strings.Length );
    return copy;
  }

  internal static void SetAll( string[] strings, string value )
  {
    for (int i = 0; i < strings.Length; i++)
    {
      strings[i] = value;
    }
  }

  /// <summary>
  /// The result follows the order of the subset's indices, not the order of the source array. Each
  /// index must be within the bounds of strings.
  /// </summary>
  internal static string[] SelectBySubset( string[] strings, Subset subset )
  {
    string[] result = new string[subset.Length];
    int[] indices = subset.Indices;
    for (int i = 0; i < indices.Length; i++)
    {
      result[i] = strings[indices[i]];
    }
    return result;
  }

  internal static int CountMatching( string[] strings, StringCriterion criterion )
  {
    int count = 0;
    for (int i = 0; i < strings.Length; i++)
    {
      if (criterion.Matches( strings[i] ))
      {
        count++;
      }
    }
    return count;
  }

  /// <summary>
  /// Duplicates collapse because the strings become the keys of a Set, and those keys are then read
  /// back as strings.
  /// </summary>
  internal static string[] UniqueValues( string[] strings )
  {
    Set set = new Set( (ICollection)strings, LoadState.Idle );
    return ToStringArray( set.Keys );
  }

  internal static string[] Tokenize( string text )
  {
    return Tokenize( text, Messages.GetString( 20835 ) );
  }

  /// <summary>
  /// Each pass skips leading delimiters, then measures a run of non-delimiter characters and stores
  /// it trimmed. For example, "a, b,,c" with delimiters "," gives {"a","b","c"}. Empty runs add no
  /// token.
  /// </summary>
  internal static string[] Tokenize( string text, string delimiters )
  {
    StringList list = new StringList();
    int pos = 0;
    while (pos < text.Length)
    {
      int length = 0;
      while (pos < text.Length && delimiters.IndexOf( text[pos] ) >= 0)
      {
        pos++;
      }
      while (pos < text.Length && delimiters.IndexOf( text[pos] ) < 0)
      {
        length++;
        pos++;
      }
      if (length > 0)
      {
        string token = text.Substring( pos - length, length );
        list.Add( token.Trim() );
      }
      while (pos < text.Length - 1 && delimiters.IndexOf( text[pos] ) >= 0)
      {
        pos++;
      }
    }
    return list.ToArray();
  }

  /// <summary>
  /// Text matching the pattern is deleted first, then the remainder is tokenized. Only tokens that
  /// contain the message string are kept.
  /// </summary>
  internal static string[] FilterTokens( string text )
  {
    string pattern = Messages.GetString( 20844 );
    string[] tokens = Tokenize( Regex.Replace( text, pattern, string.Empty ), Messages.GetString( 18517 ) );
    IntList indices = new IntList();
    for (int i = 0; i < tokens.Length; i++)
    {
      if (tokens[i].IndexOf( Messages.GetString( 18048 ) ) >= 0)
      {
        indices.Add( i );
      }
    }
    return SelectBySubset( tokens, new Subset( indices.ToArray() ) );
  }

  /// <summary>
  /// The first pass marks every character of each balanced parenthesized span, including the
  /// brackets, and tracks nesting depth. The second pass tokenizes as Tokenize does but ignores
  /// delimiters that are marked. For example, "f(a,b),c" with "," gives {"f(a,b)","c"}. An opening
  /// '(' with no matching ')' marks nothing.
  /// </summary>
  internal static string[] SplitOutsideParentheses( string text, string delimiters )
  {
    bool[] inParens = new bool[text.Length];
    for (int i = 0; i < inParens.Length; i++)
    {
      if (text[i] == '(')
      {
        int depth = 0;
        int start = i;
        i++;
        for (; i < inParens.Length; i++)
        {
          if (text[i] == '(')
          {
            depth++;
          }
          if (text[i] == ')')
          {
            if (depth == 0)
            {
              break;
            }
            depth--;
          }
        }
        // i equals the array length only when the scan ran off the end without finding a match.
        if (i < inParens.Length)
        {
          for (int j = start; j <= i; j++)
          {
            inParens[j] = true;
          }
        }
      }
    }

    StringList list = new StringList();
    int pos = 0;
    while (pos < text.Length)
    {
      int length = 0;
      while (pos < text.Length && !inParens[pos] && delimiters.IndexOf( text[pos] ) >= 0)
      {
        pos++;
      }
      while (pos < text.Length && (delimiters.IndexOf( text[pos] ) < 0 || inParens[pos]))
      {
        length++;
        pos++;
      }
      if (length > 0)
      {
        string token = text.Substring( pos - length, length );
        list.Add( token.Trim() );
      }
      while (pos < text.Length - 1 && !inParens[pos] && delimiters.IndexOf( text[pos] ) >= 0)
      {
        pos++;
      }
    }
    return list.ToArray();
  }

  internal static string[] SplitOutsideParentheses( string text )
  {
    string delimiters = Messages.GetString( 20835 );
    return SplitOutsideParentheses( text, delimiters );
  }

  /// <summary>
  /// Strings that fit are padded with spaces to exactly width. Longer strings are either cut, or
  /// cut and tagged with their 1-based position. For example, with width 5 the third string
  /// "abcdefg" becomes "abcd3".
  /// </summary>
  internal static void FitToWidth( string[] strings, int width, bool truncate )
  {
    int number = 1;
    for (int i = 0; i < strings.Length; i++)
    {
      string s = strings[i];
      if (strings[i].Length <= width)
      {
        strings[i] = s.PadRight( width, ' ' );
      }
      else if (truncate)
      {
        strings[i] = s.Substring( 0, width );
      }
      else
      {
        // number advances for every string, not only for shortened ones, so the tag always equals
        // the index plus 1.
        string suffix = number.ToString();
        if (suffix.Length > width)
        {
          throw new InvalidArgumentException( Messages.GetString( 20867 ) );
        }
        int keep = width - suffix.Length;
        string head = s.Substring( 0, keep );
        strings[i] = head + suffix;
      }
      number++;
    }
  }

  /// <summary>
  /// Returns 0 for an empty array.
  /// </summary>
  internal static int MaxLength( string[] strings )
  {
    int max = 0;
    for (int i = 0; i < strings.Length; i++)
    {
      if (strings[i].Length > max)
      {
        max = strings[i].Length;
      }
    }
    return max;
  }

  /// <summary>
  /// Lines are trimmed, and lines that are blank after trimming are dropped.
  /// </summary>
  internal static string[] ReadLines( string path )
  {
    FileStream stream = new FileStream( path, FileMode.Open );
    StreamReader reader = new StreamReader( stream );
    StringList list = new StringList();
    string line;
    while ((line = reader.ReadLine()) != null)
    {
      line = line.Trim();
      if (line.Length > 0)
      {
        list.Add( line );
      }
    }
    reader.Close();
    stream.Close();
    return list.ToArray();
  }

  internal static string[] ReadTokens( string path, string delimiters )
  {
    FileStream stream = new FileStream( path, FileMode.Open );
    StreamReader reader = new StreamReader( stream );
    string[] tokens = Tokenize( reader.ReadToEnd(), delimiters );
    reader.Close();
    stream.Close();
    return tokens;
  }

  /// <summary>
  /// FileMode.Create overwrites an existing file. Each item is written with its ToString.
  /// </summary>
  internal static void WriteLines( string path, IList items )
  {
    FileStream stream = new FileStream( path, FileMode.Create );
    StreamWriter writer = new StreamWriter( stream );
    for (int i = 0; i < items.Count; i++)
    {
      writer.WriteLine( items[i].ToString() );
    }
    writer.Close();
    stream.Close();
  }

  /// <summary>
  /// Returns the wrapped array itself, so writes through it change this sequence.
  /// </summary>
  public static string[] AsArray( StringSequence sequence )
  {
    return sequence.strings_;
  }

  /// <summary>
  /// The hash comes from the concatenated elements. This means {"ab","c"} and {"a","bc"} hash alike
  /// while Equals still tells them apart.
  /// </summary>
  public override int GetHashCode()
  {
    if (hashCode_ == -1)
    {
      StringBuilder sb = new StringBuilder();
      for (int i = 0; i < strings_.Length; i++)
      {
        sb.Append( strings_[i] );
      }
      hashCode_ = sb.ToString().GetHashCode();
    }
    return hashCode_;
  }

  public override bool Equals( object obj )
  {
    StringSequence other = obj as StringSequence;
    if (other == null)
    {
      return false;
    }
    return ArrayEquals( strings_, other.strings_ );
  }

  public override string ToString()
  {
    return CollectionFormatter.Join( strings_, Messages.GetString( 10664 ) );
  }

  /// <summary>
  /// Ordering follows CompareArrays on the two wrapped arrays.
  /// </summary>
  public int CompareTo( object obj )
  {
    StringSequence other = obj as StringSequence;
    return CompareArrays( strings_, other.strings_ );
  }
}
}
