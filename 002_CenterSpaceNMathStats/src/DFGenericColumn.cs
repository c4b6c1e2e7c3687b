using System;
using System.Collections;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents a column of objects.
  /// </summary>
  [Serializable]
  public class DFGenericColumn : DFColumn
  {
    /// <summary><c>protected</c> constructor.</summary>
    protected DFGenericColumn() : base() { }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFGenericColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains no data.
    /// </summary>
    /// <param name="name">The column name.</param>
    public DFGenericColumn(string name)
      : base(name)
    {
      // Only this constructor and the data-copying ones set the missing value. The parameterless
      // constructor leaves it null until SetClone assigns it.
      MissingValue = StatsSettings.GenericMissingValue;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFGenericColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains 
    /// the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="name">The column name.</param>
    /// <param name="data">The column data.</param>
    public DFGenericColumn(string name,
      ICollection data) : this(name, data, false) { }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFGenericColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains 
    /// the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="name">The column name.</param>
    /// <param name="data">The column data.</param>
    public DFGenericColumn(string name,
      IDFColumn data) : base(name)
    {
      // The source's missing value is kept only when the source is a generic column. Every other
      // source gets the global generic sentinel.
      if (data is DFGenericColumn)
      {
        MissingValue = ((DFGenericColumn)data).MissingValue;
      }
      else
      {
        MissingValue = StatsSettings.GenericMissingValue;
      }

      for (int i = 0; i < data.Count; ++i)
      {
        if (data.IsMissing(i))
        {
          // Missing entries are normalised to this column's sentinel so that IsMissing recognises
          // them after the copy.
          Add(MissingValue);
        }
        else
        {
          Add(data[i]);
        }
      }
    }

    internal DFGenericColumn(string name, ICollection data,
        bool hasHeader)
      : this(name)
    {
      // The collection is added directly without Convert. When there is a header, the first
      // element is dropped afterward, so data must not be empty in that case.
      this.list_.AddRange(data);
      if (hasHeader) { list_.RemoveAt(0); }
    }

    /// <summary>
    /// Gets the type of the <see cref="DFColumn"/> object. <para> This property 
    /// is overriden by the derived classes.</para>
    /// </summary>
    public override Type ColumnType { get { return typeof(object); } }

    /// <summary>
    /// Applies the unary val-to-val delegate to each element of the column 
    /// and returns the result in a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-to-val function.</param>
    /// <returns>The column containing the results.</returns>
    public DFGenericColumn Apply(string name, Func<object, object> function)
    {
      // The result is seeded with a copy of the current values so that the indexer has slots to
      // write into. The missing value comes from the global settings.
      DFGenericColumn result = new DFGenericColumn(name, ToArray());

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i]);
      }
      return result;
    }

    /// <summary>
    /// Applies the val-and-obj-to-val delegate to each element in the column
    /// and the specified <paramref name="obj"/>. The result is returned in a new
    /// column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-and-object-to-val function.</param>
    /// <param name="o">The <paramref name="obj"/>.</param>
    /// <returns>The new column.</returns>
    public DFGenericColumn Apply(string name, Func<object, object, object> function,
      object o)
    {
      // The seeding here works the same way as in the unary Apply. Each slot is then overwritten
      // with function(value, o).
      DFGenericColumn result = new DFGenericColumn(name, ToArray());

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i], o);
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
    public DFGenericColumn Apply(string name, Func<object, object, object> function,
      DFGenericColumn column)
    {
      if (this.Count != column.Count)
      {
        throw new MismatchedSizeException(Properties.Resources.MismatchedSizes,
          this.Count, column.Count);
      }

      // The copied seed values are all replaced by the loop, so only the length of the seed array
      // matters.
      DFGenericColumn result = new DFGenericColumn(name, ToArray());

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i], column[i]);
      }
      return result;
    }

    /// <summary>
    /// Applies the val-to-val delegate to each element of the column 
    /// and returns the result in a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-to-val function.</param>
    /// <returns>The column containing the results.</returns>
    public DFNumericColumn Apply(string name, Func<double, double> function)
    {
      // These overloads convert the column into a new numeric column and then transform that copy
      // in place, so this generic column is never changed.
      DFNumericColumn result = new DFNumericColumn(name, this);
      return result.Transform(function);
    }

    /// <summary>
    /// Applies the val-and-double-to-val delegate to each element in the column
    /// and the specified <paramref name="double"/> value. The result is returned in a new
    /// column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-and-double-to-val function.</param>
    /// <param name="d">The <paramref name="double"/> value.</param>
    /// <returns>The new column.</returns>
    public DFNumericColumn Apply(string name, Func<double, double, double> function,
      double d)
    {
      DFNumericColumn result = new DFNumericColumn(name, this);
      return result.Transform(function, d);
    }

    /// <summary>
    /// Applies the val-and-int-to-val delegate to each element in the column
    /// and the specified <see cref="int"/> value. The result is returned in a new
    /// column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-and-int-to-val function.</param>
    /// <param name="x">The <see cref="int"/> value.</param>
    /// <returns>The new column.</returns>
    public DFNumericColumn Apply(string name, Func<double, int, double> function,
      int x)
    {
      DFNumericColumn result = new DFNumericColumn(name, this);
      return result.Transform(function, x);
    }

    /// <summary>
    /// Applies the val-and-DoubleVector-to-val delegate to each element in the column
    /// and the specified <paramref name="DoubleVector"/>, element wise. The result is
    /// returned in a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-and-DoubleVector-to-val function.</param>
    /// <param name="v">The <paramref name="DoubleVector"/>.</param>
    /// <returns>The new column.</returns>
    public DFNumericColumn Apply(string name, Func<double, double, double> function,
      DoubleVector v)
    {
      DFNumericColumn result = new DFNumericColumn(name, this);
      return result.Transform(function, v);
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
    public DFNumericColumn Apply(string name, Func<double, double, double> function,
      DFNumericColumn column)
    {
      // No length check is done here. It relies on the numeric column's Transform to handle a size
      // mismatch.
      DFNumericColumn result = new DFNumericColumn(name, this);
      return result.Transform(function, column);
    }

    /// <summary>
    /// Applies the unary val-to-val delegate to each element of the column 
    /// and returns the result in a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-to-val function.</param>
    /// <returns>The column containing the results.</returns>
    public DFNumericColumn Apply(string name, Func<double, bool> function)
    {
      DFNumericColumn result =
        new DFNumericColumn(name, this);
      // This is a filter rather than a map. Only the elements for which the predicate returns true
      // are kept, and their values are unchanged.
      IDFColumn r = result.SubColumn(new Subset(StatsFunctions.If(result, function)));
      return (DFNumericColumn)r;
    }

    /// <summary>
    /// Returns a new column consisting of the elements in the current
    /// column, but without the missing values.
    /// </summary>
    /// <returns>A new column without any missing values.</returns>
    public DFGenericColumn Clean()
    {
      return (DFGenericColumn)base.Clean();
    }

    /// <summary>
    /// Returns a deep copy of the current column.
    /// </summary>
    /// <returns>A deep copy of the current column.</returns>
    public override object Clone()
    {
      DFGenericColumn target = new DFGenericColumn();
      SetClone(this, target);
      return target;
    }

    /// <summary>
    /// Returns <c>true</c> if the column element at the specified <paramref name="i"/> is
    /// missing. An element is missing if its value is <c>null</c> or its value is
    /// equal to the missing value for the column.
    /// </summary>
    /// <param name="i">The positional index into the column.</param>
    /// <returns><c>true</c> if the column element at the specified index is
    /// missing; otherwise, <c>false</c>.</returns>
    public override bool IsMissing(int i)
    {
      // The null check has to come before Equals, because calling Equals on a null element would
      // throw.
      if (this[i] == null) { return true; }
      // Equals is used so that boxed value types equal to the sentinel count as missing, unlike
      // the reference comparison in the base class.
      return this[i].Equals(MissingValue);
    }

    /// <summary>
    /// Returns a sub column consisting of the specified <see cref="Subset"/>
    /// of values.
    /// </summary>
    /// <param name="subset">The specified <see cref="Subset"/>.</param>
    /// <returns>A column consisting of the specified subset of values.</returns>
    public override IDFColumn SubColumn(Subset subset)
    {
      DFGenericColumn target = new DFGenericColumn();
      SetClone(this, target, subset);
      return target;
    }


    /// <summary>
    /// Applies the unary void-to-val delegate to each element of the column.
    /// </summary>
    /// <param name="function">The void-to-val function.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <see cref="object" />).</returns>
    public DFGenericColumn Transform(Func<object> function)
    {
      for (int i = 0; i < Count; ++i)
      {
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
    /// than <see cref="object" />).</returns>
    public DFGenericColumn Transform(Func<object, object> function)
    {
      for (int i = 0; i < Count; ++i)
      {
        object temp = this[i];
        this[i] = function(temp);
      }
      return this;
    }

    /// <summary>
    /// Applies the val-and-obj-to-val onto each element in the column
    /// and the specified <paramref name="obj"/>.
    /// </summary>
    /// <param name="function">The val-and-obj-to-val function.</param>
    /// <param name="o">The <paramref name="obj"/>.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <see cref="object" />).</returns>
    public DFGenericColumn Transform(Func<object, object, object> function,
      object o)
    {
      for (int i = 0; i < Count; ++i)
      {
        object temp = this[i];
        // The generic Convert returns its input unchanged, so the delegate can store a value of
        // any type, and later number conversions may fail on it.
        this[i] = function(temp, o);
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
    /// than <see cref="object" />).</returns>
    /// <exception cref="MismatchedSizeException" />
    public DFGenericColumn Transform(Func<object, object, object> function,
      DFGenericColumn column)
    {
      // When the lengths differ, this throws before any element is replaced.
      if (this.Count != column.Count)
      {
        throw new MismatchedSizeException(
          Properties.Resources.MismatchedSizes, this.Count, column.Count);
      }

      for (int i = 0; i < Count; ++i)
      {
        object temp = this[i];
        this[i] = function(temp, column[i]);
      }
      return this;
    }
  }
}
