/*
 * Helpers that turn label arrays and NMath vectors into tiled grids and build 0/1 connectivity
 * matrices marking which items share a label. BuildConnectivityFromMatrix chains the others:
 * ColumnMaxIndices picks one label per column, ReplicateLabelRows and TileLabels spread those
 * labels into two square grids, and BuildConnectivityMatrix compares the grids entry by entry. The
 * two vector tiling methods write straight into the caller's preallocated matrix storage, so size
 * checks run before any copying.
 */
namespace App.Numerics {
    using System;

    internal class ConnectivityHelpers {

        public ConnectivityHelpers() {

        }

        /// <summary>
        /// Builds rowCopies*labels.Length rows of colCopies entries, where every entry in row r is
        /// labels[r % labels.Length]; for labels {4,7}, rowCopies 2 and colCopies 3, the rows are
        /// 444, 777, 444, 777.
        /// </summary>
        internal static int[][] TileLabels(int[] labels, int rowCopies, int colCopies) {

            int labelCount = labels.Length;
            int rowCount = rowCopies * labelCount;
            int[][] tiled = new int[rowCount][];
            int labelIndex = 0;
            for (int row = 0; row < rowCount; row++) {
                tiled[row] = new int[colCopies];
                labelIndex = row % labelCount;
                for (int col = 0; col < colCopies; col++) {
                    tiled[row][col] = labels[labelIndex];
                }
            }
            return tiled;
        }

        /// <summary>
        /// Stacks the vector rowCopies times down each of colCopies columns; for vector {a,b},
        /// rowCopies 2 and colCopies 3, the result is 4x3 with every column a,b,a,b.
        /// </summary>
        internal static void TileVectorIntoMatrixRows(CenterSpace.NMath.Core.DoubleVector vector, int rowCopies, int colCopies,CenterSpace.NMath.Core.DoubleMatrix result) {
            if (result.Rows != rowCopies * vector.Length
                   || result.Cols != colCopies) {
                throw new CenterSpace.NMath.Core.MismatchedSizeException(string.Format(Messages.GetString(18802), 
                                                                rowCopies * vector.Length, 
                                                                colCopies,
                                                                result.Rows, 
                                                                result.Cols));
            }
            // The flat copy loop below relies on column-major storage with no gaps between columns
            // and a unit-stride vector, so other layouts are rejected.
            if (result.RowStride != 1 || result.ColStride != result.Rows || vector.Stride != 1) {
                throw new CenterSpace.NMath.Core.InvalidArgumentException(Messages.GetString(18936));
            }
            int position = 0;
            int length = vector.Length;
            double[] source = vector.DataBlock.Data;
            double[] target = result.DataBlock.Data;
            // Columns sit one after another in the data array, so writing rowCopies blocks per
            // column in sequence fills the matrix in order.
            for (int col = 0; col < colCopies; col++) {
                for (int copy = 0; copy < rowCopies; copy++) {
                    System.Array.Copy(source, 0, target, position, length);
                    position += length;
                }
            }
        }

        /// <summary>
        /// Repeats the vector colCopies times along each of rowCopies rows, so every row of the
        /// rowCopies x (colCopies*length) result reads v,v,...
        /// </summary>
        internal static void TileVectorIntoMatrixColumns(CenterSpace.NMath.Core.DoubleVector vector, int rowCopies, int colCopies,CenterSpace.NMath.Core.DoubleMatrix result) {
            if (result.Rows != rowCopies || result.Cols != colCopies
                   * vector.Length) {
                throw new CenterSpace.NMath.Core.MismatchedSizeException(string.Format(Messages.GetString(19037), 
                                                rowCopies, 
                                                colCopies
                                                    * vector.Length,
                                                result.Rows, 
                                                result.Cols));
            }
            int position = 0;
            int length = vector.Length;
            int colStride = result.ColStride;
            CenterSpace.NMath.Core.DoubleDataBlock source = vector.DataBlock;
            CenterSpace.NMath.Core.DoubleDataBlock target = result.DataBlock;
            for (int row = 0; row < rowCopies; row++) {
                // Each row starts at data offset row, and the copy steps by ColStride so
                // consecutive vector elements land in consecutive columns of that row.
                position = row;
                for (int copy = 0; copy < colCopies; copy++) {
                    CenterSpace.NMath.Core.NMathKernel.Kernel.copy(length, source, 0, vector.Stride, target, position, colStride);
                    // Skips past the length columns just written to begin the next copy of the
                    // vector.
                    position += length * colStride;
                }
            }
        }

