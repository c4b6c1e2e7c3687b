// Stand-in for an outside library (the numeric core CenterSpace.NMath.Core), written from its
// callers in the statistics library. Not the maker's code. MathNet.Numerics does the factoring.
using MathNet.Numerics.LinearAlgebra;

namespace CenterSpace.NMath.Core
{
  /// <summary>The LU factorization (with partial pivoting) of a square matrix.</summary>
  public class DoubleLUFact
  {
    private readonly MathNet.Numerics.LinearAlgebra.Factorization.LU<double> lu_;
    private readonly int n_;

    public DoubleLUFact( DoubleMatrix m )
    {
      if ( m.Rows != m.Cols )
        throw new MismatchedSizeException( "Only a square matrix has an LU factorization.", m.Rows, m.Cols );
      n_ = m.Rows;
      lu_ = MathNetBridge.ToMathNet( m ).LU();
    }

    /// <summary>True when a diagonal element of U is exactly zero (or not a number).</summary>
    public bool IsSingular
    {
      get
      {
        Matrix<double> u = lu_.U;
        for ( int i = 0; i < n_; i++ )
        {
          double d = u[i, i];
          if ( d == 0.0 || double.IsNaN( d ) )
            return true;
        }
        return false;
      }
    }

    /// <summary>The inverse of the factored matrix; throws SingularMatrixException if it has none.</summary>
    public DoubleMatrix Inverse()
    {
      if ( IsSingular )
        throw new SingularMatrixException( "The matrix is singular; it has no inverse." );
      return MathNetBridge.FromMathNet( lu_.Inverse() );
    }
  }
}
