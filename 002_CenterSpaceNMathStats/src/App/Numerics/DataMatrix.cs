using System;
using System.Text;
using System.Collections;
using System.IO;
using CenterSpace.NMath.Core;

namespace App.Numerics
{
   /// <summary>
   /// Rows are stored as an ArrayList of ArrayLists; every row is expected to have the same length,
   /// and ColumnCount reads only the first row, so a ragged row breaks column reads and the jagged
   /// conversions.
   /// </summary>
   internal class DataMatrix : ICloneable
   {
      private ArrayList rows = new ArrayList();
      internal DataMatrix()
      {
      }
      internal DataMatrix(string[] lines, string delimiter)
      {
         AddRows(lines, delimiter);
      }

      internal DataMatrix(string text, string delimiter)
      {
         string lineSeparator = Environment.NewLine;
         AddRows(StringSequence.Tokenize(text, lineSeparator), delimiter);
      }

      internal DataMatrix(int rowCount, int columnCount, object value)
      {
         for (int i = 0; i < rowCount; i++)
         {
            rows.Add(ArrayList.Repeat(value, columnCount));
         }
      }
      internal DataMatrix(int rowCount, int columnCount)
         : this(rowCount, columnCount, null)
      {
      }
      // Adds one row per line, splitting each line at the delimiter.
      private void AddRows(IEnumerable lines, string delimiter)
      {
         // The line counter starts at 1 so the reported number counts lines from one, and it
         // advances even for lines that yield no tokens, so blank lines still count.
         int lineNumber = 1;
         try
         {
            foreach (string current in lines)
            {
               string[] array = StringSequence.Tokenize(current, delimiter);
               if (array.Length != 0)
               {
                  // NorthEast appends the line as the last row; after the first row, every later
                  // line must have the same number of tokens.
                  Add(Direction8.NorthEast, new ArrayList(array));
               }
               lineNumber++;
            }
         }
         catch (Exception)
         {
            // Any failure while splitting or adding a line, including a width mismatch from
            // ValidateCollection, is rethrown as a format error naming the line number; the
            // original exception is discarded.
            throw new NMathFormatException(Messages.GetString(20916) + lineNumber.ToString() + Messages.GetString(21060));
         }
      }
      //
      // Public methods and properties
      //

      /// <summary>
      /// Gets or sets the value at the given row and column.
      /// </summary>
      /// <param name="row">Row index</param>
      /// <param name="column">Column index</param>
      /// <returns>The element at the given row and column.</returns>
      internal object this[int row, int column]
      {
         get
         {
            ArrayList arrayList = (ArrayList)rows[row];
            return arrayList[column];
         }
         set
         {
            ArrayList arrayList = (ArrayList)rows[row];
            arrayList[column] = value;
         }
      }

      /// <summary>
      /// Fill the each cell of the data matrix with the same value.
      /// </summary>
      /// <param name="value">filling value</param>
      internal void Fill(object value)
      {
         for (int i = 0; i < RowCount; i++)
         {
            for (int j = 0; j < ColumnCount; j++)
            {
               this[i, j] = value;
            }
         }
      }

      /// <summary>
      /// The number of rows in this data matrix.
      /// </summary>
      internal int RowCount
      {
         get
         {
            return rows.Count;
         }
      }

      /// <summary>
      /// The number of columns in this data matrix.
      /// </summary>
      internal int ColumnCount
      {
         get
         {
            if (rows.Count == 0)
            {
               return 0;
            }
            // Column count comes from row 0 alone; after EnsureRows fills an empty matrix with
            // empty rows this is 0 until a column is added.
            return GetRow(0).Count;
         }
      }

      /// <summary>
      /// Returns true if this data matrix has the same number of columns
      /// as rows.
      /// </summary>
      internal bool IsSquare
      {
         get
         {
            return RowCount == ColumnCount;
         }
      }

      /// <summary>
      /// Returns true if this data matrix is symmetric.
      /// </summary>
      internal bool IsSymmetric
      {
         get
         {
            if (!IsSquare)
            {
               return false;
            }
            for (int i = 0; i < RowCount; i++)
            {
               // Starting j at i checks only the upper triangle and the diagonal, since each pair
               // is compared in both directions by one Equals call.
               for (int j = i; j < ColumnCount; j++)
               {
                  // object.Equals treats two nulls as equal and compares boxed values by value, so
                  // a boxed 1 and a boxed 1 match but an int 1 and a double 1.0 do not.
                  if (!object.Equals(this[i, j], this[j, i]))
                  {
                     return false;
                  }
               }
            }
            return true;
         }
      }
      /// <summary>
      /// Returns the row at the given index.
      /// </summary>
      /// <param name="row">The row index.</param>
      /// <returns>An ICollection of the values at the given row index.</returns>
      internal ICollection GetRow(int row)
      {
         // This returns the live row list itself, so changes made through the result change the
         // matrix.
         return (ArrayList)rows[row];
      }

