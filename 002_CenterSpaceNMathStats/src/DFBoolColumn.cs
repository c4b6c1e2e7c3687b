using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents a column of booleans.
  /// </summary>
  [Serializable]
  public class DFBoolColumn : DFColumn
  {

    /// <summary><c>protected</c> constructor.</summary>
    protected DFBoolColumn() : base() { }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFBoolColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains no data.
    /// </summary>
    /// <param name="name">The column name.</param>
    public DFBoolColumn(string name)
      : base(name)
    {

    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFBoolColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains 
    /// the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="name">The column name.</param>
    /// <param name="data">The column data.</param>
    public DFBoolColumn(string name, params bool[] data)
      : this(name)
    {
      // The elements are added directly to the list without passing through Convert, which is fine
      // here because they are already typed as bool.
      list_.AddRange(data);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFBoolColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains 
    /// the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="name">The column name.</param>
    /// <param name="data">The column data.</param>
    public DFBoolColumn(string name, IDFColumn data)
      : base(name)
    {
      // Every source element is routed through Add, and therefore through Convert, so a value that
      // cannot be read as a bool stops the copy partway through.
      try
      {
        for (int i = 0; i < data.Count; ++i)
        {
          Add(data[i]);
        }
      }
      catch (FormatException e)
      {
        // The format error is wrapped so callers see an invalid-argument failure, with the
        // original exception kept as the inner exception.
        throw new InvalidArgumentException(Properties.Resources.InvalidBoolValue, e);
      }
    }

    /// <summary>
    /// Gets the type of the <see cref="DFColumn"/> object. <para> This property 
    /// is overriden by the derived classes.</para>
    /// </summary>
    public override Type ColumnType { get { return typeof(bool); } }

    /// <summary>
    /// Gets or sets the <see cref="bool"/> at the specified
    /// <paramref name="position"/>.
    /// </summary>
    public bool this[int position]
    {
      get
      {
        return (bool)base[position];
      }
      set
      {
        base[position] = value;
      }
    }


    /// <summary>
    /// Applies the unary val-to-val delegate to each element of the column 
    /// and returns the result in a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-to-val function.</param>
    /// <returns>The column containing the results.</returns>
    public DFBoolColumn Apply(string name, Func<bool, bool> function)
    {
      // The result is pre-filled with Count false values so that the indexer can overwrite each
      // position. Writing to an index of an empty list would throw instead.
      bool[] temp = new bool[Count];
      DFBoolColumn result = new DFBoolColumn(name, temp);

      for (int i = 0; i < Count; ++i)
      {
        // The indexer setter runs Convert on every write, which means each result is boxed again
        // as a bool.
        result[i] = function(this[i]);
      }
      return result;
    }

    /// <summary>
    /// Applies the val-and-bool-to-val delegate to each element in the column
    /// and the specified <paramref name="bool"/> value. The result is returned in a new
    /// column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-and-double-to-val function.</param>
    /// <param name="b">The <paramref name="bool"/> value.</param>
    /// <returns>The new column.</returns>
    public DFBoolColumn Apply(string name, Func<bool, bool, bool> function,
      bool b)
    {
      // The column is pre-sized here for the same reason as in the unary Apply: the indexer can
      // only replace elements that already exist.
      bool[] temp = new bool[Count];
      DFBoolColumn result = new DFBoolColumn(name, temp);

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i], b);
      }
      return result;
    }

    /// <summary>
    /// Applies the 2 val-to-val delegate to corresponding elements in the 
    /// two columns. The column sizes must match. The result is returned in 
    /// a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The 2 val-to-val function.</param>
    /// <param name="column">The second column.</param>
    /// <returns>The new column.</returns>
    /// <exception cref="MismatchedSizeException" />
    public DFBoolColumn Apply(string name, Func<bool, bool, bool> function,
      DFBoolColumn column)
    {
      // The lengths have to match before anything is allocated, because the loop reads column[i]
      // for every i below this.Count.
      if (this.Count != column.Count)
      {
        throw new MismatchedSizeException(Properties.Resources.MismatchedSizes,
          this.Count, column.Count);
      }

      bool[] temp = new bool[Count];
      DFBoolColumn result = new DFBoolColumn(name, temp);

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i], column[i]);
      }
      return result;
    }


    /// <summary>
    /// Returns a new column consisting of the elements in the current 
    /// column, but without the missing values.
    /// </summary>
    /// <returns>A new column without any missing values.</returns>
    public DFBoolColumn Clean()
    {
      // This cast works because SubColumn on this type always returns a DFBoolColumn.
      return (DFBoolColumn)base.Clean();
    }

    /// <summary>
    /// Returns a deep copy of the current column.
    /// </summary>
    /// <returns>A deep copy of the current column.</returns>
    public override object Clone()
    {
      // The parameterless constructor sets no name. SetClone copies the name, label, properties,
      // elements and missing value over from the source.
      DFBoolColumn target = new DFBoolColumn();
      SetClone(this, target);
      return target;
    }

    /// <summary>
    /// Converts the specified object to type <paramref name="bool"/>. This method is
    /// overridden by the derived classes.
    /// </summary>
    public override object Convert(object obj)
    {
      // System.Convert.ToBoolean accepts strings such as "True" or "false" as well as numeric
      // values, where nonzero means true. Other strings raise a FormatException, and ParseCore
      // relies on that to reject this column type.
      return System.Convert.ToBoolean(obj);
    }

    /// <summary>
    /// Returns <c>true</c> if the column element at the specified <paramref name="i"/> is
    /// missing. This version always returns <c>false</c> since the <c>bool</c> column has 
    /// no missing value. Therefore, it should never be called.
    /// </summary>
    /// <param name="i">The positional index into the column.</param>
    /// <returns>a column consisting of the specified subset of values.</returns>
    public override bool IsMissing(int i)
    {
      // A bool column never reports a missing entry, so Clean returns every element and the number
      // conversions never produce NaN for this column.
      return false;
    }

    /// <summary>
    /// Returns a sub column consisting of the specified <see cref="Subset"/>
    /// of values.
    /// </summary>
    /// <param name="subset">The specified <see cref="Subset"/>.</param>
    /// <returns>A column consisting of the specified subset of values.</returns>
    public override IDFColumn SubColumn(Subset subset)
    {
      DFBoolColumn target = new DFBoolColumn();
      SetClone(this, target, subset);
      return target;
    }

    /// <summary>
    /// Applies the unary void-to-val delegate to each element of the column.
    /// </summary>
    /// <param name="function">The void-to-val function.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <paramref name="bool"/>).</returns>
    public DFBoolColumn Transform(Func<bool> function)
    {
      for (int i = 0; i < Count; ++i)
      {
        // The delegate is called once per element, so a function with state can give a different
        // value at each position.
        this[i] = function();
      }
      return this;
    }

    /// <summary>
    /// Applies the unary val-to-val delegate to each element of the column.
    /// </summary>
    /// <param name="function">The val-to-val function.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <paramref name="bool"/>).</returns>
    public DFBoolColumn Transform(Func<bool, bool> function)
    {
      for (int i = 0; i < Count; ++i)
      {
        // This method changes the column in place and returns the same instance rather than a
        // copy.
        bool temp = this[i];
        this[i] = function(temp);
      }
      return this;
    }

    /// <summary>
    /// Applies the val-and-bool-to-val onto each element in the column
    /// and the specified <paramref name="bool"/> value.
    /// </summary>
    /// <param name="function">The val-and-bool-to-val function.</param>
    /// <param name="b">The <paramref name="bool"/> value.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <paramref name="bool"/>).</returns>
    public DFBoolColumn Transform(Func<bool, bool, bool> function, bool b)
    {
      for (int i = 0; i < Count; ++i)
      {
        bool temp = this[i];
        this[i] = function(temp, b);
      }
      return this;
    }

    /// <summary>
    /// Applies the 2 val-to-val to corresponding elements in the 
    /// two columns.
    /// </summary>
    /// <param name="function">The 2 val-to-val function.</param>
    /// <param name="column">The second column.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <paramref name="bool"/>).</returns>
    /// <exception cref="MismatchedSizeException" />
    public DFBoolColumn Transform(Func<bool, bool, bool> function,
      DFBoolColumn column)
    {
      // When the lengths differ, the check throws before any element is changed, so a mismatch
      // leaves this column untouched.
      if (this.Count != column.Count)
      {
        throw new MismatchedSizeException(
          Properties.Resources.MismatchedSizes, this.Count, column.Count);
      }

      for (int i = 0; i < Count; ++i)
      {
        bool temp = this[i];
        this[i] = function(temp, column[i]);
      }
      return this;
    }


  }
}
