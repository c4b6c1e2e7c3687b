using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

using CenterSpace.NMath.Core;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// A table of data: a list of typed columns (<see cref="IDFColumn"/>) of equal length, and one
  /// key per row.
  /// </summary>
  /// <remarks>
  /// Columns are added with <c>AddColumn</c> and rows with <c>AddRow</c>. A frame that gets its
  /// first column before any row numbers its rows 0, 1, ... as keys.
  /// </remarks>
  [Serializable]
  public class DataFrame
  {
    #region Fields

    /// <summary>
    /// The columns, in order.
    /// </summary>
    protected List<IDFColumn> columns_ = new List<IDFColumn>();

    /// <summary>
    /// The row keys, one per row.
    /// </summary>
    protected ArrayList rowKeys_ = new ArrayList();

    /// <summary>
    /// The header shown over the row keys.
    /// </summary>
    protected string rowKeyHeader_ = "";

    /// <summary>
    /// When the frame was made.
    /// </summary>
    protected DateTime creationDate_ = DateTime.Now;

    private string name_ = "";

    #endregion

    #region Constructors

    /// <summary>
    /// Creates an empty data frame.
    /// </summary>
    public DataFrame()
    {
    }

    /// <summary>
    /// Creates a data frame with one numeric column for each column of the matrix.
    /// </summary>
    /// <param name="data">The data.</param>
    /// <param name="colNames">One name per column of <paramref name="data"/>.</param>
    public DataFrame( DoubleMatrix data, string[] colNames )
    {
      if ( colNames.Length != data.Cols )
      {
        throw new MismatchedSizeException( "There must be one column name per matrix column.",
          colNames.Length, data.Cols );
      }
      for ( int c = 0; c < data.Cols; c++ )
      {
        AddColumn( new DFNumericColumn( colNames[c], data.Col( c ) ) );
      }
    }

    /// <summary>
    /// Creates a data frame from a table of text cells. The first row holds the column names;
    /// each column is parsed to the type its values fit. If <paramref name="idNamesDesired"/> is
    /// true the first column holds the row keys instead of data.
    /// </summary>
    internal DataFrame( DataMatrix matrix, bool colOrderNotRemapped, bool idNamesDesired,
      bool debugInfo )
    {
      int firstDataCol = 0;
      if ( idNamesDesired )
      {
        string[] ids = matrix.GetColumnStrings( 0 );
        rowKeyHeader_ = ids[0];
        for ( int r = 1; r < ids.Length; r++ )
        {
          rowKeys_.Add( ids[r] );
        }
        firstDataCol = 1;
      }
      for ( int c = firstDataCol; c < matrix.ColumnCount; c++ )
      {
        AddColumn( DFColumn.Parse( matrix.GetColumn( c ) ) );
      }
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets or sets the name of the data frame.
    /// </summary>
    public string Name
    {
      get { return name_; }
      set { name_ = value; }
    }

    /// <summary>
    /// Gets or sets the header shown over the row keys.
    /// </summary>
    public string RowKeyHeader
    {
      get { return rowKeyHeader_; }
      set { rowKeyHeader_ = value; }
    }

    /// <summary>
    /// Gets the number of rows.
    /// </summary>
    public int Rows
    {
      get { return rowKeys_.Count; }
    }

    /// <summary>
    /// Gets the number of columns.
    /// </summary>
    public int Cols
    {
      get { return columns_.Count; }
    }

    /// <summary>
    /// Gets the column at the given position.
    /// </summary>
    public IDFColumn this[int col]
    {
      get { return columns_[col]; }
    }

    /// <summary>
    /// Gets or sets the element at the given row and column.
    /// </summary>
    public object this[int row, int col]
    {
      get { return columns_[col][row]; }
      set { columns_[col][row] = value; }
    }

    /// <summary>
    /// Gets a new column holding the given rows of a column; it has the column's own type.
    /// </summary>
    public IDFColumn this[int col, Subset rows]
    {
      get { return columns_[col].SubColumn( rows ); }
    }

    /// <summary>
    /// Gets a new data frame holding the given rows and columns.
    /// </summary>
    public DataFrame this[Subset rows, Subset cols]
    {
      get
      {
        DataFrame frame = new DataFrame();
        frame.name_ = name_;
        frame.rowKeyHeader_ = rowKeyHeader_;
        for ( int k = 0; k < rows.Length; k++ )
        {
          frame.rowKeys_.Add( rowKeys_[rows[k]] );
        }
        for ( int k = 0; k < cols.Length; k++ )
        {
          frame.columns_.Add( columns_[cols[k]].SubColumn( rows ) );
        }
        return frame;
      }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Appends a column. Its length must equal the number of rows, unless the frame has neither
    /// rows nor columns; then the rows are keyed 0, 1, ...
    /// </summary>
    /// <returns>This data frame.</returns>
    public DataFrame AddColumn( IDFColumn column )
    {
      if ( Cols == 0 && Rows == 0 )
      {
        for ( int r = 0; r < column.Count; r++ )
        {
          rowKeys_.Add( r );
        }
      }
      else if ( column.Count != Rows )
      {
        throw new MismatchedSizeException( "The column length must equal the number of rows.",
          column.Count, Rows );
      }
      columns_.Add( column );
      return this;
    }

    /// <summary>
    /// Appends a row: its key and one value per column, converted to the column type.
    /// </summary>
    /// <returns>This data frame.</returns>
    public DataFrame AddRow( object key, params object[] values )
    {
      if ( values.Length != Cols )
      {
        throw new MismatchedSizeException( "There must be one value per column.",
          values.Length, Cols );
      }
      // Every value is converted before any is stored, so a bad value leaves the frame unchanged.
      object[] converted = new object[values.Length];
      for ( int c = 0; c < values.Length; c++ )
      {
        converted[c] = ( (DFColumn)columns_[c] ).Convert( values[c] );
      }
      for ( int c = 0; c < values.Length; c++ )
      {
        ( (DFColumn)columns_[c] ).Add( converted[c] );
      }
      rowKeys_.Add( key );
      return this;
    }

    /// <summary>
    /// Returns the position of the column with the given name, or -1.
    /// </summary>
    public int IndexOfColumn( string name )
    {
      return columns_.FindIndex( c => c.Name == name );
    }

    /// <summary>
    /// Returns the position of the row with the given key, or -1.
    /// </summary>
    public int IndexOfKey( object key )
    {
      return rowKeys_.IndexOf( key );
    }

    /// <summary>
    /// Returns a factor made from the values of a column.
    /// </summary>
    public Factor GetFactor( int col )
    {
      return ( (DFColumn)columns_[col] ).GetFactor();
    }

    /// <summary>
    /// Returns the data as a matrix, one matrix column per frame column. Missing values become
    /// NaN.
    /// </summary>
    public DoubleMatrix ToDoubleMatrix()
    {
      DoubleMatrix m = new DoubleMatrix( Rows, Cols );
      for ( int c = 0; c < Cols; c++ )
      {
        double[] values = columns_[c].ToDoubleArray();
        for ( int r = 0; r < Rows; r++ )
        {
          m[r, c] = values[r];
        }
      }
      return m;
    }

    /// <summary>
    /// Returns a new data frame without the rows that have a missing value.
    /// </summary>
    public DataFrame CleanRows()
    {
      bool[] keep = new bool[Rows];
      for ( int r = 0; r < Rows; r++ )
      {
        keep[r] = !columns_.Exists( c => c.IsMissing( r ) );
      }
      return this[new Subset( keep ), new Subset( Cols )];
    }

    /// <summary>
    /// Returns a new data frame without the columns that have a missing value.
    /// </summary>
    public DataFrame CleanCols()
    {
      bool[] keep = new bool[Cols];
      for ( int c = 0; c < Cols; c++ )
      {
        keep[c] = true;
        for ( int r = 0; r < Rows; r++ )
        {
          keep[c] &= !columns_[c].IsMissing( r );
        }
      }
      return this[new Subset( Rows ), new Subset( keep )];
    }

    /// <summary>
    /// Sorts the rows in place by the given columns, the first column deciding first. Rows that
    /// compare equal keep their order.
    /// </summary>
    /// <param name="cols">The key columns.</param>
    /// <param name="order">The direction for each key column.</param>
    public void SortRows( int[] cols, SortingType[] order )
    {
      if ( cols.Length != order.Length )
      {
        throw new MismatchedSizeException( "There must be one sorting type per key column.",
          cols.Length, order.Length );
      }
      int[] rows = new int[Rows];
      for ( int r = 0; r < rows.Length; r++ )
      {
        rows[r] = r;
      }
      Array.Sort( rows, ( x, y ) =>
      {
        for ( int k = 0; k < cols.Length; k++ )
        {
          int cmp = Comparer.Default.Compare( columns_[cols[k]][x], columns_[cols[k]][y] );
          if ( cmp != 0 )
          {
            return order[k] == SortingType.Descending ? -cmp : cmp;
          }
        }
        return x.CompareTo( y );
      } );

      // rows[p] is the old position of the row that goes to position p; Permute wants the new
      // position of each old row.
      int[] permutation = new int[rows.Length];
      ArrayList keys = new ArrayList( rows.Length );
      for ( int p = 0; p < rows.Length; p++ )
      {
        permutation[rows[p]] = p;
        keys.Add( rowKeys_[rows[p]] );
      }
      foreach ( IDFColumn column in columns_ )
      {
        ( (DFColumn)column ).Permute( permutation );
      }
      rowKeys_ = keys;
    }

    /// <summary>
    /// Returns the table as text: a header line, then one line per row, tab separated.
    /// </summary>
    public override string ToString()
    {
      StringBuilder text = new StringBuilder( rowKeyHeader_ );
      foreach ( IDFColumn column in columns_ )
      {
        text.Append( Globals.Tab ).Append( column.Name );
      }
      text.AppendLine();
      for ( int r = 0; r < Rows; r++ )
      {
        text.Append( rowKeys_[r] );
        foreach ( IDFColumn column in columns_ )
        {
          text.Append( Globals.Tab ).Append( column.ToString( r ) );
        }
        text.AppendLine();
      }
      return text.ToString();
    }

    #endregion
  }
}