      /// <summary>
      /// Returns the row at the given index in an string[].
      /// </summary>
      /// <param name="row">The row index.</param>
      /// <returns>A string[] of the values at the given row index.</returns>
      internal string[] GetRowStrings(int row)
      {
         return StringSequence.ToStringArray((ArrayList)rows[row]);
      }

      /// <summary>
      /// Returns the column at the given index.
      /// </summary>
      /// <param name="column">The column index.</param>
      /// <returns>The column.</returns>
      internal ICollection GetColumn(int column)
      {
         // The column is copied into a new array; writing into the result does not change the
         // matrix.
         object[] array = new object[RowCount];
         int row = 0;
         foreach (ArrayList current in rows)
         {
            array[row++] = current[column];
         }
         return array;
      }

      /// <summary>
      /// Returns the column at the given index as a string[].
      /// </summary>
      /// <param name="column">The column index.</param>
      /// <returns>The column.</returns>
      internal string[] GetColumnStrings(int column)
      {
         return StringSequence.ToStringArray(GetColumn(column));
      }

      /// <summary>
      /// Assures an empty data matrix has rowCount empty rows.
      /// </summary>
      /// <param name="rowCount">int minimum number of rows</param>
      private void EnsureRows(int rowCount)
      {
         // An empty matrix, or one whose rows are all empty, is replaced by rowCount empty rows so
         // a first column can be added cell by cell; a matrix that already has columns is left
         // unchanged, whatever its row count.
         if (RowCount == 0 || ColumnCount == 0)
         {
            rows.Clear();
            for (int i = 0; i < rowCount; i++)
            {
               rows.Add(new ArrayList());
            }
         }
      }

      /// <summary>
      /// Validates the given collection to add to the data matrix.
      /// </summary>
      /// <param name="place">place in data matrix to insert new collection</param>
      /// <param name="items">collection of objects to insert</param>
      private void ValidateCollection(Direction8 place, ICollection items)
      {
         // On an empty matrix any size is accepted, because the first row or column sets the
         // shape.
         if (RowCount == 0 || ColumnCount == 0)
         {
            return;
         }
         bool sizeMatches = false;
         bool isRowPlacement = true;
         int expectedCount = 0;
         int newCount = 0;
         switch (place)
         {
            case Direction8.North:
            case Direction8.NorthEast:
            case Direction8.South:
               // Row placements must match the current column count; newCount is the row count
               // after the add and appears only in the error message.
               expectedCount = ColumnCount;
               newCount = RowCount + 1;
               sizeMatches = (items.Count == expectedCount);
               break;
            case Direction8.East:
            case Direction8.SouthEast:
            case Direction8.SouthWest:
               // Column placements must match the current row count; isRowPlacement chooses the
               // row or column wording of the error text.
               expectedCount = RowCount;
               newCount = ColumnCount + 1;
               isRowPlacement = false;
               sizeMatches = (items.Count == expectedCount);
               break;
            default:
               // Only the six placements above are accepted; any other Direction8 value is
               // rejected here before Add or InsertAt runs.
               throw new InvalidArgumentException(Messages.GetString(21065));
         }
         if (!sizeMatches)
         {
            throw new NMathException(Messages.GetString(21102) + expectedCount.ToString() + Messages.GetString(21189) + (isRowPlacement ? Messages.GetString(21225) : Messages.GetString(21210)) + newCount.ToString() + Messages.GetString(14982));
         }
      }

