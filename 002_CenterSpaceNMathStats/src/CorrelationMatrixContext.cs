using System;

using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Shared state of StatsFunctions.CorrelationMatrix, whose two parallel loops call
  /// ComputeColumnMeans and then FillCorrelationRow once per column of data.
  /// </summary>
  internal class CorrelationMatrixContext
  {
    public DoubleMatrix data;
    public DoubleSymmetricMatrix correlations;
    public DoubleVector standardDeviations;
    public DoubleVector means;

    /// <summary>
    /// Computes the mean and the (biased) standard deviation of column col.
    /// </summary>
    internal void ComputeColumnMeans( int col )
    {
      int n = data.Rows;
      double sum = 0;
      for( int i = 0; i < n; i++ )
      {
        sum += data[i, col];
      }
      double mean = sum / n;
      double ss = 0;
      for( int i = 0; i < n; i++ )
      {
        double d = data[i, col] - mean;
        ss += d * d;
      }
      means[col] = mean;
      standardDeviations[col] = Math.Sqrt( ss / n );
    }

    /// <summary>
    /// Fills the correlations of column row with itself and with every later column. A
    /// constant column has no spread, so its entries come out as NaN (0/0).
    /// </summary>
    internal void FillCorrelationRow( int row )
    {
      int n = data.Rows;
      double sdRow = standardDeviations[row];
      correlations[row, row] = sdRow > 0 ? 1.0 : Double.NaN;
      for( int j = row + 1; j < data.Cols; j++ )
      {
        double sum = 0;
        for( int i = 0; i < n; i++ )
        {
          sum += ( data[i, row] - means[row] ) * ( data[i, j] - means[j] );
        }
        correlations[row, j] = ( sum / n ) / ( sdRow * standardDeviations[j] );
      }
    }
  }
}
