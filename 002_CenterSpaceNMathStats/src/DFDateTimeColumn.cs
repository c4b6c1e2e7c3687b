using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents a column of <see cref="DateTime" /> objects.
  /// </summary>
  [Serializable]
  public class DFDateTimeColumn : DFColumn
  {
    /// <summary><c>protected</c> constructor.</summary>
    protected DFDateTimeColumn() : base() { }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFDateTimeColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains no data.
    /// </summary>
    /// <param name="name">The column name.</param>
    public DFDateTimeColumn(string name)
      : base(name)
    {
      // The format and missing value are taken from the global settings when the column is built.
      // Changing those settings later does not affect existing columns.
      DateFormat = StatsSettings.DateTimeFormat;
      MissingValue = StatsSettings.DateTimeMissingValue;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFDateTimeColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains 
    /// the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="name">The column name.</param>
    /// <param name="data">The column data.</param>
    public DFDateTimeColumn(string name, params DateTime[] data)
      : this(name)
    {
      // The elements are added directly, so even DateTime values equal to MissingValue are stored
      // and later reported as missing.
      list_.AddRange(data);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFDateTimeColumn"/> class.
    /// The column has the specified <paramref name="name"/> and contains 
    /// the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="name">The column name.</param>
    /// <param name="data">The column data.</param>
    public DFDateTimeColumn(string name, IDFColumn data)
      : base(name)
    {
      // If the source is also a date-time column, its format and missing value are carried over,
      // so entries that were missing there stay missing here.
      if (data.ColumnType == this.ColumnType)
      {
        DateFormat = ((DFDateTimeColumn)data).DateFormat;
        MissingValue = ((DFDateTimeColumn)data).MissingValue;
      }
      else
      {
        DateFormat = StatsSettings.DateTimeFormat;
        MissingValue = StatsSettings.DateTimeMissingValue;
      }

      try
      {
        for (int i = 0; i < data.Count; ++i)
        {
          // A missing source entry is stored as this column's own sentinel value, since the
          // source's sentinel may not be convertible to DateTime.
          if (data.IsMissing(i))
          {
            Add(MissingValue);
          }
          else
          {
            Add(data[i]);
          }
        }
      }
      catch (FormatException e)
      {
        // A DateTime conversion failure is reported using the resource text that the bool column
        // also uses.
        throw new InvalidArgumentException(Properties.Resources.InvalidBoolValue, e);
      }
    }

    /// <summary>
    /// Gets the type of the <see cref="DFColumn"/> object. <para> This property 
    /// is overriden by the derived classes.</para>
    /// </summary>
    public override Type ColumnType { get { return typeof(DateTime); } }


    /// <summary>
    /// Gets or sets the missing value for <see cref="DateTime" /> columns.
    /// </summary>
    public new DateTime MissingValue
    {
      // The getter unboxes, so it throws if missingValue_ is null or is not a DateTime, as can
      // happen after base.MissingValue is set through a DFColumn reference.
      get { return (DateTime)missingValue_; }
      set { missingValue_ = value; }
    }


    /// <summary>
    /// Gets or sets the <see cref="DateTime"/> at the specified <paramref name="index" />.
    /// </summary>
    public new DateTime this[int index]
    {
      get
      {
        return (DateTime)base[index];
      }
      set
      {
        base[index] = value;
      }
    }

    /// <summary>
    /// Gets or sets the format to use when converting each column element to a string
    /// (when calling <see cref="ToStringArray()" />, for example). The value is
    /// dictated by <see cref="StatsSettings.DateTimeFormat" /> when the columns is constructed.
    /// Can be <c>null</c>.
    /// </summary>
    public string DateFormat
    {
      get
      {
        // The format is stored in the properties dictionary rather than in a field, which is why
        // Clone and SubColumn carry it along when they copy properties.
        return properties_.GetStringOrDefault(Globals.DateFormatHeader, null);
      }
      set
      {
        properties_[Globals.DateFormatHeader] = value;
      }
    }

    /// <summary>
    /// Applies the unary val-to-val delegate to each element of the column 
    /// and returns the result in a new column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-to-val function.</param>
    /// <returns>The column containing the results.</returns>
    public DFDateTimeColumn Apply(string name, Func<DateTime, DateTime> function)
    {
      DateTime[] temp = new DateTime[Count];
      // The result is pre-sized so the indexer has slots to write into. Its format and missing
      // value come from the global settings, not from this column.
      DFDateTimeColumn result = new DFDateTimeColumn(name, temp);

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i]);
      }
      return result;
    }

    /// <summary>
    /// Applies the val-and-DateTime-to-val delegate to each element in the column
    /// and the specified <paramref name="DateTime"/> value. The result is returned in a new
    /// column.
    /// </summary>
    /// <param name="name">The new column name.</param>
    /// <param name="function">The val-and-double-to-val function.</param>
    /// <param name="date">The <see cref="DateTime"/> value.</param>
    /// <returns>The new column.</returns>
    public DFDateTimeColumn Apply(string name, Func<DateTime, DateTime, DateTime> function,
      DateTime date)
    {
      DateTime[] temp = new DateTime[Count];
      // The result is filled with default DateTime values that are overwritten below. Its settings
      // are global, the same as in the unary Apply.
      DFDateTimeColumn result = new DFDateTimeColumn(name, temp);

      for (int i = 0; i < Count; ++i)
      {
        result[i] = function(this[i], date);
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
    public DFDateTimeColumn Apply(string name, Func<DateTime, DateTime, DateTime> function,
      DFDateTimeColumn column)
    {
      // The lengths have to match because the loop indexes both columns up to this.Count.
      if (this.Count != column.Count)
      {
        throw new MismatchedSizeException(Properties.Resources.MismatchedSizes,
          this.Count, column.Count);
      }

      DateTime[] temp = new DateTime[Count];
      DFDateTimeColumn result = new DFDateTimeColumn(name, temp);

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
    public DFDateTimeColumn Clean()
    {
      return (DFDateTimeColumn)base.Clean();
    }

    /// <summary>
    /// Returns a deep copy of the current column.
    /// </summary>
    /// <returns>A deep copy of the current column.</returns>
    public override object Clone()
    {
      DFDateTimeColumn target = new DFDateTimeColumn();
      SetClone(this, target);
      return target;
    }

    /// <summary>
    /// Converts the specified object to type <see cref="DateTime" />.
    /// </summary>
    public override object Convert(object obj)
    {
      // System.Convert.ToDateTime parses strings using the current culture, so the same text can
      // parse differently on machines with different culture settings.
      return System.Convert.ToDateTime(obj);
    }

    /// <summary>
    /// Returns <c>true</c> if the column element at the specified <paramref name="i"/>
    /// is missing. An element is missing if its value is equal 
    /// to the missing value for the column.
    /// </summary>
    /// <param name="i">The positional index into the column.</param>
    /// <returns>a column consisting of the specified subset of values.</returns>
    public override bool IsMissing(int i)
    {
      // This override compares unboxed DateTime values by value. It avoids the reference
      // comparison in the base class, which would never match a boxed DateTime.
      return this[i] == MissingValue;
    }

    /// <summary>
    /// Returns a sub column consisting of the specified <see cref="Subset"/>
    /// of values.
    /// </summary>
    /// <param name="subset">The specified <see cref="Subset"/>.</param>
    /// <returns>A column consisting of the specified subset of values.</returns>
    public override IDFColumn SubColumn(Subset subset)
    {
      DFDateTimeColumn target = new DFDateTimeColumn();
      SetClone(this, target, subset);
      return target;
    }

    /// <summary>
    /// Returns a string representing the element at the specified index of the
    /// <see cref="DateTime"/> column. 
    /// </summary>
    /// <param name="index">
    /// The index of the the element in the column  to convert.
    /// </param>
    /// <returns>
    /// A string representation of the object at the specified index. If the element
    /// is missing, then the <see cref="StatsSettings.StringMissingValue" />
    /// is returned.
    /// </returns>
    public override string ToString(int index)
    {
      // The stored DateFormat is passed along. It may be null, in which case DateTime.ToString
      // uses its default format.
      return ToString(index, DateFormat);
    }

    /// <summary>
    /// Returns a string representing the element at the specified index of the
    /// <see cref="DateTime"/> column, using the specified format. 
    /// </summary>
    /// <param name="index">
    /// The index of the the element in the column.
    /// </param>
    /// <param name="format">A format string.</param>
    /// <returns>
    /// A string representation of the object at the specified index.
    /// </returns>
    public override string ToString(int index, string format)
    {
      // The missing check comes before formatting, so sentinel dates are never rendered as real
      // dates.
      if (IsMissing(index)) { return StatsSettings.StringMissingValue; }
      return this[index].ToString(format);
    }

    /// <summary>
    /// Returns a string array where each element is the string reprentation
    /// of the corresponding column element, using the <see cref="DateFormat" />
    /// property.
    /// </summary>
    /// <returns>A string array.</returns>
    /// <seealso cref="DateFormat"/>
    public override string[] ToStringArray()
    {
      return ToStringArray(DateFormat);
    }

    /// <summary>
    /// Returns a string array where each element is the string reprentation
    /// of the corresponding column element, using the specified format.
    /// </summary>
    /// <param name="format">A format string.</param>
    /// <returns>A string array.</returns>
    public override string[] ToStringArray(string format)
    {
      string[] result = new string[Count];
      for (int i = 0; i < Count; i++)
      {
        result[i] = ToString(i, format);
      }
      return result;
    }

    /// <summary>
    /// Applies the unary void-to-val delegate to each element of the column.
    /// </summary>
    /// <param name="function">The void-to-val function.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <see cref="DateTime" />).</returns>
    public DFDateTimeColumn Transform(Func<DateTime> function)
    {
      for (int i = 0; i < Count; ++i)
      {
        // A missing element is overwritten like any other element. The delegate is not told which
        // entries were missing.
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
    /// than <see cref="DateTime" />).</returns>
    public DFDateTimeColumn Transform(Func<DateTime, DateTime> function)
    {
      for (int i = 0; i < Count; ++i)
      {
        // A missing entry is passed to the delegate as its sentinel DateTime, and the delegate's
        // result replaces it.
        DateTime temp = this[i];
        this[i] = function(temp);
      }
      return this;
    }
    /// <summary>
    /// Applies the val-and-DateTime-to-val onto each element in the column
    /// and the specified <paramref name="DateTime"/> value.
    /// </summary>
    /// <param name="function">The val-and-DateTime-to-val function.</param>
    /// <param name="date">The <see cref="DateTime"/> value.</param>
    /// <returns>The transformed column (the same column is returned with each
    /// element transformed, although elements can be transformed to type other
    /// than <see cref="DateTime" />).</returns>
    public DFDateTimeColumn Transform(Func<DateTime, DateTime, DateTime> function,
      DateTime date)
    {
      for (int i = 0; i < Count; ++i)
      {
        DateTime temp = this[i];
        this[i] = function(temp, date);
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
    /// than <see cref="DateTime" />).</returns>
    /// <exception cref="MismatchedSizeException" />
    public DFDateTimeColumn Transform(Func<DateTime, DateTime, DateTime> function,
      DFDateTimeColumn column)
    {
      // When the lengths differ, this throws before any element is changed.
      if (this.Count != column.Count)
      {
        throw new MismatchedSizeException(
          Properties.Resources.MismatchedSizes, this.Count, column.Count);
      }

      for (int i = 0; i < Count; ++i)
      {
        DateTime temp = this[i];
        this[i] = function(temp, column[i]);
      }
      return this;
    }
  }
}
