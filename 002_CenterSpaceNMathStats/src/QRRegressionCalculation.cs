using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Computes linear regression parameters from a QR factorization of the regression matrix.
  /// This is the default calculation of <see cref="LinearRegression"/>.
  /// </summary>
  /// <remarks>
  /// The regression matrix must have full column rank; otherwise the calculation throws a
  /// <see cref="SingularMatrixException"/>, which <see cref="LinearRegression"/> reports by
  /// setting <c>IsGood</c> to false. <see cref="SVDRegressionCalculation"/> handles rank
  /// deficient matrices.
  /// </remarks>
  [Serializable]
  public class QRRegressionCalculation : IRegressionCalculation, ICloneable
  {
    private RegressionMath.QR qr_;

    /// <summary>
    /// Creates a QR regression calculation.
    /// </summary>
    public QRRegressionCalculation()
    {
    }

    /// <summary>
    /// Gets true: the rank is known after a calculation.
    /// </summary>
    public bool RankAvailable
    {
      get { return true; }
    }

    /// <summary>
    /// Gets the rank of the regression matrix of the last calculation.
    /// </summary>
    public int Rank
    {
      get { return qr_ == null ? 0 : qr_.Rank; }
    }

    /// <summary>
    /// Gets true if the last calculation succeeded, so that <c>XTXInv</c> can be computed.
    /// </summary>
    public bool XTXInvAvailable
    {
      get { return qr_ != null && qr_.Rank == qr_.Pivot.Length; }
    }

    /// <summary>
    /// Gets a new matrix holding the inverse of X'X for the regression matrix X of the last
    /// calculation.
    /// </summary>
    public DoubleMatrix XTXInv
    {
      get
      {
        if ( !XTXInvAvailable )
        {
          throw new SingularMatrixException( "No full rank regression matrix has been factored." );
        }
        return qr_.XTXInverse();
      }
    }

    /// <summary>
    /// Computes the least squares parameters, first checking that the data hold no NaN or
    /// infinite values.
    /// </summary>
    public DoubleVector CalculateParameters( DoubleMatrix predictorMatrix, DoubleVector observations )
    {
      return CalculateParameters( predictorMatrix, observations, false );
    }

    /// <summary>
    /// Computes the least squares parameters.
    /// </summary>
    /// <param name="predictorMatrix">The regression matrix.</param>
    /// <param name="observations">The observations.</param>
    /// <param name="dataCleansed">True if the data are known to hold no NaN or infinite values.</param>
    /// <exception cref="InvalidArgumentException">The data hold NaN or infinite values.</exception>
    /// <exception cref="MismatchedSizeException">The sizes do not agree.</exception>
    /// <exception cref="SingularMatrixException">The columns are linearly dependent.</exception>
    public DoubleVector CalculateParameters( DoubleMatrix predictorMatrix, DoubleVector observations,
      bool dataCleansed )
    {
      if ( predictorMatrix.Rows != observations.Length )
      {
        throw new MismatchedSizeException(
          "The number of observations must equal the number of rows of the regression matrix.",
          observations.Length, predictorMatrix.Rows );
      }
      if ( !dataCleansed )
      {
        if ( !predictorMatrix.IsNumeric() || !new DoubleMatrix( observations ).IsNumeric() )
        {
          throw new InvalidArgumentException( "The regression data contain NaN or infinite values." );
        }
      }
      qr_ = new RegressionMath.QR( predictorMatrix, observations );
      if ( !XTXInvAvailable )
      {
        throw new SingularMatrixException( String.Format(
          "The regression matrix has rank {0}, less than its {1} columns.",
          qr_.Rank, predictorMatrix.Cols ) );
      }
      return qr_.Solve();
    }

    /// <summary>
    /// Returns a copy; the factorization of the last calculation is shared, as it is never changed.
    /// </summary>
    public object Clone()
    {
      QRRegressionCalculation clone = new QRRegressionCalculation();
      clone.qr_ = qr_;
      return clone;
    }
  }
}
