using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Iman-Conover input correlator with the variance reduction step: the chance correlation
  /// of the permuted scores is factored out before the desired correlation is imposed, so
  /// the columns of R* have exactly the desired correlation.
  /// </summary>
  /// <remarks>
  /// With T = Ut'Ut the correlation of the score matrix R and C = Uc'Uc the desired one,
  /// R* = R Ut^-1 Uc. The factor of C may be semidefinite, so a correlation of 1 or -1
  /// gives columns of R* with identical or reversed ranks.
  /// </remarks>
  [Serializable]
  public class ReducedVarianceInputCorrelator : InputVariableCorrelator
  {
    public ReducedVarianceInputCorrelator(int numSamples,
      DoubleSymmetricMatrix desiredCorrelationMatrix)
      : base(numSamples, desiredCorrelationMatrix)
    {
    }

    protected override DoubleMatrix ComputeRstar(int numSamples, int numVariables,
      DoubleSymmetricMatrix desiredCorrelationMatrix)
    {
      int k = numVariables;
      double[,] desired = new double[k, k];
      for (int i = 0; i < k; i++)
        for (int j = 0; j < k; j++)
          desired[i, j] = desiredCorrelationMatrix[i, j];
      double[,] uc = UpperFactor(desired);
      if (uc == null)
      {
        throw new InvalidArgumentException(
          "Desired correlation matrix is not symmetric positive semidefinite");
      }

      DoubleMatrix R = ComputeR(numSamples, numVariables);
      int n = R.Rows;

      // Sample correlation of the columns of R.
      double[] mean = new double[k];
      for (int j = 0; j < k; j++)
      {
        for (int i = 0; i < n; i++) mean[j] += R[i, j];
        mean[j] /= n;
      }
      double[,] t = new double[k, k];
      for (int a = 0; a < k; a++)
        for (int b = a; b < k; b++)
        {
          double s = 0;
          for (int i = 0; i < n; i++) s += (R[i, a] - mean[a]) * (R[i, b] - mean[b]);
          t[a, b] = t[b, a] = s;
        }
      for (int a = 0; a < k; a++)
        for (int b = 0; b < k; b++)
          if (a != b) t[a, b] /= Math.Sqrt(t[a, a] * t[b, b]);
      for (int a = 0; a < k; a++) t[a, a] = 1.0;

      // M = Ut^-1 Uc by back substitution. When T has no strict factor (too few samples)
      // the reduction is skipped and M = Uc.
      double[,] ut = UpperFactor(t);
      for (int a = 0; a < k && ut != null; a++)
        if (ut[a, a] == 0) ut = null;
      double[,] m = new double[k, k];
      for (int c = 0; c < k; c++)
        for (int r = k - 1; r >= 0; r--)
        {
          double s = uc[r, c];
          if (ut != null)
          {
            for (int q = r + 1; q < k; q++) s -= ut[r, q] * m[q, c];
            s /= ut[r, r];
          }
          m[r, c] = s;
        }

      DoubleMatrix rstar = new DoubleMatrix(n, k);
      for (int i = 0; i < n; i++)
        for (int c = 0; c < k; c++)
        {
          double s = 0;
          for (int q = 0; q < k; q++) s += R[i, q] * m[q, c];
          rstar[i, c] = s;
        }
      return rstar;
    }

    /// <summary>
    /// Upper triangular U with A = U'U for a symmetric positive semidefinite A; a zero pivot
    /// leaves its row of U zero. Returns null when A is not semidefinite.
    /// </summary>
    private static double[,] UpperFactor(double[,] a)
    {
      int k = a.GetLength(0);
      double[,] u = new double[k, k];
      for (int j = 0; j < k; j++)
      {
        double d = a[j, j];
        for (int q = 0; q < j; q++) d -= u[q, j] * u[q, j];
        if (d < -1e-10 || Double.IsNaN(d)) return null;
        if (d <= 1e-12) continue;
        u[j, j] = Math.Sqrt(d);
        for (int i = j + 1; i < k; i++)
        {
          double s = a[j, i];
          for (int q = 0; q < j; q++) s -= u[q, j] * u[q, i];
          u[j, i] = s / u[j, j];
        }
      }
      return u;
    }
  }
}
