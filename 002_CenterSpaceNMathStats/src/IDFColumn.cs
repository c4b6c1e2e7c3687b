using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// A column of a <see cref="DataFrame"/>: a named, typed sequence of values, some of which may
  /// be missing. <see cref="DFColumn"/> and its typed subclasses implement it.
  /// </summary>
  public interface IDFColumn : ICloneable
  {
    /// <summary>
    /// Gets the number of elements in the column.
    /// </summary>
    int Count { get; }

    /// <summary>
    /// Gets the name of the column.
    /// </summary>
    string Name { get; }

    /// <summary>
    /// Gets the label of the column.
    /// </summary>
    string Label { get; }

    /// <summary>
    /// Gets the type of the column elements.
    /// </summary>
    Type ColumnType { get; }

    /// <summary>
    /// Gets or sets the element at the given position.
    /// </summary>
    object this[int i] { get; set; }

    /// <summary>
    /// Returns true if the element at the given position is missing.
    /// </summary>
    bool IsMissing(int i);

    /// <summary>
    /// Returns a new column holding the elements selected by the slice.
    /// </summary>
    IDFColumn SubColumn(Slice slice);

    /// <summary>
    /// Returns a new column holding the elements selected by the subset.
    /// </summary>
    IDFColumn SubColumn(Subset subset);

    /// <summary>
    /// Returns the elements as doubles; missing elements become NaN.
    /// </summary>
    double[] ToDoubleArray();

    /// <summary>
    /// Returns the elements as a vector; missing elements become NaN.
    /// </summary>
    DoubleVector ToDoubleVector();

    /// <summary>
    /// Returns the elements as integers.
    /// </summary>
    int[] ToIntArray();

    /// <summary>
    /// Returns the text of the element at the given position.
    /// </summary>
    string ToString(int i);
  }
}