        /// <summary>
        /// Gives one label per column: the row index of that column's largest value.
        /// </summary>
        internal static int[] ColumnMaxIndices(CenterSpace.NMath.Core.DoubleMatrix matrix) {
            int[] indices = new int[matrix.Cols];
            for (int col = 0; col < matrix.Cols; col++) {
                indices[col] = CenterSpace.NMath.Core.NMathFunctions.MaxIndex(matrix.Col(col));
            }
            return indices;
        }

        /// <summary>
        /// Builds rowCopies identical rows, each holding labels repeated colCopies times end to
        /// end.
        /// </summary>
        internal static int[][] ReplicateLabelRows(int[] labels, int rowCopies, int colCopies) {

            int labelCount = labels.Length;
            int[][] replicated = new int[rowCopies][];
            for (int row = 0; row < rowCopies; row++) {
                replicated[row] = new int[labelCount * colCopies];
                int position = 0;
                for (int copy = 0; copy < colCopies; copy++) {
                    System.Array.Copy(labels, 0, replicated[row], position, labelCount);
                    position += labelCount;
                }
            }
            return replicated;
        }

        /// <summary>
        /// Fills only entries with col &lt;= row, setting 1 where the two grids agree; only the
        /// outer row counts are checked, and each inner array must have at least row+1 entries.
        /// </summary>
        internal static CenterSpace.NMath.Stats.ConnectivityMatrix BuildConnectivityMatrix(int[][] first, int[][] second) {
            if (first.GetLength(0) != second.GetLength(0)) {
                throw new CenterSpace.NMath.Core.MismatchedSizeException(Messages.GetString(19199), first.GetLength(0), second.GetLength(0));
            }
            CenterSpace.NMath.Stats.ConnectivityMatrix connectivity = new CenterSpace.NMath.Stats.ConnectivityMatrix(first.GetLength(0));
            for (int row = 0; row < first.GetLength(0); row++) {
                for (int col = 0; col <= row; col++) {
                    connectivity[row, col] = (double)(first[row][col] == second[row][col]  ? 1 : 0);
                }
            }
            return connectivity;
        }

        internal static CenterSpace.NMath.Stats.ConnectivityMatrix BuildConnectivityFromMatrix(CenterSpace.NMath.Core.DoubleMatrix matrix) {
            
            // With rowCopies count and colCopies 1, rowLabels[i][j] is labels[j]; TileLabels with
            // 1 and count gives colLabels[i][j] as labels[i]. For labels {0,1,0}, entry (2,0) is 1
            // and entry (1,0) is 0.
            int count = matrix.Cols;
            int[] labels = ConnectivityHelpers.ColumnMaxIndices(matrix);
            int[][] rowLabels = ConnectivityHelpers.ReplicateLabelRows(labels, count, 1);
            int[][] colLabels =ConnectivityHelpers.TileLabels(labels, 1, count);
            return ConnectivityHelpers.BuildConnectivityMatrix(rowLabels, colLabels);
        }

        internal static int[][] CompareLabelMatrices(int[][] first, int[][] second) {
            
            // Only the row counts are checked; inner lengths come from first, so a shorter row in
            // second would throw during indexing.
            if (first.GetLength(0) != second.GetLength(0)) {
                throw new CenterSpace.NMath.Core.MismatchedSizeException(Messages.GetString(19228));
            }
            int[][] result = new int[first.GetLength(0)][];
            for (int row = 0; row < first.GetLength(0); row++) {
                result[row] = new int[first[row].Length];
                for (int col = 0; col < first[row].Length; col++) {
                    result[row][col] = (first[row][col] == second[row][col]  ? 1 : 0);
                }
            }
            return result;
        }
    }
}
