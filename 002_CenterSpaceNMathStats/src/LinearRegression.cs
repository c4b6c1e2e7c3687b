using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats {
  /// <summary>
  /// The result of a linear regression.
  /// </summary>
  [Serializable]
  public class LinearRegression : RegressionBase, ICloneable {
    /// <summary>The default regression calculation method.</summary>
    public static IRegressionCalculation DEFAULT_REGRESSION_CALCULATION = new QRRegressionCalculation();
    private DoubleVector yHat_;
    private DoubleVector residuals_;
    private double depStdDev_;
    private DoubleVector indStdDev_;
    private DoubleMatrix XTXInv_;
    private IRegressionCalculation regressionCalculator_ = new QRRegressionCalculation();
    /// <summary>
    /// Gets or sets a value indicating whether to check the data for NaN or Inf when setting
    /// the data and recalculating the parameters.
    /// </summary>
    /// <remarks>
    /// If the data contains a NaN or an Inf, then the regression will fail.
    /// Checking during data set up consumes a significant amount of time for large regressions, so
    /// you may want to disable checking once you know your data is good.
    /// </remarks>
    public bool CheckData { get; set; }
    /// <summary>
    /// Gets or sets a value indicating the regression calculation method to use.
    /// </summary>
    /// <remarks>
    /// The default value is <see cref="DEFAULT_REGRESSION_CALCULATION"/>
    /// </remarks>
    public IRegressionCalculation RegressionCalculator {
      get { return regressionCalculator_; }
      set { regressionCalculator_ = value; }
    }
    /// <summary>
    /// Constructs a default regression.
    /// </summary>
    public LinearRegression() {
      regressionData_ = new DoubleMatrix(rowResizeIncrement_, colResizeIncrement_);
      observationData_ = new DoubleVector(rowResizeIncrement_);
      DoubleMatrix A = new DoubleMatrix(0, 0);
      DoubleVector obs = new DoubleVector(0);
      SetRegressionData(A, obs);
      CheckData = true;
    }
    /// <summary>
    /// Constructs a regression from the specified data frame for a response variable at the
    /// corresponding observation index.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observationIndex">column index of the observation variable</param>
    public LinearRegression(DataFrame data, int observationIndex)
      : this(data, observationIndex, (IRegressionCalculation)DEFAULT_REGRESSION_CALCULATION.Clone()) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame for a response variable at the
    /// corresponding observation index.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observationIndex">column index of the observation variable</param>
    /// <param name="addIntercept">flag for whether to add an intercept to the regression</param>
    public LinearRegression(DataFrame data,
                            int observationIndex,
                            bool addIntercept)
      : this(data, observationIndex, addIntercept, (IRegressionCalculation)DEFAULT_REGRESSION_CALCULATION.Clone()) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame for a response variable at the
    /// corresponding observation index.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observationIndex">column index of the observation variable</param>
    /// <param name="regressionCalculator">regression calculation method to use</param>
    public LinearRegression(DataFrame data,
                            int observationIndex,
                            IRegressionCalculation regressionCalculator)
      : this(data, observationIndex, false, regressionCalculator) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame for a response variable at the
    /// corresponding observation index.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observationIndex">column index of the observation variable</param>
    /// <param name="addIntercept">flag for whether to add an intercept to the regression</param>
    /// <param name="regressionCalculator">regression calculation method to use</param>
    public LinearRegression(DataFrame data,
                            int observationIndex,
                            bool addIntercept,
                            IRegressionCalculation regressionCalculator)
      : this(data[new Subset(data.Rows), new Subset(data.Cols).Remove(observationIndex)],
             data[observationIndex],
             addIntercept,
             regressionCalculator) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame and observations.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observations">observation variable</param>
    public LinearRegression(DataFrame data,
                            IDFColumn observations)
      : this(data, observations, (IRegressionCalculation)DEFAULT_REGRESSION_CALCULATION.Clone()) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame and observations.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observations">observation variable</param>
    /// <param name="addIntercept">flag for whether to add an intercept to the regression</param>
    public LinearRegression(DataFrame data, IDFColumn observations, bool addIntercept)
      : this(data, observations, addIntercept, (IRegressionCalculation)DEFAULT_REGRESSION_CALCULATION.Clone()) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame and observations.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observations">observation variable</param>
    /// <param name="regressionCalculator">regression calculation method to use</param>
    public LinearRegression(DataFrame data, IDFColumn observations, IRegressionCalculation regressionCalculator)
      : this(data, observations, false, regressionCalculator) {
    }
    /// <summary>
    /// Constructs a regression from the specified data frame and observations.
    /// </summary>
    /// <param name="data"><see cref="DataFrame"/> containing the regression data</param>
    /// <param name="observations">observation variable</param>
    /// <param name="addIntercept">flag for whether to add an intercept to the regression</param>
    /// <param name="regressionCalculator">regression calculation method to use</param>
    public LinearRegression(DataFrame data,
                            IDFColumn observations,
                            bool addIntercept,
                            IRegressionCalculation regressionCalculator)
      : this(data.ToDoubleMatrix(), observations.ToDoubleVector(), addIntercept, regressionCalculator) {
    }
    /// <summary>
    /// Constructs a regression from the specified <see cref="DoubleMatrix"/> and
    /// <see cref="DoubleVector"/>.
    /// </summary>
    /// <param name="A">data for independent variables</param>
    /// <param name="obs">observations on the dependent variable</param>
    public LinearRegression(DoubleMatrix A, DoubleVector obs)
      : this(A, obs, (IRegressionCalculation)DEFAULT_REGRESSION_CALCULATION.Clone()) {
    }
    /// <summary>
    /// Constructs a regression from the specified <see cref="DoubleMatrix"/> and
    /// <see cref="DoubleVector"/>.
    /// </summary>
    /// <param name="A">data for independent variables</param>
    /// <param name="obs">observations on the dependent variable</param>
    /// <param name="regressionCalculator">regression calculation method to use</param>
    public LinearRegression(DoubleMatrix A, DoubleVector obs, IRegressionCalculation regressionCalculator)
      : this(A, obs, false, regressionCalculator) {
    }
    /// <summary>
    /// Constructs a regression from the specified <see cref="DoubleMatrix"/> and
    /// <see cref="DoubleVector"/>.
    /// </summary>
    /// <param name="A">data for independent variables</param>
    /// <param name="obs">observations on the dependent variable</param>
    /// <param name="addIntercept">flag for whether to add an intercept to the regression</param>
    public LinearRegression(DoubleMatrix A, DoubleVector obs, bool addIntercept)
      : this(A, obs, addIntercept, (IRegressionCalculation)DEFAULT_REGRESSION_CALCULATION.Clone()) {
    }
    /// <summary>
    /// Constructs a regression from the specified <see cref="DoubleMatrix"/> and
    /// <see cref="DoubleVector"/>.
    /// </summary>
    /// <param name="A">data for independent variables</param>
    /// <param name="obs">observations on the dependent variable</param>
    /// <param name="addIntercept">flag for whether to add an intercept to the regression</param>
    /// <param name="regressionCalculator">method to use in calculating the regression parameters</param>
    /// <exception cref="MismatchedSizeException"><paramref name="A"/> and
    /// <paramref name="obs"/> do not have the same number of rows.</exception>
    public LinearRegression(DoubleMatrix A,
                            DoubleVector obs,
                            bool addIntercept,
                            IRegressionCalculation regressionCalculator) {
      // The row counts must agree before anything is stored, because every later step pairs row i
      // of the matrix with observation i.
      if (A.Rows != obs.Length) {
        throw new MismatchedSizeException("Number of rows in A must equal length of obs.");
      }
      CheckData = true;
      // The calculator instance is kept, not copied; convenience constructors pass a fresh clone
      // of the default so instances never share calculator state.
      regressionCalculator_ = regressionCalculator;
      SetRegressionData(A, obs, addIntercept);
    }
    /// <summary>
    /// Deep copy used by Clone, so a copy can be refitted or have predictors removed without
    /// touching this instance.
    /// </summary>
    private LinearRegression(LinearRegression other)
      : base(other) {
      // Each copy gets its own calculator, because the calculator may hold state from its last fit
      // such as XTXInv.
      regressionCalculator_ = (IRegressionCalculation)other.regressionCalculator_.Clone();
      // These are unset until a fit runs: empty data, or data that failed the NaN check.
      yHat_ = (DoubleVector)other.yHat_?.Clone();
      residuals_ = (DoubleVector)other.residuals_?.Clone();
      depStdDev_ = other.depStdDev_;
      indStdDev_ = (DoubleVector)other.indStdDev_?.Clone();
      CheckData = other.CheckData;
    }
    /// <summary>Set up the regression with the specified <see cref="DataFrame"/> and observations.</summary>
    /// <remarks>
    /// <para>
    /// Sets the regression data and observations and recalculates the regression parameters. This
    /// method calls <see cref="RecalculateParameters"/>, so there's no need to call it separately.
    /// </para>
    /// </remarks>
    /// <param name="data">matrix of experimental data</param>
    /// <param name="observations">observed regression results for each row of data</param>
    /// <param name="addIntercept">flag indicating whether to add an intercept</param>
    public void SetRegressionData(DataFrame data, IDFColumn observations, bool addIntercept) {
      // Data frames are converted to a dense matrix and vector, and the matrix overload does all
      // validation and fitting.
      SetRegressionData(data.ToDoubleMatrix(), observations.ToDoubleVector(), addIntercept);
    }
    /// <summary>
    /// Set up the regression with the specified <see cref="DoubleMatrix"/> and
    /// <see cref="DoubleVector"/>.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Sets the regression data and observations and recalculates the regression parameters. This
    /// method calls <see cref="RecalculateParameters"/>, so there's no need to call it separately.
    /// </para>
    /// </remarks>
    /// <param name="A">matrix of experimental data</param>
    /// <param name="obs">observed regression results for each row of data</param>
    /// <param name="addIntercept">flag indicating whether to add an intercept</param>
    /// <exception cref="MismatchedSizeException"><paramref name="A"/> and
    /// <paramref name="obs"/> do not have the same number of rows.</exception>
    public void SetRegressionData(DoubleMatrix A, DoubleVector obs, bool addIntercept) {
      // Make sure the data is valid
      if (A.Rows != obs.Length) {
        throw new MismatchedSizeException("Number of rows in A must equal length of obs.");
      }
      // Figure out how much data to reserve so we don't have to resize and reallocate memory
      // unnecessarily.
      int reserveCols = A.Cols + colResizeIncrement_;
      // An explicit intercept reserves one extra column for the ones column; otherwise an
      // intercept is inferred only when the caller's first column is already all ones.
      if (addIntercept) {
        reserveCols++;
        hasIntercept_ = true;
      } else {
        hasIntercept_ = FirstColumnIsAllOnes(A);
      }
      // Storage is reallocated at the exact row count, with spare columns, so later fits of
      // similar width need not resize.
      regressionData_ = new DoubleMatrix(A.Rows, reserveCols);
      observationData_ = new DoubleVector(A.Rows);
      SetRegressionData(A, obs);
    }
    /// <summary>
    /// Recompute the regression parameters after changing the regression data.
    /// </summary>
    /// <inheritdoc select="returns exception" />
    public override void RecalculateParameters() {
      // An empty matrix cannot be fitted; the regression is marked not good, but the fitted
      // values, residuals and deviations are still reset below.
      if (regressionMatrix_.Rows > 0 && regressionMatrix_.Cols > 0) {
        if (regressionMatrix_.Rows != observations_.Length) {
          throw new MismatchedSizeException("Number of rows in RegressionMatrix must equal length of Observations.");
        }
        // The flag is set before the fit so that a numerical failure in the calculator can clear
        // it and record its message without the exception escaping.
        isGood_ = true;
        try {
          // The calculator is passed the matrix, the observations and true, and it returns one
          // parameter per column of the regression matrix.
          parameters_ = regressionCalculator_.CalculateParameters(regressionMatrix_, observations_, true);
        } catch (NMathException ex) {
          isGood_ = false;
          errorMessage_ = ex.Message;
        }
      } else {
        isGood_ = false;
      }
      // Fitted values and residuals come only from a good fit; otherwise both are zero vectors of
      // the row length.
      if (isGood_) {
        yHat_ = regressionMatrix_ * parameters_;
        residuals_ = observations_ - yHat_;
      } else {
        yHat_ = new DoubleVector(regressionMatrix_.Rows);
        // Residuals and fitted values share the same zero vector here, so writing into one changes
        // the other.
        residuals_ = yHat_;
      }
      // Standard deviations are stored for the standardized coefficients, with one entry per
      // regression matrix column, including the intercept column.
      depStdDev_ = StatsFunctions.StandardDeviation(observations_);
      indStdDev_ = new DoubleVector(regressionMatrix_.Cols);
      for (int i = 0; i < regressionMatrix_.Cols; i++) {
        indStdDev_[i] = StatsFunctions.StandardDeviation(regressionMatrix_.Col(i));
      }
      // The cached inverse of X^T X is cleared so the XTXInv property rebuilds it for the new
      // data.
      XTXInv_ = null;
    }
    /// <summary>
    /// Validates, copies the data into reserved storage, adds the ones column when needed, and
    /// refits. Invalid input returns early with isGood_ false and an error message, leaving the
    /// previous matrices in place.
    /// </summary>
    private void SetRegressionData(DoubleMatrix regressionMatrix, DoubleVector observations) {
      // Make sure the data is valid
      if (CheckData) {
        // Make sure the observations are numeric
        for (int i = 0; i < observations.Length; i++) {
          double elt = observations[i];
          if (double.IsNaN(elt)) {
            isGood_ = false;
            errorMessage_ = string.Format("Observation {0} is not a number.", i);
            return;
          } else if (double.IsInfinity(elt)) {
            isGood_ = false;
            errorMessage_ = string.Format("Observation {0} is infinite.", i);
            return;
          }
        }
        // Make surer there are no NaN or Inf in the regression matrix
        if (!regressionMatrix.IsNumeric()) {
          isGood_ = false;
          errorMessage_ = string.Format("Regression matrix contains NaN or Inf.");
          return;
        }
        isGood_ = true;
      } else {
        isGood_ = true;
      }
      // One more column is needed only when an intercept is wanted and the data does not already
      // start with ones.
      int newCols = regressionMatrix.Cols;
      if (hasIntercept_) {
        if (!FirstColumnIsAllOnes(regressionMatrix)) {
          newCols++;
        }
      }
      // Check that we have enough storage space, and increase it if we don't
      if (regressionData_.Cols < newCols || regressionData_.Rows < regressionMatrix.Rows) {
        // Increase the number of columns
        int newResizeCol = (regressionData_.Cols > newCols) ?
           regressionData_.Cols :
           newCols + colResizeIncrement_;
        // Increase the number of rows
        int newResizeRow = (regressionData_.Rows > regressionMatrix.Rows) ?
           regressionData_.Rows :
           regressionMatrix.Rows + rowResizeIncrement_;
        // Grows storage with headroom, for example 10 rows with an increment of 5 gives 15, and
        // ResizeAndClear discards the old contents, which are rewritten below anyway.
        regressionData_.ResizeAndClear(newResizeRow, newResizeCol);
      } // End of resizing block

      // Re-allocate observationData_ if necessary
      if (regressionMatrix.Rows > observationData_.Length) {
        observationData_.ResizeAndClear(regressionMatrix.Rows);
      }
      // The message is cleared only after validation passes, so a validation error message
      // survives the early return.
      errorMessage_ = "";
      if (regressionMatrix.Rows > 0 && regressionMatrix.Cols > 0 && isGood_) {
        // Set slices for the new regression matrix
        regMatRowSlice_ = new Slice(0, regressionMatrix.Rows, 1);
        if (hasIntercept_ && !FirstColumnIsAllOnes(regressionMatrix)) {
          // If it's supposed to have an intercept, and the data isn't already augmented with it.
          Slice rms = new Slice(1, regressionMatrix.Cols);
          // Column 0 is set to 1 in the active rows, and the caller's data is shifted one column
          // to the right.
          DoubleVector ones = regressionData_.Col(0).Set(regMatRowSlice_, 1);
          regressionData_[regMatRowSlice_, rms] = regressionMatrix;
          regMatColSlice_ = new Slice(0, regressionMatrix.Cols + 1, 1);
        } else {
          regMatColSlice_ = new Slice(0, regressionMatrix.Cols, 1);
          // Without an added intercept, the reserved buffer is replaced by a copy of the caller's
          // matrix, which drops the spare columns.
          regressionData_ = (DoubleMatrix)regressionMatrix.Clone();
        }
        // Extract matrix and vector with correct dimensions for their data
        regressionMatrix_ = regressionData_[regMatRowSlice_, regMatColSlice_];
        // Observations are copied into owned storage, so later changes to the caller's vector do
        // not affect this regression.
        observationData_[regMatRowSlice_] = observations;
        observations_ = observationData_[regMatRowSlice_];
        RecalculateParameters();
      } else {
        // Zero rows, zero columns or invalid data leave an empty model with no parameters.
        isGood_ = false; // The regression is no good.
        regressionMatrix_ = new DoubleMatrix(0, 0);
        observations_ = new DoubleVector(0);
        parameters_ = new DoubleVector(0);
      }
    }
    /// <summary>
    /// Gets the inverse of X^T X computed from the regression matrix.
    /// </summary>
    internal DoubleMatrix XTXInv {
      get {
        // The inverse is computed lazily and cached until the next recalculation. The calculator's
        // own copy is preferred, and an LU factorization of X^T X is the fallback.
        if (XTXInv_ == null) {
          if (regressionCalculator_.XTXInvAvailable) {
            XTXInv_ = regressionCalculator_.XTXInv;
          } else {
            DoubleLUFact lu = new DoubleLUFact(NMathFunctions.TransposeProduct(regressionMatrix_, regressionMatrix_));
            // A singular X^T X means collinear columns; an exception is thrown here rather than
            // returning a meaningless inverse.
            if (lu.IsSingular) {
              throw new SingularMatrixException("Independent variables are not linearly independent.");
            }
            XTXInv_ = lu.Inverse();
          }
        }
        return XTXInv_;
      }
    }

    /// <summary>
    /// The regression's externally studentized residuals.
    /// </summary>
    /// <returns>Null if the current regression isn't good, otherwise a <see cref="DoubleVector"/>
    /// containing the result of the calculation.</returns>
    public DoubleVector GetStudentizedResiduals() {
      if (!IsGood) {
        return null;
      }
      DoubleVector hii = CalculateHat();
      double SSE = NMathFunctions.Dot(Residuals, Residuals);
      DoubleVector results = new DoubleVector(residuals_.Length);
      // There is one fewer degree of freedom than for the variance, because observation i is left
      // out: 1/(n - p - 1). This gives a division by zero when n = p + 1.
      double deg = 1.0 / (NumberOfObservations - NumberOfParameters - 1);
      for (int i = 0; i < results.Length; i++) {
        double hi = hii[i];
        double ri = residuals_[i];
        // The ei vector
        double ei = Math.Sqrt((SSE - ri * ri / (1 - hi)) * deg);
        // A leverage h_i of 1 makes 1 - h_i zero, so the result is infinite or NaN for that point.
        results[i] = ri / (ei * Math.Sqrt(1 - hi));
      }
      return results;
    }

    /// <summary>
    /// The regression's residuals divided by the standard deviation of residuals.
    /// </summary>
    /// <returns>Null if the current regression isn't good, otherwise a <see cref="DoubleVector"/>
    /// containing the result of the calculation.</returns>
    public DoubleVector GetStandardizedResiduals() {
      if (!IsGood) {
        return null;
      }
      DoubleVector hii = CalculateHat();
      // The internal studentization uses sqrt(SSE/(n - p)) for every point, unlike the
      // leave-one-out scale above.
      double sd = NMathFunctions.Sqrt(Variance);
      DoubleVector results = new DoubleVector(residuals_.Length);
      for (int i = 0; i < residuals_.Length; i++) {
        // Dividing by sqrt(1 - h_i) corrects for the smaller residual variance at high-leverage
        // points.
        results[i] = residuals_[i] / (sd * Math.Sqrt(1 - hii[i]));
      }
      return results;
    }
    /// <summary>
    /// A vector containing the diagonal of the Hat matrix used in calculation of <see cref="GetStandardizedResiduals"/>
    /// Calculated this way for efficiency.
    /// </summary>
    /// <returns>The diagonal of the Hat matrix of the regression.</returns>
    private DoubleVector CalculateHat() {
      // Let P = X(X'X)^-1 be the Hat matrix. P_i is ith row of Hat matrix.
      DoubleMatrix P = RegressionMatrix * XTXInv;

      // Let x_i be the ith row of the matrix X. Then the ith element of the
      // diagonal of P is found by P_i * x'_i which is a dot product, since dim(x_i) = dim(P_i)
      DoubleVector hii = new DoubleVector(RegressionMatrix.Rows);
      for (int i = 0; i < hii.Length; i++) {
        // Only the diagonal X_i (X^T X)^-1 X_i^T is needed, which costs one dot product per row
        // instead of forming the full n-by-n hat matrix.
        hii[i] = NMathFunctions.Dot(P.Row(i), RegressionMatrix.Row(i));
      }
      return hii;
    }
    /// <summary>
    /// Builds a copy of the current instance.
    /// </summary>
    /// <returns>A copy of the current instance.</returns>
    public object Clone() {
      return new LinearRegression(this);
    }
    /// <summary>
    /// Gets the standardized coefficient of the parameter at the specified index.
    /// </summary>
    /// <param name="index">parameter index</param>
    /// <returns>the parameter scaled by the ratio of the standard deviations of the
    /// independent and dependent variables</returns>
    internal double GetStandardizedCoefficient(int index) {
      // Scales beta_i by sd(x_i)/sd(y). An intercept column of ones has zero deviation, so its
      // standardized coefficient is 0, and a constant y divides by zero.
      return parameters_[index] * (indStdDev_[index] / depStdDev_);
    }
    /// <summary>
    /// Matrix inverse of X^T X, which is the Fisher Information Matrix,
    /// and also the covariance matrix of parameters (up to a constant factor);
    /// </summary>
    public DoubleMatrix CovarianceMatrix {
      get {
        DoubleMatrix XTXinv = null;
        // The inverse is recomputed on every call instead of using the XTXInv cache.
        if (regressionCalculator_.XTXInvAvailable) {
          XTXinv = regressionCalculator_.XTXInv;
        } else {
          DoubleLUFact lu = new DoubleLUFact(NMathFunctions.TransposeProduct(regressionMatrix_, regressionMatrix_));
          if (lu.IsSingular) {
            throw new SingularMatrixException("Regressors are not linearly independent.");
          }
          XTXinv = lu.Inverse();
        }
        // Scale works in place, so the returned matrix is Variance * (X^T X)^-1.
        XTXinv.Scale(this.Variance);
        return XTXinv;
      }
    }
    /// <summary>Gets the residuals of the regression.</summary>
    public DoubleVector Residuals {
      get {
        return residuals_;
      }
    }
    /// <summary>Gets the variance of the residuals of the regression.</summary>
    public double Variance {
      get {
        DoubleVector res = Residuals;
        // The residual variance uses n - p degrees of freedom, where p counts the intercept
        // column, for example an SSE of 12 with n = 10 and p = 4 gives 2.
        return NMathFunctions.Dot(res, res) / (NumberOfObservations - NumberOfParameters);
      }
    }
    /// <summary>
    /// Parameter estimates for use in Significance Tests and Confidence Intervals,
    /// mostly for direct use in GUI applications.
    /// </summary>
    /// <remarks>
    /// <para>
    /// This function is really only intended to create aggregate objects that can be used to create
    /// e.g. DoubleGridViews of the values which a user might want to see when
    /// the software does, and it is very inefficient to aggregate the data each
    /// time so it isn't done by default.
    /// </para>
    /// </remarks>
    public LinearRegressionParameter[] ParameterEstimates {
      get {
        LinearRegressionParameter[] theResult = new LinearRegressionParameter[NumberOfParameters];
        for (int i = 0; i < NumberOfParameters; i++) {
          // Each estimate keeps a reference to this regression and its index, and the objects are
          // rebuilt on every get.
          theResult[i] = new LinearRegressionParameter(this, i);
        }
        return theResult;
      }
    }
    /// <summary>Calculate variance inflation factor for each data column.</summary>
    public DoubleVector VarianceInflationFactors() {
      DoubleVector theResult = new DoubleVector(NumberOfPredictors);
      for (int i = 0; i < NumberOfPredictors; i++) {
        theResult[i] = VarianceInflationFactor(i);
      }
      return theResult;
    }
    /// <summary>Calculate variance inflation factor for the ith column of data.</summary>
    public double VarianceInflationFactor(int i) {
      // The auxiliary regression works on a clone, so removing predictor i never changes this
      // model.
      LinearRegression auxReg = (LinearRegression)this.Clone();
      auxReg.RemovePredictor(i);
      // Use the clone to calculate RSqr and set r
      LinearRegression ardClone = auxReg;
      // Set data and recalcualte -> accounts for intercept correctly
      ardClone.SetRegressionData(ardClone.PredictorMatrix, this.PredictorMatrix.Col(i), true);
      LinearRegressionAnova anova = new LinearRegressionAnova(ardClone);
      // The VIF is 1/(1 - R^2); for example, an R^2 of 0.8 gives 5. An R^2 of 1, meaning perfect
      // collinearity, gives infinity.
      double r = 1 / (1 - anova.RSquared);
      return r;
    }
    #region Convenience
    /// <summary>Predicted values for y based on this linear regression.</summary>
    /// <remarks>
    /// <para>Predicted values can be viewed as the fitted values for points in the same space as
    /// the observations. These are sometimes plotted against observations to evaluate the regression.
    /// </para>
    /// </remarks>
    public DoubleVector PredictedObservations(DoubleMatrix A) {
      if (NumberOfPredictors == 0) {
        // A model with no predictors predicts its single parameter for every row.
        return new DoubleVector(A.Rows, parameters_[0]);
      }
      // A holds predictor values only, without the ones column; the intercept is added separately
      // below.
      if (A.Cols != NumberOfPredictors) {
        throw new MismatchedSizeException(
          "A has {0} columns, should have {1} columns.", A.Cols, NumberOfPredictors);
      }
      DoubleVector result;
      if (hasIntercept_) {
        // Parameter 0 is the intercept, so the remaining parameters line up with A's columns.
        result = A * parameters_[new Range(1, Position.End)]; // No intercept parameter
        for (int i = 0; i < result.Length; i++) {
          result[i] += parameters_[0];
        }
      } else { // No intercept parameter
        result = A * parameters_;
      }
      return result;
    }
    /// <summary>
    /// Gets the predicted value of the observation given the specified independent variable and the
    /// current linear regression.
    /// </summary>
    /// <param name="x">independent variable</param>
    /// <returns>predicted value of an observation</returns>
    public double PredictedObservation(DoubleVector x) {
      if (NumberOfPredictors == 0) {
        return parameters_[0];
      }
      if (x.Length != NumberOfPredictors) {
        throw new MismatchedSizeException(
          "x is length {0}, should be length {1}.", x.Length, NumberOfPredictors);
      }
      double yv;
      if (hasIntercept_) {
        yv = NMathFunctions.Dot(x, parameters_[new Range(1, Position.End)]); // first parameter is intercept.
        yv += parameters_[0];
      } else { // No intercept parameter
        yv = NMathFunctions.Dot(x, parameters_);
      }
      return yv;
    }
    /// <summary>
    /// PredictionInterval gets a prediction interval for the regression fit
    /// that contains at least the specified percentage of the distribution.
    /// </summary>
    /// <param name="x">a data value</param>
    /// <param name="confidenceLevel">percentage of the distribution to include</param>
    /// <returns>prediction interval containing the specified percentage</returns>
    public Interval PredictionInterval(DoubleVector x, double confidenceLevel) {
      DoubleVector xv = null;
      if (hasIntercept_) {
        // The intercept position is prepended with 1 so that xv matches the columns of X^T X.
        xv = new DoubleVector(x.Length + 1);
        xv[0] = 1;
        xv[new Range(1, Position.End, 1)] = x;
      } else { xv = x; }
      // calculate t alpha (inverse t distribution)
      TDistribution tdf = new TDistribution(NumberOfObservations - NumberOfParameters);
      // This is sqrt(1 + x^T (X^T X)^-1 x), the standard error factor of a new observation at x.
      double v = Math.Sqrt(1 + NMathFunctions.Dot(xv, XTXInv * xv));
      // The upper-tail quantile is positive, so yHat - res is the lower bound.
      double tval = tdf.InverseCDF((1 + confidenceLevel) / 2);
      double res = Math.Sqrt(this.Variance) * v * tval;
      double yHat = PredictedObservation(x);
      return new Interval(yHat - res, yHat + res, Interval.Type.Closed);
    }
    #endregion
  }
}
