using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// Summary table of a two-way repeated measures ANOVA (<see cref="TwoWayRanova"/>): each
  /// subject is measured at every level of the repeated factor A and belongs to one level of the
  /// non-repeated factor B.
  /// </summary>
  /// <remarks>
  /// The rows are factor A, factor B, the interaction, the subjects (within the levels of B),
  /// the error and the total. Factor B is tested against the subjects mean square; factor A and
  /// the interaction are tested against the error mean square.
  /// </remarks>
  [Serializable]
  public class TwoWayRanovaTable : TwoWayAnovaTable
  {
    /// <summary>
    /// Key of the Subjects row.
    /// </summary>
    public static readonly string SubjectsRowKey = "Subjects";

    /// <summary>
    /// Builds the table from the sums of squares of the regression parameters.
    /// </summary>
    /// <param name="factorA">The repeated factor.</param>
    /// <param name="factorB">The non-repeated factor.</param>
    /// <param name="subjectSumsOfSquares">One sum of squares per subject parameter.</param>
    /// <param name="factorSumsOfSquares">The sums of squares of the factor A, factor B and
    /// interaction parameters, in that order.</param>
    /// <param name="lrAnova">The ANOVA of the full regression.</param>
    public TwoWayRanovaTable( Factor factorA, Factor factorB, DoubleVector subjectSumsOfSquares,
      DoubleVector factorSumsOfSquares, LinearRegressionAnova lrAnova )
      : base()
    {
      int dfA = factorA.NumberOfLevels - 1;
      int dfB = factorB.NumberOfLevels - 1;

      AddAnovaRowForFactor( factorSumsOfSquares[new Slice( 0, dfA )], lrAnova, factorA.Name );

      int dfSubjects = subjectSumsOfSquares.Length;
      double ssSubjects = NMathFunctions.Sum( subjectSumsOfSquares );
      double msSubjects = ssSubjects / dfSubjects;

      double ssB = NMathFunctions.Sum( factorSumsOfSquares[new Slice( dfA, dfB )] );
      double msB = ssB / dfB;
      double fB = msB / msSubjects;
      double pB = dfSubjects > 0 ? 1 - new FDistribution( dfB, dfSubjects ).CDF( fB ) :
        StatsSettings.NumericMissingValue;
      AddRow( factorB.Name, dfB, ssB, msB, fB, pB );

      AddAnovaRowForFactor( factorSumsOfSquares[new Slice( dfA + dfB, dfA * dfB )], lrAnova,
        InteractionRowKey );

      AddRow( SubjectsRowKey, dfSubjects, ssSubjects, msSubjects,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue );

      AddRow( ErrorRowKey, lrAnova.ErrorDegreesOfFreedom, lrAnova.ResidualSumOfSquares,
        lrAnova.ResidualSumOfSquares / lrAnova.ErrorDegreesOfFreedom,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue );

      AddRow( TotalRowKey, lrAnova.ErrorDegreesOfFreedom + lrAnova.ModelDegreesOfFreedom,
        lrAnova.ResidualSumOfSquares + lrAnova.RegressionSumOfSquares,
        StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue,
        StatsSettings.NumericMissingValue );
    }
  }
}