      /// <summary>
      /// Adds the given ICollection as a row or column in this data matrix.
      /// </summary>
      /// <param name="place">add a row or column</param>
      /// <param name="items">ICollection of items to add</param>
      internal void Add(Direction8 place, ICollection items)
      {
         ValidateCollection(place, items);
         switch (place)
         {
            case Direction8.NorthEast:
               {
                  // The collection is copied into a new ArrayList, so later changes to the
                  // caller's collection do not reach the matrix.
                  rows.Add(new ArrayList(items));
                  return;
               }
            case Direction8.North:
               rows.Insert(0, new ArrayList(items));
               return;
            case Direction8.East:
               {
                  // For an empty matrix this creates one row per item before they are inserted;
                  // the pass then hands out one item per row in order.
                  EnsureRows(items.Count);
                  IEnumerator enumerator = items.GetEnumerator();
                  foreach (ArrayList arrayList in rows)
                  {
                     enumerator.MoveNext();
                     arrayList.Insert(0, enumerator.Current);
                  }
                  return;
               }
            case Direction8.SouthEast:
               // SouthEast falls through to the code below the switch, which appends one item to
               // the end of each row.
               break;
            default:
               throw new InvalidArgumentException(Messages.GetString(21065));
         }
         EnsureRows(items.Count);
         IEnumerator values = items.GetEnumerator();
         foreach (ArrayList row in rows)
         {
            // Validation has already made items.Count equal the row count, so the enumerator never
            // runs past its end here.
            values.MoveNext();
            row.Add(values.Current);
         }
      }

      /// <summary>
      /// Removes either the first or last row or column of the
      /// data matrix.
      /// </summary>
      /// <param name="place">type of removal</param>
      internal ICollection Remove(Direction8 place)
      {
         ICollection result = null;
         // Returns null instead of throwing when there are no rows, for every placement.
         if (RowCount == 0)
         {
            return null;
         }
         switch (place)
         {
            case Direction8.NorthEast:
               // The removed row is the live list taken out of the matrix, so the caller may keep
               // it.
               result = GetRow(RowCount - 1);
               rows.RemoveAt(RowCount - 1);
               break;
            case Direction8.North:
               result = GetRow(0);
               rows.RemoveAt(0);
               break;
            case Direction8.East:
               {
                  // The column is copied before the cells are removed, because GetColumn reads
                  // cells that the loop below deletes.
                  result = GetColumn(0);
                  foreach (ArrayList arrayList in rows)
                  {
                     arrayList.RemoveAt(0);
                  }
                  break;
               }
            case Direction8.SouthEast:
               {
                  result = GetColumn(ColumnCount - 1);
                  foreach (ArrayList arrayList in rows)
                  {
                     arrayList.RemoveAt(arrayList.Count - 1);
                  }
                  break;
               }
            default:
               throw new InvalidArgumentException(Messages.GetString(21065));
         }
         return result;
      }

      /// <summary>
      /// Inserts a row (South) or a column (SouthWest) at index, with the same length rule as Add;
      /// index may equal the count to append.
      /// </summary>
      internal void InsertAt(Direction8 place, int index, ICollection items)
      {
         ValidateCollection(place, items);
         switch (place)
         {
            case Direction8.South:
               // A row placed at index pushes the rows at and below it down by one.
               rows.Insert(index, new ArrayList(items));
               return;
            case Direction8.SouthWest:
               break;
            default:
               throw new InvalidArgumentException(Messages.GetString(21065));
         }
         EnsureRows(items.Count);
         IEnumerator enumerator = items.GetEnumerator();
         foreach (ArrayList arrayList in rows)
         {
            enumerator.MoveNext();
            arrayList.Insert(index, enumerator.Current);
         }
      }

      /// <summary>
      /// Removes and returns the row (South) or column (SouthWest) at index; an index out of range
      /// throws from ArrayList.
      /// </summary>
      internal ICollection RemoveAt(Direction8 place, int index)
      {
         ICollection result = null;
         if (RowCount == 0)
         {
            return null;
         }
         switch (place)
         {
            case Direction8.South:
               result = GetRow(index);
               rows.RemoveAt(index);
               break;
            case Direction8.SouthWest:
               // The column is read before removal so the returned values are the cells that were
               // deleted.
               result = GetColumn(index);
               foreach (ArrayList arrayList in rows)
               {
                  arrayList.RemoveAt(index);
               }
               break;
            default:
               throw new InvalidArgumentException(Messages.GetString(21065));
         }
         return result;
      }

      /// <summary>
      /// Replaces the value in every cell that matches oldValue with newValue.
      /// </summary>
      /// <param name="oldValue">value to replace</param>
      /// <param name="newValue">value to insert in place of oldValue</param>
      internal void ReplaceValue(object oldValue, object newValue)
      {
         for (int i = 0; i < rows.Count; i++)
         {
            ArrayList arrayList = (ArrayList)rows[i];
            for (int j = 0; j < arrayList.Count; j++)
            {
               // Matching uses object.Equals, so a null oldValue replaces null cells, and boxed
               // values match only if their types match.
               if (object.Equals(arrayList[j], oldValue))
               {
                  arrayList[j] = newValue;
               }
            }
         }
      }

