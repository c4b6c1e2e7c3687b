/*
 * Checks how data frame columns are typed when parsed, sorted, cleaned of NaN and turned into
 * factors, and that a frame refuses rows and columns of the wrong shape or type.
 */
using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Stats;
using Xunit;

namespace NMathStats.Tests
{
  public class DataFrameTests
  {
    [Fact]
    public void ColumnsParseSortCleanAndFactor()
    {
      // Parsing picks the narrowest type that takes every value; the first element is the name.
      Assert.IsType<DFIntColumn>( DFColumn.Parse( new object[] { "n", "1", "2", "3" } ) );
      // 1.5 is not an integer, so the column widens to double.
      Assert.IsType<DFNumericColumn>( DFColumn.Parse( new object[] { "x", "1.5", "2" } ) );
      // The single non-number a forces the whole column to strings, even though 2 would parse.
      Assert.IsType<DFStringColumn>( DFColumn.Parse( new object[] { "s", "a", "2" } ) );

      // Non-numeric columns are sorted through a one-column data frame.
      IDFColumn sorted = StatsFunctions.Sort( new DFStringColumn( "s", "c", "a", "b" ), SortingType.Descending );
      Assert.Equal( new object[] { "c", "b", "a" }, new[] { sorted[0], sorted[1], sorted[2] } );

      DataFrame frame = new DataFrame();
      frame.AddColumn( new DFStringColumn( "g", "b", "a", "b" ) );
      frame.AddColumn( new DFNumericColumn( "x", 1.0, double.NaN, 3.0 ) );
      // Only row 1 has a NaN, so rows 0 and 2 remain.
      DataFrame clean = StatsFunctions.NaNRemoveRows( frame );
      Assert.Equal( 2, clean.Rows );
      // Column 1 is x; the second kept row is the old row 2.
      Assert.Equal( 3.0, (double)clean[1, 1] );
      Assert.Equal( 1, clean.IndexOfKey( 2 ) ); // the kept rows keep their keys 0 and 2
      // x holds a NaN, so only g is kept.
      Assert.Equal( 1, StatsFunctions.NaNRemoveCols( frame ).Cols );

      Factor f = frame.GetFactor( 0 );
      // Levels come out sorted, not in the order they first appear (b comes first in the column),
      // and Data holds each row's level index.
      Assert.Equal( new object[] { "a", "b" }, f.Levels );
      Assert.Equal( new[] { 1, 0, 1 }, f.Data );

      // The selected frame holds only numbers, so it converts to a matrix whose row 1 is x = 3.
      DoubleMatrix m = clean[new Subset( 2 ), new Subset( new[] { 1 } )].ToDoubleMatrix();
      Assert.Equal( 3.0, m[1, 0] );
    }

    [Fact]
    public void DataFrameRejectsMismatchedShapes()
    {
      DataFrame frame = new DataFrame();
      frame.AddColumn( new DFIntColumn( "n", 1, 2 ) );
      Assert.Throws<MismatchedSizeException>( () => frame.AddColumn( new DFIntColumn( "m", 1 ) ) );
      // Two values for a frame that has one column.
      Assert.Throws<MismatchedSizeException>( () => frame.AddRow( "r", 1, 2 ) );
      Assert.Throws<FormatException>( () => frame.AddRow( "r", "x" ) );
      // None of the rejected adds changed the row count.
      Assert.Equal( 2, frame.Rows );
      Assert.Throws<InvalidArgumentException>( () => new Factor( new object[] { "a" }, new object[] { "b" }, "f" ) );
    }
  }
}
