// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library and the program. Not the maker's code.
using MathNet.Numerics.LinearAlgebra;
using MathNet.Numerics.LinearAlgebra.Double;

namespace CenterSpace.NMath.Core
{
  /// <summary>Copies between the stand-in's strided storage and MathNet.Numerics' types.</summary>
  internal static class MathNetBridge
  {
    internal static Matrix<double> ToMathNet( DoubleMatrix m )
    {
      return DenseMatrix.OfColumnMajor( m.Rows, m.Cols, m.ToColumnMajorArray() );
    }

    internal static Vector<double> ToMathNet( DoubleVector v )
    {
      return DenseVector.OfArray( v.ToArray() );
    }

    internal static DoubleMatrix FromMathNet( Matrix<double> m )
    {
      return new DoubleMatrix( m.RowCount, m.ColumnCount,
        new DoubleDataBlock( m.ToColumnMajorArray(), 0 ) );
    }

    internal static DoubleVector FromMathNet( Vector<double> v )
    {
      return new DoubleVector( v.ToArray() );
    }

    /// <summary>Copies a MathNet matrix into an existing matrix (or view) of the same size.</summary>
    internal static void CopyInto( Matrix<double> source, DoubleMatrix target )
    {
      if ( source.RowCount != target.Rows || source.ColumnCount != target.Cols )
        throw new MismatchedSizeException( "The result matrix has the wrong size.",
          target.Rows, target.Cols, source.RowCount, source.ColumnCount );
      for ( int c = 0; c < target.Cols; c++ )
        for ( int r = 0; r < target.Rows; r++ )
          target[r, c] = source[r, c];
    }

    internal static void CopyInto( Vector<double> source, DoubleVector target )
    {
      if ( source.Count != target.Length )
        throw new MismatchedSizeException( "The result vector has the wrong size.",
          target.Length, source.Count );
      for ( int i = 0; i < target.Length; i++ )
        target[i] = source[i];
    }
  }
}