      /// <summary>
      /// Returns the transpose of this data matrix.
      /// </summary>
      /// <returns> The transpose of this data matrix. </returns>
      internal DataMatrix Transpose()
      {
         // Each column of this matrix becomes one row of the result; for an R by C matrix the
         // result is C by R, e.g. 2x3 gives 3x2.
         DataMatrix result = new DataMatrix();
         for (int i = 0; i < ColumnCount; i++)
         {
            result.Add(Direction8.NorthEast, GetColumn(i));
         }
         return result;
      }

      /// <summary>
      /// Returns the data matrix read from the given reader, up to the first empty line.
      /// </summary>
      /// <param name="reader">reader to read from.</param>
      /// <param name="delimiter">delimiter string</param>
      internal static DataMatrix Load(StreamReader reader, string delimiter)
      {
         DataMatrix result = new DataMatrix();
         string text;
         // Reading stops at end of stream or at the first empty line, leaving the reader after
         // that line so a caller can read further blocks.
         while ((text = reader.ReadLine()) != null && text.Length > 0)
         {
            string[] array = StringSequence.Tokenize(text, delimiter);
            // Lines that produce no tokens are skipped and add no row.
            if (array.Length != 0)
            {
               result.Add(Direction8.NorthEast, array);
            }
         }
         return result;
      }

      /// <summary>
      /// Returns the data matrix in the given file.
      /// </summary>
      /// <param name="fileName">name of the file to read.</param>
      /// <param name="delimiter">delimiter string</param>
      internal static DataMatrix Load(string fileName, string delimiter)
      {
         BufferedStream stream = new BufferedStream(new FileStream(fileName, FileMode.Open, FileAccess.Read));
         // The file is read as ASCII, so any bytes outside that range do not survive decoding.
         StreamReader streamReader = new StreamReader(stream, Encoding.ASCII);
         // The streams are closed only when Load returns; an exception while reading leaves them
         // open.
         DataMatrix result = Load(streamReader, delimiter);
         streamReader.Close();
         stream.Close();
         return result;
      }

      internal static DataMatrix Load(string fileName, char delimiter)
      {
         DataMatrix result = new DataMatrix();
         // FileMode.Open requires the file to exist; unlike the string overload this opens with
         // the default file access.
         Stream stream = new BufferedStream(new FileStream(fileName, FileMode.Open));
         StreamReader streamReader = new StreamReader(stream, Encoding.ASCII);
         string text;
         // The char delimiter is made into a one-character string so the same tokenizer can be
         // used.
         string s = new string(new char[]
         {
            delimiter
         });
         while ((text = streamReader.ReadLine()) != null && text.Length > 0)
         {
            string[] array = StringSequence.Tokenize(text, s);
            if (array.Length != 0)
            {
               result.Add(Direction8.NorthEast, array);
            }
         }
         streamReader.Close();
         stream.Close();
         return result;
      }

      internal void Save(string fileName, string delimiter)
      {
         // FileMode.Create replaces any existing file.
         BufferedStream stream = new BufferedStream(new FileStream(fileName, FileMode.Create));
         StreamWriter streamWriter = new StreamWriter(stream);
         Save(streamWriter, delimiter);
         // Closing the writer first flushes buffered text before the underlying stream is closed.
         streamWriter.Close();
         stream.Close();
      }

      /// <summary>
      /// Writes each row of the data matrix to the given writer as a delimited line.
      /// </summary>
      /// <param name="writer">writer to write to</param>
      /// <param name="delimiter">delimiter string</param>
      internal void Save(StreamWriter writer, string delimiter)
      {
         foreach (ArrayList row in rows)
         {
            writer.WriteLine(CollectionFormatter.Join(row, delimiter));
         }
      }

