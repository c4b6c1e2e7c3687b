using System;
using System.Collections.Generic;
using CenterSpace.NMath.Core;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Sequence of integers for use in a <see cref="DataFrame"/>.
  /// </summary>

  [Serializable()]
  public class DFIntColumn : DFColumn
  {
    #region Constructors

    // protected default constructor used when cloning
    protected DFIntColumn()
    {
    }

    /// <summary>
    /// Constructs an empty integer column for use in a <see cref="DataFrame"/>
    /// with the specified name.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    public DFIntColumn( String name )
      : base( name )
    {
      // The setter turns null into this same default, so the stored format is never null.
      IntegerFormat = StatsSettings.IntegerFormat;
      // Missing entries are marked by a sentinel value. Any real element equal to this value is
      // treated as missing by IsMissing.
      MissingValue = StatsSettings.IntegerMissingValue;
    }

    /// <summary>
    /// Constructs an integer column for use in a <see cref="DataFrame"/>
    /// with the specified data. The name of the column is set to <paramref name="name"/>.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Array of 32-bit integers.</param>
    public DFIntColumn( String name, params Int32[] data )
      : this( name )
    {
      // The values are copied as given. Any element that already equals MissingValue counts as
      // missing.
      list_.AddRange( IntArrays.Convert( data ) );
    }

    /// <summary>
    /// Constructs an integer column with the specified name and data.
    /// The data is converted to 32-bit integers.  
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Column of data to convert to an integer column.</param>
    /// <remarks>
    /// If an element of <paramref name="data"/> cannot be converted to an 32-bit integer,
    /// then an <see cref="InvalidArgumentException"/> is thrown.
    /// </remarks>
    public DFIntColumn( String name, IDFColumn data )
      : base( name )
    {
      // Format and missing marker are inherited only from a column of the same element type. The
      // cast below relies on that: any column reporting typeof(Int32) is taken to be a
      // DFIntColumn.
      if( data.ColumnType == ColumnType )
      {
        IntegerFormat = ( (DFIntColumn)data ).IntegerFormat;
        MissingValue = ( (DFIntColumn)data ).MissingValue;
      }
      else
      {
        IntegerFormat = StatsSettings.IntegerFormat;
        MissingValue = StatsSettings.IntegerMissingValue;
      }

      // Only a FormatException raised while adding is wrapped. Other exceptions from the
      // conversion pass through unchanged.
      try
      {
        for( int i = 0; i < data.Count; i++ )
        {
          // Missing entries are rewritten to this column's own marker, not converted. A missing
          // entry keeps its status even when the source uses a different sentinel, such as NaN or
          // a text marker that would not parse.
          if( data.IsMissing( i ) )
            Add( MissingValue );
          else
            Add( data[i] );
        }
      }
      catch( FormatException e )
      {
        throw new InvalidArgumentException( "Data not convertable to integer", e );
      }
    }
    #endregion

    #region Properties

    /// <summary>
    /// The type of the column.
    /// This property always returns <c>typeof(int)</c>.
    /// </summary>
    public override Type ColumnType
    {
      get { return typeof( Int32 ); }
    }
    private const string INT_FORMAT = "IntegerFormat";

    /// <summary>
    /// The format string used to display the elements of the column.
    /// This is initialized to <see cref="StatsSettings.IntegerFormat"/> 
    /// when the column is constructed.
    /// </summary>
    public String IntegerFormat
    {
      // When no format has been stored under INT_FORMAT, the current StatsSettings default is
      // returned.
      get { return (String)properties_.PropertyValue( INT_FORMAT, StatsSettings.IntegerFormat ); }
      set
      {
        // Null means "use the default". The default's value is copied in at the time of the call,
        // so later changes to StatsSettings do not reach this column.
        if( value == null )
          properties_[INT_FORMAT] = StatsSettings.IntegerFormat;
        else
          properties_[INT_FORMAT] = value;
      }
    }

    /// <summary>
    /// Indicates the value used to represent missing values.
    /// </summary>
    /// <remarks>
    /// This property is initialized to the value <see cref="StatsSettings.IntegerMissingValue"/>
    /// when the column is constructed.
    /// </remarks>
    public Int32 MissingValue
    {
      // The base field holds an object. This cast assumes only Int32 values are ever stored in it,
      // which the typed setter below ensures.
      get { return (Int32)missingValue_; }
      set { missingValue_ = value; }
    }

    #endregion

    #region Indexers

    /// <summary>
    /// Accesses the element of the column at the specified position.
    /// </summary>
    /// <value>An integer.</value>
    /// <returns>An integer.</returns>
    new public Int32 this[int position]
    {
      // The cast assumes every stored element is an Int32.
      get { return (Int32)base[position]; }
      set { base[position] = value; }
    }

    #endregion

    #region Applying functions to create new columns

    /// <summary>
    /// Returns a new integer column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new integer column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFIntColumn Apply( String name, Func<Int32, Int32> function )
    {
      // Copying first gives the result the same length as this column. The new column gets the
      // default format and missing marker, not this column's.
      var col = new DFIntColumn( name, ToIntArray() );

      // Missing entries are passed to the function as the raw sentinel value. Whatever it returns
      // is stored, so the result may no longer be marked missing.
      for( int i = 0; i < Count; i ++ )
        col[i] = function( this[i] );

      return col;
    }

    /// <summary>
    /// Returns a new integer column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="x">A value that is passed to the method each time it is called.</param>
    /// <returns>A new integer column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFIntColumn Apply( String name, Func<Int32, Int32, Int32> function, Int32 x )
    {
      // Same copy-then-overwrite pattern as above. The result carries the default format and
      // missing marker.
      var col = new DFIntColumn( name, ToIntArray() );

      // The extra argument x is the same on every call. Missing elements reach the function as the
      // sentinel.
      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i], x );

      return col;
    }

    /// <summary>
    /// Returns a new integer column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="column">An integer column containing the values to pass to the method.
    /// The length of this column must be the same as the length of this column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new integer column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> is not 
    /// the same length as this column.</exception>
    public DFIntColumn Apply( String name, Func<Int32, Int32, Int32> function, DFIntColumn column )
    {
      // The lengths are checked before any work, so a mismatch throws without allocating the
      // result.
      if( Count != column.Count )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, column.Count );

      // Elements are paired by index: result[i] = function(this[i], column[i]).
      var col = new DFIntColumn( name, ToIntArray() );

      for( int i = 0; i < Count; i ++ )
        col[i] = function( this[i], column[i] );

      return col;
    }

    /// <summary>
    /// Returns a new integer column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new integer column containing the elements of this column
    /// for which the function returns true.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <seealso cref="StatsFunctions.If"/>
    public DFIntColumn Apply( String name, Func<Int32, Boolean> function )
    {
      // Copying through the column constructor keeps this column's format and missing marker,
      // which a plain array copy would lose. The predicate then selects rows from that copy.
      var subColumn = new DFIntColumn( name, this );
      // The subset keeps the indices where the predicate was true, in their original order. If
      // nothing matches, the result is an empty column.
      return (DFIntColumn)subColumn.SubColumn( new Subset( StatsFunctions.If( subColumn, function ) ) );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Double> function )
    {
      // Converting to a numeric column maps each missing integer to the numeric missing marker.
      // Every other value is widened to double before the function sees it.
      var col = new DFNumericColumn( name, this );
      // Transform changes the fresh copy in place, so this column is untouched.
      return col.Transform( function );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="d">A value that is passed to the method each time it is called.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, Double d )
    {
      // Same pattern: convert to numeric first, then transform the copy with the fixed argument d.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, d );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="x">A value that is passed to the method each time it is called.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Int32, Double> function, Int32 x )
    {
      // The integer argument x is passed unchanged on every call, while the element has been
      // widened to double.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, x );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="v">A numeric vector containing the values to pass to the method
    /// each time it is called.
    /// The length of this column must be the same as the length of this column.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="v"/> is not 
    /// the same length as this column.</exception>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, DoubleVector v )
    {
      // The length check against v happens inside Transform, after the conversion has already been
      // done.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, v );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="column">A numeric column containing the values to pass to the method.
    /// The length of this column must be the same as the length of this column.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> is not 
    /// the same length as this column.</exception>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, DFNumericColumn column )
    {
      // The length check against column happens inside the numeric Transform.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, column );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new numeric column containing the elements of this column
    /// for which the function returns true.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <seealso cref="StatsFunctions.If"/>
    public DFNumericColumn Apply( String name, Func<Double, Boolean> function )
    {
      // The filter runs on the converted numeric copy. Missing integers therefore reach the
      // predicate as the numeric missing marker, not as the integer sentinel.
      var subColumn = new DFNumericColumn( name, this );
      // The matching rows come back as a numeric column, not an integer one.
      return (DFNumericColumn)subColumn.SubColumn( new Subset( StatsFunctions.If( subColumn, function ) ) );
    }

    #endregion

    #region Membership

    /// <summary>
    /// Returns a copy of the column with all <see cref="DFColumn.MissingValue"/> values removed.
    /// </summary>
    /// <returns>A new <see cref="DFIntColumn"/></returns>
    /// <remarks>
    /// The original column is unchanged.
    /// </remarks>
    public new DFIntColumn Clean()
    {
      // The base class builds the copy through SubColumn, so the cast holds for this type.
      return (DFIntColumn)base.Clean();
    }


    /// <returns> A copy of this <c>DFIntColumn</c>.</returns>
    /// <remarks>
    /// The clone will contain a new copy of all the elements in this instance.
    /// </remarks>
    /// <seealso cref="ICloneable"/>
    public override Object Clone()
    {
      // The parameterless constructor skips the defaults. SetClone is expected to fill in name,
      // properties and elements.
      DFIntColumn clone = new DFIntColumn();
      DFIntColumn.SetClone( this, clone );
      return clone;
    }

    /// <summary>
    /// Converts an object to a value suitable for inclusion into this column.
    /// </summary>
    /// <param name="obj">The object to convert.</param>
    /// <returns>The converted value.</returns>
    public override Object Convert( Object obj )
    {
      // Strings are parsed and doubles are rounded by System.Convert. Text that cannot be parsed
      // raises FormatException, and values out of Int32 range raise OverflowException.
      return System.Convert.ToInt32( obj );
    }

    /// <summary>
    /// Returns true if if the specified element is considered missing
    /// </summary>
    /// <param name="i">The index of the element to check to see if it's 
    /// considered missing.</param>
    /// <returns>True if the element is considered missing.</returns>
    /// <remarks>
    /// An element is considered missing if it equals <see cref="MissingValue"/>.
    /// </remarks>
    public override bool IsMissing( int i )
    {
      // This is a plain equality test with the sentinel, so there is no separate flag for missing.
      return this[i] == MissingValue;
    }

    /// <summary>
    /// Creates a new column that is a subset of the original.
    /// </summary>
    /// <param name="subset">The subset determining which values are copied 
    /// into the new column.</param>
    /// <returns>A new column, which contains a subset of the original.</returns>
    public override IDFColumn SubColumn( Subset subset )
    {
      // The empty instance is filled by SetClone with only the rows named in the subset.
      DFIntColumn subColumn = new DFIntColumn();
      DFIntColumn.SetClone( this, subColumn, subset );
      return subColumn;
    }

    #endregion

    #region Output

    /// <summary>
    /// Returns a string representation of the element at the specified position.
    /// </summary>
    /// <param name="index">The index of the element of the column to convert to
    /// a string.</param>
    /// <returns>A string representation of the element at the specified position.</returns>
    /// <remarks>
    /// The string representation is formated according to the <see cref="IntegerFormat"/> property.
    /// </remarks>
    public override string ToString( int index )
    {
      // IntegerFormat never yields null, so the default format is used when none was set.
      return ToString( index, IntegerFormat );
    }

    /// <summary>
    /// Returns a string representation of the element at the specified position.
    /// </summary>
    /// <param name="index">The index of the element of the column to convert to
    /// a string.</param>
    ///  <param name="format">Format string used to create the text representation.</param>
    /// <returns>A string representation of the element at the specified position.</returns>
    public override string ToString( int index, string format )
    {
      // Missing entries print as the shared string marker, not as the sentinel number.
      if( IsMissing( index ) )
        return StatsSettings.StringMissingValue;
      else
        return this[index].ToString( format );
    }

    /// <summary>
    /// Returns a string array representation of the column.
    /// </summary>
    /// <returns>A string array.</returns>
    /// <remarks>
    /// The conversion to string arrays is formated according to 
    /// the <see cref="IntegerFormat"/> property.
    /// </remarks>
    public override string[] ToStringArray()
    {
      return ToStringArray( IntegerFormat );
    }

    /// <summary>
    /// Returns a string array representation of the column.
    /// </summary>
    /// <param name="format">Format string used to create the text representation.</param>
    /// <returns>A string array.</returns>
    public override string[] ToStringArray( string format )
    {
      // One string per element, in index order. An empty column gives an empty array.
      String[] strArray = new String[Count];
      for( int i = 0; i < Count; i++ )
        strArray[i] = ToString( i, format );
      return strArray;
    }

    #endregion

    #region Transform

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <returns>The transformed column.</returns>
    public DFIntColumn Transform( Func<Int32> function )
    {
      // The function is called once per element, in index order. It receives no input, so it suits
      // generators such as counters or random draws.
      for( int i = 0; i < Count; i++ )
        this[i] = function();

      // This column itself is changed and returned, which allows chained calls.
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <returns>The transformed column.</returns>
    public DFIntColumn Transform( Func<Int32, Int32> function )
    {
      Int32 value;

      for( int i = 0; i < Count; i++ )
      {
        // The element is read before being overwritten. Missing sentinels are transformed like any
        // other value.
        value = this[i];
        this[i] = function( value );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="x">A value that is passed to the method each time it is called.</param>
    /// <returns>The transformed column.</returns>
    public DFIntColumn Transform( Func<Int32, Int32, Int32> function, Int32 x )
    {
      // The argument x is the same for every element, and the column is changed in place.
      Int32 value;

      for( int i = 0; i < Count; i++ )
      {
        value = this[i];
        this[i] = function( value, x );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="column">An integer column containing the values to pass to the method.
    /// The length of the column must be the same as the length of this column.</param>
    /// <returns>The transformed column.</returns>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> 
    /// and this column are not the same length.</exception>
    public DFIntColumn Transform( Func<Int32, Int32, Int32> function, DFIntColumn column )
    {
      // The check runs before any element changes, so a length mismatch leaves this column intact.
      if( Count != column.Count )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, column.Count );

      // Elements are paired by index with column. Passing this column as the argument works
      // because element i is read before it is written.
      Int32 value;

      for( int i = 0; i < Count; i++ )
      {
        value = this[i];
        this[i] = function( value, column[i] );
      }
      return this;
    }

    #endregion
  }

  /// <summary>
  /// Sequence of doubles for use in a <see cref="DataFrame"/>.
  /// </summary>
  [Serializable()]
  public class DFNumericColumn : DFColumn
  {
    #region Constructors

    // protected default constructor used when cloning
    protected DFNumericColumn()
    {
    }

    /// <summary>
    /// Constructs an empty numeric column for use in a <see cref="DataFrame"/>
    /// with the specified name.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    public DFNumericColumn( String name )
      : base( name )
    {
      // The numeric format falls back to the StatsSettings default, just as the integer format
      // does.
      NumericFormat = StatsSettings.NumericFormat;
      // A numeric column treats NaN as missing in every case, in addition to this marker.
      MissingValue = StatsSettings.NumericMissingValue;
    }

    /// <summary>
    /// Constructs a numeric column for use in a <see cref="DataFrame"/>
    /// with the specified data. The name of the column is set to <paramref name="name"/>.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Array of doubles.</param>
    public DFNumericColumn( String name, params double[] data )
      : this( name )
    {
      // NaN values in data count as missing straight away.
      list_.AddRange( data );
    }

    /// <summary>
    /// Constructs a numeric column for use in a <see cref="DataFrame"/>
    /// with the specified data. The name of the column is set to <paramref name="name"/>.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">DoubleVector of data.</param>
    public DFNumericColumn( String name, DoubleVector data )
      : this( name )
    {
      // The vector may be a view on a larger block. Reading through Offset and Stride picks out
      // only its own elements. For example, Offset 1 and Stride 2 over a length-3 vector reads
      // Data[1], Data[3] and Data[5].
      int offset = data.DataBlock.Offset;
      for( int i = 0; i < data.Length; i++ )
      {
        // The index returned by Add is not used.
        int index = list_.Add( data.DataBlock.Data[offset] );
        offset = offset + data.Stride;
      }
    }

    /// <summary>
    /// Constructs a numeric column for use in a <see cref="DataFrame"/>
    /// with the specified data. The name of the column is set to <paramref name="name"/>.
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Array of ints.</param>
    /// </summary>
    public DFNumericColumn( String name, int[] data )
      : this( name )
    {
      // Ints are widened to double. An int that equals the integer missing marker does not become
      // NaN or the numeric marker here.
      list_.AddRange( DoubleArrays.Convert( data ) );
    }

    /// <summary>
    /// Constructs a numeric column with the specified name and data.
    /// The data is converted to doubles.  
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Column of data to convert to double.</param>
    /// <remarks>
    /// If an element of <paramref name="data"/> cannot be converted to a double,
    /// then an <see cref="InvalidArgumentException"/> is thrown.
    /// </remarks>
    public DFNumericColumn( String name, IDFColumn data )
      : base( name )
    {
      // Format and marker are inherited only from another numeric column. The cast relies on
      // ColumnType being typeof(Double).
      if( data.ColumnType == ColumnType )
      {
        NumericFormat = ( (DFNumericColumn)data ).NumericFormat;
        MissingValue = ( (DFNumericColumn)data ).MissingValue;
      }
      else
      {
        NumericFormat = StatsSettings.NumericFormat;
        MissingValue = StatsSettings.NumericMissingValue;
      }

      // Only a FormatException is rewrapped as InvalidArgumentException.
      try
      {
        for( int i = 0; i < data.Count; i++ )
        {
          // Source missing entries become this column's marker. Integer and string sentinels never
          // reach the double conversion.
          if( data.IsMissing( i ) )
            Add( MissingValue );
          else
            Add( data[i] );
        }
      }
      catch( FormatException e )
      {
        throw new InvalidArgumentException( "Data not convertable to double", e );
      }
    }
    #endregion

    #region Properties

    /// <summary>
    /// Returns the type of the column.
    /// This property always returns <c>typeof(double)</c>
    /// </summary>
    public override Type ColumnType
    {
      // This value is what the IDFColumn constructors compare against.
      get { return typeof( Double ); }
    }

    /// <summary>
    /// The number of digits to display after the decimal. 
    /// </summary>
    /// <remarks>
    /// If the value of this property is -1,
    /// then the numeric format of the column is not a fixed-point format.
    /// Changing the precision changes the numeric format of the column as
    /// well.
    /// </remarks>
    public int FloatPrecision
    {
      get
      {
        // Any format that does not start with 'F' reports -1. This includes formats such as "E4"
        // or "G".
        if( NumericFormat == null || NumericFormat[0] != 'F' )
          return -1;

        // The digits after the 'F' give the precision. For example, "F3" gives 3. A bare "F" has
        // no digits and would not parse.
        return int.Parse( NumericFormat.Substring( 1, NumericFormat.Length - 1 ) );
      }
      set
      {
        // A negative value clears the format. Through the NumericFormat setter the format then
        // resets to the default, so reading FloatPrecision afterwards reflects the default, not
        // -1.
        if( value < 0 )
          NumericFormat = null;
        else
          NumericFormat = "F" + value.ToString();
      }
    }
    private const string NUM_FORMAT = "NumericFormat";

    /// <summary>
    /// The format string used to display the elements of the column.
    /// This is initialized to <see cref="StatsSettings.NumericFormat"/> 
    /// when the column is constructed.
    /// </summary>
    public String NumericFormat
    {
      // When nothing is stored under NUM_FORMAT, the current StatsSettings default is returned.
      get { return (String)properties_.PropertyValue( NUM_FORMAT, StatsSettings.NumericFormat ); }
      set
      {
        // Null resets to the default, so FloatPrecision can rely on a non-null format.
        if( value == null )
          properties_[NUM_FORMAT] = StatsSettings.NumericFormat;
        else
          properties_[NUM_FORMAT] = value;
      }
    }

    /// <summary>
    /// Indicates the value used to represent missing values.
    /// </summary>
    /// <remarks>
    /// This property is initialized to the value <see cref="StatsSettings.NumericMissingValue"/>
    /// when the column is constructed.
    /// </remarks>
    public Double MissingValue
    {
      // This assumes only Double values are stored in the base field.
      get { return (Double)missingValue_; }
      set { missingValue_ = value; }
    }

    #endregion

    #region Indexers

    /// <summary>
    /// Accesses the element of the column at the specified position.
    /// </summary>
    /// <value>A double.</value>
    /// <returns>A double.</returns>
    new public double this[int position]
    {
      // The cast assumes every stored element is a double.
      get { return (double)base[position]; }
      set { base[position] = value; }
    }

    #endregion

    #region Applying functions to create new columns

    /// <summary>
    /// Returns a new numeric column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new numeric column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Double> function )
    {
      // The copy takes its length from this column. It gets the default format and marker, not
      // this column's.
      var col = new DFNumericColumn( name, ToDoubleArray() );

      // Missing entries, whether NaN or the sentinel, are passed to the function as they are.
      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i] );

      return col;
    }

    /// <summary>
    /// Returns a new numeric column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="d">A value that is passed to the method each time it is called.</param>
    /// <returns>A new numeric column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, Double d )
    {
      // The value d is the same on every call.
      var col = new DFNumericColumn( name, ToDoubleArray() );

      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i], d );

      return col;
    }

    /// <summary>
    /// Returns a new numeric column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="x">A value that is passed to the method each time it is called.</param>
    /// <returns>A new numeric column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Int32, Double> function, Int32 x )
    {
      // The integer x is the same on every call.
      var col = new DFNumericColumn( name, ToDoubleArray() );

      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i], x );

      return col;
    }

    /// <summary>
    /// Returns a new numeric column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="v">A vector of the values to pass to the method each time it is called.
    /// The length of the vector must be the same as the length of this column.</param>
    /// <returns>A new numeric column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="v"/> and this column are not 
    /// the same length.</exception>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, DoubleVector v )
    {
      // The lengths are checked before the copy is made.
      if( Count != v.Length )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, v.Length );

      var col = new DFNumericColumn( name, ToDoubleArray() );

      // The vector is read through its own offset and stride, not through v[i], so that views and
      // slices line up with the column rows.
      int offset = v.DataBlock.Offset;

      for( int i = 0; i < Count; i++ )
      {
        col[i] = function( this[i], v.DataBlock.Data[offset] );
        // The stride moves to the next logical element. For example, with Stride 3, index 2 reads
        // Data[Offset + 6].
        offset += v.Stride;
      }

      return col;
    }

    /// <summary>
    /// Returns a new numeric column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="column">A numeric column containing the values to pass to the method.
    /// The length of the column must be the same as the length of this column.</param>
    /// <returns>A new numeric column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> is not 
    /// the same length as this column.</exception>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, DFNumericColumn column )
    {
      // The lengths must match, because elements are paired by index.
      if( Count != column.Count )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, column.Count );

      var col = new DFNumericColumn( name, ToDoubleArray() );

      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i], column[i] );

      return col;
    }

    /// <summary>
    /// Returns a new numeric column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new numeric column containing the elements of this column
    /// for which the function returns true.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <seealso cref="StatsFunctions.If"/>
    public DFNumericColumn Apply( String name, Func<Double, Boolean> function )
    {
      // The copy keeps this column's format and marker before filtering.
      var subColumn = new DFNumericColumn( name, this );
      // The matching rows keep their original order. If nothing matches, the column is empty.
      return (DFNumericColumn)subColumn.SubColumn( new Subset( StatsFunctions.If( subColumn, function ) ) );
    }

    #endregion

    #region Membership

    /// <summary>
    /// Returns a copy of the column with all <see cref="DFColumn.MissingValue"/> values removed.
    /// </summary>
    /// <returns>A new <see cref="DFNumericColumn"/></returns>
    /// <remarks>
    /// The original column is unchanged.
    /// </remarks>
    public new DFNumericColumn Clean()
    {
      // This cast is valid because base.Clean produces its copy through SubColumn.
      return (DFNumericColumn)base.Clean();
    }

    /// <returns> A copy of this <c>DFNumericColumn</c>.</returns>
    /// <remarks>
    /// The clone will contain a new copy of all the elements in this instance.
    /// </remarks>
    /// <seealso cref="ICloneable"/>
    public override Object Clone()
    {
      // The protected constructor leaves the fields unset for SetClone to fill in.
      DFNumericColumn clone = new DFNumericColumn();
      DFNumericColumn.SetClone( this, clone );
      return clone;
    }

    /// <summary>
    /// Converts an object to a value suitable for inclusion into this column.
    /// </summary>
    /// <param name="obj">The object to convert.</param>
    /// <returns>The converted value.</returns>
    public override Object Convert( Object obj )
    {
      // Text is parsed by System.Convert. Text that cannot be parsed raises FormatException.
      return System.Convert.ToDouble( obj );
    }

    /// <summary>
    /// Returns true if if the specified element is considered missing
    /// </summary>
    /// <param name="i">The index of the element to check to see if it's 
    /// considered missing.</param>
    /// <returns>True if the element is considered missing.</returns>
    /// <remarks>
    /// A missing value indicator is any item in the column 
    /// that has the value <c>double.NaN</c> or <see cref="MissingValue"/>.
    /// </remarks>
    public override bool IsMissing( int i )
    {
      // The element is read once into value.
      double value = this[i];

      // NaN never equals NaN, so a NaN marker is covered only by the first test. The guard keeps
      // the second test for non-NaN markers such as -999.
      return ( double.IsNaN( value ) || ( !double.IsNaN( MissingValue ) && this[i] == MissingValue ) );
    }

    /// <summary>
    /// Creates a new column that is a subset of the original.
    /// </summary>
    /// <param name="subset">The subset determining which values are copied 
    /// into the new column.</param>
    /// <returns>A new column, which contains a subset of the original.</returns>
    public override IDFColumn SubColumn( Subset subset )
    {
      // SetClone copies the rows named in the subset into this empty instance.
      var subColumn = new DFNumericColumn();
      DFNumericColumn.SetClone( this, subColumn, subset );
      return subColumn;
    }

    #endregion

    #region Output

    /// <summary>
    /// Returns a string representation of the element at the specified 
    /// position.
    /// </summary>
    /// <param name="index">The index of the element of the column to convert to
    /// a string.</param>
    /// <returns>A string representation of the element at the specified position.</returns>
    /// <remarks>
    /// The string representation is formated according to the value of the 
    /// <see cref="NumericFormat"/> property.
    /// </remarks>
    public override string ToString( int index )
    {
      // NumericFormat never yields null, so the default format is used when none was set.
      return ToString( index, NumericFormat );
    }


    /// <summary>
    /// Returns a string representation of the element at the specified 
    /// position.
    /// </summary>
    /// <param name="index">The index of the element of the column to convert to
    /// a string.</param>
    ///  <param name="format">Format string used to create the text representation.</param>
    /// <returns>A string representation of the element at the specified position.</returns>
    public override string ToString( int index, string format )
    {
      // Both NaN and the sentinel print as the string missing marker.
      if( IsMissing( index ) )
        return StatsSettings.StringMissingValue;
      else
        return this[index].ToString( format );
    }

    /// <summary>
    /// Returns a string array representation of the column.
    /// </summary>
    /// <returns>A string array.</returns>
    /// <remarks>
    /// The conversion to string arrays is formated according to the value of the
    /// <see cref="NumericFormat"/> property.
    /// </remarks>
    public override string[] ToStringArray()
    {
      return ToStringArray( NumericFormat );
    }

    /// <summary>
    /// Returns a string array representation of the column.
    /// </summary>
    /// <param name="format">Format string used to create the text representation.</param>
    /// <returns>A string array.</returns>
    public override string[] ToStringArray( string format )
    {
      // One string per element, in index order. An empty column gives an empty array.
      String[] strArray = new String[Count];
      for( int i = 0; i < Count; i++ )
        strArray[i] = ToString( i, format );
      return strArray;
    }

    #endregion

    #region Transform

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements 
    /// of the column.</param>
    /// <returns>The transformed column.</returns>
    public DFNumericColumn Transform( Func<Double> function )
    {
      // The function is called once per element, in index order, with no input.
      for( int i = 0; i < Count; i++ )
        this[i] = function();

      // This column itself is changed and returned.
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <returns>The transformed column.</returns>
    public DFNumericColumn Transform( Func<Double, Double> function )
    {
      Double value;

      for( int i = 0; i < Count; i++ )
      {
        // The element is read before being overwritten. NaN and sentinel entries are transformed
        // too.
        value = this[i];
        this[i] = function( value );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements 
    /// of the column.</param>
    /// <param name="x">A value that is passed to the method each time it is called.</param>
    /// <returns>The transformed column.</returns>
    public DFNumericColumn Transform( Func<Double, Int32, Double> function, Int32 x )
    {
      Double value;

      for( int i = 0; i < Count; i++ )
      {
        // The integer x is the same for every element.
        value = this[i];
        this[i] = function( value, x );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="d">A value that is passed to the method each time it is called.</param>
    /// <returns>The transformed column.</returns>
    public DFNumericColumn Transform( Func<Double, Double, Double> function, Double d )
    {
      Double value;

      for( int i = 0; i < Count; i++ )
      {
        // The value d is the same for every element.
        value = this[i];
        this[i] = function( value, d );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="v">A vector containing the values to pass to the method.
    /// The length of the vector must be the same as the length of this column.</param>
    /// <returns>The transformed column.</returns>
    /// <exception cref="MismatchedSizeException"><paramref name="v"/> and this column
    /// are not the same length.</exception>
    public DFNumericColumn Transform( Func<Double, Double, Double> function, DoubleVector v )
    {
      // The check runs before any element changes.
      if( Count != v.Length )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, v.Length );

      Double value;

      for( int i = 0; i < Count; i++ )
      {
        value = this[i];
        // This uses the vector's indexer, not its raw block, so the vector handles its own offset
        // and stride.
        this[i] = function( value, v[i] );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="column">A numeric column containing the values to pass to the method.
    /// The length of the column must be the same as the length of this column.</param>
    /// <returns>The transformed column.</returns>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> and 
    /// this column are not the same length.</exception>
    public DFNumericColumn Transform( Func<Double, Double, Double> function, DFNumericColumn column )
    {
      // A mismatch throws before this column is changed.
      if( Count != column.Count )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, column.Count );

      Double value;

      for( int i = 0; i < Count; i++ )
      {
        // Element i is read before it is written, so passing this column as the argument works.
        value = this[i];
        this[i] = function( value, column[i] );
      }
      return this;
    }
    #endregion
  }

  /// <summary>
  /// Sequence of strings for use in a <see cref="DataFrame"/>.
  /// </summary>

  [Serializable()]
  public class DFStringColumn : DFColumn
  {
    #region Constructors

    // protected default constructor used when cloning
    protected DFStringColumn()
    {
    }

    /// <summary>
    /// Constructs an empty string column for use in a <see cref="DataFrame"/>
    /// with the specified name.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    public DFStringColumn( String name )
      : base( name )
    {
      // String columns have no format property. Only the missing marker is set.
      MissingValue = StatsSettings.StringMissingValue;
    }

    /// <summary>
    /// Constructs a string column for use in a <see cref="DataFrame"/>
    /// with the specified data. The name of the column is set to <paramref name="name"/>.
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Array of strings.</param>
    public DFStringColumn( String name, params String[] data )
      : this( name )
    {
      // The strings are stored as given. An element equal to the marker counts as missing.
      list_.AddRange( data );
    }

    /// <summary>
    /// Constructs a string column with the specified name and data.
    /// The data is converted to strings.  
    /// </summary>
    /// <param name="name">The name of the column.</param>
    /// <param name="data">Column of data to convert to a string column.</param>
    /// <remarks>
    /// If an element of <paramref name="data"/> cannot be converted to a string,
    /// then an <see cref="InvalidArgumentException"/> is thrown.
    /// </remarks>
    public DFStringColumn( String name, IDFColumn data )
      : base( name )
    {
      // A type test is used here, not the ColumnType comparison used by the other columns.
      if( data is DFStringColumn )
        MissingValue = ( (DFStringColumn)data ).MissingValue;
      else
        MissingValue = StatsSettings.StringMissingValue;

      // Only a FormatException is rewrapped.
      try
      {
        for( int i = 0; i < data.Count; i++ )
        {
          // Missing entries from numeric sources become the string marker, not the text of NaN or
          // of the sentinel.
          if( data.IsMissing( i ) )
            Add( MissingValue );
          else
            Add( data[i] );
        }
      }
      catch( FormatException e )
      {
        throw new InvalidArgumentException( "Data not convertable to string", e );
      }
    }
    #endregion

    #region Properties

    /// <summary>
    /// Returns the type of the column.
    /// This property always returns <c>typeof(string)</c>.
    /// </summary>
    public override Type ColumnType
    {
      // This value is what the IDFColumn constructors compare against.
      get { return typeof( String ); }
    }

    /// <summary>
    /// Indicates the value used to represent missing values.
    /// </summary>
    /// <remarks>
    /// This property is initialized to the value <see cref="StatsSettings.StringMissingValue"/>
    /// when the column is constructed.
    /// </remarks>
    public String MissingValue
    {
      // This assumes only strings are stored in the base field.
      get { return (String)missingValue_; }
      set { missingValue_ = value; }
    }

    #endregion

    #region Indexers

    /// <summary>
    /// Accesses the element of the column at the specified position.
    /// </summary>
    /// <value>A string.</value>
    /// <returns>A string.</returns>
    new public String this[ int index ]
    {
      // The cast assumes every stored element is a string or null.
      get { return (String)base[index]; }
      set { base[index] = value; }
    }

    #endregion

    #region Applying functions to create new columns

    /// <summary>
    /// Returns a new string column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new string column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFStringColumn Apply( String name, Func<String, String> function )
    {
      // The copy is built from ToStringArray, so missing entries become
      // StatsSettings.StringMissingValue, not this column's own marker.
      var col = new DFStringColumn( name, ToStringArray() );

      // The original elements are passed to the function, not the copied text.
      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i] );

      return col;
    }

    /// <summary>
    /// Returns a new string column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="s">A value that is passed to the method each time it is called.</param>
    /// <returns>A new string column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFStringColumn Apply( String name, Func<String, String, String> function, String s )
    {
      // The same copy-then-overwrite pattern as above, with a fixed argument s.
      var col = new DFStringColumn( name, ToStringArray() );

      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i], s );

      return col;
    }

    /// <summary>
    /// Returns a new string column whose elements have a function applied to them.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="column">A string column containing the values to pass to the method.
    /// The length of this column must be the same as the length of this column.</param>
    /// <returns>A new string column whose elements have been transformed.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> is not 
    /// the same length as this column.</exception>
    public DFStringColumn Apply( String name, Func<String, String, String> function, DFStringColumn column )
    {
      // The lengths must match, because elements are paired by index.
      if( Count != column.Count )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, column.Count );

      // result[i] = function(this[i], column[i]).
      var col = new DFStringColumn( name, ToStringArray() );

      for( int i = 0; i < Count; i++ )
        col[i] = function( this[i], column[i] );

      return col;
    }

    /// <summary>
    /// Returns a new string column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new string column containing the elements of this column
    /// for which the function returns true.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <seealso cref="StatsFunctions.If"/>
    public DFStringColumn Apply( String name, Func<String, Boolean> function )
    {
      // The copy keeps this column's missing marker before filtering.
      var subColumn = new DFStringColumn( name, this );
      // The matching rows keep their order. If nothing matches, the column is empty.
      return (DFStringColumn)subColumn.SubColumn( new Subset( StatsFunctions.If( subColumn, function ) ) );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Double> function )
    {
      // Each string is parsed as a double. Text that cannot be parsed throws
      // InvalidArgumentException, and missing strings become the numeric marker.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="d">A value that is passed to the method each time it is called.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, Double d )
    {
      // The strings are parsed first, then transformed with the fixed d.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, d );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="x">A value that is passed to the method each time it is called.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    public DFNumericColumn Apply( String name, Func<Double, Int32, Double> function, Int32 x )
    {
      // The strings are parsed first, then transformed with the fixed integer x.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, x );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="v">A numeric vector containing the values to pass to the method
    /// each time it is called.
    /// The length of this column must be the same as the length of this column.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="v"/> is not 
    /// the same length as this column.</exception>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, DoubleVector v )
    {
      // The length check against v happens inside Transform, after parsing.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, v );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <param name="column">A numeric column containing the values to pass to the method.
    /// The length of this column must be the same as the length of this column.</param>
    /// <returns>A new numeric column whose elements are the result of applying
    /// a function to an element of this column.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> is not 
    /// the same length as this column.</exception>
    public DFNumericColumn Apply( String name, Func<Double, Double, Double> function, DFNumericColumn column )
    {
      // The length check against column happens inside the numeric Transform.
      var col = new DFNumericColumn( name, this );
      return col.Transform( function, column );
    }

    /// <summary>
    /// Returns a new numeric column.
    /// </summary>
    /// <param name="name">The name of the returned column.</param>
    /// <param name="function">The function to apply to the elements of the column.</param>
    /// <returns>A new numeric column containing the elements of this column
    /// for which the function returns true.</returns>
    /// <remarks>The original column remains unchanged.</remarks>
    /// <seealso cref="StatsFunctions.If"/>
    public DFNumericColumn Apply( String name, Func<Double, Boolean> function )
    {
      // The predicate runs on parsed doubles, so every non-missing entry must be numeric text.
      var subColumn = new DFNumericColumn( name, this );
      return (DFNumericColumn)subColumn.SubColumn( new Subset( StatsFunctions.If( subColumn, function ) ) );
    }

    #endregion

    #region Membership

    /// <summary>
    /// Returns a copy of the column with all <see cref="DFColumn.MissingValue"/> values removed.
    /// </summary>
    /// <returns>A new <see cref="DFStringColumn"/></returns>
    /// <remarks>
    /// The original column is unchanged.
    /// </remarks>
    public new DFStringColumn Clean()
    {
      // This cast is valid because base.Clean produces its copy through SubColumn.
      return (DFStringColumn)base.Clean();
    }

    /// <returns> A copy of this <c>StringColumn</c>.</returns>
    /// <remarks>
    /// The clone will contain a new copy of all the elements in this instance.
    /// </remarks>
    /// <seealso cref="ICloneable"/>
    public override Object Clone()
    {
      // SetClone fills in the empty instance made by the protected constructor.
      DFStringColumn clone = new DFStringColumn();
      DFStringColumn.SetClone( this, clone );
      return clone;
    }

    /// <summary>
    /// Converts an object to a value suitable for storage in this column.
    /// </summary>
    /// <param name="obj">The object to convert.</param>
    /// <returns>The converted value.</returns>
    public override Object Convert( Object obj )
    {
      // For a null input System.Convert.ToString returns an empty string, not null.
      return System.Convert.ToString( obj );
    }

    /// <summary>
    /// Returns true if if the specified element is considered missing
    /// </summary>
    /// <param name="i">The index of the element to check to see if it's 
    /// considered missing.</param>
    /// <returns>True if the element is considered missing.</returns>
    /// <remarks>
    /// An element is considered missing if it equals <see cref="MissingValue"/>.
    /// </remarks>
    public override bool IsMissing( int i )
    {
      // Both operands are typed String, so == compares contents, not references.
      return this[i] == MissingValue;
    }

    /// <summary>
    /// Creates a new column that is a subset of the original.
    /// </summary>
    /// <param name="subset">The subset determining which values are copied 
    /// into the new column.</param>
    /// <returns>A new column, which contains a subset of the original.</returns>
    public override IDFColumn SubColumn( Subset subset )
    {
      // SetClone copies only the rows named in the subset.
      DFStringColumn subColumn = new DFStringColumn();
      DFStringColumn.SetClone( this, subColumn, subset );
      return subColumn;
    }

    /// <summary>
    /// Creates a new factor containing the same elements as this string
    /// column.
    /// </summary>
    /// <returns>The new <see cref="Factor"/>.</returns>
    public Factor ToFactor()
    {
      // The String[] is held as Object[] through array covariance. The Factor receives the same
      // strings, missing markers included.
      Object[] arr = (String[])ToArray();
      return( new Factor( arr, Name ) );
    }

    #endregion

    #region Transform

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <returns>The transformed column.</returns>
    public DFStringColumn Transform( Func<String> function )
    {
      // The function is called once per element, in index order, with no input.
      for( int i = 0; i < Count; i++ )
        this[i] = function();

      // This column itself is changed and returned.
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <returns>The transformed column.</returns>
    public DFStringColumn Transform( Func<String, String> function )
    {
      String value;

      for( int i = 0; i < Count; i++ )
      {
        // The element is read before being overwritten. Missing markers are transformed too.
        value = this[i];
        this[i] = function( value );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="s">A value that is passed to the method each time it is called.</param>
    /// <returns>The transformed column.</returns>
    public DFStringColumn Transform( Func<String, String, String> function, String s )
    {
      String value;

      for( int i = 0; i < Count; i++ )
      {
        // The string s is the same for every element.
        value = this[i];
        this[i] = function( value, s );
      }
      return this;
    }

    /// <summary>
    /// Applies a transformation to all elements of the column.
    /// </summary>
    /// <param name="function">The function used to transform the elements
    /// of the column.</param>
    /// <param name="column">A string column containing the values to pass to the method.
    /// The length of the column must be the same as the length of this column.</param>
    /// <returns>The transformed column.</returns>
    /// <exception cref="MismatchedSizeException"><paramref name="column"/> 
    /// and this column are not the same length.</exception>
    public DFStringColumn Transform( Func<String, String, String> function, DFStringColumn column )
    {
      // The check runs before any element changes.
      if( Count != column.Count )
        throw new MismatchedSizeException( StatsMsg.VectorLengthError, Count, column.Count );

      String value;

      for( int i = 0; i < Count; i++ )
      {
        // Element i is read before it is written, so passing this column as the argument works.
        value = this[i];
        this[i] = function( value, column[i] );
      }
      return this;
    }

    #endregion
  }
}
