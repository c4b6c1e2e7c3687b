/*
 * Helpers for standardizing, ranking, soft thresholding and locating NaN entries, all working on
 * NMath vectors and matrices. StandardizeColumns, Normalize, SoftThreshold and SubtractInPlace
 * overwrite their arguments, while both Standardize overloads return a modified clone.
 * SoftThreshold builds on ComputeRanks, which sorts a copy of the data using the nested
 * DoubleComparer. Loops that read the raw DataBlock array run only behind stride and offset
 * checks; ComputeRanks throws when these checks fail, and the other methods fall back to element
 * indexers.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;
using CenterSpace.NMath.Stats;

namespace App.Numerics {
  internal class DataTransforms {
    /// <summary>
    /// Overwrites x with column z-scores, skipping NaN entries, and returns the per-column means
    /// and standard deviations. For example, the column [1, 3, NaN] has mean 2, centred values [-1,
    /// 1], squared sum 2 and N = 2, so the deviation is sqrt(2/1) ≈ 1.414 and the column becomes
    /// [-0.707, 0.707, NaN].
    /// </summary>
    public static Tuple<DoubleVector, DoubleVector> StandardizeColumns(DoubleMatrix x) {
      DoubleVector mean = NMathFunctions.NaNMean(x);
      DoubleVector sDev = new DoubleVector(x.Cols);
      int[] N = new int[x.Cols];
      for (int c = 0; c < x.Cols; c++) {
        for (int r = 0; r < x.Rows; r++) {
          double value = x[r, c];
          if (!double.IsNaN(value)) {
            value -= mean[c];
            x[r, c] = value;
            sDev[c] += (value * value);
            N[c]++;
          }
        }
        // Sample deviation with divisor N-1. Math.Max keeps the divisor at least 1, so a column
        // with one or zero non-NaN values gets 0 rather than a division by zero.
        sDev[c] = Math.Sqrt(sDev[c] / (Math.Max(1, N[c] - 1)));
      }
      for (int c = 0; c < x.Cols; c++) {
        for (int r = 0; r < x.Rows; r++) {
          // Columns whose deviation is 0 are left centred but unscaled.
          if (!double.IsNaN(x[r, c]) && sDev[c] != 0) {
            x[r, c] /= sDev[c];
          }
        }
      }
      return new Tuple<DoubleVector, DoubleVector>(mean, sDev);
    }

    public static DoubleMatrix Standardize(DoubleMatrix x, DoubleVector center = null, DoubleVector scale = null) {
      if(center != null) {
        if(center.Length != x.Cols) {
          throw new MismatchedSizeException(Properties.ExceptionMessages.BadXDimensions, x.Cols, center.Length);
        }
      }

      if(scale != null) {
        if(scale.Length != x.Cols) {
          throw new MismatchedSizeException(Properties.ExceptionMessages.BadXDimensions, x.Cols, scale.Length);
        }
      }

      // Works on a clone, so the caller's matrix is untouched. A null center defaults to 0 and a
      // null scale defaults to 1, so either step can be skipped.
      DoubleMatrix clone = (DoubleMatrix)x.Clone();
      for(int c = 0; c < clone.Cols; c++) {
        double cVal = (center == null) ? 0.0 : center[c];
        double sVal = (scale == null) ? 1.0 : scale[c];
        for(int r = 0; r < clone.Rows; r++) {
          double value = clone[r, c];
          clone[r, c] = (value - cVal) / sVal; 
        }
      }
      return clone;
    }

    public static DoubleVector Standardize(DoubleVector x, DoubleVector center = null, DoubleVector scale = null) {
      if(center != null) {
        if(center.Length != x.Length) {
          throw new MismatchedSizeException(Properties.ExceptionMessages.BadXDimensions, x.Length, center.Length);
        }
      }

      if(scale != null) {
        if(scale.Length != x.Length) {
          throw new MismatchedSizeException(Properties.ExceptionMessages.BadXDimensions, x.Length, scale.Length);
        }
      }

      DoubleVector clone = (DoubleVector)x.Clone();
      double[] cloneData = clone.DataBlock.Data;

      // The raw array is read for center only when center is contiguous from offset 0. Otherwise
      // the indexers handle strided or offset views.
      if(center != null && 
        center.DataBlock.Offset == 0 && center.Stride == 1 &&
        scale != null &&
        scale.DataBlock.Offset == 0 && scale.Stride == 1) {

        double[] centerData = center.DataBlock.Data;
        for(int i=0; i<cloneData.Length; i++) {
          double value = cloneData[i];
          cloneData[i] = (value - centerData[i]) / scale[i];
        }
      }
      else {
        for(int i = 0; i < cloneData.Length; i++) {
          double value = cloneData[i];
          double cVal = (center == null) ? 0.0 : center[i];
          double sVal = (scale == null) ? 1.0 : scale[i];
          cloneData[i] = (value - cVal) / sVal;
        }
      }

      return clone;
    }

    /// <summary>
    /// Scales v in place to unit Euclidean length and returns the same instance. Null and empty
    /// vectors are returned unchanged.
    /// </summary>
    public static DoubleVector Normalize(DoubleVector v) {
      if(v == null || v.Length == 0) {
        return v;
      }

      double normVal = 1.0 / v.TwoNorm();
      v.Scale(normVal);
      return v;
    }

    /// <summary>
    /// Ranks each element by value. Ranks are 0-based when ties is true and 1-based otherwise. In
    /// both modes, equal values share the rank of the last member of their run. For example, [5, 2,
    /// 5, 1] with ties true sorts to [1, 2, 5, 5], the run of 5s gets rank 3, and the result is [3,
    /// 1, 3, 0].
    /// </summary>
    public static int[] ComputeRanks(DoubleVector x, bool ties) {
      if (x.Stride != 1 || x.DataBlock.Offset != 0) {
        throw new InvalidArgumentException(Properties.ExceptionMessages.ZeroStride);
      }

      double[] xData = x.DataBlock.Data;
      double[] y = new double[x.Length];
      Array.Copy(xData, 0, y, 0, x.Length);

      int[] yInd = new int[xData.Length];

      // Create an array of indices in range [0..N-1].
      for(int i = 0; i < yInd.Length; i++){
        yInd[i] = i;
      }

      // Sort y values using icomp, also sort indices.
      DoubleComparer icomp = new DoubleComparer();
      // Sorts the copy and reorders the index array alongside it, so yInd[i] is the original
      // position of the i-th smallest value.
      Array.Sort(y, yInd, icomp);

      int[] rank = new int[yInd.Length];

      for(int i = 0; i < rank.Length; i++) {
        if (ties) {
          rank[yInd[i]] = i;
        }
        else {
          rank[yInd[i]] = i + 1;
        }
      }

      // Store ties.
      int j;
      // The loop advances past each whole tied run at once, so each run is rewritten a single
      // time.
      for(int i = 0; i < rank.Length - 1; ) {

        double val = y[i]; // val will be the last value to be tied.

        if(y[i + 1] == val) { // A tie!
          // Look for the last tie (the tie ends at j-1).
          for (j = i + 1; j < rank.Length && y[j] == val; j++);

          // Set tied to j - i
          int cnt = j - i;

          // Rank of the last tied element.
          int lastRank = rank[yInd[j - 1]];

          // Set the rank of all the values tied.
          for(int k = 0; k < cnt; k++) {
            rank[yInd[i + k]] = lastRank;
          }

          i += cnt;
        }
        else {
          i++; // Move to next element!
        }
      }

      return rank;
    }

    /// <summary>
    /// Works on magnitudes ranked 0-based. Every entry ranked below thresh is zeroed, and every
    /// other entry is shrunk toward zero by best, the largest magnitude among the zeroed entries.
    /// For example, x = [-4, 1, 3, -2] with thresh 2 has ranks [3, 0, 2, 1], so best = 2 and x
    /// becomes [-2, 0, 1, 0]. Returns best.
    /// </summary>
    public static double SoftThreshold(DoubleVector x, double thresh) {
      bool ties = true;
      DoubleVector xAbs = NMathFunctions.Abs(x);
      int[] rank = ComputeRanks(xAbs, ties);

      double best = -1;

      for (int i = 0; i < x.Length; i++) {
        if (rank[i] < thresh) {
          best = Math.Max(best, xAbs[i]);
        }
      }

      // No entry ranked below thresh, so x is left unchanged and -1 is returned.
      if (best < 0) {
        return best;
      }

      for (int i = 0; i < x.Length; i++) {
        if (rank[i] < thresh) {
          x[i] = 0;
        }
        else {
          // Tied magnitudes share a rank, so a kept entry cannot equal best. Its shrunk value
          // therefore stays nonzero and keeps its sign.
          x[i] = Math.Sign(x[i]) * (xAbs[i] - best);
        }
      }
      return best;
    }

    /// <summary>
    /// Returns the squared Euclidean distance between the vectors, which is 0 for two empty
    /// vectors.
    /// </summary>
    public static double SumSquaredDifferences(DoubleVector lhs, DoubleVector rhs) {
      if(lhs.Length != rhs.Length) {
        throw new InvalidArgumentException(Properties.ExceptionMessages.SequencesDifferentSize);
      }
      
      double sum = 0;

      if(lhs.Stride == 1 && lhs.DataBlock.Offset == 0 &&
        rhs.Stride == 1 && rhs.DataBlock.Offset == 0) {
        double[] lData = lhs.DataBlock.Data;
        double[] rData = rhs.DataBlock.Data;
        for(int i=0; i<lhs.Length; i++) {
          double diff = lData[i] - rData[i];
          sum += diff * diff;
        }
        return sum;
      }

      for(int i = 0; i < lhs.Length; i++) {
        double diff = lhs[i] - rhs[i];
        sum += diff*diff;
      }

      return sum;
    }

    /// <summary>
    /// Collects (row, column) pairs of NaN entries in row-major order. The array is empty and the
    /// result false when none are found.
    /// </summary>
    public static bool FindMissingIndices(DoubleMatrix x, out IntPair[] missingValues) {
      List<IntPair> missing = new List<IntPair>();
      bool found = false;
      for(int r = 0; r < x.Rows; r++) {
        for(int c = 0; c < x.Cols; c++) {
          if(double.IsNaN(x[r, c])) {
            missing.Add(new IntPair(r, c));
            found = true;
          }
        }
      }
      missingValues = missing.ToArray();
      return found;
    }

    /// <summary>
    /// Fills a mask of the same shape as x that is true where x holds NaN, and reports whether any
    /// such entry exists.
    /// </summary>
    public static bool MissingMask(DoubleMatrix x, out bool[,] missing) {
      missing = new bool[x.Rows, x.Cols];
      bool found = false;
      for(int r = 0; r < x.Rows; r++) {
        for(int c = 0; c < x.Cols; c++) {
          if(double.IsNaN(x[r, c])) {
            missing[r, c] = true;
            found = true;
          }
          else {
            missing[r, c] = false;
          }
        }
      }
      return found;
    }

    public static void SubtractInPlace(DoubleMatrix x, DoubleMatrix y) {
      if(x.Rows != y.Rows || x.Cols != y.Cols) {
        throw new MismatchedSizeException(Properties.ExceptionMessages.MismatchedDimensions, x, y);
      }

      // The flat loop applies only when both matrices are compact and start at offset 0. Otherwise
      // the element-wise loop below is used.
      if(x.IsCompactStride && y.IsCompactStride && x.DataBlock.Offset == 0 && y.DataBlock.Offset == 0) {
        double[] xData = x.DataBlock.Data;
        double[] yData = y.DataBlock.Data;
        for(int i=0; i<xData.Length; i++) {
          xData[i] -= yData[i];
        }
        return;
      }

      for(int r = 0; r < x.Rows; r++) {
        for(int c = 0; c < x.Cols; c++) {
          x[r, c] -= y[r, c];
        }
      }
    }

    /// <summary>
    /// One-hot encodes the factor: row i has 1.0 in the column given by its level index, and 0
    /// elsewhere. Each entry of f.Data must lie between 0 and NumberOfLevels - 1.
    /// </summary>
    public static DoubleMatrix FactorToIndicatorMatrix(Factor f) {
      DoubleMatrix dummies = new DoubleMatrix(f.Length, f.NumberOfLevels);
      for(int i = 0; i < f.Data.Length; i++) {
        dummies[i, f.Data[i]] = 1.0;
      }
      return dummies;
    }

    /// <summary>
    /// Non-generic comparer used by the Array.Sort call in ComputeRanks. It orders boxed doubles by
    /// the sign of their difference, and unboxing fails on any other type.
    /// </summary>
    public class DoubleComparer : IComparer {
      public int Compare(object x, object y) {
        double lhs = (double)x;
        double rhs = (double)y;
        double diff = lhs - rhs;
        if(diff == 0.0) {
          return 0;
        }
        if(diff < 0.0) {
          return -1;
        }
        return 1;
      }
    }
  }
}