      /// <summary>
      /// Returns a jagged matrix (row major) containing the data matrix's integer values.
      /// </summary>
      /// <returns> A jagged matrix containing the data matrix's integer values. </returns>
      internal int[][] ToIntJagged()
      {
         int[][] array = new int[RowCount][];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = new int[ColumnCount];
            for (int j = 0; j < ColumnCount; j++)
            {
               // An unboxing cast: each cell must hold a boxed int exactly, so a string or a boxed
               // long throws InvalidCastException, and a null cell throws.
               array[i][j] = (int)this[i, j];
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a jagged matrix (row major) containing the string values
      /// as parsed into ints.
      /// </summary>
      /// <returns> A jagged matrix </returns>
      internal int[][] ParseIntJagged()
      {
         int[][] array = new int[RowCount][];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = new int[ColumnCount];
            for (int j = 0; j < ColumnCount; j++)
            {
               // Parses the text form of each cell, so this works on string cells loaded from
               // files; a null cell throws.
               array[i][j] = int.Parse(this[i, j].ToString());
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a jagged matrix (row major) containing the data matrix's double values.
      /// </summary>
      /// <returns> A jagged matrix containing the data matrix's double values. </returns>
      internal double[][] ToDoubleJagged()
      {
         double[][] array = new double[RowCount][];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = new double[ColumnCount];
            for (int j = 0; j < ColumnCount; j++)
            {
               // As with ints, a cell must hold a boxed double; a boxed int does not unbox to
               // double.
               array[i][j] = (double)this[i, j];
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a jagged matrix (row major) containing the data matrix's
      /// strings as parsed into doubles.
      /// </summary>
      /// <returns> A jagged matrix </returns>
      internal double[][] ParseDoubleJagged()
      {
         double[][] array = new double[RowCount][];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = new double[ColumnCount];
            for (int j = 0; j < ColumnCount; j++)
            {
               // Parsing uses the current culture, so the decimal separator in the text must match
               // it.
               array[i][j] = double.Parse(this[i, j].ToString());
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a jagged matrix (row major) containing the data matrix's
      /// bool values.
      /// </summary>
      /// <returns> A jagged matrix containing the data matrix's bool values. </returns>
      internal bool[][] ToBoolJagged()
      {
         bool[][] array = new bool[RowCount][];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = new bool[ColumnCount];
            for (int j = 0; j < ColumnCount; j++)
            {
               array[i][j] = (bool)this[i, j];
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a jagged matrix (row major) containing the data matrix's
      /// string values parsed into bools.
      /// </summary>
      /// <returns> A jagged matrix </returns>
      internal bool[][] ParseBoolJagged()
      {
         bool[][] array = new bool[RowCount][];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = new bool[ColumnCount];
            for (int j = 0; j < ColumnCount; j++)
            {
               array[i][j] = bool.Parse(this[i, j].ToString());
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a jagged matrix (column major) containing the data matrix's string values.
      /// </summary>
      /// <param name="matrix">a data matrix</param>
      /// <returns> A jagged matrix containing the data matrix's string values. </returns>
      public static string[][] ToStringJagged(DataMatrix matrix)
      {
         // This output is column major: the outer index is the column, so a 2x3 matrix gives 3
         // arrays of 2 strings each.
         string[][] array = new string[matrix.ColumnCount][];
         for (int i = 0; i < array.Length; i++)
         {
            array[i] = new string[matrix.RowCount];
            for (int j = 0; j < matrix.rows.Count; j++)
            {
               // Calling ToString on a null cell throws.
               array[i][j] = matrix[j, i].ToString();
            }
         }
         return array;
      }

      /// <summary>
      /// Returns a string representation of this data matrix.
      /// </summary>
      /// <returns>The string representation of the data matrix.</returns>
      internal string ToDelimitedText(string rowSeparator, string delimiter)
      {
         return StringSequence.Join(FormatRows(delimiter), rowSeparator);
      }

      public override string ToString()
      {
         string rowSeparator = Environment.NewLine;
         return ToDelimitedText(rowSeparator, Messages.GetString(14119));
      }

      /// <summary>
      /// Returns a string[] containing a string representation of every row.
      /// </summary>
      internal string[] FormatRows(string delimiter)
      {
         string[] array = new string[RowCount];
         for (int i = 0; i < RowCount; i++)
         {
            array[i] = CollectionFormatter.Join(GetRow(i), delimiter);
         }
         return array;
      }

      /// <summary>
      /// Returns a copy of this data matrix with copied row lists.
      /// </summary>
      public Object Clone()
      {
         // Each row list is shallow-copied, so rows can be changed independently, but
         // reference-type cell values are shared with the original.
         DataMatrix result = new DataMatrix();
         for (int i = 0; i < RowCount; i++)
         {
            result.rows.Add(((ArrayList)rows[i]).Clone());
         }
         return result;
      }
   }
}
