using System;
using System.Collections;
using System.Collections.Generic;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// A categorical variable: a set of levels and, for each observation, the level it belongs to.
  /// </summary>
  /// <remarks>
  /// <c>Data[i]</c> is the position in <c>Levels</c> of the level of observation i. Levels are
  /// matched with <c>Equals</c>.
  /// </remarks>
  [Serializable]
  public class Factor : ICloneable
  {
    private string name_;
    private object[] levels_;
    private int[] data_;

    /// <summary>
    /// Creates a factor whose levels are the distinct values of the data, in sorted order.
    /// </summary>
    /// <param name="data">One value per observation.</param>
    /// <param name="name">The name of the factor.</param>
    public Factor( object[] data, string name )
      : this( DistinctSorted( data ), data, name )
    {
    }

    /// <summary>
    /// Creates a factor with the given levels.
    /// </summary>
    /// <param name="levels">The levels, in the order they are numbered.</param>
    /// <param name="data">One value per observation; each must be one of the levels.</param>
    /// <param name="name">The name of the factor.</param>
    /// <exception cref="InvalidArgumentException">A value is not one of the levels.</exception>
    public Factor( object[] levels, object[] data, string name )
    {
      name_ = name;
      levels_ = (object[])levels.Clone();
      data_ = new int[data.Length];
      for ( int i = 0; i < data.Length; i++ )
      {
        data_[i] = Array.IndexOf( levels_, data[i] );
        if ( data_[i] < 0 )
        {
          throw new InvalidArgumentException( String.Format(
            "Value '{0}' at position {1} is not a level of factor '{2}'.", data[i], i, name ) );
        }
      }
    }

    private Factor()
    {
    }

    /// <summary>
    /// Gets the name of the factor.
    /// </summary>
    public string Name
    {
      get { return name_; }
    }

    /// <summary>
    /// Gets the levels of the factor.
    /// </summary>
    public object[] Levels
    {
      get { return levels_; }
    }

    /// <summary>
    /// Gets the number of levels.
    /// </summary>
    public int NumberOfLevels
    {
      get { return levels_.Length; }
    }

    /// <summary>
    /// Gets the level number of each observation.
    /// </summary>
    public int[] Data
    {
      get { return data_; }
    }

    /// <summary>
    /// Gets the number of observations.
    /// </summary>
    public int Length
    {
      get { return data_.Length; }
    }

    /// <summary>
    /// Returns a deep copy of the factor.
    /// </summary>
    public object Clone()
    {
      Factor clone = new Factor();
      clone.name_ = name_;
      clone.levels_ = (object[])levels_.Clone();
      clone.data_ = (int[])data_.Clone();
      return clone;
    }

    private static object[] DistinctSorted( object[] data )
    {
      List<object> levels = new List<object>();
      foreach ( object o in data )
      {
        if ( !levels.Contains( o ) )
        {
          levels.Add( o );
        }
      }
      object[] result = levels.ToArray();
      Array.Sort( result, Comparer.Default );
      return result;
    }
  }
}
