using System;
using System.Collections;
using System.Data;

using CenterSpace.NMath.Core;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Represents a column of data in a data frame.
  /// </summary>
  [Serializable]
  public abstract class DFColumn : ICollection, IDFColumn, ICloneable
  {
    #region Instance Fields

    /// <summary>
    /// The underlying data.
    /// </summary>
    protected ArrayList list_;

    /// <summary>
    /// The default missing value for this column.
    /// </summary>
    protected object missingValue_;

    /// <summary>
    /// Additional column properties.
    /// </summary>
    internal Dictionary properties_;

    /// <summary>
    /// The name and label start out empty rather than null, so a column built with the
    /// parameterless constructor still returns strings until SetClone fills them in.
    /// </summary>
    protected string name_ = "";
    protected string label_ = "";

    #endregion

    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="DFColumn"/> class.
    /// </summary>
    protected DFColumn()
    {
      // Every constructor runs this one first, so list_ and properties_ are never null once an
      // instance exists.
      list_ = new ArrayList();
      properties_ = new Dictionary();
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="DFColumn"/> class.
    /// with the specified name.
    /// </summary>
    protected DFColumn(string name)
      : this()
    {
      this.name_ = name;
      // The label starts out equal to the name, and only the label can be changed later because
      // Name has no setter.
      this.label_ = name;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets the number of elements in the <see cref="DFColumn"/> object.
    /// </summary>
    public int Count
    {
      get
      {
        return list_.Count;
      }
    }

    /// <summary>
    /// Gets a value indicating whether the column contains numeric data.
    /// </summary>
    public bool IsNumeric
    {
      get
      {
        // Only the int and numeric column types count as numeric here, so bool and date-time
        // columns report false even though they can convert to double.
        return (this is DFIntColumn || this is DFNumericColumn);
      }
    }

    /// <summary>
    /// Gets a value indicating whether access to the <see cref="DFColumn"/> 
    /// object is synchronized (thread safe). This property is always false,
    /// since <see cref="DFColumn"/> objects are not synchorinzed.
    /// </summary>
    public bool IsSynchronized
    {
      get
      {
        return false;
      }
    }

    /// <summary>
    /// Gets or sets the label of the column. The label can be used, for 
    /// example, to label an axis.
    /// </summary>
    public string Label
    {
      get
      {
        return label_;
      }
      set
      {
        label_ = value;
      }
    }

    /// <summary>
    /// Gets the name of the column.
    /// </summary>
    public string Name
    {
      get
      {
        return name_;
      }
    }

    /// <summary>
    /// Gets an object that can be used to synchronize access to the 
    /// <see cref="DFColumn"/> object. This property is not useful since
    /// <see cref="DFColumn"/> objects are not syncronized.
    /// </summary>
    public object SyncRoot
    {
      get
      {
        return this;
      }
    }

    #endregion

    #region NMath Specific

    /// <summary>
    /// Gets or sets the missing value for this column.
    /// </summary>
    public object MissingValue
    {
      get { return this.missingValue_; }
      set { this.missingValue_ = value; }
    }

    /// <summary>
    /// Gets or sets the object at the given position.
    /// </summary>
    public object this[int position]
    {
      get
      {
        return list_[position];
      }
      set
      {
        // Every write goes through Convert. A value the column type cannot accept throws here, and
        // the list is left unchanged.
        list_[position] = Convert(value);
      }
    }

    /// <summary>
    /// Gets the type of the <see cref="DFColumn"/> object.
    /// </summary>
    public abstract Type ColumnType
    {
      get;
    }

    /// <summary>
    /// Adds the specified object to the column. The specified object is
    /// added regardless of whether it is missing or not.
    /// </summary>
    /// <param name="obj">The object to add.</param>
    public void Add(object obj)
    {
      // Add also goes through Convert, so a column only ever holds values of its own type. The
      // index returned by ArrayList.Add is not used.
      int index = list_.Add(Convert(obj));
    }

    /// <summary>
    /// Returns a <see cref="Factor" /> object with individual levels.
    /// A level is created for each distinct value in the column.
    /// </summary>
    /// <returns>A <see cref="Factor" /> object.</returns>
    public Factor GetFactor()
    {
      // The values are copied into an object array before building the Factor. Missing entries are
      // passed along as they are, not filtered out.
      object[] data = new object[this.Count];
      for (int i = 0; i < this.Count; i++)
      {
        data[i] = this[i];
      }

      Factor f = new Factor(data, this.name_);
      return f;
    }

    /// <summary>
    /// Returns a <see cref="Factor" /> object with the specified levels.
    /// </summary>
    /// <param name="levels">The factor levels.</param>
    /// <returns>A <see cref="Factor" /> object.</returns>
    public Factor GetFactor(object[] levels)
    {
      object[] data = new object[this.Count];
      for (int i = 0; i < this.Count; i++)
      {
        data[i] = this[i];
      }

      Factor f = new Factor(levels, data, this.name_);
      return f;
    }

    /// <summary>
    /// Returns a new column consisting of the elements in the current 
    /// column, but without the missing values.
    /// </summary>
    /// <returns>A new column without any missing values.</returns>
    public virtual IDFColumn Clean()
    {
      // This builds a keep-mask where missing entries are false. For example, with elements [a,
      // missing, b] the mask is [true, false, true] and the result holds [a, b].
      bool[] ss = new bool[this.Count];
      for (int i = 0; i < this.Count; i++)
      {
        ss[i] = !this.IsMissing(i);
      }
      // The returned column comes from the derived type's SubColumn, which is what lets the typed
      // Clean overrides cast it safely.
      return this.SubColumn(new Subset(ss));
    }

    /// <summary>
    /// Converts the specified object to the column <see cref="ColumnType" />.
    /// </summary>
    public virtual object Convert(object obj)
    {
      return obj;
    }

    /// <summary>
    /// Copies the <see cref="DFColumn"/> object elements to a one-dimensional 
    /// array, beginning at the first position of the array.
    /// </summary>
    /// <param name="array">
    /// The one-dimensional array that is the destination of the elements
    /// copied from the column.</param>
    public void CopyTo(Array array)
    {
      this.CopyTo(array, 0);
    }

    /// <summary>
    /// Copies the <see cref="DFColumn"/> object elements to the specified
    /// array, beginning at the specified zero-based startig position
    /// of the array.
    /// </summary>
    /// <param name="array">
    /// The one-dimensional array that is the destination of the elements
    /// copied from the column.</param>
    /// <param name="position">The position to start copying.</param>
    public void CopyTo(Array array, int position)
    {
      IEnumerator e = this.GetEnumerator();
      int i = 0;
      while (e.MoveNext())
      {
        // There is no bounds check here. The array needs at least position + Count slots,
        // otherwise SetValue throws partway through the copy.
        array.SetValue(e.Current, position + i);
        i++;
      }
    }

    /// <summary>
    /// Returns an enumerator that iterates through the column.
    /// </summary>
    /// <returns>An enumerator for the column.</returns>
    public IEnumerator GetEnumerator()
    {
      return list_.GetEnumerator();
    }

    /// <summary>
    /// Returns <c>true</c> if the column element at the specified <paramref name="i"/> is
    /// missing. In this base class, the element is missing if its value is
    /// equal to the missing value for the column. Derived classes can override
    /// this behavior.
    /// </summary>
    /// <param name="i">The positional index into the column.</param>
    /// <returns><c>true</c> if the column element at the specified index is
    /// missing; otherwise, <c>false</c>.</returns>
    public virtual bool IsMissing(int i)
    {
      // This is the == operator on two object references, so it compares references, not values. A
      // boxed value type that is equal to MissingValue still counts as not missing, so derived
      // classes override this method.
      return (this[i] == this.MissingValue);
    }

    /// <summary>
    /// Inserts the specified object at the specified position in the column.
    /// </summary>
    /// <param name="position">The position to insert the object.</param>
    /// <param name="obj">The object to insert.</param>
    public void Insert(int position, object obj)
    {
      list_.Insert(position, Convert(obj));
    }

    /// <summary>
    /// Permutes the elements of the column into a new order.
    /// </summary>
    /// <param name="permutation">
    /// The specified permuation ordering.</param>
    public DFColumn Permute(params int[] permutation)
    {
      // The snapshot is needed because elements are written in place. Reading from list_ while
      // also writing to it would pick up values that were already moved.
      ArrayList copy = list_.Clone() as ArrayList;
      for (int i = 0; i < copy.Count; i++)
      {
        // Element i moves to position permutation[i]. For example, with [a, b, c] and permutation
        // {2, 0, 1} the result is [b, c, a]. The permutation must have at least Count entries, and
        // duplicate targets overwrite each other.
        list_[permutation[i]] = copy[i];
      }
      return this;
    }

    /// <summary>
    /// Removes element at the given position from the column.
    /// </summary>
    /// <param name="position">Position of element to remove.</param>
    /// <returns>The removed element.</returns>
    public object RemoveAt(int position)
    {
      object obj = list_[position];
      list_.RemoveAt(position);
      return obj;
    }

    /// <summary>
    /// Creates a new column consisting of the elements at the indices
    /// determined from the specified <see cref="Slice"/>.
    /// </summary>
    /// <param name="slice">The specified <see cref="Slice"/>.</param>
    /// <returns>a column consisting of the specified slice of values.</returns>
    public IDFColumn SubColumn(Slice slice)
    {
      // The slice is resolved against the current Count and turned into an explicit index Subset,
      // so slicing and subsetting share a single code path.
      return SubColumn(
        new Subset(IntArrays.Range(slice.Begin(this.Count), slice.Length(this.Count), slice.Stride)));
    }

    /// <summary>
    /// Returns a sub column consisting of the specified <see cref="Subset"/>
    /// of values.
    /// </summary>
    /// <param name="subset">The specified <see cref="Subset"/>.</param>
    /// <returns>A column consisting of the specified subset of values.</returns>
    public abstract IDFColumn SubColumn(Subset subset);

    /// <summary>
    /// Returns an <see cref="Array" /> equavalent to the 
    /// <see cref="DFColumn"/>. 
    /// </summary>
    /// <returns>
    /// An array of the same type (and size) as the <see cref="DFColumn"/>.
    /// </returns>
    public Array ToArray()
    {
      // ArrayList.ToArray(Type) creates a typed array, so it throws if any stored element cannot
      // be stored as ColumnType.
      return list_.ToArray(this.ColumnType);
    }

    /// <summary>
    /// Returns a <see cref="double"/> array equavalent to the the
    /// <see cref="DFColumn"/> object. The elements must be <see cref="byte"/>,
    /// <see cref="short"/>, <see cref="int"/>, or <see cref="double"/>; otherwise, an exception is thrown. Missing values are
    /// converted to <see cref="double.NaN"/>.
    /// </summary>
    /// <returns>
    /// An <see cref="double"/> array equivalent to the <see cref="DFColumn"/>.
    /// Missing values are converted to <see cref="double.NaN"/>.
    /// </returns>
    /// <exception cref="StatsFunctions.DataConversionException" />
    public double[] ToDoubleArray()
    {
      double[] result = new double[this.Count];

      if (this is DFNumericColumn)
      {
        for (int i = 0; i < this.Count; i++)
        {
          if (this.IsMissing(i))
          {
            result[i] = double.NaN;
          }
          else
          {
            // Unboxing requires the exact boxed type, so this branch works only because
            // DFNumericColumn stores double values.
            result[i] = (double)this[i];
          }
        }
      }
      else if (this is DFIntColumn)
      {
        // this is necessary because (double)object does not work
        for (int i = 0; i < this.Count; i++)
        {
          if (this.IsMissing(i))
          {
            result[i] = double.NaN;
          }
          else
          {
            // Unboxing to int first and then widening to double is needed, because casting the
            // boxed int straight to double throws InvalidCastException.
            result[i] = (int)this[i];
          }
        }
      }
      else
      {
        try
        {
          for (int i = 0; i < this.Count; i++)
          {
            if (this.IsMissing(i))
            {
              result[i] = double.NaN;
            }
            else
            {
              // Only FormatException is translated into DataConversionException. Any other
              // exception from the conversion propagates unchanged.
              result[i] = StatsFunctions.ConvertToDouble(this[i]);
            }
          }
        }
        catch (FormatException e)
        {
          throw new StatsFunctions.DataConversionException(Properties.Resources.UnconvertableValue,
            typeof(double), e);
        }
      }

      return result;
    }

    /// <summary>
    /// Returns a <see cref="DoubleVector"/> equavalent to the the
    /// <see cref="DFColumn"/> object. The elements must be <see cref="byte"/>,
    /// <see cref="short"/>, <see cref="int"/>, or <see cref="double"/>; otherwise, an exception is thrown. Missing values are
    /// converted to <see cref="double.NaN"/>.
    /// </summary>
    /// <returns>
    /// A <see cref="DoubleVector"/> equivalent to the <see cref="DFColumn"/>.
    /// Missing values are converted to <see cref="double.NaN"/>.
    /// </returns>
    /// <exception cref="StatsFunctions.DataConversionException" />
    public DoubleVector ToDoubleVector()
    {
      DoubleVector result = new DoubleVector(this.Count);

      if (this is DFNumericColumn)
      {
        for (int i = 0; i < this.Count; i++)
        {
          if (this.IsMissing(i))
          {
            result[i] = double.NaN;
          }
          else
          {
            result[i] = (double)this[i];
          }
        }
      }
      else if (this is DFIntColumn)
      {
        // this is necessary because (double)object does not work
        for (int i = 0; i < this.Count; i++)
        {
          if (this.IsMissing(i))
          {
            result[i] = double.NaN;
          }
          else
          {
            // The boxed int has to be unboxed as int before it is widened to double.
            result[i] = (int)this[i];
          }
        }
      }
      else
      {
        try
        {
          for (int i = 0; i < this.Count; i++)
          {
            if (this.IsMissing(i))
            {
              result[i] = double.NaN;
            }
            else
            {
              result[i] = StatsFunctions.ConvertToDouble(this[i]);
            }
          }
        }
        catch (FormatException e)
        {
          throw new StatsFunctions.DataConversionException(Properties.Resources.UnconvertableValue,
            typeof(double), e);
        }
      }

      return result;
    }

    /// <summary>
    /// Returns a <see cref="int"/> array equivalent to the the
    /// <see cref="DFColumn"/> object.
    /// </summary>
    /// <returns>
    /// An <see cref="int"/> array equivalent to the <see cref="DFColumn"/>.
    /// </returns>
    /// <exception cref="NMathException" />
    public int[] ToIntArray()
    {
      if (!(this is DFIntColumn))
      {
        // Only a real int column is allowed. A numeric column whose values happen to be whole
        // numbers is still rejected.
        throw new NMathException(
          Properties.Resources.CannotConvertHeaderName + name_
          + Properties.Resources.ToIntArray);
      }
      // The cast to int[] holds because ToArray uses ColumnType, which is int for this column
      // type.
      return (int[])ToArray();
    }

    /// <summary>
    /// Returns a string equivalent to the the
    /// <see cref="DFColumn"/> object. Elements are separated by whitespace.
    /// </summary>
    /// <returns>
    /// A string equivalent to the <see cref="DFColumn"/>.
    /// </returns>
    public override string ToString()
    {
      return CollectionFormatter.Join(this, Globals.Tab);
    }

    /// <summary>
    /// Returns a string representing the element at the specified index of the
    /// <see cref="DFColumn"/> object.
    /// </summary>
    /// <param name="index">
    /// The index of the the element in the column  to convert.
    /// </param>
    /// <returns>
    /// A string representation of the object at the specified index.
    /// </returns>
    public virtual string ToString(int index)
    {
      // Missing entries are checked first so they print as the shared missing-value string instead
      // of as their sentinel value.
      if (IsMissing(index)) { return StatsSettings.StringMissingValue; }
      return this[index].ToString();
    }

    /// <summary>
    /// Returns a string representing the specified element in the 
    /// column, using the specified format.
    /// </summary>
    /// <param name="index">The index of the the element in the column.</param>
    /// <param name="format">A format string.</param>
    /// <returns>
    /// A string representation of the object at the specified index.
    /// </returns>
    public virtual string ToString(int index, string format)
    {
      // The base version ignores the format. Derived types such as the date-time column override
      // this method to apply it.
      return ToString(index);
    }

    /// <summary>
    /// Returns a string array where each element is the string reprentation
    /// of the corresponding column element.
    /// </summary>
    /// <returns>A string array.</returns>
    public virtual string[] ToStringArray()
    {
      string[] sa = new string[this.Count];
      for (int i = 0; i < sa.Length; i++)
      {
        if (IsMissing(i))
        {
          sa[i] = StatsSettings.StringMissingValue;
        }
        else
        {
          sa[i] = this[i].ToString();
        }
      }
      return sa;
    }

    /// <summary>
    /// Returns a string array where each element is the string reprentation
    /// of the corresponding column element, using the specified format.
    /// </summary>
    /// <param name="format">A format string.</param>
    /// <returns>A string array.</returns>
    public virtual string[] ToStringArray(string format)
    {
      // The format is ignored here as well, so both overloads produce the same text unless a
      // derived type overrides them.
      return ToStringArray();
    }

    /// <summary>
    /// Swaps the elements of the column at the specified indices.
    /// </summary>
    /// <param name="position1">The position of the first element.</param>
    /// <param name="position2">The position of the second element.</param>
    public void Swap(int position1, int position2)
    {
      // The elements are swapped as stored, without going through Convert, because both values
      // already belong to this column.
      object temp = list_[position1];
      list_[position1] = list_[position2];
      list_[position2] = temp;
    }


    #endregion

    /// <summary>
    /// Returns a deep copy of the current column.
    /// </summary>
    /// <returns>A deep copy of the current column.</returns>
    public abstract object Clone();

    /// <summary>
    /// Helper method.
    /// </summary>
    /// <param name="source">the source.</param>
    /// <param name="target">the target.</param>
    protected static void SetClone(DFColumn source, DFColumn target)
    {
      target.name_ = source.name_;
      target.label_ = source.label_;
      // The properties dictionary is cloned so that changing the copy's settings, such as a date
      // format, does not affect the source.
      target.properties_ = source.properties_.Clone() as Dictionary;
      // The target list is cleared first so any existing contents are replaced rather than
      // appended to.
      target.list_.Clear();
      for (int i = 0; i < source.Count; i++)
      {
        // The elements are copied by reference. For value types each boxed element is shared, and
        // for reference types the objects themselves are shared.
        int index = target.list_.Add(source.list_[i]);
      }
      // The missing value is copied last. SetClone bypasses the constructors, which is why it has
      // to be set explicitly.
      target.missingValue_ = source.missingValue_;
    }

    /// <summary>
    /// Helper method.
    /// </summary>
    /// <param name="source">the source.</param>
    /// <param name="target">the target.</param>
    /// <param name="subset">the subset.</param>
    protected static void SetClone(DFColumn source, DFColumn target,
      Subset subset)
    {
      target.name_ = source.name_;
      target.label_ = source.label_;
      target.properties_ = source.properties_.Clone() as Dictionary;
      // Here the target's list is replaced outright with a new list holding only the selected
      // elements, rather than being cleared and refilled.
      target.list_ = CollectionFormatter.CloneBySubset(source.list_, subset);
      target.missingValue_ = source.missingValue_;
    }

    /// <summary>
    /// Creates a <see cref="DFColumn"/> given a collection of data. The type
    /// of the resulting column depends on the specified data.
    /// </summary>
    /// <param name="data">The data collection.</param>
    /// <returns>A <see cref="DFColumn"/>.</returns>
    public static DFColumn Parse(ICollection data)
    {
      // Called this way, the first element of data is taken as the column name, and the remaining
      // elements are tried as typed values.
      return Parse(data, true);
    }

    /// <summary>
    /// Creates a <see cref="DFColumn"/> given a collection of data. The type
    /// of the resulting column depends on the specified data. The first
    /// element of <paramref name="data"/> is used as the column name.
    /// </summary>
    /// <param name="data">The data collection.</param>
    /// <param name="parse">
    ///   <para><c>true</c> means <c>data</c> must be parsed to the type
    ///   of column it represents,as specified by the
    ///   parsing settings, rather than interpreting everything is of type
    ///   <see cref="DFGenericColumn"/>.
    ///   </para>
    /// </param>
    /// <returns>A <see cref="DFColumn"/>.</returns>
    public static DFColumn Parse(ICollection data, bool parse)
    {
      return ParseCore(data, true, null, parse);
    }

    /// <summary>
    /// Creates a <see cref="DFColumn"/> given a collection of data. The type
    /// of the resulting column depends on the specified data.
    /// </summary>
    /// <param name="data">The data collection.</param>
    /// <param name="headerName">
    /// The name to assign to the results rather than found in the
    /// <paramref name="data"/>.
    /// </param>
    /// <returns>A <see cref="DFColumn"/>.</returns>
    public static DFColumn Parse(ICollection data, string headerName)
    {
      return Parse(data, headerName, true);
    }

    /// <summary>
    /// Creates a <see cref="DFColumn"/> given a collection of data. The type
    /// of the resulting column depends on the specified data.
    /// </summary>
    /// <param name="data">The data collection.</param>
    /// <param name="headerName">
    /// The name to assign to the results rather than found in the
    /// <paramref name="data"/>.
    /// </param>
    /// <param name="parse">
    ///   <para><c>true</c> means <c>data</c> must be parsed to the type
    ///   of column it represents,as specified by the
    ///   parsing settings, rather than interpreting everything is of type
    ///   <see cref="DFGenericColumn"/>.
    ///   </para>
    /// </param>
    /// <returns>A <see cref="DFColumn"/>.</returns>
    public static DFColumn Parse(ICollection data, string headerName, bool parse)
    {
      return ParseCore(data, false, headerName, parse);
    }

    /// <summary>
    /// Creates a <see cref="DFColumn"/> from a <see cref="DataColumn"/>. The type
    /// of the resulting column depends on the <see cref="DataColumn"/>.
    /// </summary>
    /// <param name="column">The <see cref="DataColumn"/></param>
    /// <returns>A <see cref="DFColumn"/>.</returns>
    public static DFColumn Parse(DataColumn column)
    {
      // Only the column's type and name are used here. The result comes back empty, with none of
      // the DataColumn's rows or settings.
      if (column.DataType == typeof(double) ||
          column.DataType == typeof(float))
        return new DFNumericColumn(column.ColumnName);
      else if (column.DataType == typeof(short) ||
               column.DataType == typeof(int) ||
               column.DataType == typeof(ushort))
        return new DFIntColumn(column.ColumnName);
      else if (column.DataType == typeof(DateTime))
        return new DFDateTimeColumn(column.ColumnName);
      else if (column.DataType == typeof(bool))
        return new DFBoolColumn(column.ColumnName);
      else if (column.DataType == typeof(string))
        return new DFStringColumn(column.ColumnName);
      else
        return new DFGenericColumn(column.ColumnName);
    }

    /// Creates a <see cref="DFColumn"/> given a collection of data.
    internal static DFColumn ParseCore(ICollection data, bool hasHeader,
      string headerName, bool parse)
    {
      // When there is a header, it is removed from the string array itself, so sa is one element
      // shorter than data from here on.
      string[] sa = StringSequence.ToStringArray(data);
      string hn = headerName;
      if (hasHeader)
      {
        hn = StringSequence.PopFirst(ref sa);
      }

      // The array is sized to data.Count and not sa.Length, so when a header was removed the last
      // slot is never set and never read.
      bool[] missing = new bool[data.Count];
      for (int i = 0; i < sa.Length; i++)
      {
        missing[i] = StatsSettings.IsStringMissing(sa[i]);
      }

      // The types are tried in a fixed order: int, then numeric, then bool, then string. The first
      // type that accepts every non-missing value wins, so "1" and "0" become an int column, not a
      // bool column.
      if (parse)
      {
        try
        {
          DFIntColumn c = new DFIntColumn(hn);
          for (int i = 0; i < sa.Length; i++)
          {
            if (missing[i])
              c.Add(c.MissingValue);
            else
              c.Add(sa[i]);
          }
          // Any exception thrown while filling the column abandons that attempt entirely, and the
          // next type is tried from the beginning.
          return c;
        }
        catch (Exception) { }

        try
        {
          DFNumericColumn c = new DFNumericColumn(hn);
          for (int i = 0; i < sa.Length; i++)
          {
            if (missing[i])
              c.Add(c.MissingValue);
            else
              c.Add(sa[i]);
          }
          return c;
        }
        catch (Exception) { }

        try
        {
          DFBoolColumn c = new DFBoolColumn(hn);
          for (int i = 0; i < sa.Length; i++)
          {
            if (missing[i])
              c.Add(c.MissingValue);
            else
              c.Add(sa[i]);
          }
          return c;
        }
        catch (Exception) { }
      }

      // The string column is the fallback used when parsing is turned off or every typed attempt
      // fails. Each value is added as it is.
      DFStringColumn col = new DFStringColumn(hn);
      for (int i = 0; i < sa.Length; i++)
      {
        if (missing[i])
          col.Add(col.MissingValue);
        else
          col.Add(sa[i]);
      }
      return col;
    }
  }
}
