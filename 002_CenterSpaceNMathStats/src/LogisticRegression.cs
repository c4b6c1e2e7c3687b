using System;
using System.Collections.Generic;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  // This class supports the special realization of GeneralizedLinearModel 
  // where the link function is the logit link.  In this case the inverse of the
  // link function is positive for all x in R.  We use the formalism of 
  // generalized linear models.  
  //
  // The components of a generalized linear model are 
  //
  // 1. A distribution function from the natural exponential family.
  //
  // 2. A linear predictor eta = A * b, where A is the matrix for the linear 
  //    equations and b is the vector of parameters.
  //
  // 3. A link function L(x)
  //
  // In logistic regression these components are as follows.  
  //
  // 1. The distribution function is the bernoulli distribution function.  
  //    Suppose that we experiment n times and that the observation values or
  //    the r_i's are either 0 or 1
  //
  //       P(r_1,r_2,...,r_3) = p^r_1*(1-p)^r_1*...*p^r_n(1-p)^r_n
  //                          = p^t*(1-p)^(n-t)                     (1) 
  // where t is the number of values in 1,2,...,n for which r_i = 1.
  // The probability distribution (1) is the bernoulli distribution function
  // Expressed as a function of the parameter for the logistic model p(x) it
  // is
  //
  // B(x) = p(x)^r*(1-p(x))^(1-r)
  //
  // where r = 1 or 0.
  //
  // 2. The linear predictor is of the form p(x) = Sum(x_j*b_j,j=0,..,m) where
  //    x_0 is 1 if an intercept parameter is included in the calculations, and
  //    where the x_j's are derived from independent variables.  The x's may
  //    for example be a function of one independent variable, t, that is
  //    x_j = t^j Often we drive the x's from dummy variables in the case where
  //    we classify the data by other categorical variables.  
  // 3. In logistic regression the logit link function is
  //
  //    L(p) = log(p/(1-p)) = Sum(x_j*b_j, j = 0,1,...,m) = x^Tb
  //    where x^T means the transpose of x.  Hence Exp[L(p)] = Exp[x^Tb] =
  //    Exp[p/(1-p)] or
  //                   p = (1-p)L(x), Hence p(x) = L(x)/(1+L(x)).
  // Notice that p(x) is always positive.
  //
  // Note that p(x) is the probablity that the bernoulli random variable is 1.
  //
  // These are the basic mathematical considerations that went into the 
  // construction of this class.  
  //
  // See N. R. Drapper and H. Smith (1998), Applied Regression Analysis, 3rd
  // Edition, John Wiley & Sons.
  [Serializable]
  public class LogisticRegression<ParameterCalc> : RegressionBase, ICloneable
    where ParameterCalc : ILogisticRegressionCalc, new ()
  {
    #region Constructors

    /// <summary>
    /// The buffers are preallocated with the resize increments so that later data loads within that
    /// size need no reallocation. The empty matrix then leaves the model with no parameters and
    /// isGood_ false.
    /// </summary>
    public LogisticRegression() 
    {
      regressionData_ = 
        new DoubleMatrix(rowResizeIncrement_, colResizeIncrement_);

      observationData_ = 
        new DoubleVector(rowResizeIncrement_);

      this.SetRegressionData(new DoubleMatrix(0, 0), false, new List<bool>(0));
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="A">The independent data values of the regression.</param>
    /// <param name="obs">The successful data values of the regression.</param>
    /// <param name="addIntercept">
    /// If addIntercept is true, then an initial column of ones is included in
    /// the regression data, represents the intercept term.  Note that if the first
    /// A_matrix column contains all ones then addIntercept is ignored and no
    /// extra column is added.</param>
    public LogisticRegression(DoubleMatrix A, IList<bool> obs, bool addIntercept) :
      this(A, obs, addIntercept, new ParameterCalc()) {}

    public LogisticRegression(DoubleMatrix A, IList<bool> obs, bool addIntercept, ParameterCalc parameterCalculator)
    {
      // The check runs before any state is set, so a mismatched pair never reaches
      // SetRegressionData.
      if ( A.Rows != obs.Count )
      {
        throw new MismatchedSizeException(
          "The number of observations is not equal to the number of rows in the data matrix.");
      }

      parameterCalculator_ = parameterCalculator;

      this.SetRegressionData(A, obs, addIntercept);
    }

    public LogisticRegression(DoubleMatrix A, DoubleVector obs, Predicate<double> obsPred, bool addIntercept) :
      this(A, obs, obsPred, addIntercept, new ParameterCalc()) 
    { }

    public LogisticRegression(DoubleMatrix A, DoubleVector obs, Predicate<double> obsPred, bool addIntercept, ParameterCalc parameterCalculator)
    {
      if ( A.Rows != obs.Length )
      {
        throw new MismatchedSizeException(
          "The number of observations is not equal to the number of rows in the data matrix.");
      }

      parameterCalculator_ = parameterCalculator;

      // Each raw observation is reduced to success or failure by the caller's predicate. For
      // example, with x => x > 0.5, the values 0.7 and 0.2 become true and false.
      List<bool> observations = new List<bool>(obs.Length);

      for (int i = 0; i < obs.Length; i++)
      {
        observations.Add(obsPred(obs[i]));
      }

      this.SetRegressionData(A, observations, addIntercept);
    }

    /// <summary>
    /// Constructs a logistic regression model where the model's parameter
    /// values are calulated with data from a dataframe.
    /// </summary>
    /// <param name="A">A data frame.</param>
    /// <param name="observationColIndex">The column index of the observations.</param>
    /// <param name="obsPredicate">This predicate determines whether or not observed values of 
    /// the dependent variable is counted as successes.</param>
    /// <param name="addIntercept">If addIntercept is true, an intercept 
    /// term is added to the model.</param>
    public LogisticRegression(DoubleMatrix A, int observationColIndex, Predicate<double> obsPredicate, bool addIntercept) :
      this(A, observationColIndex, obsPredicate, addIntercept, new ParameterCalc()) 
    { }

    /// <summary>
    /// Constructs a logistic regression model where the model's parameter
    /// values are calulated with data from a dataframe.
    /// </summary>
    /// <param name="A">A data frame.</param>
    /// <param name="observationColIndex">The column index of the observations.</param>
    /// <param name="obsPredicate">This predicate determines whether or not observed values of 
    /// the dependent variable is counted as successes.</param>
    /// <param name="addIntercept">If addIntercept is true, an intercept 
    /// term is added to the model.</param>
    /// <param name="parameterCalculator">Custom Parameter calculator.</param>
    /// <remarks>
    /// addIntercept - If addIntercept is true, then an initial column of ones is included in
    /// the regression data, represents the intercept term.  Note that if the first
    /// A_matrix column contains all ones in the first col.   
    /// The observationColIndex is the column index of the observations.  
    /// </remarks>
    public LogisticRegression(DoubleMatrix A, int observationColIndex, Predicate<double> obsPredicate, bool addIntercept, ParameterCalc parameterCalculator)
    {
      // The observation column is removed, and the remaining columns keep their order to form the
      // regression matrix. Index 0 and the last index are handled as single contiguous ranges, so
      // no copy is built for them.
      parameterCalculator_ = parameterCalculator;

      // Get all columns except for the observationCol.
      DoubleMatrix regressionMatrix = null;

      if ( observationColIndex == 0 )
      {
        Range regCols = new Range(1, Position.End);
        regressionMatrix = A[Range.All, regCols];
      }
      else if ( observationColIndex == A.Cols - 1 )
      {
        Range regCols = new Range(0, A.Cols - 2);
        regressionMatrix = A[Range.All, regCols];
      }
      else
      {
        // For an interior index, the two blocks on either side are copied next to each other. For
        // example, with 4 columns and index 1, column 0 goes to column 0 and columns 2..3 go to
        // columns 1..2.
        regressionMatrix = new DoubleMatrix(A.Rows, A.Cols - 1);

        Range r1 = new Range(0, observationColIndex - 1);
        Slice s1 = new Slice( 0, r1.NumElements );
        regressionMatrix[Slice.All,s1] = A[Range.All, r1];
        r1.Set(observationColIndex + 1, Position.End, 1);
        s1.Set(observationColIndex, r1.NumElements, 1);
        regressionMatrix[Slice.All,s1] = A[Range.All, r1];
      }

      List<bool> observations = new List<bool>(A.Rows);

      // The observations are read from the original matrix A, not from regressionMatrix, because
      // the column index refers to A.
      for ( int i = 0; i < A.Rows; i++)
      {
        observations.Add(obsPredicate(A[i,observationColIndex]));
      }

      this.SetRegressionData(regressionMatrix, observations, addIntercept);
    }

    internal LogisticRegression(LogisticRegression<ParameterCalc> lr) : base (lr) 
    {
      // The calculator is cloned so that the copy and the original never share calculation state.
      parameterCalculator_ = (ParameterCalc)lr.parameterCalculator_.Clone(); 

      if ( lr.parameterCovarianceMatrix_ != null )
      {
        parameterCovarianceMatrix_ =
           (DoubleMatrix)lr.parameterCovarianceMatrix_.Clone();
      }

      if ( parameterEstimates_ != null )
      {
        parameterEstimates_ = new LogisticRegressionParameter<ParameterCalc>[ lr.parameterEstimates_.Length ];
        for ( int i = 0; i < lr.parameterEstimates_.Length; i++ )
        {
          parameterEstimates_[ i ] =
             (LogisticRegressionParameter<ParameterCalc>)lr.parameterEstimates_[ i ].Clone();
        }
      }
    }
    #endregion

    #region Public Properties

    /// <summary>
    /// An array of LogisticRegressionParameter objects.  There is one for
    /// each parameter in the model.
    /// </summary>
    public LogisticRegressionParameter<ParameterCalc>[] ParameterEstimates
    {
      get
      {
        // Estimates are built lazily, one wrapper per entry of parameters_. RecalculateParameters
        // nulls this array, so the wrappers always match the current parameters.
        if ( parameterEstimates_ == null )
        {
          parameterEstimates_ =
            new LogisticRegressionParameter<ParameterCalc>[ parameters_.Length ];
          for ( int i = 0; i < parameters_.Length; i++ )
          {
            parameterEstimates_[ i ] =
              new LogisticRegressionParameter<ParameterCalc>( this, i );
          }
        }
        return parameterEstimates_;
      }
    }

    /// <summary>
    /// The covariance matrix of the parameters.
    /// </summary>
    /// <remarks>
    /// If the square of the residual standard deviation is Q_res and the
    /// jacobian matrix is J then the covariance matrix of the parameters is
    /// Q_res * inv(transpose(J) * J) and the parameter standard errors are the
    /// square roots of the diagonal elements of the covariance matrix.
    /// </remarks>
    public DoubleMatrix ParameterCovarianceMatrix
    {
      get
      {
        // The covariance is the inverse of the calculator's information matrix, cached after the
        // first success. If the calculator has no information matrix, null is returned.
        if ( parameterCovarianceMatrix_ == null )
        {
          DoubleMatrix infoMatrix = parameterCalculator_.InformationMatrix;
          if ( infoMatrix != null )
          {
            // The covariance matrix is the inverse of the information
            // matrix.
            //
            // The matrix may be noninvertible in many simple
            // logistic regression situations.  In those cases we catch
            // the exception, leave the result null and rethrow.
            try
            {
              parameterCovarianceMatrix_ =
                NMathFunctions.Inverse(infoMatrix);
            }
            catch(NMathException exc)
            {
              // The cache stays null on failure, so each later access tries the inversion again
              // and throws again instead of returning a stale matrix.
              parameterCovarianceMatrix_ = null;

              throw new NMathException(
                "Matrix is bad.  Could not invert the inforamtion matrix in order to find the covariance matrix.", exc);
            }
          }
        }
        return parameterCovarianceMatrix_;
      }
    }

    /// <summary>
    /// An object that calculates the model's parameters.
    /// </summary>
    public ParameterCalc ParameterCalculator
    {
      get
      {
        return parameterCalculator_;
      }
    }
    #endregion

    #region Public Methods

    /// <summary>
    /// Invalidates the model's parameters forcing a parameter recalculation for
    /// any subsequent query for one or more parameters.
    /// </summary>
    public override void RecalculateParameters()
    {
      // Both caches are cleared before recalculation, because they depend on parameters_, which is
      // about to change.
      parameterEstimates_ = null;
      parameterCovarianceMatrix_ = null;

      errorMessage_ = "";

      // An empty regression matrix is not passed to the calculator. The model is simply marked as
      // not good.
      if ( regressionMatrix_.Rows > 0 && regressionMatrix_.Cols > 0 )
      {
        if ( regressionMatrix_.Rows != observations_.Length )
        {
          throw new MismatchedSizeException(
            "The number of observations is not equal to the number of rows in the data matrix.");
        }

        // The model counts as good only if the calculation does not throw and the calculator
        // itself reports IsGood. Either failure sets isGood_ false. A thrown NMathException is
        // turned into errorMessage_ instead of propagating.
        isGood_ = true;

        try
        {
          parameters_ =
            parameterCalculator_.CalculateParameters(regressionMatrix_, observations_);
          errorMessage_ = parameterCalculator_.CalculationMessage;
        }
        catch (NMathException exc)
        {
          isGood_ = false;
          errorMessage_ = exc.Message;
        }

        if ( ! parameterCalculator_.IsGood )
        {
          isGood_ = false;
        }
      }
      else
      {
        isGood_ = false;
      }
    }

    public void SetRegressionData(DoubleMatrix A, IList<bool> obs, bool addIntercept)
    {
      if ( A.Rows != obs.Count )
      {
        throw new MismatchedSizeException(
          "The number of observations is not equal to the number of rows in the data matrix.");
      }

      // A leading column of ones already serves as the intercept. In that case hasIntercept_ is
      // true even when addIntercept is false, and the private overload adds no second ones column.
      bool firstColumnIsAllOnes = RegressionBase.FirstColumnIsAllOnes(A);
      int regressionMatrixCols = A.Cols;
      if ( addIntercept )
      {
        regressionMatrixCols++;
        hasIntercept_ = true;
      }
      else
      {
        hasIntercept_ = firstColumnIsAllOnes;
      }

      // The buffers are replaced here with sizes that fit A exactly. The private overload then
      // only grows them further if needed.
      regressionData_ =
        new DoubleMatrix(A.Rows, regressionMatrixCols);
      observationData_ = new DoubleVector(A.Rows);

      SetRegressionData(A, firstColumnIsAllOnes, obs);
    }

    /// <summary>
    /// This method calculates the predicted probabilty of success.
    /// </summary>
    /// <returns>A DoubleVector of predicted probabilities.</returns>
    public DoubleVector PredictedProbabilities(DoubleMatrix A)
    {
      return
        PredictedProbabilities(A, parameters_, hasIntercept_);
    }

    /// <summary>
    /// This returns the used observation variance estimates.  It actually
    /// returns the inverse of the variance covariance matrix, which is p_i(1-p_i).
    /// </summary>
    /// <returns>A DoubleVector of variance estimates.</returns>
    public DoubleVector ObservationVarianceEstimates()
    {
      // Find the variance estimates for each unique observation.
      DoubleVector variance = new DoubleVector(NumberOfObservations);
      // regressionMatrix_ already contains the intercept column when there is one, so a plain dot
      // product with parameters_ gives eta. The weight p(1-p) is at most 0.25, which happens at p
      // = 0.5; for p = 0.8 it is 0.16.
      for ( int i = 0; i < regressionMatrix_.Rows; i++ )
      {
        double eta = Math.Exp(NMathFunctions.Dot(regressionMatrix_.Row(i),
          parameters_));
        double p = eta/(1.0+eta);
        variance[i] = p*(1.0-p);
      }

      return variance;
    }

    /// <summary>
    /// This method calculates the probability of predicted one for
    /// the given data point.
    /// </summary>
    /// <param name="x">A data vector</param>
    /// <returns>The probability that this data point would generate
    /// a predicted one.</returns>
    public double PredictedProbability(DoubleVector x)
    {
      // x must not include the intercept column. The static overload adds parameters[0] itself
      // when hasIntercept_ is true.
      return PredictedProbability(x, parameters_, hasIntercept_);
    }

    /// <summary>
    /// Returns a deep copy of this model.
    /// </summary>
    /// <returns>A deep copy of this model.</returns>
    public object Clone()
    {
      return new LogisticRegression<ParameterCalc>(this);
    }
    #endregion

    #region Static Methods

    private void SetRegressionData(DoubleMatrix X, bool xHasAllOnesCol, IList<bool> y)
    {
      // New data invalidates the cached covariance before anything else is set.
      parameterCovarianceMatrix_ = null;

      int requiredCols = X.Cols;
      if ( hasIntercept_ && ! xHasAllOnesCol ) requiredCols++;

      // Size the data if necessary.
      if ( regressionData_.Cols < requiredCols || regressionData_.Rows < X.Rows )
      {
        // When a buffer must grow, it grows past the required size by the resize increment so that
        // later loads can reuse it. A dimension that is already large enough keeps its current
        // size.
        int newCols = regressionData_.Cols > requiredCols ?
          regressionData_.Cols : requiredCols + colResizeIncrement_;

        int newRows = regressionData_.Rows > X.Rows ?
          regressionData_.Rows : X.Rows + rowResizeIncrement_;

        regressionData_.ResizeAndClear(newRows, newCols);
      }

      if ( X.Rows > observationData_.Length )
      {
        observationData_.ResizeAndClear(X.Rows);
      }

      isGood_ = true;
      errorMessage_ = "";

      if ( X.Rows > 0 && X.Cols > 0 )
      {
        regMatRowSlice_ = new Slice(0, X.Rows, 1);

        // The ones column goes at index 0 and X is placed in columns 1..X.Cols. This matches the
        // parameter layout in which parameters[0] is the intercept.
        if ( hasIntercept_ && ! xHasAllOnesCol )
        {
          regMatColSlice_ = new Slice(0,
            X.Cols + 1, 1);
          Slice s1 = new Slice(1, X.Cols);

          DoubleVector temp = regressionData_.Col(0).Set(
            regMatRowSlice_, 1.0);

          regressionData_[regMatRowSlice_, s1] = X;
        }
        else
        {
          regMatColSlice_ = new Slice(0,
            X.Cols, 1);
          // Without an added column, the buffer is replaced by a copy of X, so later changes to
          // the caller's matrix do not affect the model.
          regressionData_ = (DoubleMatrix)X.Clone();
        }

        regressionMatrix_ = regressionData_;

        for ( int i = regMatRowSlice_.Start;
              i < regMatRowSlice_.NumElements; i++ )
        {
          // Successes are stored as 1.0 and failures as 0.0. This is the 0/1 coding that
          // LogLikelihood and the calculator expect.
          observationData_[i] = y[i] == true ? 1.0 : 0.0;
        }

        observations_ = observationData_[regMatRowSlice_];

        // Parameters are recalculated as soon as data is set, so isGood_ and parameters_ always
        // reflect the current data.
        RecalculateParameters();
      }
      else
      {
        // With empty data, the model holds zero-length parameters and is marked not good.
        regressionMatrix_ =
          new DoubleMatrix(0, 0);
        observations_ = new DoubleVector(0);
        parameters_ = new DoubleVector(0);
        isGood_ = false;
      }
    }


    /// <summary>
    /// This method calculates the predicted probabilty of success for a 
    /// particular set of parameters and given matrix of data.  
    /// </summary>
    /// <param name="A">The independent data</param>
    /// <param name="parameters">The parameter estimates</param>
    /// <param name="hasIntercept">If the parameter vector has an
    /// intercept term, then hasIntercept should be true.</param>
    /// <returns>A DoubleVector of predicted probabilities.</returns>
    public static DoubleVector PredictedProbabilities(DoubleMatrix A,
      DoubleVector parameters, bool hasIntercept = true)
    {
      // With an intercept, parameters[0] is the intercept and parameters[1..] line up with the
      // columns of A. So A has one column fewer than parameters. For example, with parameters [-1,
      // 2] and a row x = 0.5, eta = -1 + 2*0.5 = 0 and p = 0.5.
      int paramLength = hasIntercept ?
        parameters.Length - 1 : parameters.Length;

      if ( paramLength < 0 )
      {
        throw new InvalidArgumentException(
          "Parameter length is less than 0.");
      }

      if ( paramLength == 0 )
      {
        if ( hasIntercept )
        {
          return new DoubleVector(A.Rows,
            Math.Exp(parameters[0])/(1.0+Math.Exp(parameters[0])));
        }
        else
        {
          throw new InvalidArgumentException(
            "Parameter length is zero and intercep term is false");
        }
      }

      if (A.Cols != paramLength)
      {
        throw new MismatchedSizeException(
          "Input data has a different number of columns than parameters.",
          A.Cols, paramLength);
      }

      DoubleVector eta;

      if ( hasIntercept )
      {
        eta =
          NMathFunctions.Product(A, parameters[new Range(1, Position.End)]);

        for ( int i = 0; i < eta.Length; i++ )
        {
          eta[i] += parameters[0];
        }
      }
      else
      {
        eta = NMathFunctions.Product(A, parameters);
      }

      DoubleVector p = new DoubleVector(eta.Length);

      // This is the inverse logit exp(eta)/(1+exp(eta)). It stays strictly between 0 and 1 for
      // finite, moderate eta.
      for ( int i = 0; i < p.Length; i++ )
      {
        double ex = Math.Exp(eta[i]);
        p[i] = ex/(1.0+ex);
      }

      return p;
    }

    /// <summary>
    /// This method calculates the predicted probabilty of success for a 
    /// particular set of parameters and given matrix of data.  
    /// </summary>
    /// <param name="x">The independent data.</param>
    /// <param name="parameters">The parameter estimates.</param>
    /// <param name="hasIntercept">If the parameter vector has an
    /// intercept term, then hasIntercept should be true.</param>
    /// <returns>The predicted probability.</returns>
    public static double PredictedProbability(DoubleVector x,
      DoubleVector parameters, bool hasIntercept = true)
    {
      int paramLength = hasIntercept ?
        parameters.Length - 1 : parameters.Length;

      if ( paramLength < 0 )
      {
        throw new InvalidArgumentException(
          "Parameter length is less than 0.");
      }

      if ( paramLength == 0 )
      {
        if ( hasIntercept )
        {
          return Math.Exp(parameters[0])/(1.0+Math.Exp(parameters[0]));
        }
        else
        {
          throw new InvalidArgumentException(
            "Parameter length is zero and intercep term is false");
        }
      }

      double eta;

      if ( hasIntercept )
      {
        // The same layout rule applies as in PredictedProbabilities: x has no ones entry when
        // hasIntercept is true.
        if ( x.Length != parameters.Length - 1 )
        {
          throw new InvalidArgumentException(
            "Input data has a different number of columns than parameters.\n" +
            String.Format("Row Len is {0}, Expected paramater len {1}.",
            x.Length, parameters.Length));
        }

        eta =
          NMathFunctions.Dot(x, parameters[new Range(1, Position.End)]);

        eta += parameters[0];
      }
      else
      {
        if ( x.Length != parameters.Length )
        {
          throw new InvalidArgumentException(
            "Input data has a different number of columns than parameters.\n" +
            String.Format("Row Len is {0}, Expected paramater len {1}.",
            x.Length, parameters.Length));
        }

        eta = NMathFunctions.Dot(x, parameters);
      }

      double ex = Math.Exp(eta);
      return ex/(1.0+ex);
    }
    #endregion

    #region Protected Methods

    /// <summary>
    /// param is applied to xRow directly. xRow must therefore already hold the intercept column
    /// when param has an intercept term. This form, 1/(1+exp(-eta)), equals exp(eta)/(1+exp(eta)).
    /// </summary>
    internal static double LogisticFunction(DoubleVector param,
      DoubleVector xRow)
    {
      double eta = NMathFunctions.Dot(xRow, param);
      return 1.0/(1.0+Math.Exp(-eta));
    }

    /// <summary>
    /// This static method calculates the log_likelihood function value
    /// at the point indicated by the passed arguments.
    /// </summary>
    /// <param name="X">The independent variables.</param>
    /// <param name="p">The vector of parameter estimates.</param>
    /// <param name="y">The observed data.</param>
    /// <returns>The value of the log likelihood function.</returns>
    public static double LogLikelihood(DoubleMatrix X, DoubleVector p, DoubleVector y)
    {
      // Each term is y*log(p) + (1-y)*log(1-p), so only the term for the observed outcome counts.
      // For example, y = 1 and p = 0.8 adds log 0.8, which is about -0.223. A fitted p of exactly
      // 0 or 1 for the opposite outcome gives negative infinity.
      double s =
        0;
      for ( int i = 0; i < X.Rows; i++ )
      {
        double yi = y[i];
        DoubleVector xi = X.Row(i);
        double pi = LogisticFunction(p, xi);
        s =
          s + yi*Math.Log(pi) + (1.0-yi)*Math.Log(1.0-pi);
      }
      return s;
    }
    #endregion

    private ParameterCalc parameterCalculator_ = new ParameterCalc();

    // Parameter calculated values.
    private DoubleMatrix parameterCovarianceMatrix_;
    private LogisticRegressionParameter<ParameterCalc> [] parameterEstimates_;

    /// <summary>
    /// The equivelent contrast matrix for a particular method of dummy
    /// variables.
    /// </summary>
    /// <param name="catagoricalDataCol">A col of catagorical data values.</param>
    /// <returns>A dataframe of dummy variables.</returns>
    public static DataFrame DesignVariables(IDFColumn catagoricalDataCol)
    {
      return DesignVariables(catagoricalDataCol, null);
    }

    /// <summary>
    /// The equivelent contrast matrix for a particular method of dummy
    /// variables.
    /// </summary>
    /// <param name="catagoricalDataCol">A col of catagorical data values.</param>
    /// <param name="referenceCode">A reference code.</param>
    /// <returns>A dataframe of dummy variables.  One less column than num catagories.</returns>
    public static DataFrame DesignVariables(IDFColumn catagoricalDataCol,
      IComparable referenceCode)
    {
      // Without a reference code, the smallest code in natural order becomes the reference
      // category.
      IComparer<IComparable> compare = null;

      if ( referenceCode != null )
      {
        // The reference code must have exactly the column's element type, or the comparer could
        // not order it against the column values.
        if ( catagoricalDataCol.ColumnType.FullName != referenceCode.GetType().FullName )
        {
          throw new InvalidArgumentException(string.Format(
            "Reference code of type '{0}' is not of same type as column '{1}'.",
            referenceCode.GetType().FullName, 
            catagoricalDataCol.GetType().FullName));
        }

        compare = new ReferenceCodeComparer(referenceCode);
      }

      string colName = catagoricalDataCol.Name;

      // The reference code sorts first, so it gets index 0. That category is coded as an all-zero
      // row, and each other category gets a single 1 in column index-1. For example, codes {a,b,c}
      // with reference b are ordered b,a,c: a sets column 0, c sets column 1, and b sets neither.
      IList<IComparable> distinct = UniqueCodes(catagoricalDataCol, compare);

      // k categories give k-1 columns, named by appending the column number to the source name,
      // such as "grp0" and "grp1". A column with a single category gives no columns.
      int designCols = distinct.Count - 1;
      string[] colNames = new string[designCols];
      for ( int i = 0; i < designCols; i++)
      {
        colNames[i] = colName + i;
      }
      DoubleMatrix designVars =
        new DoubleMatrix(catagoricalDataCol.Count, designCols);

      for ( int i = 0; i < catagoricalDataCol.Count; i++ )
      {
        int currCatIndex = distinct.IndexOf((IComparable)catagoricalDataCol[i]);

        if ( currCatIndex < 0 )
        {
          throw new NMathException("Catagory index was less than 0.  This should be impossible.");
        }
        else if ( currCatIndex > 0 )
        {
          designVars[i, currCatIndex - 1] = 1.0;
        }
      }

      return new DataFrame(designVars, colNames);
    }

    private static IList<IComparable> UniqueCodes(
      IDFColumn dataValColumn,
      IComparer<IComparable> compare = null)
    {
      // The sorted list removes duplicates and orders the keys, so the category order is the same
      // on every call. The counts are kept but only the keys are returned.
      SortedList<IComparable, int> freqVDataVals =
        compare == null ? new SortedList<IComparable, int>() : new SortedList<IComparable, int>(compare);

      for ( int i = 0 ; i < dataValColumn.Count ; i++ )
      {
        int freq = 0 ;
        IComparable c =
          dataValColumn[i] as IComparable;

        // Every value must implement IComparable. A null entry also fails this test and is
        // rejected.
        if ( c == null )
        {
          throw new InvalidArgumentException(
            "Argument DataValColumn must be a DFColumn who's " +
            "element type is IComparable.") ;
        }

        if (freqVDataVals.ContainsKey(c)) freq = freqVDataVals[c] ;

        freqVDataVals[c] = ++freq ;
      }

      return freqVDataVals.Keys ;
    }

    /// <summary>Internal private use comparer that sorts the reference code
    /// to the top.</summary>
    private class ReferenceCodeComparer : IComparer<IComparable>
    {
      private IComparable refCode;

      public ReferenceCodeComparer(IComparable refCode)
      {
        this.refCode = refCode;
      }

      /// <summary>
      /// Equality is checked first so that the reference compared with itself gives 0. This keeps
      /// the ordering consistent for the sorted list.
      /// </summary>
      public int Compare(IComparable x, IComparable y)
      {
        //Check for identity.
        if ( x.Equals(y) ) return 0;
        // Constrain the reference codes to be 'less than' the other codes
        // Because unique codes are sorted in ascending order, this constraint
        // will push the reference code to the first position.
        if ( x.Equals(refCode) )
          return -1;
        if ( y.Equals(refCode) )
          return 1;
        // Otherwise fall back to the natural ordering.
        return x.CompareTo(y);
      }
    }
  }

  public class LikelihoodRatioStatistic : ICloneable
  {
    internal LikelihoodRatioStatistic(int degreesOfFreedom, double log_likelihoodFull, double log_likelihoodReduced)
    {
      // The statistic is twice the log-likelihood gain of the full model over the reduced one. For
      // example, full = -10 and reduced = -14 give 8. With 2 degrees of freedom, the right-tail
      // probability is exp(-4), about 0.018.
      ChiSquareStatistic = 2 * (log_likelihoodFull - log_likelihoodReduced);
      ChiSquareDistribution chiSqDist = new ChiSquareDistribution(degreesOfFreedom);
      RightTailProbability = 1.0 - chiSqDist.CDF(ChiSquareStatistic);
      DegressOfFreedom = degreesOfFreedom;
    }

    /// <summary>
    /// This constructor exists only for Clone, which fills the values through the private setters.
    /// </summary>
    internal LikelihoodRatioStatistic() {}

    public double ChiSquareStatistic 
    {
      get;
      private set;
    }

    public double DegressOfFreedom 
    {
      get;
      private set;
    }

    public double RightTailProbability 
    {
      get;
      private set;
    }

    #region ICloneable Members

    public object Clone()
    {
      return new LikelihoodRatioStatistic
      {
        ChiSquareStatistic = this.ChiSquareStatistic,
        DegressOfFreedom = this.DegressOfFreedom,
        RightTailProbability = this.RightTailProbability
      };
    }

    #endregion
  }
}
