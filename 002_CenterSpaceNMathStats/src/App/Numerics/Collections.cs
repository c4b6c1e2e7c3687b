using System;
using System.Collections;
using System.Collections.Generic;

namespace App.Numerics
{
  /// <summary>
  /// A growable list of ints that can be handed on as an ICollection.
  /// </summary>
  internal class IntList : ICollection
  {
    List<int> items_ = new List<int>();

    internal IntList() { }

    internal void Add( int value ) { items_.Add( value ); }

    internal int[] ToArray() { return items_.ToArray(); }

    public int Count { get { return items_.Count; } }

    public bool IsSynchronized { get { return false; } }

    public object SyncRoot { get { return this; } }

    public void CopyTo( Array array, int index )
    {
      ((ICollection)items_).CopyTo( array, index );
    }

    public IEnumerator GetEnumerator() { return items_.GetEnumerator(); }
  }

  /// <summary>
  /// A growable list of strings.
  /// </summary>
  internal class StringList
  {
    List<string> items_ = new List<string>();

    internal StringList() { }

    internal void Add( string value ) { items_.Add( value ); }

    internal string[] ToArray() { return items_.ToArray(); }
  }

  /// <summary>
  /// The distinct elements of a collection, in sorted order.
  /// </summary>
  internal class Set
  {
    ArrayList keys_;

    /// <summary>
    /// The set is complete when the constructor returns, whatever the state passed in.
    /// </summary>
    internal Set( ICollection items, LoadState state )
    {
      ArrayList sorted = new ArrayList( items );
      sorted.Sort();
      keys_ = new ArrayList();
      foreach (object item in sorted)
      {
        if (keys_.Count == 0 || !Equals( keys_[keys_.Count - 1], item ))
        {
          keys_.Add( item );
        }
      }
    }

    /// <summary>
    /// The distinct elements in ascending order.
    /// </summary>
    internal ICollection Keys { get { return ArrayList.ReadOnly( keys_ ); } }

    internal int Count { get { return keys_.Count; } }

    /// <summary>
    /// The k-th smallest element.
    /// </summary>
    internal object this[int k] { get { return keys_[k]; } }
  }

  /// <summary>
  /// Placeholder record type of the page cursor interface, which nothing implements.
  /// </summary>
  internal class PageRecord
  {
  }
}
