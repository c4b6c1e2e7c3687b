using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats {
  /// <summary>
  /// Creates an analysis of variance object for a regression model.
  /// </summary>
  [Serializable]
  public class LinearRegressionAnova : ICloneable {
    private double regressionSumOfSquares_;
    private double residualSumOfSquares_;
    private int modelDegreesOfFreedom_;
    private int errorDegreesOfFreedom_;
    private double rSqr_;
    private double adjRsqr_;
    private double meanSquaredResidual_;
    private double meanSquaredRegression_;
    private double fStatistic_;
    #region Properties
    /// <summary>
    /// Gets the sum of squares due to regression.
    /// </summary>
    public double RegressionSumOfSquares {
      get {
        return regressionSumOfSquares_;
      }
    }
    /// <summary>
    /// Gets the error sum of squares.
    /// </summary>
    public double ResidualSumOfSquares {
      get {
        return residualSumOfSquares_;
      }
    }
    /// <summary>
    /// Gets the degrees of freedom due to the model.
    /// </summary>
    public int ModelDegreesOfFreedom {
      get {
        return modelDegreesOfFreedom_;
      }
    }
    /// <summary>
    /// (Nominal) RSqr value.
    /// </summary>
    public double RSquared {
      get {
        return rSqr_;
      }
    }
    /// <summary>
    /// Adjusted RSqr value.
    /// </summary>
    public double AdjustedRsquared {
      get {
        return adjRsqr_;
      }
    }
    /// <summary>
    /// Gets the error mean square.
    /// </summary>
    public double MeanSquaredResidual {
      get {
        return meanSquaredResidual_;
      }
    }
    /// <summary>
    /// Gets the regression mean square.
    /// </summary>
    public double MeanSquaredRegression {
      get {
        return meanSquaredRegression_;
      }
    }
    /// <summary>
    /// Gets the F-value for the F-test of the null hypothesis that parameters are zero.
    /// </summary>
    public double FStatistic {
      get {
        return fStatistic_;
      }
    }
    /// <summary>
    /// Gets the p-value for the F-test of the null hypothesis that parameters are zero.
    /// </summary>
    public double FStatisticPValue {
      get {
        // With zero model or error degrees of freedom, the F distribution is undefined, so the
        // p-value is reported as NaN.
        if (modelDegreesOfFreedom_ == 0 || errorDegreesOfFreedom_ == 0) {return double.NaN;}
        FDistribution fdf = new FDistribution(modelDegreesOfFreedom_, errorDegreesOfFreedom_);
        return 1 - fdf.CDF(fStatistic_);
      }
    }
    /// <summary>
    /// Gets the critical value for the F-test of the null hypothesis of the regression.
    /// </summary>
    /// <param name="alpha">significance level</param> 
    public double FStatisticCriticalValue(double alpha) {
      FDistribution fdf = new FDistribution(modelDegreesOfFreedom_, errorDegreesOfFreedom_);
      // The upper-alpha quantile; for example, an alpha of 0.05 returns the 95th percentile of
      // F(model df, error df).
      return fdf.InverseCDF(1 - alpha);
    }
    /// <summary>
    /// Gets the degrees of freedom for the error.
    /// </summary>
    public int ErrorDegreesOfFreedom {
      get {
        return errorDegreesOfFreedom_;
      }
    }
    #endregion
    #region Construction
    /// <summary>
    /// Constructs a <see cref="LinearRegressionAnova"/> based on a regression
    /// matrix, parameters, and observations.
    /// </summary>
    /// <param name="regressionMatrix">the regression matrix</param>
    /// <param name="parameters">the regression parameters</param>
    /// <param name="observations">the regression observations</param>
    /// <param name="weights">optional weights for the regression</param>
    /// <exception cref="InvalidArgumentException"> if the dim of data and observations aren't equal
    /// or if the dim of data and parameters aren't equal.</exception>
    public LinearRegressionAnova(DoubleMatrix regressionMatrix,
                                 DoubleVector parameters,
                                 DoubleVector observations,
                                 DoubleVector weights = null) {
      int dataColumns = regressionMatrix.Cols;
      int obsCount = observations.Length;
      if (regressionMatrix.Rows != obsCount) {
        throw new InvalidArgumentException(
          String.Format("Observation length {0}, should equal number of rows in data ({1}).",
          obsCount, regressionMatrix.Rows));
      }
      if (regressionMatrix.Cols != parameters.Length) {
        throw new InvalidArgumentException(
          String.Format("Parameter length {0}, should equal number of columns in data ({1}).",
          parameters.Length, regressionMatrix.Cols));
      }
      if (weights != null) {
        if (weights.Length != observations.Length) {
          throw new InvalidArgumentException(
            String.Format("Weights length {0}, should equal the observations length ({1}).",
            weights.Length, observations.Length));
        }
      }
      DoubleVector predicted = regressionMatrix * parameters;
      // The intercept is inferred from the data itself, so a matrix whose first column is all ones
      // is treated as centered.
      var hasIntercept = LinearRegression.FirstColumnIsAllOnes(regressionMatrix);
      // ssModel
      RegressionSoS(regressionMatrix, observations, predicted, hasIntercept, weights);
      // ssResidual
      ResidualSoS(regressionMatrix, observations, predicted, weights);
      // model degrees of freedom
      if (hasIntercept) {
        // The intercept column is not counted as a model degree of freedom; for example, 3 columns
        // with an intercept give 2.
        modelDegreesOfFreedom_ = dataColumns - 1;
      } else {
        modelDegreesOfFreedom_ = dataColumns;
      }
      // This is n - p, counting every column; for example, 20 observations and 3 columns give 17.
      // Zero makes the mean squares divide by zero.
      errorDegreesOfFreedom_ = obsCount - dataColumns;
      // nominal R-squared
      double ssTotal = regressionSumOfSquares_ + residualSumOfSquares_;
      rSqr_ = regressionSumOfSquares_ / ssTotal;
      // adjusted R-squared
      double c = (double)(obsCount - 1) / errorDegreesOfFreedom_;
      adjRsqr_ = 1 - (residualSumOfSquares_ / ssTotal) * c;
      // mse
      meanSquaredResidual_ = residualSumOfSquares_ / errorDegreesOfFreedom_;
      // msr
      meanSquaredRegression_ = regressionSumOfSquares_ / modelDegreesOfFreedom_;
      // Fisher F-test statistic
      fStatistic_ = meanSquaredRegression_ / meanSquaredResidual_;
    }
    /// <summary>
    /// Constructs a <see cref="LinearRegressionAnova"/> based on a 
    /// <see cref="LinearRegression"/>.
    /// </summary>
    /// <param name="lr">a linear regression</param>
    public LinearRegressionAnova(LinearRegression lr) : this(lr.RegressionMatrix, 
                                                           lr.Parameters, 
                                                           lr.Observations) {
    }
    /// <summary>
    /// Used only by Clone, which fills every field directly.
    /// </summary>
    private LinearRegressionAnova() {
    }
    #region ICloneable Members
    /// <summary>
    /// Builds a copy of the current instance.
    /// </summary>
    /// <returns>A copy of the current instance.</returns>
    public object Clone() {
      LinearRegressionAnova anova = new LinearRegressionAnova();
      anova.regressionSumOfSquares_ = this.regressionSumOfSquares_;
      anova.residualSumOfSquares_ = this.residualSumOfSquares_;
      anova.modelDegreesOfFreedom_ = this.modelDegreesOfFreedom_;
      anova.errorDegreesOfFreedom_ = this.errorDegreesOfFreedom_;
      anova.rSqr_ = this.rSqr_;
      anova.adjRsqr_ = this.adjRsqr_;
      anova.meanSquaredResidual_ = this.meanSquaredResidual_;
      anova.meanSquaredRegression_ = this.meanSquaredRegression_;
      anova.fStatistic_ = this.fStatistic_;
      return anova;
    }
    #endregion
    #endregion
    #region Private methods
    // Regression Sum of Squares
    private void RegressionSoS(LinearRegression lr) { 
      // Calculate fitted values based on the predictors
      DoubleVector yhat = lr.PredictedObservations(lr.PredictorMatrix);
      if (lr.HasInterceptParameter) {
        // Without an intercept, the sum of squares is uncentered, measured about zero.
        regressionSumOfSquares_ = NMathFunctions.SumOfSquares(yhat - NMathFunctions.Mean(lr.Observations));
      } else {
        regressionSumOfSquares_ = NMathFunctions.Sum(yhat * yhat);
      } 
    }
    private void RegressionSoS(DoubleMatrix dataMatrix, 
                               DoubleVector observations,
                               DoubleVector predicted,
                               bool hasIntercept,
                               DoubleVector weights = null) {
      if (hasIntercept) {
        if (weights == null) {
          regressionSumOfSquares_ = NMathFunctions.SumOfSquares(predicted - NMathFunctions.Mean(observations));
        } else {
          // The weighted mean of the observations is sum(w*y)/sum(w); for example, weights 1 and 3
          // on the values 2 and 6 give 5.
          double wmean = NMathFunctions.Sum(weights * observations) / NMathFunctions.Sum(weights);
          DoubleVector dev = predicted - wmean;
          regressionSumOfSquares_ = 0;
          for (int i = 0; i < dev.Length; i++) {
            regressionSumOfSquares_ += weights[i] * dev[i] * dev[i];
          }
        }
      } else {
        // Without an intercept the fit is measured about zero, so the raw sum of squared fitted
        // values is used.
        regressionSumOfSquares_ = NMathFunctions.Sum(predicted * predicted);
      }
    }
    // Residual sum of squares
    private void ResidualSoS(LinearRegression lr) {
      DoubleVector res = lr.Residuals;
      residualSumOfSquares_ = 0;
      for (int i = 0; i < res.Length; i++) {
        residualSumOfSquares_ += res[i] * res[i];
      }
    }

    private void ResidualSoS(DoubleMatrix dataMatrix,
                             DoubleVector observations,
                             DoubleVector predicted,
                             DoubleVector weights = null) {
      residualSumOfSquares_ = 0;
      for (int i = 0; i < observations.Length; i++) {
        double dev = observations[i] - predicted[i];
        if (weights != null) {
          // Each squared deviation is scaled by its weight, consistent with the weighted model sum
          // above.
          residualSumOfSquares_ += weights[i] * dev * dev;
        } else {
          residualSumOfSquares_ += dev * dev;
        }
      }
    }
    #endregion
  }
}
