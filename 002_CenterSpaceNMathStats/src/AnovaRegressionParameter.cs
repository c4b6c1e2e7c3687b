using System;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// A parameter of the regression behind a two-way ANOVA, with the sum of squares attributed
  /// to it.
  /// </summary>
  [Serializable]
  public class AnovaRegressionParameter : LinearRegressionParameter
  {
    private double sumOfSquares_;

    /// <summary>
    /// Describes parameter <paramref name="index"/> of the ANOVA regression.
    /// </summary>
    /// <param name="lr">The regression.</param>
    /// <param name="index">The parameter position; 0 is the intercept.</param>
    /// <param name="sumOfSquares">The sum of squares of the parameter (NaN if not computed).</param>
    public AnovaRegressionParameter( LinearRegression lr, int index, double sumOfSquares )
      : base( lr, index )
    {
      sumOfSquares_ = sumOfSquares;
    }

    /// <summary>
    /// Gets the sum of squares of the parameter.
    /// </summary>
    public double SumOfSquares
    {
      get { return sumOfSquares_; }
    }
  }

  /// <summary>
  /// The parameter of one level of a factor in a two-way ANOVA regression.
  /// </summary>
  [Serializable]
  public class AnovaRegressionFactorParam : AnovaRegressionParameter
  {
    private string factorName_;
    private object factorLevel_;

    /// <summary>
    /// Describes the parameter of a factor level.
    /// </summary>
    /// <param name="lr">The regression.</param>
    /// <param name="index">The parameter position.</param>
    /// <param name="sumOfSquares">The sum of squares of the parameter.</param>
    /// <param name="factorName">The factor name.</param>
    /// <param name="factorLevel">The factor level.</param>
    /// <param name="coding">The value that codes the level in its own column (1).</param>
    public AnovaRegressionFactorParam( LinearRegression lr, int index, double sumOfSquares,
      string factorName, object factorLevel, double coding )
      : base( lr, index, sumOfSquares )
    {
      factorName_ = factorName;
      factorLevel_ = factorLevel;
    }

    /// <summary>
    /// Gets the factor name.
    /// </summary>
    public string FactorName
    {
      get { return factorName_; }
    }

    /// <summary>
    /// Gets the factor level.
    /// </summary>
    public object FactorLevel
    {
      get { return factorLevel_; }
    }
  }

  /// <summary>
  /// The parameter of one combination of levels of the two factors in a two-way ANOVA regression.
  /// </summary>
  [Serializable]
  public class AnovaRegressionInteractionParam : AnovaRegressionParameter
  {
    private string factorAName_;
    private object factorALevel_;
    private string factorBName_;
    private object factorBLevel_;

    /// <summary>
    /// Describes the parameter of an interaction.
    /// </summary>
    public AnovaRegressionInteractionParam( LinearRegression lr, int index, double sumOfSquares,
      string factorAName, object factorALevel, string factorBName, object factorBLevel )
      : base( lr, index, sumOfSquares )
    {
      factorAName_ = factorAName;
      factorALevel_ = factorALevel;
      factorBName_ = factorBName;
      factorBLevel_ = factorBLevel;
    }

    /// <summary>
    /// Gets the name of the first factor.
    /// </summary>
    public string FactorAName
    {
      get { return factorAName_; }
    }

    /// <summary>
    /// Gets the level of the first factor.
    /// </summary>
    public object FactorALevel
    {
      get { return factorALevel_; }
    }

    /// <summary>
    /// Gets the name of the second factor.
    /// </summary>
    public string FactorBName
    {
      get { return factorBName_; }
    }

    /// <summary>
    /// Gets the level of the second factor.
    /// </summary>
    public object FactorBLevel
    {
      get { return factorBLevel_; }
    }
  }

  /// <summary>
  /// The parameter of one subject in a repeated-measures ANOVA regression
  /// (<see cref="TwoWayRanova"/>). Subjects are numbered within each level of the
  /// non-repeated factor.
  /// </summary>
  [Serializable]
  public class AnovaRegressionSubjectParam : AnovaRegressionParameter
  {
    private int subject_;
    private string factorName_;
    private object factorLevel_;

    /// <summary>
    /// Describes the parameter of a subject.
    /// </summary>
    /// <param name="lr">The regression.</param>
    /// <param name="index">The parameter position.</param>
    /// <param name="sumOfSquares">The sum of squares of the parameter.</param>
    /// <param name="subject">The subject number within its group.</param>
    /// <param name="factorName">The name of the non-repeated factor.</param>
    /// <param name="factorLevel">The level of the non-repeated factor (the subject's group).</param>
    /// <param name="coding">The value that codes the subject in its own column (1).</param>
    public AnovaRegressionSubjectParam( LinearRegression lr, int index, double sumOfSquares,
      int subject, string factorName, object factorLevel, int coding )
      : base( lr, index, sumOfSquares )
    {
      subject_ = subject;
      factorName_ = factorName;
      factorLevel_ = factorLevel;
    }

    /// <summary>
    /// Gets the subject number within its group.
    /// </summary>
    public int Subject
    {
      get { return subject_; }
    }

    /// <summary>
    /// Gets the name of the non-repeated factor.
    /// </summary>
    public string FactorName
    {
      get { return factorName_; }
    }

    /// <summary>
    /// Gets the level of the non-repeated factor.
    /// </summary>
    public object FactorLevel
    {
      get { return factorLevel_; }
    }
  }
}
