using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

  /// <summary>
  /// Interface for NMF Update Algorithms. This interface is used with
  /// <see cref="NonNegativeMatrixFactorization"/> for parameterizing the 
  /// factorization algorithm. For the current list of NMF implementations,
  /// see the enumeration <see cref="NMFAlgorithm"/>.
  /// </summary>
  /// <remarks>
  /// User specialized implementations should inherit from the 
  /// <see cref="NonNegativeMatrixFactorization"/> class. Use that class's
  /// <see cref="NonNegativeMatrixFactorization.Factor(DoubleMatrix,int,INMFUpdateAlgorithm)"/>
  /// method to invoke the algorithm.
  /// </remarks>
  public interface INMFUpdateAlgorithm : ICloneable
  {

    /// <summary>
    /// Initialize the factorization matrices W and H.
    /// </summary>
    /// <param name="V">Matrix to be factored.</param>
    /// <param name="k">Rank of factorization.</param>
    /// <param name="W">Basis matrix.</param>
    /// <param name="H">Weight matrix.</param>
    /// <remarks>This method may modify the target matrix  <paramref name="V"/>
    /// so that its average value is near that of <paramref name="W"/> *
    /// <paramref name="H"/>.
    /// </remarks>
    void InitialFactors( ref DoubleMatrix V, int k, ref DoubleMatrix W, ref DoubleMatrix H );

    /// <summary>
    /// Implements a factorization update iteration using the Lee and Seung 
    /// non-negative matrix factorization algorithm as modified by 
    /// Berry <i>et. al.</i> in <i>"Algorithms and Applications for 
    /// Approximate Non-negative Matrix Factorization,"</i> ACM/SIGIR 2004.
    /// </summary>
    /// <param name="V">Matrix to be factored.</param>
    /// <param name="W">Basis matrix.</param>
    /// <param name="H">Weight matrix.</param>
    void IterationStep( DoubleMatrix V, ref DoubleMatrix W, ref DoubleMatrix H );

    /// <summary>
    /// Implments the cost function that is monitored by the algorithm to
    /// determine convergence.
    /// </summary>
    /// <param name="V">Original matrix being factored.</param>
    /// <param name="W">Basis matrix.</param>
    /// <param name="H">Weight matrix.</param>
    /// <returns>
    /// Cost computed as the Kullback-Leibler distance between 
    /// <paramref name="V"/> and <paramref name="W"/> *
    /// <paramref name="H"/>.
    /// </returns>
    double Cost( DoubleMatrix V, DoubleMatrix W, DoubleMatrix H );

  }

}
