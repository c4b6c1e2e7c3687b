using System;
using System.Linq;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;

namespace CenterSpace.NMath.Stats
{
    /// <summary>
    /// Calculates the maximum likelihood estimates of the logistic
    /// parameters using the Newton-Raphson algorithm. The algorithm
    /// iteratively updates the parameter estimates until the change
    /// in the estimates is small relative to the tolerance.
    /// </summary>
    [Serializable]
    public class NewtonRaphsonParameterCalc : ILogisticRegressionCalc, ICloneable
    {
        #region Fields

        DoubleMatrix XTWX_;
        bool isGood_;
        bool failIfNotFullRank_;
        string calcMessage_ = "";

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NewtonRaphsonParameterCalc"/>
        /// class with the specified maximum number of iterations, convergence
        /// tolerance, and full rank design matrix requirement.
        /// </summary>
        /// <param name="maxIterations">The maximum number of iterations.</param>
        /// <param name="tolerance">
        /// The iterations cease if the maximum
        /// relative change in the parameter estimates is less than
        /// tolerance.
        /// </param>
        /// <param name="failIfNotFullRank">
        /// If <tt>true</tt>, parameter calculations fail if the design matrix
        /// is not of full rank. If <tt>false</tt>, the parameter calculations
        /// uses the general least squares solution in the rank deficient case.
        /// </param>
        public NewtonRaphsonParameterCalc( int maxIterations, double tolerance,
            bool failIfNotFullRank )
        {
            MaxIterations = maxIterations;
            Tolerance = tolerance;
            isGood_ = false;
            failIfNotFullRank_ = failIfNotFullRank;
            calcMessage_ = "";
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NewtonRaphsonParameterCalc"/>
        /// class with the specified maximum number of iterations, and convergence
        /// tolerance.
        /// </summary>
        /// <param name="maxIterations">The maximum number of iterations.</param>
        /// <param name="tolerance">
        /// The iterations cease if the maximum
        /// relative change in the parameter estimates is less than
        /// tolerance.
        /// </param>
        public NewtonRaphsonParameterCalc( int maxIterations, double tolerance )
            : this( maxIterations, tolerance, false )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NewtonRaphsonParameterCalc"/>
        /// class with the specified maximum number of iterations.
        /// </summary>
        /// <param name="maxIterations">The maximum number of iterations.</param>
        public NewtonRaphsonParameterCalc( int maxIterations )
            : this( maxIterations, 1.0e-8, false )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NewtonRaphsonParameterCalc"/>
        /// class with the specified convergence tolerance.
        /// </summary>
        /// <param name="tolerance">
        /// The iterations cease if the maximum
        /// relative change in the parameter estimates is less than
        /// tolerance.
        /// </param>
        public NewtonRaphsonParameterCalc( double tolerance )
            : this( 1000, tolerance, false )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NewtonRaphsonParameterCalc"/> class.
        /// </summary>
        public NewtonRaphsonParameterCalc()
            : this( 1000, 1.0e-8, false )
        {
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets a value indicating the convergence tolerance. The
        /// iterations cease if the maximum relative change in the parameter
        /// estimates is less than tolerance.
        /// </summary>
        /// <value>The tolerance.</value>
        public double Tolerance
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the maximum number of iterations.
        /// </summary>
        /// <value>The max iterations.</value>
        public int MaxIterations
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the number of iterations calculating the parameter 
        /// estimates.
        /// </summary>
        public int Iterations
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the change in the parameter estimates in
        /// the final iteration.
        /// </summary>
        public DoubleVector SolutionChange
        {
            get; 
            private set;
        }

        /// <summary>
        /// Gets a value indicating whether the calculation completed normally.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is good; otherwise, <c>false</c>.
        /// </value>
        public bool IsGood
        {
            get { return isGood_; }
        }

        /// <summary>
        /// Indicates that whether the algorithm converged to a limiting set of
        /// parameter estimates. It doesn't necessarily mean that the estimates
        /// are good (see <see cref="IsGood"/>).
        /// </summary>
        /// <value><c>true</c> if converged; otherwise, <c>false</c>.</value>
        public bool Converged
        {
            get
            {
                return (Iterations < MaxIterations) && isGood_;
            }
        }

        /// <summary>
        /// If <c>true</c>, then factor calculation fails if the design matrix
        /// is not of full rank.
        /// </summary>
        /// <value>
        ///   <c>true</c> if fail if not full rank; otherwise, <c>false</c>.
        /// </value>
        public bool FailIfNotFullRank
        {
            get { return failIfNotFullRank_; }
            set { failIfNotFullRank_ = value; }
        }

        /// <summary>
        /// Gets the calculation message.
        /// </summary>
        public String CalculationMessage
        {
            get { return calcMessage_; }
        }

        /// <summary>
        /// Gets the information matrix.
        /// </summary>
        public DoubleMatrix InformationMatrix
        {
            get { return XTWX_; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Calculates the parameter estimates for the overparameterized logistic regression model.
        /// </summary>
        /// <param name="X">The observed design matrix.</param>
        /// <param name="observations">The observed data.</param>
        /// <returns>Returns the logistic parameters.</returns>
        public DoubleVector CalculateParameters( DoubleMatrix X,
            DoubleVector observations )
        {
            // Check that design matrix is full rank is necessary, fail if
            // it is rank deficient

            if ( failIfNotFullRank_ )
            {
                int rank = calculateRank( X );

                if ( rank < X.Cols )
                {
                    isGood_ = false;
                    calcMessage_ = String.Format( "Rank of X less than number of columns: {0}.",
                        rank );
                    return new DoubleVector( X.Cols, double.NaN );
                }
            }

            int m = observations.Length;
            int r = X.Cols;

            // Each probability estimate starts at 0.5, so the first residual Y - p is observations
            // minus 0.5 for every row and the first step is taken from the zero coefficient
            // vector.
            DoubleVector newGammaHat = new DoubleVector( m, 0.5 );  // fill with HALF
            // The weight used in estimating the covariance matrix, take advantage of the fact that the maximum
            // value of p_hat * (1 - p-hat) is 0.25 at p-hat = 0.5.
            DoubleVector W = new DoubleVector( m, 0.25 ); // ONE QUARTER

            // Every coefficient starts at zero, which matches the starting probability of 0.5,
            // since the logistic function of 0 is 0.5.
            DoubleVector b_hat = new DoubleVector( r, 0 );

            // Set up memory for Newton-Raphson calculation
            // Information matrix
            XTWX_ = new DoubleMatrix( r, r );
            // These are scratch variables
            var XTWXsymm = new DoubleMatrix( XTWX_.Rows, XTWX_.Cols );
            // This vector is reused in every iteration and written in place by the solver, so its
            // length must equal the column count of X.
            DoubleVector Xb_change = new DoubleVector( XTWX_.Cols );
            DoubleVector sOutput = new DoubleVector( newGammaHat.Length );

            isGood_ = true;
            bool scaleEstimatingEquationsFailed = false;

            int iter;
            // On a normal exit the loop breaks with iter below MaxIterations. Converged and the
            // failure test after the loop both depend on that.
            for ( iter = 0; iter < MaxIterations; ++iter )
            {
                //  calculate the information matrix and save as XTWX (X^TWX = XTWX)
                estimateVarianceCovariance( X, W, XTWX_ );

                // solve for X'(Y - p)
                DoubleVector.Subtract( observations, newGammaHat, sOutput );
                // This is the score vector X'(Y - p). It has one entry per column of X.
                DoubleVector XT_s = NMathFunctions.TransposeProduct( X, sOutput );

                // compute the change in the (X'X)b = X.'Y vector by
                // solving (X'WX).delta_b = X'(Y - p)
                if ( !computeXbChange( XTWX_, XT_s, XTWXsymm, ref Xb_change ) )
                {
                    // maintain record that some solutions failed
                    // this will be used in the return value to signal a
                    // failure to converge.
                    isGood_ = false;
                }

                // Largest absolute step and largest absolute new coefficient

                double maxStep = 0;
                double b_hat_elem, delta_b_hat;
                double maxCoefficient = 0;

                for ( int i = 0; i < b_hat.Length; ++i )
                {
                    // compute new b_hat
                    b_hat_elem = b_hat[i];
                    delta_b_hat = Xb_change[i];
                    double next_b_elem = b_hat_elem + delta_b_hat;

                    // A single NaN or infinite step makes maxStep non-finite, and the check below
                    // then stops the iteration.
                    maxStep = Math.Max( Math.Abs( delta_b_hat ), maxStep );
                    maxCoefficient = Math.Max( maxCoefficient, Math.Abs( next_b_elem ) );

                    // update with next value
                    b_hat[i] = next_b_elem;
                }

                // Check to make sure the maximum difference is not an infinity
                if ( !IsNumber( maxStep ) )
                {
                    scaleEstimatingEquationsFailed = true;
                    calcMessage_ = String.Format( "b^ has an infinite value." );
                    break;
                }

                // Check for Convergence

                // The test is relative. The largest absolute step is compared with Tolerance times
                // the largest absolute new coefficient. For example, with coefficients near 200 and a
                // tolerance of 1e-8, a step below 2e-6 counts as converged. When every coefficient is
                // zero, maxCoefficient is 0 and this test cannot pass. The loop then runs until a later
                // step moves some coefficient away from zero.
                if ( maxStep < Tolerance * maxCoefficient )
                {
                    // Converged!
                    break;
                }

                // Compute the next estimated probability, and weight

                for ( int i = 0; i < newGammaHat.Length; ++i )
                {
                    // The probabilities and weights are refreshed only after the convergence test,
                    // so the returned b_hat was never used to recompute W. XTWX_ therefore holds
                    // the information matrix from the step before the last.
                    var gamma = LogisticRegression<NewtonRaphsonParameterCalc>.LogisticFunction( b_hat, X.Row( i ) );
                    newGammaHat[i] = gamma;
                    // The weight p(1 - p) is at most 0.25, which is reached at p = 0.5. It falls
                    // toward 0 as a fitted probability nears 0 or 1.
                    W[i] = gamma * (1.0 - gamma);
                }
            } // For iterate

            // A failed rank-deficient solve inside the loop clears isGood_ without ending the
            // loop. In that case the result is not good even if the step sizes converged.
            if ( iter >= MaxIterations || scaleEstimatingEquationsFailed )
            {
                // Didn't converge

                isGood_ = false;

                if ( iter >= MaxIterations )
                {
                    // The text is appended so that an earlier message from the least squares
                    // fallback is kept.
                    calcMessage_ += "Failed to converge with tolerance.";
                }
            }
            // Iterations equals MaxIterations when the limit was hit. In that case Converged
            // reports false.
            Iterations = iter;
            SolutionChange = Xb_change;

            return b_hat;
        }

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new object that is a copy of this instance.
        /// </returns>
        public object Clone()
        {
            // The matrices and vectors are cloned so the copy does not share buffers with this
            // instance. The next call to CalculateParameters reallocates XTWX_ in any case.
            return new NewtonRaphsonParameterCalc(
                MaxIterations, Tolerance, FailIfNotFullRank )
            {
                isGood_ = this.isGood_,
                XTWX_ = this.XTWX_ == null ? null : (DoubleMatrix)this.XTWX_.Clone(),
                calcMessage_ = calcMessage_,
                Iterations = this.Iterations,
                SolutionChange = this.SolutionChange == null ? null : (DoubleVector)this.SolutionChange.Clone(),
            };
        }
        #endregion Methods

        #region Internal methods

        private static bool IsNumber( double value )
        {
            // Covers most of our bad value checking.
            return !(double.IsNaN( value ) || double.IsInfinity( value ));
        }

        private void estimateVarianceCovariance( DoubleMatrix X,
            DoubleVector weight, DoubleMatrix XTWX )
        {
            // Scales row r of X by its weight w_r, so X'(WX) = X'WX
            var XScaled = (DoubleMatrix)X.Clone();

            for ( int r = 0; r < XScaled.Rows; r++ )
                XScaled.Row( r ).Scale(weight[r]);

            // doing symmetric multiply

            NMathFunctions.TransposeProduct( X, XScaled, XTWX );
        }

        private bool computeXbChange( DoubleMatrix XTWX, DoubleVector XT_s, DoubleMatrix workingXTWX,
            ref DoubleVector Xb_change )
        {
            // LU factorization overwrites its input, so the factorization runs on a copy and XTWX
            // stays intact for the SVD fallback and for InformationMatrix. The copy assumes both
            // matrices have the same storage length.
            Array.Copy( XTWX.DataBlock.Data, workingXTWX.DataBlock.Data,
                XTWX.DataBlock.Data.Length );

            var pivots = new int[XTWX.Rows];
            var res = NMathKernel.Kernel.LUFactorization( workingXTWX.Rows, workingXTWX.Cols,
                workingXTWX.DataBlock, pivots );

            // A nonzero result means the factorization found a singular pivot or was given bad
            // input. Either way the code takes the rank-deficient path.
            if ( res == 0 )
            {
                // LUSolve writes its solution over the right-hand side in place, so the score
                // vector is copied into Xb_change first.
                Array.Copy( XT_s.DataBlock.Data, Xb_change.DataBlock.Data, XT_s.Length );

                // if we are full rank, we can use this much faster code
                var n = Xb_change.Length;
                res = NMathKernel.Kernel.LUSolve( n, 1, workingXTWX.DataBlock, n, pivots,
                    Xb_change.DataBlock, n );

                if ( res < 0 )
                {
                    throw new NMathException( String.Format(
                        "Illegal value in LUSolve (position {0}).", -res ) );
                }

                return true;
            }

            // Arriving here means calculation failure

            // if we specify that we want full rank, return false, and
            // let calling function handle this.
            //
            if ( failIfNotFullRank_ )
            {
                // Returning false makes the caller clear isGood_. This path only runs if the rank
                // check at entry passed but X'WX later became singular.
                calcMessage_ = "Add in a tag saying factor was not full rank.";
                isGood_ = false;
                return false;
            }

            // If not, we punt and use the general least squares solution by decompositing
            // XTWX.
            calcMessage_ = "New solution was not full rank, so we calculated using "
                + "the general least squares solution.";

            var svd = new DoubleSVDecomp( XTWX, false );
            // Singular values below eps * max(rows, cols) * largest singular value are treated as
            // zero. This is the same cutoff calculateRank uses.
            var tol = NMathFunctions.DoubleMachineEpsilon *
                Math.Max( svd.Rows, svd.Cols ) * NMathFunctions.MaxValue( svd.SingularValues );
            var leftVecs = svd.LeftVectors;
            for ( var i = 0; i < leftVecs.Cols; ++i )
            {
                var sv = svd.SingularValue( i );
                // Each left vector is scaled by the inverse of its singular value, and columns for
                // near-zero singular values are zeroed. The product below then forms the
                // pseudo-inverse V * S^+ * U'.
                leftVecs.Col( i ).Scale( (sv < tol) ? 0d : 1d / sv );
            }
            NMathFunctions.Product( svd.RightVectors, leftVecs, workingXTWX,
                ProductTransposeOption.TransposeSecond );
            // The result is the minimum-norm least squares step for (X'WX) delta = X'(Y - p).
            NMathFunctions.Product( workingXTWX, XT_s, Xb_change );

            return true;
        }

        private static int calculateRank( DoubleMatrix X )
        {
            var svd = new DoubleSVDecomp( X );
            var tol = NMathFunctions.DoubleMachineEpsilon *
                Math.Max( svd.Rows, svd.Cols ) * NMathFunctions.MaxValue( svd.SingularValues );
            // After truncation, the rank is the count of singular values at or above the
            // tolerance.
            svd.Truncate( tol );
            return svd.Rank;
        }

        #endregion
    }
}
