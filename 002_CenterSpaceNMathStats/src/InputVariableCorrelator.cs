using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Class for computing the equivalent of an input variables sample to a
  /// desired correlation matrix using a variation on the Cholesky decomposition
  /// method proposed by Iman and Conover (See reference).
  /// </summary>
  /// <remarks>
  /// <para>
  /// This class implements an improved sampling method to include correlation
  /// between input variables in a Monte Carlo simulation. A variation on the 
  /// Cholesky decomposition method proposed by Iman and Conover (See reference) 
  /// is used to account for correlation between input variables. The algorithm
  /// is as follows:
  /// <list type="bullet">
  /// <item>
  ///  <description>
  ///    Generate an NxM matrix T (N is the sample size, M is the number of input
  ///    variables) of "scores" where each column equal to the 
  ///    <see cref="OrderStatisticMedianScores"/>. Note that because the 
  ///    realizations are independent, only one column of score data is required.
  ///    The algorithm uses each column of T to create the final matrix.
  ///  </description>
  /// </item>
  /// <item>
  ///  <description>
  ///    Rearrange the elements of each column of T randomly to obtain matrix R
  ///    (note that this only needs to be done once to construct the object).
  ///  </description>
  /// </item>
  /// <item>
  ///  <description>
  ///    Obtain the Cholesky decomposition L of the desired correlation matrix C,
  ///    then define the matrix product R* = RL' (R multiplied by the transpose
  ///    of L).
  ///  </description>
  /// </item>
  /// <item>
  ///  <description>
  ///    Sort each column of input data X in the same order as the columns of R*
  ///    to obtain the input sample matrix X_star (for each column, has the same
  ///    order statistics as that column of X, but the corresponding rank
  ///    correlation is as close as possible to the desired correlation matrix.)
  ///  </description>
  /// </item>
  /// </list>
  /// </para>
  /// <para>
  /// Note that the algorithm produces an exact match to the desired correlation
  /// matrix in the case where the simulation variables are all independent and
  /// each variable has a symmetrical distribution, since variables are iid in that
  /// case.
  /// </para>
  /// </remarks>
  [Serializable]
  public class InputVariableCorrelator : ICloneable
  {
    protected int  numInputVariables_;
    protected int  sampleSize_;
    protected DoubleMatrix Rstar_     = null;
    /// <summary>
    /// A fixed seed makes the score permutations, and hence the output ordering, reproducible for
    /// the same arguments.
    /// </summary>
    protected Random       intRng_    = new Random(6488);
    protected int[][]      indexPermutations_;

    protected InputVariableCorrelator()
    {
    }

    /// <summary>
    /// Construct a set of input variables that correlate with a desired matrix.
    /// </summary>
    /// <param name="numSamples">The number of samples to generate from the 
    /// distribution; i.e. the number of times the model will be run.</param>
    /// <param name="desiredCorrelationMatrix">The desired correlation matrix,
    /// represented as a symmetric real-valued positive definite matrix.</param>
    public InputVariableCorrelator(int numSamples,
      DoubleSymmetricMatrix desiredCorrelationMatrix)
    {
      sampleSize_ = numSamples;
      numInputVariables_ = desiredCorrelationMatrix.Order;
      // ComputeRstar calls ComputeR, which also assigns sampleSize_ and numInputVariables_ with
      // the same values.
      Rstar_ = ComputeRstar(numSamples, desiredCorrelationMatrix.Cols,
        desiredCorrelationMatrix);
      // This must run after Rstar_ is set, because it sorts the columns of Rstar_.
      ComputeUnsortedPermutationMatrix(numSamples);
    }

    /// <summary>
    /// Construct a set of input variables that correlate with a desired matrix.
    /// </summary>
    /// <param name="numSamples">The number of samples to generate from the 
    /// distribution; i.e. the number of times the model will be run.</param>
    /// <param name="desiredCorrelationMatrix">The desired correlation matrix,
    /// represented as a general real-valued matrix (assumed to be symmetric
    /// positive definite.</param>
    public InputVariableCorrelator(int numSamples, 
      DoubleMatrix desiredCorrelationMatrix)
      : this(numSamples, new DoubleSymmetricMatrix(desiredCorrelationMatrix))
    {
    }

    /// <summary>
    /// Copy constructor, used by derived classes.
    /// </summary>
    /// <param name="other">Object to clone.</param>
    protected InputVariableCorrelator(InputVariableCorrelator other)
    {
      this.sampleSize_ = other.sampleSize_;
      this.numInputVariables_ = other.numInputVariables_;
      if (other.Rstar_ != null)
      {
        // R* is cloned so that changes through one instance's Rstar property do not affect the
        // other.
        this.Rstar_ = (DoubleMatrix)other.Rstar_.Clone();
      }
      if (other.indexPermutations_ != null)
      {
        // The permutations are deep copied so the clone does not share arrays. intRng_ is not
        // copied, so the clone starts with a fresh generator using the same seed.
        this.indexPermutations_ = new int[numInputVariables_][];
        for (int i= 0; i < numInputVariables_; i++)
        {
          this.indexPermutations_[i] = new int[sampleSize_];
          for (int j = 0; j < sampleSize_; j++)
          {
            this.indexPermutations_[i][j] = other.indexPermutations_[i][j];
          }
        }
      }

    }

    /// <summary>
    /// The input variable correlating matrix.
    /// </summary>
    public DoubleMatrix Rstar
    {
      get { return Rstar_; }
    }

    /// <summary>
    /// The number of input variables to correlate.
    /// </summary>
    public int NumInputVariables
    {
      get { return numInputVariables_; }
    }

    /// <summary>
    /// The number of samples to generate from the distribution; i.e. the 
    /// the number of times the model will be run.
    /// </summary>
    public int SampleSize
    {
      get { return sampleSize_; }
    }

    /// <summary>
    /// Compute a correlated variable matrix.
    /// </summary>
    /// <param name="inputs">The input variable matrix in which each
    /// column will contain a correlated variable set.</param>
    /// <returns>The correlated variable matrix.</returns>
    public DoubleMatrix GetCorrelatedInputs(DoubleMatrix inputs)
    {
      // Only the column count is checked here. The row count must equal SampleSize for the
      // permutation indexes to fit.
      if (inputs.Cols != Rstar_.Cols)
      {
        throw new InvalidArgumentException(
          String.Format("Input has wrong number of columns, expecting {0}" +
          " got {1}.", Rstar_.Cols, inputs.Cols));
      }

      return AccountForCorrelation(inputs);
    }

    /// <summary>
    /// Create an copy of this instance.
    /// </summary>
    /// <returns>The copy.</returns>
    public virtual Object Clone()
    {
      return new InputVariableCorrelator(this);
    }

    /// <summary>
    /// Compute the correlating matrix R* as the product of the score matrix R
    /// and the Cholesky factor of the desired correlation matrix.
    /// </summary>
    /// <param name="numSamples">The number of samples that will be run through
    /// the model.</param>
    /// <param name="numVariables">The number of simulation variables.</param>
    /// <param name="desiredCorrelationMatrix">The desired correlation matrix.</param>
    /// <returns>The matrix R*.</returns>
    protected virtual DoubleMatrix ComputeRstar(int numSamples, int numVariables,
      DoubleSymmetricMatrix desiredCorrelationMatrix)
    {
      // Compute the Cholesky factorization of the desired corr. mat.
      DoubleSymPDFact cholesky = new DoubleSymPDFact(desiredCorrelationMatrix);
      // Failure means C is not positive definite, so no factor exists and R* cannot be formed.
      if (!cholesky.IsGood)
      {
        throw new InvalidArgumentException(
          "Desired correlation matrix is not symmetric positive definite");
      }
      // CholeskyFactor is upper triangular U with C = U'U. Multiplying R by U gives columns whose
      // correlation approaches C when the columns of R are near independent.
      DoubleUpperTriMatrix U = cholesky.CholeskyFactor;
      // Construct matrix R
      DoubleMatrix R = ComputeR(numSamples, numVariables);
      // Return R*
      return NMathFunctions.Product(R, MatrixFunctions.ToGeneralMatrix(U));
    }

    /// <summary>
    /// Compute matrix of simple score matrices. Each column contains a random
    /// permutation of the same simple scores.
    /// </summary>
    /// <param name="sampleSize">The number of samples that will be run through
    /// the model.</param>
    /// <param name="numberOfInputVariables">The number of simulation variables.
    /// </param>
    protected virtual DoubleMatrix ComputeR(int sampleSize,
      int numberOfInputVariables)
    {
      numInputVariables_ = numberOfInputVariables;
      sampleSize_ = sampleSize;
      DoubleMatrix result = new DoubleMatrix(sampleSize_, numInputVariables_);
      DoubleVector scores = GetScores(sampleSize_);

      for (int i = 0; i < result.Cols; i++)
      {
        // Every column starts from the same score vector, so all columns share identical marginal
        // values and differ only in order.
        result.Col(i)[Slice.All] = scores;
        Permute(result.Col(i));
      }
      return result;
    }

    /// <summary>
    /// Compute the desired scores for this algorithm. Default scores are
    /// van der Waerden scores. 
    /// </summary>
    protected virtual DoubleVector GetScores(int sampleSize)
    {
      return StatsFunctions.VanDerWaerdenScores(sampleSize);
    }

    private void Permute(DoubleVector vec)
    {
      // Each position i is swapped with an index from NextInt(0, i), which lies in [0, i).
      for (int i = vec.Length - 1; i >= 1; i--)
      {
        int j = NextInt(0, i);
        double tmp = vec[j];
        vec[j] = vec[i];
        vec[i] = tmp;
      }
    }

    private int NextInt(int from, int to)
    {
      int min, max;
      if (from < to)
      {
        min = from;
        max = to;
      }
      else
      {
        max = from;
        min = to;
      }
      // Random.Next(n) returns a value in [0, n), so the result lies in [min, max). When from
      // equals to, it returns min.
      return intRng_.Next(max-min) + min;
    }

    private DoubleMatrix AccountForCorrelation(DoubleMatrix inputs)
    {
      DoubleMatrix outputs = new DoubleMatrix(inputs.Rows, inputs.Cols);

      // sort each var
      for(int i = 0; i < outputs.Cols; i++)
      {
        // Sorting a copy leaves the caller's matrix unchanged.
        double[] tmp = inputs.Col(i).ToArray();
        Array.Sort(tmp);
        DoubleVector vec = outputs.Col(i);
        for (int j=0; j< tmp.Length; j++)
        {
          // The j-th smallest input goes to the row where R* has its j-th smallest value, so each
          // output column has the ranks of R*. inputs must have SampleSize rows for these indexes
          // to match.
          vec[indexPermutations_[i][j]] = tmp[j];
        }
      }
      return outputs;
    }

    private void ComputeUnsortedPermutationMatrix(int sampleSize)
    {
      indexPermutations_ = new int[Rstar_.Cols][];

      for (int i=0; i < Rstar_.Cols; i++)
      {
        indexPermutations_[i] = new int[sampleSize];
        for (int j = 0; j < indexPermutations_[i].Length; j++)
        {
          indexPermutations_[i][j] = j;
        }
        // Sorting a copy of the column as keys carries the row indexes along. Entry j becomes the
        // row holding the j-th smallest R* value. Example: column [0.5, -1, 2] gives [1, 0, 2].
        Array.Sort(Rstar_.Col(i).ToArray(), indexPermutations_[i]);
      }

    }
  } // End class InputVariableCorrelator
} // End namespance CenterSpace.NMath.Stats
