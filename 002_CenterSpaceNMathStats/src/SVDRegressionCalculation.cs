using System;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;
using System.Runtime.Serialization;

namespace CenterSpace.NMath.Stats
{
	/// <summary>
	/// Computes the least squares solution to the linear regression problem using
	/// the singular value decomposition.
	/// </summary>
	/// <remarks>
	/// This provides an alternative to the normal equations for the linear
	/// regression problem.
	///
	/// That is, suppose we have an n by p (where n >= p) matrix A and a vector
	/// b. We want to find the vector x which minimizes the residual of
	/// Ax = b.
	/// </remarks>
	[Serializable]
	public class SVDRegressionCalculation : IRegressionCalculation,
		ICloneable
	{
		private const string solution_s = "Solution";
		private const string svdecomp_s = "SVDecomp";
		private const string tol_s = "Tolerance";

		private DoubleSVDecomp decomp_;

		private DoubleVector soln_ = new DoubleVector( 0 );

		double tolerance_;

		/// <summary>
		/// Constructs with default settings.
		/// </summary>
		/// <remarks>
		/// Rarely used. Provided for users
		/// who want to factor A with a different tolerance value prior to
		/// solving for different b.
		/// </remarks>
		public SVDRegressionCalculation()
		{
			decomp_ = new DoubleSVDecomp();
		}

		/// <summary>
		/// Constructs with default tolerance and decomposes the given
		/// matrix A.
		/// </summary>
		public SVDRegressionCalculation( DoubleMatrix A )
		{
			// tolerance_ is still zero here, so this factorization is left untruncated.
			Factor( A, tolerance_ );
		}

		/// <summary>
		/// Constructs and decomposes the given matrix A with the given
		/// singular value truncation tolerance.
		/// </summary>
		public SVDRegressionCalculation( DoubleMatrix A,
			double tolerance ) {
			tolerance_ = tolerance;
			Factor( A, tolerance );
		}

		#region IRegressionCalculation Members

		/// <summary>
		/// Returns the number of rows of the matrix this is decomposed.
		/// </summary>
		///
		/// <value>
		/// Number of rows.
		/// </value>
		///
		///
		public int Rows {
			get {
				return decomp_.Rows;
			}
		}

		/// <summary>
		/// Returns the number of columns of the matrix this is decomposed.
		/// </summary>
		///
		/// <value>
		/// Number of columns.
		/// </value>
		///
		///
		public int Cols {
			get {
				return decomp_.Cols;
			}
		}

		/// <summary>
		/// Returns true if the rank of this decomposition is returned in the
		/// <c>RegressionResults</c>.
		/// </summary>
		///
		/// <value>
		/// <c>RankAvailable</c> is always true for SVDRegressionCalculation.
		/// </value>
		public bool RankAvailable {
			get {
				return true;
			}
		}

		/// <summary>
		/// Returns the rank of the decomposed matrix.
		/// </summary>
		///
		/// <value>
		/// The rank of the decomposition.
		/// </value>
		///
		public int Rank {
			get {
				return decomp_.Rank;
			}
		}

		/// <summary>
		/// Returns true if XTXInv is calculated and available to users of the
		/// decomposition.
		/// </summary>
		public bool XTXInvAvailable {
			get {
				return true;
			}
		}

		/// <summary>
		/// Returns inverse of X'X where X is the regression matrix.
		/// </summary>
		///
		/// <value>
		/// Estimate of inverse of X'X where X is the regression matrix.
		/// </value>
		///
		public DoubleMatrix XTXInv {
			get {
				// Scales column i of V by 1 / s_i^2 and multiplies by V transpose, giving V S^-2
				// V^T; for example a singular value of 2 scales its column by 0.25.
				DoubleMatrix inverse = (DoubleMatrix) decomp_.RightVectors.Clone();
				double _sval;
				for ( int i = 0; i < inverse.Cols; i++ )
				{
					_sval = decomp_.SingularValue( i );
					for ( int j = 0; j < inverse.Rows; j++ )
						inverse[ j, i ] *= ( 1 / ( _sval * _sval ) );
				}
				return NMathFunctions.Product( inverse, decomp_.RightVectors.Transpose() );
			}
		}

		/// <summary>
		/// Determines if the factorization of the matrix provided, A,  is
		/// reliable.
		/// </summary>
		///
		/// <value>
		/// True if A has at least as many rows as columns, false otherwise.
		/// </value>
		///
		public bool IsGood {
			get {
				// A has to have at least as many rows as columns; this is the only check made.
				if ( Rows < Cols )
				{
					return false;
				}
				return true;
			}
		}

		/// <summary>
		/// <see cref="DoubleSVDecomp.Tolerance" /> tolerance used in the decomposition to
		/// truncate small singular values.
		/// </summary>
		///
		/// <value>
		/// Tolerance below which singular values are truncated.
		/// </value>
		///
		/// <remarks>
		/// The <c>Tolerance</c> parameter is used to truncate small singular
		/// values in the decomposition. A value of zero or less leaves the
		/// decomposition untruncated.
		/// </remarks>
		///
		public double Tolerance {
			get {
				return tolerance_;
			}
			set {
				tolerance_ = value;
			}
		}

		/// <summary>
		/// Determines if the factorization of the matrix provided, A,  has
		/// failed.
		/// </summary>
		///
		/// <value>
		/// The boolean value of true if the factorization has failed,
		/// false otherwise.
		/// </value>
		///
		public bool Fail {
			get {
				return decomp_.Fail;
			}
		}

		/// <summary>
		/// Factors the matrix A with a provided tolerance value to be used when
		/// truncating the singular value decomposition.
		/// </summary>
		///
		/// <param name="A">Matrix to factor.</param>
		///
		/// <param name="tolerance">
		/// The <c>tolerance</c> truncation value for the <c>DoubleSVDecomp</c>.
		/// </param>
		///
		/// <remarks>
		/// You can test the success of the factorization with the <c>Fail</c>
		/// and the <c>IsGood</c> methods.
		/// </remarks>
		///
		public void Factor( DoubleMatrix A, double tolerance )
		{
			decomp_ = new DoubleSVDecomp( A );
			// Only a positive tolerance truncates, and only then is tolerance_ replaced, so a zero
			// or negative value keeps the stored tolerance.
			if ( tolerance > 0 )
			{
				tolerance_ = tolerance;
				decomp_.Truncate( tolerance );
			}
		}

		/// <summary>
		/// Factors the matrix A.
		/// </summary>
		///
		/// <param name="A">Matrix to factor.</param>
		///
		/// <remarks>
		/// Tolerance used is that provided by the constructor or by the
		/// <c>Tolerance</c> set accessor.
		///
		/// You can test the success of the factorization with the <c>Fail</c>
		/// and the <c>IsGood</c> methods.
		/// </remarks>
		///
		public void Factor( DoubleMatrix A )
		{
			Factor( A, tolerance_ );
		}

		/// <summary>
		/// Solves the regression problem Ax = b using the part of the
		/// SVD of A we choose to keep.
		/// </summary>
		///
		/// <param name="b">Right hand side of the regression problem.</param>
		///
		/// <returns>
		/// Solution of the regression problem.
		/// </returns>
		///
		///
		public DoubleVector Solve( DoubleVector b )
		{
			if ( b.Length != Rows )
			{
				throw new MismatchedSizeException(
					"The right hand size must have the same number of rows as the regression matrix.",
					Rows, Cols, b.Length );
			}

			// Projects b onto the left singular vectors, U^T b, before dividing by the singular
			// values.
			DoubleVector temp = NMathFunctions.Product(
									decomp_.LeftVectors.Transpose(), b );

			// Uses only as many singular values as V has columns, so that after truncation the
			// sizes of U^T b, S and V agree; x = V (U^T b / s).
			soln_ = NMathFunctions.Product( decomp_.RightVectors, ( temp ) / decomp_.SingularValues[
					new Slice( 0, decomp_.RightVectors.Cols )] );

			return soln_;
		}

		/// <summary>
		/// Calculates the parameters of the regression function when given a
		/// regression matrix and a vector of observations.
		/// </summary>
		///
		/// <param name="regressionMatrix">Regression matrix.</param>
		///
		/// <param name="observations">
		/// A vector of observations.
		/// </param>
		///
		/// <param name="dataCleansed">
		/// This argument is required to implement <c>IRegressionCalculation</c>
		/// but is not needed by the SVD solving regression calculation.
		/// </param>
		///
		/// <returns>
		/// A least squares solution of the regression problem.
		/// </returns>
		///
		/// <exception cref="MismatchedSizeException">
		/// Thrown when the decomposition fails, when the regression matrix
		/// has fewer rows than columns, or when the number of rows of the
		/// regression matrix does not match the number of observations.
		/// </exception>
		///
		public DoubleVector CalculateParameters(
			DoubleMatrix regressionMatrix,
			DoubleVector observations,
			bool dataCleansed )
		{
			// Factors again on every call with the stored tolerance, replacing any earlier
			// decomposition.
			this.Factor( regressionMatrix, tolerance_ );
			if ( Fail || !IsGood )
			{
				throw new MismatchedSizeException(
					"SVDRegressionCalculation.CalculateParameters: " +
					"Singular decomposition of A failed (rows of A must be greater than or equal to " +
					"number of independant columns of A for the call to succeed." );
			}
			return Solve( observations );
		}

		/// <summary>
		/// Calculates the parameters of the regression function when given a
		/// regression matrix and a vector of observations.
		/// </summary>
		///
		/// <param name="regressionMatrix">Regression matrix.</param>
		///
		/// <param name="observations">
		/// A vector of observations.
		/// </param>
		///
		/// <returns>
		/// A least squares solution of the regression problem.
		/// </returns>
		///
		/// <exception cref="MismatchedSizeException">
		/// Thrown when the number of rows of the regression matrix does not
		/// match the number of observations.
		/// </exception>
		///
		/// <exception cref="SingularMatrixException">
		/// Thrown when the decomposition fails or the regression matrix has
		/// fewer rows than columns.
		/// </exception>
		///
		public DoubleVector CalculateParameters(
			DoubleMatrix regressionMatrix,
			DoubleVector observations )
		{
			this.Factor( regressionMatrix, tolerance_ );
			if ( Fail || !IsGood )
			{
				throw new SingularMatrixException(
					"SVDRegressionCalculation.CalculateParameters: " +
					"Singular decomposition of A failed (rows of A must be greater than or equal to " +
					"number of independant columns of A for the call to succeed." );
			}
			return Solve( observations );
		}

		#endregion

		#region ICloneable Members

		/// <summary>
		/// Creates a copy of this decomposition.
		/// </summary>
		public object Clone()
		{
			SVDRegressionCalculation clone = new SVDRegressionCalculation();
			clone.decomp_ = (DoubleSVDecomp) decomp_.Clone();
			clone.tolerance_ = tolerance_;
			// An empty solution is given a fresh empty vector instead of being cloned.
			if ( soln_.Length > 0 )
				clone.soln_ = (DoubleVector) soln_.Clone();
			else
				clone.soln_ = new DoubleVector( 0 );
			return clone;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// Makes sure the solution vector is not null before serialization.
		/// </summary>
		///
		/// <param name="ctx">Context for serialization.</param>
		///
		/// <exclude/>
		[OnSerializing] public void OnSerializing( StreamingContext ctx )
		{
			// Sets an empty vector so soln_ is never null when it is serialized.
			if ( soln_ == null )
				soln_ = new DoubleVector( 0 );
		}

		#endregion
	}
}
